' Writes the public address and voice alarm part of a project printout to the PDF, using the
' shared helpers pWriteText, pWriteCrLf, pWriteTable and pWriteEventManager. One procedure reads
' the NEO master's configuration and prints a fixed run of sections: general settings, PA
' microphones, emergency microphones, messages, music sources, zones, zone groups and system
' events. Each section writes a bold heading and then one of three things: a table, a notice that
' there is nothing to list, or the error text from fcCheckNeoMasterAvailable. Each table is built
' the same way, by filling one reusable string list per row and appending it to a growing jagged
' array, then making a single pWriteTable call. The fonts and currentPrintSection are module-level
' state shared across this partial module.
#Region "IMPORTS"

Imports System.Security.AccessControl
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports log4net

#End Region ' IMPORTS

Partial Module mdlPrintProject

#Region "FONTS"

    ''' <summary>
    ''' The fonts are only read in this file, so their values come from code that sets them before
    ''' pWritePAReport runs. baseFontBoldBlack is used only for the report title. smallFontBoldBlack
    ''' is used for headings and labels, and smallFontNormalBlack for values and notices.
    ''' </summary>
    Private baseFontBoldBlack As Font
    Private smallFontNormalBlack As Font
    Private smallFontBoldBlack As Font

#End Region ' FONTS

#Region "VARIABLES"

    ''' <summary>
    ''' Public, so code outside this procedure can tell which section is printing. pWritePAReport
    ''' sets it to the PAVAsystem resource before it writes anything.
    ''' </summary>
    Public currentPrintSection As String

#End Region ' VARIABLES

#Region "WRITE PROJECT INFO"

    ''' <summary>
    ''' Calls fcCheckNeoMasterAvailable once, and every section that tests its "state" reuses that
    ''' result. Those sections are the general settings, messages, music sources, zones, groups and
    ''' events. The two microphone sections do not test the state: they read zalrovio.devicesV2
    ''' directly whenever a NEO master exists. When there is no master, the only output after the
    ''' title is the NoHayNeoMaster notice.
    ''' </summary>
    Private Sub pWritePAReport()
        ' -----------------------------------------------
        ' Escribe los datos recogidos del NEO Master
        ' -----------------------------------------------

#Region "DEFINICIONES"
        ' Nothing is added to tableAux in this procedure. It is only touched after the messages
        ' section, where its header row count is zeroed and FlushContent is called.
        Dim tableAux As New iTextSharp.text.pdf.PdfPTable(1) ' Tabla auxiliar para pasar las tablas y hacer flush de su contenido a la tabla destino
        Dim NEOmaster As NEO = Nothing
        ' Each section reassigns v together with values so that both hold one entry per column.
        ' The counts are 7 for PA microphones, 6 for emergency microphones, 3 for buttons, 5 for
        ' messages, 4 for music sources, 9 for zones and 4 for groups. Each row must add exactly
        ' that many cells.
        Dim v() As Integer = {}
        Dim values() As String = {}
        ' Holds one string array per table row. It grows with ReDim Preserve, using totalrows as
        ' the index of the slot to add. Each table resets it to an empty array before building its
        ' rows.
        Dim valuesGroup()() As String = {}
        ' Holds the index of the next row to append. The one-row microphone summary tables never
        ' advance it, so their single row always lands in slot 0.
        Dim totalrows As Integer = 0
        ' Serves as an "anything printed" flag in three sections: PA microphones, emergency
        ' microphones and audio records. Each of those sections resets it to False before its
        ' loop.
        Dim existeDispositivoZALROVIO As Boolean = False

        Dim aux As String = String.Empty
        Dim outputArray As String = String.Empty


        Dim total As Integer = 0

        ' Holds the current microphone's address. It is compared with each devicesV2 entry's addr
        ' and printed both in the summary row and in the table title.
        Dim msequence As Byte

        ' Serves as the row buffer for every table. ToArray copies its contents into a new array,
        ' so clearing the list afterwards does not alter rows already stored in valuesGroup.
        Dim list As New List(Of String)
