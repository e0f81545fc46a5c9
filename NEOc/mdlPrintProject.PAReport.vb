' Writes one section of the project PDF from the active controller's configuration. The parts come
' in a fixed order: general flags, two microphone lists, messages, music sources, zones, zone
' groups and events. All output goes through the module's shared writers pWriteText, pWriteCrLf
' and pWriteTable, so the page order follows the call order. Each table is built in the same
' reused buffers: rowLst collects one row, then cellVals grows by one row per ReDim Preserve, with
' rowCount as the next index. A missing controller object reduces the section to a single notice.
' When the availability check's state is not OK, every part except the two microphone lists prints
' that check's error text instead.
Imports Firebase.Storage
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports MELDAREL.Device

Partial Module mdlPrintProject

#Region "variables"

#End Region

#Region "escritura de pdf"

    ''' <summary>
    ''' Takes no arguments and returns nothing. Its input comes from General.Sistema and mdlMain,
    ''' and its only result is what it sends to the module's writers.
    ''' </summary>
    Private Sub pWritePAReport()

        Dim mainTable As PdfPTable = New PdfPTable(1)

        Dim neoMaster As NEO = Nothing

        ' One flag shared by the microphone and message parts, each of which resets it before use.
        ' It records whether that part produced any row, which decides between a table and a
        ' "none" notice.
        Dim anyListed As Boolean = False

        ' intCols, colNames, cellVals, rowLst and rowCount are shared by every table below and
        ' keep their contents from the previous table. Each table therefore resets them first, and
        ' the width count must equal both the header count and the cells added per row.
        Dim intCols As Integer() = {}
        Dim colNames As String() = {}
        Dim cellVals As String()() = {}
        Dim rowLst As New List(Of String)
        Dim rowCount As Integer = 0

        ' The check runs once, before anything is written, so every gated part below sees the same
        ' result. Its "state" item is compared to API_RESULT.OK six times. The whole collection is
        ' passed to fsGetErrorText when that comparison fails.
        Dim neoMasterFound As Microsoft.VisualBasic.Collection = mdlMain.fcCheckNeoMasterAvailable()

        ' Sets currentPrintSection before printing the upper-cased section title. The title is
        ' followed by two line breaks.
        currentPrintSection = My.Resources.PAVAsystem
        pWriteText(currentPrintSection.ToUpper, baseFontBoldBlack, 0)
        pWriteCrLf(2)

        ' The controller object comes from the system model, separately from the availability
        ' check. A controller can therefore exist while its state is not OK, and then only the
        ' microphone lists read its configuration.
        neoMaster = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)

        ' With no active controller, every part is skipped and only the NoHayNeoMaster text under
        ' the title is written.
        If neoMaster IsNot Nothing Then

            pWriteText(My.Resources.ConfiguracionVA.ToUpper + ": ", smallFontBoldBlack, 2)
            pWriteCrLf(1)

            ' The five general flags are printed only when the check is OK. Otherwise the error
            ' text takes their place.
            If neoMasterFound("state") = mdlMain.API_RESULT.OK Then

                pWriteText(My.Resources.VAConfigGeneralMicrofonosPaDesc & ": ", smallFontBoldBlack, 3)
                ' Each of the five flags uses the same pattern: a bold label with a colon, then
                ' the Habilitado or Deshabilitado resource, then one line break.
                If neoMaster.DLLReference.NeoConfig.deviceInfo.PA_MIC_in_VA_Enable Then
                    pWriteText(My.Resources.Habilitado, smallFontNormalBlack, 0)
                Else
                    pWriteText(My.Resources.Deshabilitado, smallFontNormalBlack, 0)
                End If
                pWriteCrLf(1)

                pWriteText(My.Resources.VAConfigGeneralFuentesPaDesc & ": ", smallFontBoldBlack, 3)
                If neoMaster.DLLReference.NeoConfig.deviceInfo.PA_SRC_in_VA_Enable Then
                    pWriteText(My.Resources.Habilitado, smallFontNormalBlack, 0)
                Else
                    pWriteText(My.Resources.Deshabilitado, smallFontNormalBlack, 0)
                End If
                pWriteCrLf(1)

                pWriteText(My.Resources.VAConfigGeneralFuentesPaBattDesc & ": ", smallFontBoldBlack, 3)
                If neoMaster.DLLReference.NeoConfig.deviceInfo.PA_SRC_in_Batt_Enable Then
                    pWriteText(My.Resources.Habilitado, smallFontNormalBlack, 0)
                Else
                    pWriteText(My.Resources.Deshabilitado, smallFontNormalBlack, 0)
                End If
                pWriteCrLf(1)

                pWriteText(My.Resources.PermitirDatosPuertoXemg & ": ", smallFontBoldBlack, 3)
                If neoMaster.DLLReference.NeoConfig.deviceInfo.enablePortXDataOnEMG Then
                    pWriteText(My.Resources.Habilitado, smallFontNormalBlack, 0)
                Else
                    pWriteText(My.Resources.Deshabilitado, smallFontNormalBlack, 0)
                End If
                pWriteCrLf(1)

                pWriteText(My.Resources.PermitirAudioPuertoXemg & ": ", smallFontBoldBlack, 3)
                If neoMaster.DLLReference.NeoConfig.deviceInfo.enablePortXAudioOnEMG Then
                    pWriteText(My.Resources.Habilitado, smallFontNormalBlack, 0)
                Else
                    pWriteText(My.Resources.Deshabilitado, smallFontNormalBlack, 0)
                End If
                pWriteCrLf(1)

                ' A second break leaves a blank line after the last flag, before the microphone
                ' heading.
                pWriteCrLf(1)

            Else
                ' The error text is written with a numeric argument of 4, where the flags used 3.
                ' It is followed by two breaks.
                pWriteText(mdlMain.fsGetErrorText(neoMasterFound), smallFontNormalBlack, 4)
                pWriteCrLf(1)
                pWriteCrLf(1)
            End If

            'MICROFONOS
            pWriteText(My.Resources.Fuentes.ToUpper + " - " + My.Resources.MicrofonosPA + ": ", smallFontBoldBlack, 2)
            pWriteCrLf(1)
            ' Reset so that the microphone notice reflects only this list.
            anyListed = False

            ' The microphone lists read the ZALROVIO device table without consulting the state check.
            ' An equipment entry is matched to ZALROVIO devices by address, and every device with that
            ' address gets its own table.
            For Each ne As IEquipment In General.Sistema.Equipment

                ' Cleared for each equipment before matching. A match clears the buffers again
                ' before it builds its own rows.
                rowCount = 0
                cellVals = {}
                rowLst.Clear()

                ' Only the two paging microphone types are matched here. The loop runs only when
                ' the ZALROVIO device table exists and is non-empty.
                If (ne.Type = "mpsmic" Or ne.Type = "mpsmicplus") AndAlso
                    neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2 IsNot Nothing AndAlso
                    neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2.Length > 0 Then

                    ' dir depends only on ne, so it has the same value for every i. The loop
                    ' checks every entry against that one address.
                    For i As Integer = 0 To neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1

                        Dim dir As Byte

                        If ne.Type = "mpsmic" Then
                            ' DirectCast throws InvalidCastException if an equipment typed
                            ' "mpsmic" is not an MPS, and likewise for MPSplus. CByte throws
                            ' OverflowException for an address outside 0 to 255.
                            dir = CByte(DirectCast(ne, MPS).Address)
                        Else
                            dir = CByte(DirectCast(ne, MPSplus).Address)
                        End If

                        ' The address is the only link between the project equipment and the
                        ' unit's ZALROVIO entry.
                        If neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(i).addr = dir Then

                            anyListed = True

                            ' Seven widths for the seven headers below. The row built after them
                            ' also adds exactly seven cells.
                            intCols = {
                                75,
                                100,
                                125,
                                100,
                                100,
                                100,
                                100
                            }

                            colNames = {
                                My.Resources.ACSIdirprio,
                                My.Resources.ModeloDeEquipo,
                                My.Resources.Descripcion,
                                My.Resources.Supervision,
                                My.Resources.ACSIcustomPrio,
                                My.Resources.VolumenPA,
                                My.Resources.VolumenVA
                            }

                            ' Needed because the buttons table of an earlier match for the same
                            ' equipment leaves its rows in cellVals.
                            rowCount = 0
                            cellVals = {}
                            rowLst.Clear()

                            ' The address cell is not padded, while the table title pads it.
                            ' Address 7 appears as "7" here and as "07" in the title.
                            rowLst.Add(dir.ToString)
                            rowLst.Add(mdlOEM.fsGetScreenModelNamesFromInnerModelNames(ne.Model))
                            rowLst.Add(neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(i).description)

                            ' Supervision is shown with the feminine Habilitada or Deshabilitada
                            ' resources, not the ones used for the general flags.
                            If neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(i).supervision = True Then
                                rowLst.Add(My.Resources.Habilitada)
                            Else
                                rowLst.Add(My.Resources.Deshabilitada)
                            End If
                            rowLst.Add(CStr(neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(i).customPrio))

                            ' Each volume is shown as the number, a space and the decibel
                            ' abbreviation resource. The PA volume comes before the VA volume.
                            rowLst.Add(neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(i).volPA.ToString + " " + My.Resources.DecibeliosAbr)
                            rowLst.Add(neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(i).volVA.ToString + " " + My.Resources.DecibeliosAbr)

                            ' rowCount stays 0 here, so this makes cellVals a one-element array.
                            ' This table always has exactly one row.
                            ReDim Preserve cellVals(rowCount)
                            cellVals(rowCount) = rowLst.ToArray
                            rowLst.Clear()

                            ' The title joins the screen model name, the address label and the
                            ' address padded to two digits, for example "07" for 7 and "12" for
                            ' 12.
                            pWriteTable(mdlOEM.fsGetScreenModelNamesFromInnerModelNames(ne.Model) + " - " + My.Resources.ACSIdir + " " + dir.ToString("00"), 75, intCols, colNames, cellVals, 0, 0, False, True, True)

                            'botones:

                            intCols = {
                                60,
                                100,
                                200
                            }


                            ' Three headers for the three cells added per button row: number, zone
                            ' or group id, and kind.
                            colNames = {
                                My.Resources.ACSIidBoton,
                                My.Resources.ACSIidZonaGrupo,
                                My.Resources.Tipo
                            }

                            rowCount = 0
                            cellVals = {}
                            rowLst.Clear()

                            ' All 64 buttons are walked whatever the length of btnAssignation.
                            ' Only assigned ones become rows.
                            For btn = 0 To 63
                                Dim unassigned As Boolean = False
                                ' Buttons are numbered from 1, so index 0 prints as "1".
                                rowLst.Add((btn + 1).ToString)
                                ' Inside the assignment array, the stored value is shown, and a
                                ' value of 0 marks the button unassigned.
                                If btn < neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(i).btnAssignation.Length Then
                                    ' An assignment of 0 sets unassigned, and that button is not added
                                    ' to the table.
                                    If neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(i).btnAssignation(btn) = 0 Then
                                        unassigned = True
                                    End If
                                    rowLst.Add(neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(i).btnAssignation(btn).ToString)
                                Else
                                    ' Past the end of btnAssignation, the id column repeats the
                                    ' button number. With 10 assignments, index 12 gives the cells
                                    ' "13" and "13", and that row is kept.
                                    rowLst.Add((btn + 1).ToString)
                                End If

                                ' btnInGroupMode is read at every index up to 63 with no length
                                ' check, so it needs at least 64 entries.
                                If neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(i).btnInGroupMode(btn) Then
                                    rowLst.Add(My.Resources.GrupoDeZonasCorto)
                                Else
                                    rowLst.Add(My.Resources.Zona)
                                End If

                                ' rowCount advances only for kept rows, which keeps cellVals
                                ' dense. For example, assignments {3, 0, 5} give rows for buttons
                                ' 1 and 3 at indexes 0 and 1.
                                If unassigned = False Then
                                    ReDim Preserve cellVals(rowCount)
                                    cellVals(rowCount) = rowLst.ToArray
                                    rowLst.Clear()
                                    rowCount = rowCount + 1
                                End If
                                ' Needed for skipped buttons. Without it, their three cells would
                                ' stay in rowLst and lead the next button's row.
                                rowLst.Clear()

                            Next

                            ' An empty cellVals means no button was kept. In that case the
                            ' ACSIbotonesNoAsignados notice replaces the buttons table.
                            If cellVals.Length > 0 Then
                                pWriteTable("", 75, intCols, colNames, cellVals, 0, 5, False, True, True)
                            Else
                                pWriteText(My.Resources.ACSIbotonesNoAsignados, smallFontNormalBlack, 5)
                                pWriteCrLf(1)
                                pWriteCrLf(1)
                            End If

                        End If
                    Next
                End If
            Next

            ' anyListed is set only when some microphone matched an ZALROVIO entry. A project whose
            ' microphones all have unmatched addresses therefore still gets the "no microphones"
            ' text.
            If anyListed = False Then
                pWriteText(My.Resources.NoHayMicrofonosPA, smallFontNormalBlack, 3)
                pWriteCrLf(1)
                pWriteCrLf(1)
            End If


            'MICROFONOS VA
            pWriteText(My.Resources.Fuentes.ToUpper + " - " + My.Resources.MicrofonosVA + ": ", smallFontBoldBlack, 2)
            pWriteCrLf(1)
            ' Reset so that this list's notice does not depend on the microphones above.
            anyListed = False

            For Each ne As IEquipment In General.Sistema.Equipment

                rowCount = 0
                cellVals = {}
                rowLst.Clear()

                ' Same matching and layout as the list above, with two other equipment types. The
                ' tables here have six columns, leaving out the PA volume.
                If (ne.Type = "vapmic" Or ne.Type = "vapdemic") AndAlso
                    neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2 IsNot Nothing AndAlso
                    neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2.Length > 0 Then

                    For i As Integer = 0 To neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1

                        Dim dir As Byte

                        If ne.Type = "vapmic" Then
                            ' The same cast and CByte rules apply, here for FPMic and VAP1DE.
                            dir = CByte(DirectCast(ne, FPMic).Address)
                        Else
                            dir = CByte(DirectCast(ne, VAP1DE).Address)
                        End If

                        If neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(i).addr = dir Then

                            anyListed = True

                            ' Six widths for the six headers and the six cells added below.
                            intCols = {
                                75,
                                100,
                                125,
                                100,
                                100,
                                100
                            }

                            colNames = {
                                My.Resources.ACSIdirprio,
                                My.Resources.ModeloDeEquipo,
                                My.Resources.Descripcion,
                                My.Resources.Supervision,
                                My.Resources.ACSIcustomPrio,
                                My.Resources.VolumenVA
                            }

                            rowCount = 0
                            cellVals = {}
                            rowLst.Clear()

                            ' CStr gives the same unpadded text as ToString, so address 7 again
                            ' prints as "7".
                            rowLst.Add(CStr(dir))
                            rowLst.Add(mdlOEM.fsGetScreenModelNamesFromInnerModelNames(ne.Model))
                            rowLst.Add(neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(i).description)

                            If neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(i).supervision = True Then
                                rowLst.Add(My.Resources.Habilitada)
                            Else
                                rowLst.Add(My.Resources.Deshabilitada)
                            End If
                            rowLst.Add(CStr(neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(i).customPrio))

                            ' Only the VA volume is listed for these microphones.
                            rowLst.Add(neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(i).volVA.ToString + " " + My.Resources.DecibeliosAbr)

                            ReDim Preserve cellVals(rowCount)
                            cellVals(rowCount) = rowLst.ToArray
                            rowLst.Clear()

                            ' The title uses the same format as the list above, with the address
                            ' padded to two digits.
                            pWriteTable(mdlOEM.fsGetScreenModelNamesFromInnerModelNames(ne.Model) + " - " + My.Resources.ACSIdir + " " + dir.ToString("00"), 75, intCols, colNames, cellVals, 0, 0, False, True, True)

                            'botones:

                            intCols = {
                                60,
                                100,
                                200
                            }


                            colNames = {
                                My.Resources.ACSIidBoton,
                                My.Resources.ACSIidZonaGrupo,
                                My.Resources.Tipo
                            }

                            rowCount = 0
                            cellVals = {}
                            rowLst.Clear()

                            ' Same 64-button walk, with the same fallback past the end of
                            ' btnAssignation and the same length need on btnInGroupMode.
                            For btn = 0 To 63
                                Dim unassigned As Boolean = False
                                rowLst.Add((btn + 1).ToString)

                                If btn < neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(i).btnAssignation.Length Then
                                    If neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(i).btnAssignation(btn) = 0 Then
                                        unassigned = True
                                    End If
                                    rowLst.Add(neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(i).btnAssignation(btn).ToString)
                                Else
                                    rowLst.Add((btn + 1).ToString)
                                End If

                                If neoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(i).btnInGroupMode(btn) Then
                                    rowLst.Add(My.Resources.GrupoDeZonasCorto)
                                Else
                                    rowLst.Add(My.Resources.Zona)
                                End If

                                ' Buttons with a 0 assignment are left out here too, and rowCount
                                ' advances only for kept rows.
                                If unassigned = False Then
                                    ReDim Preserve cellVals(rowCount)
                                    cellVals(rowCount) = rowLst.ToArray
                                    rowLst.Clear()
                                    rowCount = rowCount + 1
                                End If
                                ' As above, this clears the cells of a skipped button before the
                                ' next one starts.
                                rowLst.Clear()


                            Next

                            ' An empty list gives the ACSIbotonesNoAsignados notice instead of a
                            ' table.
                            If cellVals.Length > 0 Then
                                pWriteTable("", 75, intCols, colNames, cellVals, 0, 5, False, True, True)
                            Else
                                pWriteText(My.Resources.ACSIbotonesNoAsignados, smallFontNormalBlack, 5)
                                pWriteCrLf(1)
                                pWriteCrLf(1)
                            End If

                        End If
                    Next
                End If
            Next

            ' anyListed is set only when an emergency microphone matched an ZALROVIO entry by address.
            If anyListed = False Then
                pWriteText(My.Resources.NoHayMicrofonosEmergencia, smallFontNormalBlack, 3)
                pWriteCrLf(1)
                pWriteCrLf(1)
            End If


            ' The heading is written before the state check, so it appears even when only error
            ' text follows.
            pWriteText(My.Resources.Fuentes.ToUpper + " - " + My.Resources.Mensajes + ": ", smallFontBoldBlack, 2)
            pWriteCrLf(1)

            'mensajes
            If neoMasterFound("state") = mdlMain.API_RESULT.OK Then

                ' A missing record list prints NoHayMensajes directly. A present list goes through
                ' the loop.
                If neoMaster.DLLReference.NeoConfig.audioRecords IsNot Nothing Then

                    intCols = {
                        50,
                        60,
                        150,
                        60,
                        60
                    }

                    colNames = {
                        My.Resources.Id,
                        My.Resources.VA,
                        My.Resources.Nombre,
                        My.Resources.Tamaño,
                        My.Resources.Duracion
                    }

                    ' All shared buffers and the flag are reset before the message rows are built.
                    rowCount = 0
                    cellVals = {}
                    rowLst.Clear()
                    anyListed = False

                    ' anyListed records whether the array had any entries, so a present but empty list
                    ' prints the same text as a missing one.
                    For Each ar In neoMaster.DLLReference.NeoConfig.audioRecords
                        anyListed = True
                        rowLst.Add(ar.id)

                        ' The alert test comes first. A record whose id is "AL", or that is
                        ' flagged as both alert and evacuation, is labeled ALERT. Records with
                        ' neither id nor flag get an empty cell.
                        If ar.id = "AL" Or ar.isAlertFile Then
                            rowLst.Add("ALERT")
                        ElseIf ar.id = "EM" Or ar.isEvacFile Then
                            rowLst.Add("EVAC")
                        Else
                            rowLst.Add(String.Empty)
                        End If


                        rowLst.Add(ar.name)
                        ' The "/" operator gives a Double, and CUInt rounds it to the nearest
                        ' whole number, with halves going to the even one. So 1536 bytes gives 2,
                        ' 2560 gives 2, and 500 gives 0.
                        rowLst.Add(CUInt(ar.size / 1024).ToString + " " + My.Resources.StringResources.KB)
                        ' Minutes and seconds are padded to two digits each, so 3 and 7 give
                        ' "03:07". Values above 99 keep all their digits.
                        rowLst.Add(String.Format("{0:00}:{1:00}", ar.min, ar.sec))

                        ' Each record always gives one row. rowCount equals the number of records
                        ' processed so far.
                        ReDim Preserve cellVals(rowCount)
                        cellVals(rowCount) = rowLst.ToArray
                        rowCount = rowCount + 1
                        rowLst.Clear()
                    Next

                    ' The table uses 65 as its second argument, where the zone and group tables
                    ' use 90.
                    If anyListed = True Then
                        pWriteTable("", 65, intCols, colNames, cellVals, 0, 5, False, True, True)
                    Else
                        pWriteText(My.Resources.NoHayMensajes, smallFontNormalBlack, 3)
                        pWriteCrLf(1)
                        pWriteCrLf(1)
                    End If
                    'clean
                    mainTable.HeaderRows = 0
                    mainTable.FlushContent()

                Else
                    pWriteText(My.Resources.NoHayMensajes, smallFontNormalBlack, 3)
                    pWriteCrLf(1)
                    pWriteCrLf(1)
                End If

            Else
                pWriteText(mdlMain.fsGetErrorText(neoMasterFound), smallFontNormalBlack, 4)
                pWriteCrLf(1)
                pWriteCrLf(1)
            End If

            'FUENTES
            pWriteText(My.Resources.Fuentes.ToUpper + " - " + My.Resources.FuentesMusicales + ": ", smallFontBoldBlack, 2)
            pWriteCrLf(1)

            ' Only the heading appears before this gate. A failed check prints the error text in
            ' place of the sources table.
            If neoMasterFound("state") = mdlMain.API_RESULT.OK Then

                ' Four widths for the id, type, name and description columns.
                intCols = {
                        50,
                        75,
                        100,
                        150
                    }

                colNames = {
                        My.Resources.Id,
                        My.Resources.Tipo,
                        My.Resources.Nombre,
                        My.Resources.Descripcion
                    }

                rowCount = 0
                cellVals = {}
                rowLst.Clear()

                ' zm.sources is looped without a Nothing check, unlike sources_cn below. Only
                ' entries with id 5 or lower are listed here.
                For Each src In neoMaster.DLLReference.NeoConfig.zm.sources
                    If src.id <= 5 Then
                        ' Local source 5 is reported as the ZALROVIO source, with no name, whenever
                        ' the ZALROVIO bus has a discovered list. Otherwise it is printed as an
                        ' ordinary local source.
                        If src.id = 5 And neoMaster.DLLReference.NeoConfig.zalrovio.discovered IsNot Nothing Then
                            ' Ids are padded to four digits, so 5 prints as "0005".
                            rowLst.Add(src.id.ToString("0000"))
                            rowLst.Add(My.Resources.ZALROVIO)
                            rowLst.Add(String.Empty)
                            rowLst.Add(My.Resources.ZALROVIO)
                        Else
                            rowLst.Add(src.id.ToString("0000"))
                            rowLst.Add(My.Resources.Local)
                            rowLst.Add(src.name)
                            rowLst.Add(src.desc)
                        End If
                        ReDim Preserve cellVals(rowCount)
                        cellVals(rowCount) = rowLst.ToArray
                        rowCount = rowCount + 1
                        rowLst.Clear()
                    End If
                Next


                ' Remote sources are added after the local ones, in array order, and share the
                ' same cellVals.
                If neoMaster.DLLReference.NeoConfig.zm.sources_cn IsNot Nothing Then
                    For Each src In neoMaster.DLLReference.NeoConfig.zm.sources_cn
                        ' Exit For ends the loop at the first hidden entry, so nothing after it is
                        ' listed. For [a, b hidden, c], only a appears.
                        If src.hidden Then Exit For
                        rowLst.Add(src.id.ToString("0000"))
                        rowLst.Add(My.Resources.Remota)
                        rowLst.Add(src.name)
                        rowLst.Add(src.desc)
                        ReDim Preserve cellVals(rowCount)
                        cellVals(rowCount) = rowLst.ToArray
                        rowCount = rowCount + 1
                        rowLst.Clear()
                    Next
                End If

                ' The sources table is written without checking for rows, unlike the message and
                ' button tables.
                pWriteTable("", 65, intCols, colNames, cellVals, 0, 5, False, True, True)

            Else
                pWriteText(mdlMain.fsGetErrorText(neoMasterFound), smallFontNormalBlack, 4)
                pWriteCrLf(1)
                pWriteCrLf(1)
            End If


            'ZONAS
            pWriteText(My.Resources.Zonas.ToUpper + ": ", smallFontBoldBlack, 2)
            pWriteCrLf(1)

            If neoMasterFound("state") = mdlMain.API_RESULT.OK Then

                ' Only a missing zone list gives NoHayZonas. An empty array still reaches
                ' pWriteTable with no rows.
                If neoMaster.DLLReference.NeoConfig.zm.zones IsNot Nothing Then

                    ' Nine widths for the nine headers and the nine cells added per zone.
                    intCols = {
                        50,
                        100,
                        100,
                        75,
                        75,
                        50,
                        50,
                        100,
                        100
                    }

                    colNames = {
                        My.Resources.Id,
                        My.Resources.Nombre,
                        My.Resources.Descripcion,
                        My.Resources.Volumen,
                        My.Resources.VolumenVA,
                        My.Resources.Mute,
                        My.Resources.Fuente,
                        My.Resources.Canales,
                        My.Resources.Override
                    }

                    rowCount = 0
                    cellVals = {}
                    rowLst.Clear()
                    ' strAux collects the space-separated id lists for the channel column and the
                    ' override column.
                    Dim strAux As String = String.Empty

                    For Each zone In neoMaster.DLLReference.NeoConfig.zm.zones
                        strAux = String.Empty
                        rowLst.Add(zone.id.ToString)
                        rowLst.Add(zone.name)
                        rowLst.Add(zone.desc)
                        rowLst.Add(zone.gain.ToString + " " + My.Resources.StringResources.DecibeliosAbr)
                        ' The VA gain is shown only when it is enabled for the zone. Otherwise the
                        ' cell holds Deshabilitado.
                        If zone.gainVAenabled Then
                            rowLst.Add(zone.gainVA.ToString + " " + My.Resources.StringResources.DecibeliosAbr)
                        Else
                            rowLst.Add(My.Resources.Deshabilitado)
                        End If
                        rowLst.Add(fsBool2YesNo(zone.mute))
                        ' Sources below 101 are shown padded to four digits, so 12 gives "0012". A
                        ' source of 101 or more leaves the cell empty.
                        If zone.source < 101 Then
                            rowLst.Add(zone.source.ToString("0000"))
                        Else
                            rowLst.Add("")
                        End If

                        ' Every output whose zone equals this zone's id is listed, with a trailing
                        ' space. Outputs 1 and 4 give "0001 0004 ". zm.outputs is read without a
                        ' Nothing check.
                        For Each out In neoMaster.DLLReference.NeoConfig.zm.outputs
                            If out.zone = zone.id Then
                                strAux = strAux + out.id.ToString("0000") + " "
                            End If
                        Next
                        rowLst.Add(strAux)
                        ' Cleared between the two columns so that output ids do not carry into the
                        ' override list.
                        strAux = String.Empty

                        ' The controller's own override pins are listed by 1-based position, so
                        ' index 0 prints as "0001".
                        For ioPinId As Integer = 0 To neoMaster.DLLReference.NeoConfig.ioPins.ov.Length - 1
                            If neoMaster.DLLReference.NeoConfig.ioPins.ov(ioPinId).zoneId = zone.id Then
                                strAux = strAux + (ioPinId + 1).ToString("0000") + " "
                            End If
                        Next

                        'flexnet slaves
                        If neoMaster.DLLReference.NeoConfig.flexnetSlaves IsNot Nothing Then
                            Dim neFlx As NEOextension = Nothing
                            For slaveIdx As Integer = 0 To neoMaster.DLLReference.NeoConfig.flexnetSlaves.Length - 1
                                ' The extension is looked up by the slave's flexnet id. Its
                                ' ioPins.ov is then read without a Nothing check, so every listed
                                ' slave needs a matching extension.
                                neFlx = General.Sistema.getEquipmentNEOextensionByFlexnetId(neoMaster.DLLReference.NeoConfig.flexnetSlaves(slaveIdx).id)
                                ' Slave pins are numbered from the slave's firstOutputId without
                                ' the +1 used above. With firstOutputId 17, index 2 prints as
                                ' "0019". The extension's ov must have at least outputsCount
                                ' entries.
                                For ioFlxIdx As Integer = 0 To neoMaster.DLLReference.NeoConfig.flexnetSlaves(slaveIdx).outputsCount - 1
                                    If neFlx.DLLReference.NeoConfig.ioPins.ov(ioFlxIdx).zoneId = zone.id Then
                                        strAux = strAux + (ioFlxIdx + neoMaster.DLLReference.NeoConfig.flexnetSlaves(slaveIdx).firstOutputId).ToString("0000") + " "
                                    End If
                                Next
                            Next
                        End If
                        ' The override cell holds the controller's own pins first, then each
                        ' slave's pins in slave order.
                        rowLst.Add(strAux)
                        ReDim Preserve cellVals(rowCount)
                        cellVals(rowCount) = rowLst.ToArray
                        rowLst.Clear()
                        rowCount = rowCount + 1

                    Next
                    ' All zone rows go into one table, written with 90 as its second argument.
                    pWriteTable("", 90, intCols, colNames, cellVals, 0, 5, False, True, True)
                Else
                    pWriteText(My.Resources.NoHayZonas, smallFontNormalBlack, 4)
                    pWriteCrLf(1)
                    pWriteCrLf(1)
                End If
            Else
                pWriteText(mdlMain.fsGetErrorText(neoMasterFound), smallFontNormalBlack, 4)
                pWriteCrLf(1)
                pWriteCrLf(1)
            End If


            'GRUPOS
            pWriteText(My.Resources.GruposDeZonasCorto.ToUpper + ": ", smallFontBoldBlack, 2)
            pWriteCrLf(1)

            If neoMasterFound("state") = mdlMain.API_RESULT.OK Then

                ' Groups must be present and non-empty, unlike zones. An empty array prints
                ' GruposNoHayGruposDeZonas.
                If neoMaster.DLLReference.NeoConfig.zm.groups IsNot Nothing AndAlso neoMaster.DLLReference.NeoConfig.zm.groups.Length > 0 Then

                    intCols = {
                        50,
                        100,
                        100,
                        200
                    }

                    colNames = {
                        My.Resources.GruposIdDeGrupo,
                        My.Resources.Tipo,
                        My.Resources.Descripcion,
                        My.Resources.Seleccion
                    }

                    rowCount = 0
                    cellVals = {}
                    rowLst.Clear()
                    Dim strAux As String = String.Empty

                    For Each grp In neoMaster.DLLReference.NeoConfig.zm.groups
                        strAux = String.Empty

                        rowLst.Add(grp.id.ToString)
                        ' The four group types map to their own labels. A type outside these four
                        ' adds no cell here, so its row holds three cells.
                        Select Case grp.type
                            Case NEO240EN.ZM_GROUP_TYPES.ZM_GROUP_TYPE_ALL_ZONES
                                rowLst.Add(My.Resources.GruposTodasLasZonas)
                            Case NEO240EN.ZM_GROUP_TYPES.ZM_GROUP_TYPE_ALL_GROUPS
                                rowLst.Add(My.Resources.GruposTodosLosGrupos)
                            Case NEO240EN.ZM_GROUP_TYPES.ZM_GROUP_TYPE_ZONES
                                rowLst.Add(My.Resources.GruposGrupoDeZonas)
                            Case NEO240EN.ZM_GROUP_TYPES.ZM_GROUP_TYPE_GROUPS
                                rowLst.Add(My.Resources.GruposGrupoDeGrupos)
                        End Select

                        rowLst.Add(grp.desc)

                        ' Only zone groups and groups of groups list members, joined with a comma
                        ' and a space. Members {1, 3, 7} give "1, 3, 7", and a missing or empty
                        ' list gives an empty cell.
                        If grp.type = NEO240EN.ZM_GROUP_TYPES.ZM_GROUP_TYPE_GROUPS Or grp.type = NEO240EN.ZM_GROUP_TYPES.ZM_GROUP_TYPE_ZONES Then
                            If grp.itemIdList Is Nothing OrElse grp.itemIdList.Length = 0 Then
                                rowLst.Add(String.Empty)
                            Else
                                rowLst.Add(String.Join(", ", grp.itemIdList))
                            End If
                        Else
                            rowLst.Add(String.Empty)
                        End If

                        ReDim Preserve cellVals(rowCount)
                        cellVals(rowCount) = rowLst.ToArray
                        rowLst.Clear()
                        rowCount = rowCount + 1

                    Next
                    ' The group table uses the same column and argument layout as the zone table.
                    pWriteTable("", 90, intCols, colNames, cellVals, 0, 5, False, True, True)
                Else
                    pWriteText(My.Resources.GruposNoHayGruposDeZonas, smallFontNormalBlack, 4)
                    pWriteCrLf(1)
                    pWriteCrLf(1)
                End If
            Else
                pWriteText(mdlMain.fsGetErrorText(neoMasterFound), smallFontNormalBlack, 4)
                pWriteCrLf(1)
                pWriteCrLf(1)
            End If

            'EVENTOS
            pWriteText(My.Resources.EventosDelSistema.ToUpper + ": ", smallFontBoldBlack, 2)
            pWriteCrLf(1)
            pWriteCrLf(1)

            If neoMasterFound("state") = mdlMain.API_RESULT.OK Then
                ' The events are written by pWriteEventManager, which receives the controller and
                ' True.
                pWriteEventManager(neoMaster, True)
            Else
                pWriteText(mdlMain.fsGetErrorText(neoMasterFound), smallFontNormalBlack, 4)
                pWriteCrLf(1)
                pWriteCrLf(1)
            End If


        Else
            ' Printed in place of every part when no active controller is found.
            pWriteText(My.Resources.NoHayNeoMaster, smallFontNormalBlack, 3)
            pWriteCrLf(1)
            pWriteCrLf(1)
        End If

    End Sub

#End Region

End Module