#End Region ' DEFINICIONES

        ' The returned Collection is checked through its "state" key against API_RESULT.OK. On any
        ' other state, fsGetErrorText turns the same collection into the message printed in place
        ' of that section.
        Dim retGetList As Collection = mdlMain.fcCheckNeoMasterAvailable()

        ' CONFIGURACION VIA AUDIO -------------------------
        currentPrintSection = My.Resources.PAVAsystem
        ' Prints the report title in upper case, followed by two line breaks.
        pWriteText(My.Resources.PAVAsystem.ToUpper, baseFontBoldBlack, 0)
        pWriteCrLf(2)

        ' When no NEO equipment is selected this returns Nothing. The final Else branch then
        ' writes only the NoHayNeoMaster notice.
        NEOmaster = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO)

        If NEOmaster IsNot Nothing Then
            pWriteText(My.Resources.ConfiguracionVA.ToUpper & ": ", smallFontBoldBlack, 2)
            pWriteCrLf(1)

            ' When the state is OK, five deviceInfo flags are each printed as a bold label
            ' followed by Habilitado or Deshabilitado. Otherwise only the error text is printed.
            If retGetList.Item("state") = mdlMain.API_RESULT.OK Then
                pWriteText(My.Resources.VAConfigGeneralMicrofonosPaDesc & ": ", smallFontBoldBlack, 3)
                If NEOmaster.DLLReference.NeoConfig.deviceInfo.PA_MIC_in_VA_Enable Then
                    pWriteText(My.Resources.Habilitado, smallFontNormalBlack, 0)
                Else
                    pWriteText(My.Resources.Deshabilitado, smallFontNormalBlack, 0)
                End If
                pWriteCrLf(1)

                pWriteText(My.Resources.VAConfigGeneralFuentesPaDesc & ": ", smallFontBoldBlack, 3)
                If NEOmaster.DLLReference.NeoConfig.deviceInfo.PA_SRC_in_VA_Enable Then
                    pWriteText(My.Resources.Habilitado, smallFontNormalBlack, 0)
                Else
                    pWriteText(My.Resources.Deshabilitado, smallFontNormalBlack, 0)
                End If
                pWriteCrLf(1)

                pWriteText(My.Resources.VAConfigGeneralFuentesPaBattDesc & ": ", smallFontBoldBlack, 3)
                If NEOmaster.DLLReference.NeoConfig.deviceInfo.PA_SRC_in_Batt_Enable Then
                    pWriteText(My.Resources.Habilitado, smallFontNormalBlack, 0)
                Else
                    pWriteText(My.Resources.Deshabilitado, smallFontNormalBlack, 0)
                End If
                pWriteCrLf(1)

                pWriteText(My.Resources.PermitirDatosPuertoXemg & ": ", smallFontBoldBlack, 3)
                If NEOmaster.DLLReference.NeoConfig.deviceInfo.enablePortXDataOnEMG Then
                    pWriteText(My.Resources.Habilitado, smallFontNormalBlack, 0)
                Else
                    pWriteText(My.Resources.Deshabilitado, smallFontNormalBlack, 0)
                End If
                pWriteCrLf(1)

                pWriteText(My.Resources.PermitirAudioPuertoXemg & ": ", smallFontBoldBlack, 3)
                If NEOmaster.DLLReference.NeoConfig.deviceInfo.enablePortXAudioOnEMG Then
                    pWriteText(My.Resources.Habilitado, smallFontNormalBlack, 0)
                Else
                    pWriteText(My.Resources.Deshabilitado, smallFontNormalBlack, 0)
                End If
                pWriteCrLf(1)

                ' Adds a second line break after the five settings, matching the double break that
                ' the error branch writes.
                pWriteCrLf(1)
            Else
                pWriteText(mdlMain.fsGetErrorText(retGetList), smallFontNormalBlack, 4)
                pWriteCrLf(1)
                pWriteCrLf(1)
            End If

            ' FUENTES ------------------------------------------
            pWriteText(My.Resources.Fuentes.ToUpper & " - " & My.Resources.MicrofonosPA & ": ", smallFontBoldBlack, 2)
            pWriteCrLf(1)

            ' Recorremos cada unidad todolodía para buscar microfonos PA
            existeDispositivoZALROVIO = False
            ' Resets the row buffers for each piece of equipment. Only mpsmic and mpsmicplus units
            ' are examined, and only when devicesV2 exists. Each devicesV2 entry whose addr equals
            ' the unit's address produces a summary table followed by a button table. If two
            ' entries share one address, that unit is printed twice.
            For Each eq As IEquipment In Sistema.Equipment
                totalrows = 0
                valuesGroup = {}
                list.Clear()
                ' La primera fila que buscamos son los micros principales
                If (eq.Type = "mpsmic" Or eq.Type = "mpsmicplus") AndAlso Not NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2 Is Nothing Then

                    ' An empty devicesV2 array produces no tables, which leaves the flag False and
                    ' leads to the NoHayMicrofonosPA notice.
                    If NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2.Length > 0 Then
                        For j = 0 To NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1

                            ' The Type string picks the concrete class whose Address is read: MPS
                            ' for "mpsmic" and MPSplus for "mpsmicplus".
                            If eq.Type = "mpsmic" Then
                                msequence = CType(eq, MPS).Address
                            Else
                                msequence = CType(eq, MPSplus).Address
                            End If

                            If NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2(j).addr = msequence Then
                                ' The flag is set only by an address match. Microphones of the
                                ' right type with no matching ZALROVIO entry still lead to the "no PA
                                ' microphones" notice.
                                existeDispositivoZALROVIO = True
                                ' The summary row follows the header order: address, screen model
                                ' name, description, supervision, custom priority, PA volume and
                                ' VA volume. For example, a volPA of -6 prints as "-6" followed by
                                ' the DecibeliosAbr resource.
                                v = {75, 100, 125, 100, 100, 100, 100}
                                total = v.Length
                                values = {My.Resources.ACSIdirprio,
                                       My.Resources.ModeloDeEquipo,
                                       My.Resources.Descripcion,
                                       My.Resources.Supervision,
                                       My.Resources.ACSIcustomPrio,
                                       My.Resources.VolumenPA,
                                       My.Resources.VolumenVA
                                      }
                                totalrows = 0
                                valuesGroup = {}
                                list.Clear()

                                ' Unlike the table title, this cell is not padded, so address 7
                                ' shows as "7" here but "07" in the title.
                                list.Add(msequence.ToString)
                                list.Add(fsGetScreenModelNamesFromInnerModelNames(eq.Model))
                                list.Add(NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2(j).description)

                                If NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2(j).supervision Then
                                    list.Add(My.Resources.Habilitada)
                                Else
                                    list.Add(My.Resources.Deshabilitada)
                                End If

                                list.Add(NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2(j).customPrio)
                                list.Add(NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2(j).volPA.ToString & " " & My.Resources.DecibeliosAbr)
                                list.Add(NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2(j).volVA.ToString & " " & My.Resources.DecibeliosAbr)

                                ' ReDim Preserve with index 0 gives a one-element array, so the
                                ' summary table always has exactly one row.
                                ReDim Preserve valuesGroup(totalrows)
                                valuesGroup(totalrows) = list.ToArray

                                list.Clear()

                                ' The title pads the ZALROVIO address to two digits, so address 7
                                ' prints as "07".
                                pWriteTable(fsGetScreenModelNamesFromInnerModelNames(eq.Model) & " - " & My.Resources.ACSIdir & " " & msequence.ToString("00"), 75, v, values, valuesGroup, 0, 0, False, True, True)

                                ' Starts the second table, which lists the button number, the
                                ' assigned zone or group id, and whether that id is a zone or a
                                ' zone group.
                                v = {60, 100, 200}
                                total = v.Length
                                values = {My.Resources.ACSIidBoton,
                                       My.Resources.ACSIidZonaGrupo,
                                       My.Resources.Tipo
                                      }
                                totalrows = 0
                                valuesGroup = {}
                                list.Clear()

                                ' All 64 button slots are always visited and numbered b + 1. A
                                ' slot is dropped only when it lies inside btnAssignation and its
                                ' value is 0. A slot past the end of btnAssignation is kept, and
                                ' its button number is repeated in the id column. For example,
                                ' with btnAssignation = {12, 0}, the rows are "1, 12", then "3, 3"
                                ' and onward through "64, 64", and button 2 is skipped.
                                For b As Integer = 0 To 63
                                    ' Reset for each button, so a skip applies only to that slot.
                                    Dim skipRow As Boolean = False

                                    ' Primera columna
                                    list.Add((b + 1).ToString)

                                    If b < NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2(j).btnAssignation.Length Then
                                        If NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2(j).btnAssignation(b) = 0 Then skipRow = True
                                        list.Add(NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2(j).btnAssignation(b).ToString)
                                    Else
                                        list.Add((b + 1).ToString)
                                    End If

                                    ' The type cell is read from btnInGroupMode for every slot,
                                    ' including slots that are later dropped.
                                    If NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2(j).btnInGroupMode(b) Then
                                        list.Add(My.Resources.GrupoDeZonasCorto)
                                    Else
                                        list.Add(My.Resources.Zona)
                                    End If

                                    ' A dropped slot still clears the list, so its partly built
                                    ' cells do not carry into the next button's row.
                                    If Not skipRow Then
                                        ReDim Preserve valuesGroup(totalrows)
                                        valuesGroup(totalrows) = list.ToArray

                                        list.Clear()
                                        totalrows += 1
                                    Else
                                        list.Clear()
                                    End If
                                Next b

                                ' The notice appears only when all 64 slots were dropped. That can
                                ' happen only if btnAssignation has at least 64 entries and the
                                ' first 64 are all 0, because slots past its end are always kept.
                                If valuesGroup.Length > 0 Then
                                    pWriteTable("", 75, v, values, valuesGroup, 0, 5, False, True, True)
                                Else
                                    pWriteText(My.Resources.ACSIbotonesNoAsignados, smallFontNormalBlack, 5)
                                    pWriteCrLf(1)
                                    pWriteCrLf(1)
                                End If
                            End If
                        Next j
                    End If
                End If
            Next eq

            ' Written only when no PA microphone matched any ZALROVIO entry during the loop.
            If existeDispositivoZALROVIO = False Then
                ' Followed by two line breaks, like every other notice and error message in this
                ' procedure.
                pWriteText(My.Resources.NoHayMicrofonosPA, smallFontNormalBlack, 3)
                pWriteCrLf(1)
                pWriteCrLf(1)
            End If

            pWriteText(My.Resources.Fuentes.ToUpper & " - " & My.Resources.MicrofonosVA & ": ", smallFontBoldBlack, 2)
            pWriteCrLf(1)

            ' Recorremos cada unidad todolodía para buscar microfonos de emergencia
            existeDispositivoZALROVIO = False
            ' Mirrors the PA microphone loop for vapmic and vapdemic units, read through FPMic and
            ' VAP1DE, and its tables use the same layout.
            For Each eq As IEquipment In Sistema.Equipment
                totalrows = 0
                valuesGroup = {}
                list.Clear()
                ' La primera fila que buscamos son los micros principales
                If (eq.Type = "vapmic" Or eq.Type = "vapdemic") AndAlso Not NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2 Is Nothing Then

                    If NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2.Length > 0 Then
                        For j = 0 To NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1

                            If eq.Type = "vapmic" Then
                                msequence = CType(eq, FPMic).Address
                            Else
                                msequence = CType(eq, VAP1DE).Address
                            End If

                            ' The address is matched against every ZALROVIO entry, exactly as in the
                            ' PA microphone loop.
                            If NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2(j).addr = msequence Then
                                existeDispositivoZALROVIO = True
                                ' This table has six columns; it drops the PA volume column that
                                ' the PA microphone table has.
                                v = {75, 100, 125, 100, 100, 100}
                                total = v.Length
                                values = {My.Resources.ACSIdirprio,
                                       My.Resources.ModeloDeEquipo,
                                       My.Resources.Descripcion,
                                       My.Resources.Supervision,
                                       My.Resources.ACSIcustomPrio,
                                       My.Resources.VolumenVA
                                      }
                                totalrows = 0
                                valuesGroup = {}
                                list.Clear()

                                list.Add(msequence.ToString)
                                list.Add(fsGetScreenModelNamesFromInnerModelNames(eq.Model))
                                list.Add(NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2(j).description)

                                If NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2(j).supervision Then
                                    list.Add(My.Resources.Habilitada)
                                Else
                                    list.Add(My.Resources.Deshabilitada)
                                End If

                                list.Add(NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2(j).customPrio)
                                ' Only the VA volume is added, in line with the six headers above.
                                list.Add(NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2(j).volVA.ToString & " " & My.Resources.DecibeliosAbr)

                                ReDim Preserve valuesGroup(totalrows)
                                valuesGroup(totalrows) = list.ToArray

                                list.Clear()

                                pWriteTable(fsGetScreenModelNamesFromInnerModelNames(eq.Model) & " - " & My.Resources.ACSIdir & " " & msequence.ToString("00"), 75, v, values, valuesGroup, 0, 0, False, True, True)

                                v = {60, 100, 200}
                                total = v.Length
                                values = {My.Resources.ACSIidBoton,
                                       My.Resources.ACSIidZonaGrupo,
                                       My.Resources.Tipo
                                      }
                                totalrows = 0
                                valuesGroup = {}
                                list.Clear()

                                ' Uses the same 64-slot rule as the PA button table: a slot is
                                ' dropped only for a zero assignment inside btnAssignation.
                                For b As Integer = 0 To 63
                                    Dim skipRow As Boolean = False

                                    ' Primera columna
                                    list.Add((b + 1).ToString)

                                    If b < NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2(j).btnAssignation.Length Then
                                        If NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2(j).btnAssignation(b) = 0 Then skipRow = True
                                        list.Add(NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2(j).btnAssignation(b).ToString)
                                    Else
                                        list.Add((b + 1).ToString)
                                    End If

                                    If NEOmaster.DLLReference.NeoConfig.zalrovio.devicesV2(j).btnInGroupMode(b) Then
                                        list.Add(My.Resources.GrupoDeZonasCorto)
                                    Else
                                        list.Add(My.Resources.Zona)
                                    End If

                                    If Not skipRow Then
                                        ReDim Preserve valuesGroup(totalrows)
                                        valuesGroup(totalrows) = list.ToArray

                                        list.Clear()
                                        totalrows += 1
                                    Else
                                        list.Clear()
                                    End If
                                Next b

                                ' As in the PA section, the notice appears only when all 64 slots
                                ' were dropped.
                                If valuesGroup.Length > 0 Then
                                    pWriteTable("", 75, v, values, valuesGroup, 0, 5, False, True, True)
                                Else
                                    pWriteText(My.Resources.ACSIbotonesNoAsignados, smallFontNormalBlack, 5)
                                    pWriteCrLf(1)
                                    pWriteCrLf(1)
                                End If
                            End If
                        Next j
                    End If
                End If
            Next eq

            ' Written only when no emergency microphone matched an ZALROVIO entry.
            If existeDispositivoZALROVIO = False Then
                pWriteText(My.Resources.NoHayMicrofonosEmergencia, smallFontNormalBlack, 3)
                pWriteCrLf(1)
                pWriteCrLf(1)
            End If


            ' The messages section lists the master's audio records.
            pWriteText(My.Resources.Fuentes.ToUpper & " - " & My.Resources.Mensajes & ": ", smallFontBoldBlack, 2)
            pWriteCrLf(1)

            ' Audio Records
            If retGetList.Item("state") = mdlMain.API_RESULT.OK Then
                ' A missing audioRecords array and an empty one both end in the NoHayMensajes
                ' notice. An empty array leaves the flag False, which leads to the notice further
                ' down.
                If NEOmaster.DLLReference.NeoConfig.audioRecords IsNot Nothing Then
                    v = {50, 60, 150, 60, 60}
                    total = v.Length
                    values = {My.Resources.Id, My.Resources.VA, My.Resources.Nombre, My.Resources.Tamaño, My.Resources.Duracion}
                    totalrows = 0
                    valuesGroup = {}
                    list.Clear()
                    ' In this section the flag means that at least one audio record was found.
                    existeDispositivoZALROVIO = False
                    For Each g As MELDAREL.Device.NEO240EN.sT_AUDIO_RECORD In NEOmaster.DLLReference.NeoConfig.audioRecords
                        existeDispositivoZALROVIO = True
                        ' Nombre
                        list.Add(g.id)
                        ' The VA column shows "ALERT" when the id is "AL" or isAlertFile is set.
                        ' Otherwise it shows "EVAC" when the id is "EM" or isEvacFile is set, and
                        ' otherwise it is empty. A record flagged as both is shown as ALERT.
                        If g.id = "AL" Or g.isAlertFile Then
                            list.Add("ALERT")
                        Else
                            If g.id = "EM" Or g.isEvacFile Then
                                list.Add("EVAC")
                            Else
                                list.Add(String.Empty)
                            End If
                        End If

                        list.Add(g.name)
                        ' The / operator gives a floating result, and CUInt rounds it half to
                        ' even. So 1536 bytes show as 2 KB, 2560 bytes also show as 2 KB, and 500
                        ' bytes show as 0 KB.
                        list.Add(CUInt(g.size / 1024).ToString & " " & My.Resources.KB)
                        ' Pads minutes and seconds to two digits each, so 3 minutes 7 seconds
                        ' prints as "03:07".
                        list.Add(String.Format("{0:00}:{1:00}", g.min, g.sec))
                        ReDim Preserve valuesGroup(totalrows)
                        valuesGroup(totalrows) = list.ToArray
                        totalrows += 1

                        list.Clear()

                    Next g

                    If existeDispositivoZALROVIO Then
                        pWriteTable("", 65, v, values, valuesGroup, 0, 5, False, True, True)
                    Else
                        pWriteText(My.Resources.NoHayMensajes, smallFontNormalBlack, 3)
                        pWriteCrLf(1)
                        pWriteCrLf(1)
                    End If
                    ' Runs whether the messages table or the notice was written.
                    tableAux.HeaderRows = 0
                    tableAux.FlushContent()
                Else
                    pWriteText(My.Resources.NoHayMensajes, smallFontNormalBlack, 3)
                    pWriteCrLf(1)
                    pWriteCrLf(1)
                End If
            Else
                pWriteText(mdlMain.fsGetErrorText(retGetList), smallFontNormalBlack, 4)
                pWriteCrLf(1)
                pWriteCrLf(1)
            End If

            pWriteText(My.Resources.Fuentes.ToUpper & " - " & My.Resources.FuentesMusicales & ": ", smallFontBoldBlack, 2)
            pWriteCrLf(1)

            ' Local and remote sources share one four-column table, with local rows first.
            If retGetList.Item("state") = mdlMain.API_RESULT.OK Then
                ' FUENTES MUSICALES ---------------------------------
                v = {50, 75, 100, 150}
                total = v.Length
                values = {My.Resources.Id, My.Resources.Tipo, My.Resources.Nombre, My.Resources.Descripcion}
                totalrows = 0
                valuesGroup = {}
                list.Clear()

                ' Fuentes Masterizadas
                For Each src In NEOmaster.DLLReference.NeoConfig.zm.sources
                    ' Only sources with id 5 or less are listed as local. When ZALROVIO devices have
                    ' been discovered, source 5 is shown as the ZALROVIO input instead of its stored
                    ' name and description.
                    If src.id <= 5 Then
                        If src.id = 5 And NEOmaster.DLLReference.NeoConfig.zalrovio.discovered IsNot Nothing Then
                            ' Pads the id to four digits, so 5 becomes "0005". The name cell is
                            ' left empty and the ZALROVIO resource fills both the type and
                            ' description columns.
                            list.Add(src.id.ToString("0000"))
                            list.Add(My.Resources.ZALROVIO)
                            list.Add(String.Empty)
                            list.Add(My.Resources.ZALROVIO)

                        Else
                            list.Add(src.id.ToString("0000"))
                            list.Add(My.Resources.Local)
                            list.Add(src.name)
                            list.Add(src.desc)
                        End If
                        ' Only sources with id 5 or less reach this point. Other sources add
                        ' nothing, and the list stays empty for the next source.
                        ReDim Preserve valuesGroup(totalrows)
                        valuesGroup(totalrows) = list.ToArray
                        totalrows += 1

                        list.Clear()
                    End If
                Next

                ' Fuentes CN
                If NEOmaster.DLLReference.NeoConfig.zm.sources_cn IsNot Nothing Then
                    ' Listing stops at the first hidden remote source, so no source after it is
                    ' printed, even if it is not hidden.
                    For Each src In NEOmaster.DLLReference.NeoConfig.zm.sources_cn
                        If src.hidden Then
                            Exit For
                        Else
                            list.Add(src.id.ToString("0000"))
                            list.Add(My.Resources.Remota)
                            list.Add(src.name)
                            list.Add(src.desc)
                            ReDim Preserve valuesGroup(totalrows)
                            valuesGroup(totalrows) = list.ToArray
                            totalrows += 1

                            list.Clear()
                        End If
                    Next
                End If

                ' Unlike the other sections, this table is written without a check for empty rows,
                ' so it may receive an empty valuesGroup.
                pWriteTable("", 65, v, values, valuesGroup, 0, 5, False, True, True)

            Else
                pWriteText(mdlMain.fsGetErrorText(retGetList), smallFontNormalBlack, 4)
                pWriteCrLf(1)
                pWriteCrLf(1)
            End If

            ' ZONAS ------------------------------------------
            pWriteText(My.Resources.Zonas.ToUpper & ": ", smallFontBoldBlack, 2)
            pWriteCrLf(1)

            If retGetList.Item("state") = mdlMain.API_RESULT.OK Then
                ' When zones is Nothing, the NoHayZonas notice is written instead of a table.
                If NEOmaster.DLLReference.NeoConfig.zm.zones IsNot Nothing Then
                    v = {50, 100, 100, 75, 75, 50, 50, 100, 100}
                    total = v.Length
                    values = {My.Resources.Id, My.Resources.Nombre, My.Resources.Descripcion, My.Resources.Volumen, My.Resources.VolumenVA, My.Resources.Mute,
                              My.Resources.Fuente, My.Resources.Canales, My.Resources.Override}
                    totalrows = 0
                    valuesGroup = {}
                    list.Clear()
                    outputArray = String.Empty

                    For Each zone In NEOmaster.DLLReference.NeoConfig.zm.zones
                        ' The same string is reused to build the Canales column and then the
                        ' Override column, so it is reset before each.
                        outputArray = String.Empty
                        list.Add(zone.id.ToString)
                        list.Add(zone.name)
                        list.Add(zone.desc)
                        list.Add(zone.gain.ToString & " " & My.Resources.DecibeliosAbr)
                        ' When the VA gain is not enabled, the Deshabilitado text replaces a dB
                        ' value.
                        If zone.gainVAenabled Then
                            list.Add(zone.gainVA.ToString & " " & My.Resources.DecibeliosAbr)
                        Else
                            list.Add(My.Resources.Deshabilitado)
                        End If
                        list.Add(fsBool2YesNo(zone.mute))
                        ' Sources below 101 print padded to four digits, so 7 becomes "0007".
                        ' Higher values leave the cell blank.
                        If zone.source < 101 Then
                            list.Add(zone.source.ToString("0000"))
                        Else
                            list.Add("")
                        End If


                        ' Collects every master output assigned to this zone, each padded and
                        ' followed by a space. Outputs 3 and 12 therefore give "0003 0012 ".
                        For Each o In NEOmaster.DLLReference.NeoConfig.zm.outputs
                            If o.zone = zone.id Then
                                outputArray += o.id.ToString("0000") & " "
                            End If
                        Next
                        list.Add(outputArray)

                        ' The Override column numbers the master's ov pins as index + 1. For
                        ' example, a match at index 0 prints "0001".
                        outputArray = String.Empty
                        For i = 0 To NEOmaster.DLLReference.NeoConfig.ioPins.ov.Length - 1
                            If NEOmaster.DLLReference.NeoConfig.ioPins.ov(i).zoneId = zone.id Then
                                outputArray += (i + 1).ToString("0000") & " "
                            End If
                        Next
                        If NEOmaster.DLLReference.NeoConfig.flexnetSlaves IsNot Nothing Then
                            ' Each flexnet slave is looked up by its id, and only its first
                            ' outputsCount ov entries are checked. Those entries are numbered from
                            ' the slave's firstOutputId: with firstOutputId 33, a match at j = 2
                            ' prints "0035 ".
                            Dim eq As NEOextension = Nothing
                            For k = 0 To NEOmaster.DLLReference.NeoConfig.flexnetSlaves.Length - 1
                                eq = Sistema.getEquipmentNEOextensionByFlexnetId(NEOmaster.DLLReference.NeoConfig.flexnetSlaves(k).id)
                                For j = 0 To NEOmaster.DLLReference.NeoConfig.flexnetSlaves(k).outputsCount - 1
                                    If eq.DLLReference.NeoConfig.ioPins.ov(j).zoneId = zone.id Then
                                        outputArray += (j + NEOmaster.DLLReference.NeoConfig.flexnetSlaves(k).firstOutputId).ToString("0000") & " "
                                    End If
                                Next
                            Next
                        End If

                        ' Adds the ninth and last cell, so the row matches the nine headers.
                        list.Add(outputArray)

                        ReDim Preserve valuesGroup(totalrows)
                        valuesGroup(totalrows) = list.ToArray

                        list.Clear()

                        totalrows += 1
                    Next zone

                    pWriteTable("", 90, v, values, valuesGroup, 0, 5, False, True, True)

                Else
                    pWriteText(My.Resources.NoHayZonas, smallFontNormalBlack, 4)
                    pWriteCrLf(1)
                    pWriteCrLf(1)
                End If
            Else
                pWriteText(mdlMain.fsGetErrorText(retGetList), smallFontNormalBlack, 4)
                pWriteCrLf(1)
                pWriteCrLf(1)
            End If

            ' GRUPOS DE ZONAS ------------------------------------------
            pWriteText(My.Resources.GruposDeZonasCorto.ToUpper & ": ", smallFontBoldBlack, 2)
            pWriteCrLf(1)

            If retGetList.Item("state") = mdlMain.API_RESULT.OK Then
                ' A missing groups array and an empty one both lead to the
                ' GruposNoHayGruposDeZonas notice.
                If NEOmaster.DLLReference.NeoConfig.zm.groups IsNot Nothing AndAlso NEOmaster.DLLReference.NeoConfig.zm.groups.Length > 0 Then
                    v = {50, 100, 100, 200}
                    total = v.Length
                    values = {My.Resources.GruposIdDeGrupo, My.Resources.Tipo, My.Resources.Descripcion, My.Resources.Seleccion}
                    totalrows = 0
                    valuesGroup = {}
                    list.Clear()

                    aux = String.Empty

                    For Each g In NEOmaster.DLLReference.NeoConfig.zm.groups
                        aux = String.Empty
                        list.Add(g.id.ToString)

                        ' Maps the four listed group types to their labels. A group of any other
                        ' type gets no type cell.
                        Select Case g.type
                            Case MELDAREL.Device.NEO240EN.ZM_GROUP_TYPES.GT_ALL_ZONES
                                list.Add(My.Resources.GruposTodasLasZonas)
                            Case MELDAREL.Device.NEO240EN.ZM_GROUP_TYPES.GT_ALL_GROUPS
                                list.Add(My.Resources.GruposTodosLosGrupos)
                            Case MELDAREL.Device.NEO240EN.ZM_GROUP_TYPES.GT_BUTTON_AND_LIST_OF_ZONES
                                list.Add(My.Resources.GruposGrupoDeZonas)
                            Case MELDAREL.Device.NEO240EN.ZM_GROUP_TYPES.GT_LIST_OF_GROUPS
                                list.Add(My.Resources.GruposGrupoDeGrupos)
                        End Select

                        list.Add(g.desc)

                        ' Only list-of-groups and button-and-list-of-zones groups have a
                        ' selection. Their ids are joined with ", ", so {1, 4, 7} prints as "1, 4,
                        ' 7". Every other group, or one with no ids, gets an empty cell.
                        If g.type = MELDAREL.Device.NEO240EN.ZM_GROUP_TYPES.GT_LIST_OF_GROUPS Or g.type = MELDAREL.Device.NEO240EN.ZM_GROUP_TYPES.GT_BUTTON_AND_LIST_OF_ZONES Then
                            If g.itemIdList Is Nothing OrElse g.itemIdList.Length = 0 Then
                                list.Add(String.Empty)
                            Else
                                list.Add(String.Join(", ", g.itemIdList))
                            End If
                        Else
                            list.Add(String.Empty)
                        End If

                        ReDim Preserve valuesGroup(totalrows)
                        valuesGroup(totalrows) = list.ToArray
                        list.Clear()

                        totalrows += 1
                    Next

                    pWriteTable("", 90, v, values, valuesGroup, 0, 5, False, True, True)

                Else
                    pWriteText(My.Resources.GruposNoHayGruposDeZonas, smallFontNormalBlack, 4)
                    pWriteCrLf(1)
                    pWriteCrLf(1)
                End If
            Else
                pWriteText(mdlMain.fsGetErrorText(retGetList), smallFontNormalBlack, 4)
                pWriteCrLf(1)
                pWriteCrLf(1)
            End If


            ' The events section writes two line breaks before handing output to
            ' pWriteEventManager.
            pWriteText(My.Resources.EventosDelSistema.ToUpper & ": ", smallFontBoldBlack, 2)
            pWriteCrLf(1)
            pWriteCrLf(1)

            If retGetList.Item("state") = mdlMain.API_RESULT.OK Then
                ' Passes the master and True to pWriteEventManager, which writes the events
                ' content.
                pWriteEventManager(NEOmaster, True)
            Else
                pWriteText(mdlMain.fsGetErrorText(retGetList), smallFontNormalBlack, 4)
                pWriteCrLf(1)
                pWriteCrLf(1)
            End If
        Else
            ' This notice is the only output after the title when no NEO master is available.
            pWriteText(My.Resources.NoHayNeoMaster, smallFontNormalBlack, 3)
            pWriteCrLf(1)
            pWriteCrLf(1)
        End If

    End Sub

#End Region ' WRITE PROJECT INFO

End Module
