Partial Friend Module mdlPrintProject

    ''' <summary>
    ''' Writes the equipment section of the report. The system controller tables come first when a
    ''' master is found, then the extensions on a new page, then PA microphones, VA microphones and
    ''' PA zone controllers. Every table is built the same way: set widths and headers, size
    ''' lclTableContent, fill one string array per row, then call pWriteTable. Live status columns
    ''' are only filled in Normal work mode; in other modes those cells stay blank and configured
    ''' values are still printed.
    ''' </summary>
    Private Sub pWriteEquipmentReport()
        ' This stays Nothing when no current master is known. The master block then prints a "no
        ' controller" message, and the extension and microphone sections test it before touching
        ' its configuration.
        Dim lclNeoMaster As NEO = Nothing

        ' Set from lclTableWidths.Length each time a section picks its widths, so it always tracks
        ' the column count of the table being prepared. Every section assigns the widths first and
        ' this count right after.
        Dim lclTableColCount As Integer
        ' An upper bound of -1 makes an empty array. Sections reset these to that empty state
        ' before filling, so a section whose data is missing hands pWriteTable no rows instead of
        ' the previous table's rows.
        Dim lclTableWidths(-1) As Integer
        ' Headers pair with lclTableWidths by position: header n is printed in the column that has
        ' width n. Each section assigns both arrays together. The extension output table grows
        ' both by one slot at once when it adds its delay column, which keeps them the same
        ' length.
        Dim lclTableHeaders(-1) As String
        ' This is a jagged array with one String() per row. Rows are built with one cell per
        ' header, so every branch that fills a row must add as many cells as lclTableHeaders has
        ' entries.
        Dim lclTableContent(-1)() As String

        ' This is the index of the next row slot in lclTableContent. Pre-sized tables use it as a
        ' plain counter. Tables that grow with ReDim Preserve use it as the new upper bound, so
        ' its value at the ReDim sets the length; for example, iRow 2 gives three slots.
        Dim iRow As Integer

        'General variable used to store data for rows
        Dim lclRowData As New List(Of String)

        ' This is used as a flag meaning the table has rows. It is reused further down for the
        ' microphone and zone controller lists and reset to False before each of them.
        Dim deviceHasExtensions As Boolean

        ' These are scratch texts for cells built from two parts, such as an access level label
        ' followed by the PIN in brackets.
        Dim textDataAux As String
        ' This holds the bracketed suffix of an access level cell, or is empty. The L2 and L3 rows
        ' each reset it and set it again in both branches, so each row's cell depends only on its
        ' own enable flag.
        Dim textDataAux2 As String

        'Reference to extension object to use for array arrangement
        Dim lcextension As NEOExtension
        ' This is only set as a second name for lcextension while an extension's status input
        ' table is built, and it is cleared afterwards.
        Dim lcNextension As NEOExtension

        'Now we write the equipment data:
        'Write the master first
        'Then write the extensions
        'Then the microphones and zone controllers

        currentPrintSection = My.Resources.StringResources.EquiposDelSistema


        ' The section title is upper-cased from the same resource that named currentPrintSection,
        ' so the two differ only in case.
        pWriteText(My.Resources.StringResources.EquiposDelSistema.ToUpper, baseFontBoldBlack, 0)
        ' Two line breaks separate the section title from the controller heading. Most other
        ' headings in this method are followed by a single break.
        pWriteCrLf(2)

        ' The controller heading is written before the master lookup, so it appears whether or not
        ' a master is found. When there is none, the Else branch writes its message under this
        ' heading.
        pWriteText(My.Resources.StringResources.ControladorDelSistema & ":", baseFontBoldBlack, 1)

        ' Every master table is written inside the check below; with no master, only the message
        ' in the Else branch is written.
        lclNeoMaster = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.CURRENT_MASTER)
        ' Most of this block only reads lclNeoMaster.DLLReference.NeoConfig. Its only method calls
        ' on DLLReference are the AES stream info lookup for the NeoPlus input table and the
        ' per-channel supervision request in the speaker line table.
        If lclNeoMaster IsNot Nothing Then

            pWriteCrLf(1)

            'do a general table with the master information
            lclTableWidths = {150, 150}
            ' There are two columns, parameter and value, and every row below adds exactly two
            ' cells.
            lclTableColCount = lclTableWidths.Length

            lclTableHeaders = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor}

            'Content table:
            iRow = 0
            ' Eleven rows, indexes 0 to 10, are filled below. A new master parameter row needs
            ' this bound raised, or its assignment falls outside the array.
            ReDim lclTableContent(10)
            ' lclRowData is one shared list reused for every row. ToArray copies its current cells
            ' into a new array, so clearing the list before each row is what keeps one row's cells
            ' out of the next.
            lclRowData.Clear()

            lclRowData.Add(My.Resources.StringResources.FlexNet & " " & My.Resources.StringResources.Id)
            lclRowData.Add("001") 'Flexnet id for master is always 1 so we don't need to read it
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            lclRowData.Add(My.Resources.StringResources.ModeloDeEquipo)
            ' The stored model is an inner model name and is mapped to the name shown on screen.
            ' The table title, the extension rows and the microphone rows use the same mapping.
            lclRowData.Add(fsGetScreenModelNamesFromInnerModelNames(lclNeoMaster.Model))
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            lclRowData.Add(My.Resources.StringResources.Ubicación)
            ' The location, serial and both version cells are copied from deviceInfo as stored,
            ' with no formatting.
            lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.deviceInfo.place)
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            lclRowData.Add(My.Resources.StringResources.SN)
            lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.deviceInfo.serial)
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            lclRowData.Add(My.Resources.StringResources.SO)
            lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.deviceInfo.so_ver)
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            lclRowData.Add(My.Resources.StringResources.AP)
            lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.deviceInfo.ap_ver)
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            lclRowData.Add(My.Resources.StringResources.DireccionIP)
            lclRowData.Add(String.Join(".", lclNeoMaster.DLLReference.NeoConfig.ethConfig.ip))
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            lclRowData.Add(My.Resources.StringResources.PuertaEnlace)
            lclRowData.Add(String.Join(".", lclNeoMaster.DLLReference.NeoConfig.ethConfig.gateway))
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            lclRowData.Add(My.Resources.StringResources.DireccionMAC)
            ' Only the first six bytes are printed, each as two uppercase hex digits joined by
            ' colons. For example, {0, 26, 43, 60, 77, 94} gives "00:1A:2B:3C:4D:5E". A missing
            ' MAC gives an empty cell.
            If lclNeoMaster.DLLReference.NeoConfig.deviceInfo.mac IsNot Nothing Then
                lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.deviceInfo.mac(0).ToString("X2") & ":" &
                               lclNeoMaster.DLLReference.NeoConfig.deviceInfo.mac(1).ToString("X2") & ":" &
                               lclNeoMaster.DLLReference.NeoConfig.deviceInfo.mac(2).ToString("X2") & ":" &
                               lclNeoMaster.DLLReference.NeoConfig.deviceInfo.mac(3).ToString("X2") & ":" &
                               lclNeoMaster.DLLReference.NeoConfig.deviceInfo.mac(4).ToString("X2") & ":" &
                               lclNeoMaster.DLLReference.NeoConfig.deviceInfo.mac(5).ToString("X2"))
            Else
                lclRowData.Add("")
            End If
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            textDataAux = String.Empty
            textDataAux2 = String.Empty
            ' With a PIN, the cell shows the PIN label followed by the value in brackets, e.g. "
            ' (1234)" after the label. Without one, it shows the confirm label only. The L3 row
            ' below follows the same rule.
            If lclNeoMaster.DLLReference.NeoConfig.deviceInfo.passL2Enable Then
                textDataAux = My.Resources.StringResources.Pin
                textDataAux2 = " (" & lclNeoMaster.DLLReference.NeoConfig.deviceInfo.passL2 & ")"
            Else
                textDataAux = My.Resources.StringResources.Confirmar
                textDataAux2 = String.Empty
            End If
            lclRowData.Add(My.Resources.StringResources.NivelDeAcceso & " L2")
            ' The label and the bracketed suffix are joined into one cell. The value column
            ' therefore holds either the PIN label followed by its number, or the confirm label
            ' alone.
            lclRowData.Add(textDataAux & textDataAux2)
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            textDataAux = String.Empty
            textDataAux2 = String.Empty
            ' This is the L3 counterpart of the L2 row above. It reads passL3Enable and passL3 and
            ' builds the cell by the same rule.
            If lclNeoMaster.DLLReference.NeoConfig.deviceInfo.passL3Enable Then
                textDataAux = My.Resources.StringResources.Pin
                textDataAux2 = " (" & lclNeoMaster.DLLReference.NeoConfig.deviceInfo.passL3 & ")"
            Else
                textDataAux = My.Resources.StringResources.Confirmar
                textDataAux2 = String.Empty
            End If
            lclRowData.Add(My.Resources.StringResources.NivelDeAcceso & " L3")
            lclRowData.Add(textDataAux & textDataAux2)
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1


            lclRowData.Clear()

            ' The title joins the screen model name, a dash and the master IP. Most tables in this
            ' method pass 0, 5, False, True, True as the last five arguments. Some state and
            ' speaker line tables pass 0 in place of 5, and the extension priority input table
            ' passes its own set.
            pWriteTable(fsGetScreenModelNamesFromInnerModelNames(lclNeoMaster.Model) & " - " & lclNeoMaster.IP,
                50,
                lclTableWidths,
                lclTableHeaders,
                lclTableContent,
                0,
                5,
                False,
                True,
                True)

            ' The master backup table is only written for NeoPlus projects.
            If Sistema.isNeoPlusProject Then
                'Write Master Backup info
                iRow = 0
                ' The table is emptied first because it grows one row at a time with ReDim
                ' Preserve. Without this reset, the eleven master parameter rows would stay in
                ' front of the backup rows.
                ReDim lclTableContent(-1)
                lclRowData.Clear()
                ' This table has two columns, and the value column is wider than in the master
                ' table above.
                lclTableWidths = {100, 200}

                lclTableHeaders = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor}

                ' This is cleared so that, outside Normal mode, the state cell is empty instead of
                ' showing the L3 access text still held from the row above.
                textDataAux = String.Empty
                ' The state text depends on the runtime role and hibernation, so it is only filled
                ' in Normal work mode. In other modes the state cell stays empty while the enable
                ' and IP rows are still printed from configuration.
                If Sistema.WorkMode = Sys.WorkingMode.Normal Then
                    ' When backup is enabled, the cell shows the role (backup or master) followed
                    ' by the hibernating or active text in brackets. When it is disabled, the cell
                    ' shows only the disabled text.
                    If lclNeoMaster.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable Then
                        If lclNeoMaster.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.iAmBackup Then
                            textDataAux = My.Resources.StringResources.NeoPlusMasterBackupBackup
                        Else
                            textDataAux = My.Resources.StringResources.NeoPlusMasterBackupMaster
                        End If
                        If lclNeoMaster.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.modeHibernationActive Then
                            textDataAux = textDataAux & " (" & My.Resources.StringResources.NeoPlusMasterBackupHibernando & ")"
                        Else
                            textDataAux = textDataAux & " (" & My.Resources.StringResources.NeoPlusMasterBackupActivo & ")"
                        End If
                    Else
                        textDataAux = My.Resources.StringResources.Deshabilitado
                    End If
                End If

                lclRowData.Add(My.Resources.StringResources.NeoPlusMasterBackupEstado)
                lclRowData.Add(textDataAux)
                ' This table grows one slot per row, so iRow always equals the index of the row
                ' being written.
                ReDim Preserve lclTableContent(iRow)
                lclTableContent(iRow) = lclRowData.ToArray
                iRow += 1

                lclRowData.Clear()
                lclRowData.Add(My.Resources.StringResources.NeoPlusMasterBackupHabilitado)
                ' The enable row is filled from configuration in every work mode, so it can read
                ' enabled while the state row above stays blank.
                If lclNeoMaster.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable Then
                    lclRowData.Add(My.Resources.StringResources.Habilitado)
                Else
                    lclRowData.Add(My.Resources.StringResources.Deshabilitado)
                End If
                ReDim Preserve lclTableContent(iRow)
                lclTableContent(iRow) = lclRowData.ToArray
                iRow += 1

                lclRowData.Clear()
                lclRowData.Add(My.Resources.StringResources.NeoPlusMasterBackupMasterIp)
                ' A missing IP array gives an empty cell.
                If lclNeoMaster.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.MainMasterIP IsNot Nothing Then
                    ' The main and backup master IPs are joined with dots like the master's own IP
                    ' row.
                    lclRowData.Add(String.Join(".", lclNeoMaster.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.MainMasterIP))
                Else
                    lclRowData.Add(String.Empty)
                End If
                ReDim Preserve lclTableContent(iRow)
                lclTableContent(iRow) = lclRowData.ToArray
                iRow += 1

                lclRowData.Clear()
                lclRowData.Add(My.Resources.StringResources.NeoPlusMasterBackupBackupIp)
                If lclNeoMaster.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.BackupMasterIP IsNot Nothing Then
                    lclRowData.Add(String.Join(".", lclNeoMaster.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.BackupMasterIP))
                Else
                    lclRowData.Add(String.Empty)
                End If
                ReDim Preserve lclTableContent(iRow)
                ' The last row does not advance iRow; the next table resets it.
                lclTableContent(iRow) = lclRowData.ToArray

                ' The backup table uses the same title argument layout as the master table. Its
                ' title is the backup configuration text alone, with no model or IP.
                pWriteTable(My.Resources.StringResources.NeoPlusMasterBackupConfiguracion,
                        50,
                        lclTableWidths,
                        lclTableHeaders,
                        lclTableContent,
                        0,
                        5,
                        False,
                        True,
                        True)
            End If

            'now do a table with the sources information
            iRow = 0
            ' This is cleared so that, when zm.sources is Nothing, the audio input table is
            ' written with headers only.
            ReDim lclTableContent(-1)
            lclRowData.Clear()
            ' There are nine columns. The local rows and the remote rows below each add exactly
            ' nine cells, blanks included.
            lclTableWidths = {65,
                              100,
                              100,
                              120,
                              75,
                              75,
                              50,
                              50,
                              50}

            lclTableHeaders = {My.Resources.StringResources.Id,
                               My.Resources.StringResources.Tipo,
                               My.Resources.StringResources.Nombre,
                               My.Resources.StringResources.Descripcion,
                               My.Resources.StringResources.Volumen,
                               My.Resources.StringResources.VolumenVA,
                               My.Resources.StringResources.Mute,
                               My.Resources.StringResources.LSE,
                               My.Resources.StringResources.Eq}
            ' With no local sources, neither local nor remote rows are gathered, even when
            ' sources_cn holds entries, because the remote loop sits inside this check.
            If lclNeoMaster.DLLReference.NeoConfig.zm.sources IsNot Nothing Then
                lclTableColCount = lclTableWidths.Length

                'Local sources
                ReDim lclTableContent(lclNeoMaster.DLLReference.NeoConfig.zm.sources.Length - 1)
                ' Local sources fill the pre-sized array in order. When this loop ends, iRow
                ' equals the local source count, which is where the remote rows begin.
                For Each mSource In lclNeoMaster.DLLReference.NeoConfig.zm.sources
                    lclRowData.Clear()
                    ' Ids 6, 7 and 8 are printed with the EMIC, MSG 1 and MSG 2 labels. Any other
                    ' id is zero padded to four digits; for example, 3 gives "0003".
                    If mSource.id = 6 Then
                        lclRowData.Add(My.Resources.StringResources.EMIC)
                    ElseIf mSource.id = 7 Then
                        lclRowData.Add(My.Resources.StringResources.MSG & "1")
                    ElseIf mSource.id = 8 Then
                        lclRowData.Add(My.Resources.StringResources.MSG & "2")
                    Else
                        lclRowData.Add(mSource.id.ToString("0000"))
                    End If
                    ' The type cell is the local label for every entry of zm.sources. The remote
                    ' loop below writes the remote label instead.
                    lclRowData.Add(My.Resources.StringResources.Local)

                    'IF zalrovio fill data with zalrovio name for source id 5 if there is something discovered at bus
                    If mSource.id = 5 And (lclNeoMaster.DLLReference.NeoConfig.zalrovio.discovered IsNot Nothing) Then
                        ' When a device is discovered on the bus, source 5 keeps its id and type
                        ' cells. Its name cell is blank, the ZALROVIO label lands in the
                        ' description column, and the five gain and flag cells stay empty, which
                        ' keeps nine cells.
                        lclRowData.Add(String.Empty)
                        lclRowData.Add(My.Resources.StringResources.ZALROVIO)
                        lclRowData.Add(String.Empty)
                        lclRowData.Add(String.Empty)
                        lclRowData.Add(String.Empty)
                        lclRowData.Add(String.Empty)
                        lclRowData.Add(String.Empty)
                    Else
                        lclRowData.Add(mSource.name)
                        lclRowData.Add(mSource.desc)
                        ' The gain is printed as stored, followed by a space and the decibel
                        ' abbreviation. ToString uses the current culture, so a fractional gain
                        ' shows that culture's decimal separator.
                        lclRowData.Add(mSource.gain.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                        ' When gainVAenabled is off, the VA gain cell shows the disabled text
                        ' instead of a number.
                        If mSource.gainVAenabled Then
                            lclRowData.Add(mSource.gainVA.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                        Else
                            lclRowData.Add(My.Resources.StringResources.Deshabilitado)
                        End If
                        ' The mute, enhancer and equalizer flags go through fsBool2YesNo, so these
                        ' columns show the yes or no texts, not True or False.
                        lclRowData.Add(fsBool2YesNo(mSource.mute))
                        lclRowData.Add(fsBool2YesNo(mSource.enhancer))
                        lclRowData.Add(fsBool2YesNo(mSource.equalizer))
                    End If
                    lclTableContent(iRow) = lclRowData.ToArray
                    iRow += 1
                Next
                ' Remote network sources are appended after the local ones. The loop stops at the
                ' first hidden entry, so entries after it are not listed. The AES67 and CobraNet
                ' tables below use the same stop rule.
                If lclNeoMaster.DLLReference.NeoConfig.zm.sources_cn IsNot Nothing Then
                    For Each mSource In lclNeoMaster.DLLReference.NeoConfig.zm.sources_cn
                        lclRowData.Clear()
                        If mSource.hidden Then
                            Exit For
                        End If
                        ' Each remote row gets its own slot, starting right after the last local
                        ' source.
                        ReDim Preserve lclTableContent(iRow)
                        ' Remote ids are zero padded to four digits like local ones, but they do
                        ' not get the special labels that local ids 6, 7 and 8 receive.
                        lclRowData.Add(mSource.id.ToString("0000"))
                        lclRowData.Add(My.Resources.StringResources.Remota)
                        lclRowData.Add(mSource.name)
                        lclRowData.Add(mSource.desc)
                        lclRowData.Add(mSource.gain.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                        If mSource.gainVAenabled Then
                            lclRowData.Add(mSource.gainVA.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                        Else
                            lclRowData.Add(My.Resources.StringResources.Deshabilitado)
                        End If
                        ' Remote rows fill the same name, description, gain, VA gain and mute
                        ' cells as local rows, from the sources_cn entry.
                        lclRowData.Add(fsBool2YesNo(mSource.mute))
                        ' Remote sources have no enhancer or equalizer cells here; the blanks keep
                        ' the nine columns.
                        lclRowData.Add(String.Empty)
                        lclRowData.Add(String.Empty)
                        lclTableContent(iRow) = lclRowData.ToArray
                        iRow += 1
                    Next
                End If

            End If

            pWriteTable(My.Resources.StringResources.EntradasDeAudio,
                        90,
                        lclTableWidths,
                        lclTableHeaders,
                        lclTableContent,
                        0,
                        5,
                        False,
                        True,
                        True)

            ' A per-input equalizer table is written only for inputs with the equalizer flag set,
            ' one table per input.
            If lclNeoMaster.DLLReference.NeoConfig.zm.sources IsNot Nothing Then

                'Then write the EQs for all the inputs in use (optional)
                lclTableWidths = {25, 100, 50, 50, 50}
                lclTableColCount = lclTableWidths.Length

                ' The first header is blank. That column holds the bar number, 1 to 7.
                lclTableHeaders = {String.Empty, My.Resources.StringResources.EqFilter, My.Resources.StringResources.Freq, My.Resources.StringResources.Q, My.Resources.StringResources.Gain}
                ' Every local source is checked again here. The discovered zalrovio source and any
                ' source without the equalizer flag produce no table. iRow is reset for each
                ' input, so every input's bars start at row 0.
                For Each lcInput In lclNeoMaster.DLLReference.NeoConfig.zm.sources
                    'Content table:
                    iRow = 0
                    'If the input is in use and the eq is enabled show it
                    If Not (lcInput.id = 5 And (lclNeoMaster.DLLReference.NeoConfig.zalrovio.discovered IsNot Nothing)) Then
                        If lcInput.equalizer Then
                            Dim lcTitle As String = String.Empty
                            If lcInput.id = 6 Then
                                lcTitle = My.Resources.StringResources.EMIC
                            ElseIf lcInput.id = 7 Then
                                lcTitle = My.Resources.StringResources.MSG
                            Else
                                lcInput.id.ToString()
                            End If
                            ' Input ids are 1-based while adau.inProc is 0-based, so source id 3
                            ' reads inProc(2).
                            Dim lcInputCh As MELDAREL.Device.NEO240EN.sNEO240EN_IN_CHANNEL_CONFIG = lclNeoMaster.DLLReference.NeoConfig.adau.inProc(lcInput.id - 1)
                            ' There are seven equalizer bars, indexes 0 to 6, one row each.
                            ReDim lclTableContent(6)
                            ' The bar number cell is barIdx + 1, so the seven bars print as 1 to
                            ' 7.
                            For barIdx = 0 To 6
                                lclRowData.Clear()
                                Dim lcEqBar As MELDAREL.Device.NEO240EN.sNEO240EN_EQ_BAR = lcInputCh.eq_bar(barIdx)
                                Dim textDataAux3 As String = String.Empty
                                ' OFF bars print only the "none" text; frequency, Q and boost stay
                                ' blank.
                                Dim noEqBarText As Boolean = False
                                lclRowData.Add((barIdx + 1).ToString)
                                ' Each listed filter type maps to its label, and the OFF type also
                                ' sets noEqBarText so that the three numeric cells are blanked.
                                Select Case lcEqBar.type
                                    Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_OFF
                                        textDataAux3 = My.Resources.StringResources.EqFilterNone
                                        noEqBarText = True
                                    Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_PK
                                        textDataAux3 = My.Resources.StringResources.EqFilterPeaking
                                    Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_LP
                                        textDataAux3 = My.Resources.StringResources.EqFilterLowPass
                                    Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_HP
                                        textDataAux3 = My.Resources.StringResources.EqFilterHighPass
                                    Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_LS
                                        textDataAux3 = My.Resources.StringResources.EqFilterLowShelf
                                    Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_HS
                                        textDataAux3 = My.Resources.StringResources.EqFilterHighShelf
                                    Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_BUTTERWORTH_LP
                                        textDataAux3 = My.Resources.StringResources.EqFilterLowPassButterworth
                                    Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_BUTTERWORTH_HP
                                        textDataAux3 = My.Resources.StringResources.EqFilterHighPassButterworth
                                    Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_BP
                                End Select
                                lclRowData.Add(textDataAux3)
                                If Not noEqBarText Then
                                    ' Frequency takes the Hz text and boost takes the decibel
                                    ' text, while Q is printed bare. All three use ToString, so
                                    ' decimal separators follow the current culture.
                                    lclRowData.Add(lcEqBar.freq.ToString & " " & My.Resources.StringResources.Hz)
                                    lclRowData.Add(lcEqBar.Q_Slope.ToString)
                                    lclRowData.Add(lcEqBar.boost.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                                Else
                                    lclRowData.Add(String.Empty)
                                    lclRowData.Add(String.Empty)
                                    lclRowData.Add(String.Empty)
                                End If
                                lclTableContent(iRow) = lclRowData.ToArray
                                iRow += 1
                            Next

                            ' The title carries the numeric source id, so source 3 is titled with
                            ' the audio input text, " 3", a dash and the equalizer text.
                            pWriteTable(My.Resources.StringResources.EntradaDeAudio & " " & lcInput.id.ToString & " - " & My.Resources.StringResources.Ecualizador,
                                   75,
                                   lclTableWidths,
                                   lclTableHeaders,
                                   lclTableContent,
                                   0,
                                   5,
                                   False,
                                   True,
                                   True)
                        End If
                    End If
                Next

            End If

            'now do a table with the outputs information

            iRow = 0
            ReDim lclTableContent(-1)
            ' The input equalizer tables above left seven bar rows in lclTableContent. The ReDim
            ' just before this line empties it, so none of those rows reach the output table.
            lclRowData.Clear()
            ' The table has eleven columns, and each output row below adds exactly eleven cells.
            lclTableWidths = {40,
                              100,
                              100,
                              120,
                              50,
                              40,
                              60,
                              30,
                              75,
                              75,
                              100}
            ' There are eleven columns. The device cell holds the FlexNet id and model, with the
            ' master IP on a second line.
            lclTableColCount = lclTableWidths.Length

            lclTableHeaders = {My.Resources.StringResources.Id,
                               My.Resources.StringResources.Dispositivo,
                               My.Resources.StringResources.Nombre,
                               My.Resources.StringResources.Descripcion,
                               My.Resources.StringResources.Volumen,
                               My.Resources.StringResources.Mute,
                               My.Resources.StringResources.Loudness,
                               My.Resources.StringResources.Eq,
                               My.Resources.StringResources.SupervisionAmplificador,
                               My.Resources.StringResources.EsReserva,
                               My.Resources.StringResources.CanalReserva}
            ' With no outputs, the amplifier output table is still written, with headers only.
            If lclNeoMaster.DLLReference.NeoConfig.zm.outputs IsNot Nothing Then

                ' These three values are reset at the top of each row, so the backup cells never
                ' carry a value from the previous output.
                Dim lcBackupState As Boolean
                Dim lcBackupForChId As UShort
                Dim lcBackupStateText As String

                'Local outputs master
                ReDim lclTableContent(lclNeoMaster.DLLReference.NeoConfig.deviceInfo.outputsCount - 1)
                ' The array holds outputsCount rows, and the loop writes rows at iRow until an
                ' extension id appears. For example, outputsCount 4 with outputs 1 to 8 fills rows
                ' 0 to 3 and stops at id 5.
                For Each mOutput In lclNeoMaster.DLLReference.NeoConfig.zm.outputs
                    lclRowData.Clear()
                    lcBackupStateText = String.Empty
                    lcBackupState = False
                    lcBackupForChId = 0
                    ' Ids above the master's own output count belong to extensions and end the
                    ' master list. This relies on zm.outputs being ordered by id.
                    If mOutput.id > lclNeoMaster.DLLReference.NeoConfig.deviceInfo.outputsCount Then Exit For
                    ' The master's FlexNet id is always 1, so the device cell reads "001" and the
                    ' model, with the IP on a second line.
                    lcBackupStateText = "001 " & fsGetScreenModelNamesFromInnerModelNames(lclNeoMaster.Model) & " " & vbCrLf &
                        lclNeoMaster.IP
                    ' isBackupCh and bkpChannel are copied into locals, and the two backup cells
                    ' below read these copies.
                    lcBackupState = mOutput.isBackupCh
                    lcBackupForChId = mOutput.bkpChannel
                    ' Master output ids are already global, so they print directly with four
                    ' digits; for example, id 3 gives "0003".
                    lclRowData.Add(mOutput.id.ToString("0000"))
                    lclRowData.Add(lcBackupStateText)
                    lclRowData.Add(mOutput.name)
                    lclRowData.Add(mOutput.desc)
                    lclRowData.Add(mOutput.gain.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                    lclRowData.Add(fsBool2YesNo(mOutput.mute))
                    lclRowData.Add(fsBool2YesNo(mOutput.loudness))
                    lclRowData.Add(fsBool2YesNo(mOutput.equalizer))
                    ' ampSupervisionConfig.chEnable is 0-based while output ids are 1-based.
                    lclRowData.Add(fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.ampSupervisionConfig.chEnable(mOutput.id - 1)))
                    ' The is-backup column shows yes or no from the copied isBackupCh flag.
                    lclRowData.Add(fsBool2YesNo(lcBackupState))
                    ' A backup channel has no backup of its own, so it shows N/A. For other
                    ' channels, bkpChannel 0 means none, and any other value prints the channel
                    ' label followed by that number.
                    If lcBackupState Then
                        lclRowData.Add(My.Resources.StringResources.NA)
                    Else
                        If lcBackupForChId = 0 Then
                            lclRowData.Add(My.Resources.StringResources.Ninguno)
                        Else
                            lclRowData.Add(My.Resources.StringResources.Canal & " " & lcBackupForChId.ToString())
                        End If
                    End If
                    lclTableContent(iRow) = lclRowData.ToArray
                    iRow += 1
                Next

            End If

            ' This is written even when zm.outputs is Nothing, because lclTableContent was emptied
            ' before the table was set up.
            pWriteTable(My.Resources.StringResources.SalidasDeAmplificacion,
                        100,
                        lclTableWidths,
                        lclTableHeaders,
                        lclTableContent,
                        0,
                        5,
                        False,
                        True,
                        True)

            If lclNeoMaster.DLLReference.NeoConfig.zm.outputs IsNot Nothing Then

                'Then write the EQs for all the outputs in use (optional)
                lclTableWidths = {25, 100, 50, 50, 50, 100, 100, 100, 100, 100}
                ' There are ten columns: bar number, filter label, three numeric cells and five
                ' coefficient cells. Every bar row below adds exactly ten cells.
                lclTableColCount = lclTableWidths.Length

                ' The five coefficient headers, B0, B1, B2, A1 and A2, line up with coef indexes 0
                ' to 4 printed below.
                lclTableHeaders = {String.Empty, My.Resources.StringResources.EqFilter,
                       My.Resources.StringResources.Freq, My.Resources.StringResources.Q, My.Resources.StringResources.Gain,
                       My.Resources.StringResources.EqFilterIIRCoefficientB0, My.Resources.StringResources.EqFilterIIRCoefficientB1, My.Resources.StringResources.EqFilterIIRCoefficientB2,
                       My.Resources.StringResources.EqFilterIIRCoefficientA1, My.Resources.StringResources.EqFilterIIRCoefficientA2}
                ' Outputs are scanned by index. Only equalized outputs produce a table, and each
                ' table is titled with that output's id.
                For iOutput As Integer = 0 To lclNeoMaster.DLLReference.NeoConfig.zm.outputs.Length - 1
                    Dim lcOutput As MELDAREL.Device.NEO240EN.sT_OUTPUT_STATUS = lclNeoMaster.DLLReference.NeoConfig.zm.outputs(iOutput)
                    'Content table:
                    iRow = 0
                    'If the output is in use and the eq is enabled show it
                    If lcOutput.equalizer Then
                        ' Seven rows are prepared for each equalized output, one per bar. The
                        ' array is sized before the id check, so stopping at an extension output
                        ' leaves this sized array unused.
                        ReDim lclTableContent(6)
                        ' The loop ends at the first equalized output whose id is above the
                        ' master's count. Equalizers of extension outputs are written in the
                        ' extension section from each extension's own outProc.
                        If lcOutput.id > lclNeoMaster.DLLReference.NeoConfig.deviceInfo.outputsCount Then Exit For
                        ' outProc is 0-based while output ids are 1-based, so output 3 reads
                        ' outProc(2).
                        Dim lcOutputCh As MELDAREL.Device.NEO240EN.sNEO240EN_OUT_CHANNEL_CONFIG = lclNeoMaster.DLLReference.NeoConfig.adau.outProc(lcOutput.id - 1)
                        For barIdx = 0 To 6
                            lclRowData.Clear()
                            Dim lcEqBar As MELDAREL.Device.NEO240EN.sNEO240EN_EQ_BAR = lcOutputCh.eq_bar(barIdx)
                            Dim textDataAux3 As String = String.Empty
                            Dim noEqBarText As Boolean = False
                            ' This is set only for IIR bars. Together with noEqBarText it gives
                            ' three layouts: OFF bars blank all eight value cells, IIR bars blank
                            ' the numeric cells and fill the coefficients, and other bars fill the
                            ' numeric cells and blank the coefficients.
                            Dim noTextFreqQBoost As Boolean = False
                            lclRowData.Add((barIdx + 1).ToString)
                            Select Case lcEqBar.type
                                Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_OFF
                                    textDataAux3 = My.Resources.StringResources.EqFilterNone
                                    noEqBarText = True
                                Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_PK
                                    textDataAux3 = My.Resources.StringResources.EqFilterPeaking
                                Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_LP
                                    textDataAux3 = My.Resources.StringResources.EqFilterLowPass
                                Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_HP
                                    textDataAux3 = My.Resources.StringResources.EqFilterHighPass
                                Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_LS
                                    textDataAux3 = My.Resources.StringResources.EqFilterLowShelf
                                Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_HS
                                    textDataAux3 = My.Resources.StringResources.EqFilterHighShelf
                                Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_BUTTERWORTH_LP
                                    textDataAux3 = My.Resources.StringResources.EqFilterLowPassButterworth
                                Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_BUTTERWORTH_HP
                                    textDataAux3 = My.Resources.StringResources.EqFilterHighPassButterworth
                                ' Coefficient-defined bars have no frequency, Q or boost. Instead,
                                ' the five coefficients fill the last five columns.
                                Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_IIR_PROVIDED
                                    textDataAux3 = My.Resources.StringResources.EqFilterIIRCoefficient
                                    noTextFreqQBoost = True
                                Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_BP
                            End Select
                            lclRowData.Add(textDataAux3)
                            ' OFF bars and IIR bars blank these three cells; every other type
                            ' prints them.
                            If Not noEqBarText And Not noTextFreqQBoost Then
                                lclRowData.Add(lcEqBar.freq.ToString & " " & My.Resources.StringResources.Hz)
                                lclRowData.Add(lcEqBar.Q_Slope.ToString)
                                lclRowData.Add(lcEqBar.boost.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                            Else
                                lclRowData.Add(String.Empty)
                                lclRowData.Add(String.Empty)
                                lclRowData.Add(String.Empty)
                            End If
                            ' Coefficients are printed only for IIR bars, with eight decimals
                            ' each; for example, 0.5 gives "0.50000000". coef must hold at least
                            ' five entries, read in the order B0, B1, B2, A1, A2.
                            If Not noEqBarText And noTextFreqQBoost Then
                                lclRowData.Add(lcEqBar.coef(0).ToString("0.00000000"))
                                lclRowData.Add(lcEqBar.coef(1).ToString("0.00000000"))
                                lclRowData.Add(lcEqBar.coef(2).ToString("0.00000000"))
                                lclRowData.Add(lcEqBar.coef(3).ToString("0.00000000"))
                                lclRowData.Add(lcEqBar.coef(4).ToString("0.00000000"))
                            Else
                                lclRowData.Add(String.Empty)
                                lclRowData.Add(String.Empty)
                                lclRowData.Add(String.Empty)
                                lclRowData.Add(String.Empty)
                                lclRowData.Add(String.Empty)
                            End If
                            lclTableContent(iRow) = lclRowData.ToArray
                            iRow += 1
                        Next

                        ' The title carries the global output id, so output 2 is titled with the
                        ' amplifier output text, " 2", a dash and the equalizer text.
                        pWriteTable(My.Resources.StringResources.SalidaDeAmplificación & " " & lcOutput.id.ToString & " - " & My.Resources.StringResources.Ecualizador,
                               100,
                               lclTableWidths,
                               lclTableHeaders,
                               lclTableContent,
                               0,
                               5,
                               False,
                               True,
                               True)
                    End If
                Next

            End If

            ' NeoPlus controllers list AES67 receive streams; other controllers list CobraNet
            ' bundles in a shorter table.
            If lclNeoMaster.IsNeoPlus Then
                'neo plus > show AES67 data

                Dim fwString As String = String.Empty
                Dim dwString As String = String.Empty
                Dim streamDetailsString As String = String.Empty
                Dim streamInfoValue As UShort

                iRow = 0
                ' The AES67 table grows by one row for each visible remote source. Emptying it
                ' first keeps the output equalizer rows out of it.
                ReDim lclTableContent(-1)
                lclRowData.Clear()
                lclTableWidths = {65,
                                  75,
                                  75,
                                  75,
                                  75,
                                  75,
                                  120}
                ' There are seven columns, and each visible remote source below adds exactly seven
                ' cells.
                lclTableColCount = lclTableWidths.Length

                lclTableHeaders = {My.Resources.StringResources.IdLocal,
                                   My.Resources.StringResources.Nombre,
                                   My.Resources.StringResources.Descripcion,
                                   My.Resources.StringResources.AES67IdentificadorStream,
                                   My.Resources.StringResources.Canal,
                                   My.Resources.StringResources.AES67RxStreamPreLinked,
                                   My.Resources.StringResources.AES67DetalleStream}
                If lclNeoMaster.DLLReference.NeoConfig.zm.sources_cn IsNot Nothing Then
                    For Each mSource In lclNeoMaster.DLLReference.NeoConfig.zm.sources_cn
                        If mSource.hidden Then
                            Exit For
                        End If
                        ReDim Preserve lclTableContent(iRow)
                        lclRowData.Clear()
                        ' Unlike the audio input table, this id is printed without zero padding;
                        ' for example, id 3 gives "3".
                        lclRowData.Add(mSource.id.ToString())
                        lclRowData.Add(mSource.name)
                        lclRowData.Add(mSource.desc)
                        ' Bundle values outside 1 to 255 are shown blank. For example, 0 gives an
                        ' empty cell and 12 gives "12".
                        If mSource.cn_bundle >= 1 AndAlso mSource.cn_bundle <= 255 Then
                            lclRowData.Add(mSource.cn_bundle.ToString())
                        Else
                            lclRowData.Add("")
                        End If
                        ' The channel is printed as stored, with no range check, unlike the bundle
                        ' cell above it.
                        lclRowData.Add(mSource.cn_channel.ToString())
                        ' The pre-linked column reads fastLink and shows the enabled or disabled
                        ' text rather than yes or no.
                        If mSource.fastLink Then
                            lclRowData.Add(My.Resources.StringResources.Habilitado)
                        Else
                            lclRowData.Add(My.Resources.StringResources.Deshabilitado)
                        End If
                        ' On success the call supplies the two texts and the value used by the
                        ' details format; on failure the cell is left empty. These three variables
                        ' keep the previous source's values, but they are only read after a
                        ' successful call.
                        If lclNeoMaster.DLLReference.fbGetAesStreamInfoAdv(mSource.cn_bundle, fwString, dwString, streamInfoValue) Then
                            streamDetailsString = String.Format(My.Resources.StringResources.AES67RxStreamDetailsFormat,
                                                                fwString, dwString, streamInfoValue)
                        Else
                            streamDetailsString = String.Empty
                        End If
                        ' The details cell is always added, even when empty, so each row keeps
                        ' seven cells.
                        lclRowData.Add(streamDetailsString)

                        lclTableContent(iRow) = lclRowData.ToArray
                        iRow += 1
                    Next
                End If

                ' This is written even when sources_cn is Nothing, then with headers only.
                pWriteTable(My.Resources.StringResources.AES67Entradas,
                            75,
                            lclTableWidths,
                            lclTableHeaders,
                            lclTableContent,
                            0,
                            5,
                            False,
                            True,
                            True)

            Else
                'old neo > show cobranet data

                iRow = 0
                ReDim lclTableContent(-1)
                lclRowData.Clear()
                lclTableWidths = {65,
                                  75,
                                  75,
                                  100,
                                  120}
                ' There are five columns: id, name, description, bundle and channel.
                lclTableColCount = lclTableWidths.Length

                lclTableHeaders = {My.Resources.StringResources.Id,
                                   My.Resources.StringResources.Nombre,
                                   My.Resources.StringResources.Descripcion,
                                   My.Resources.StringResources.Bundle,
                                   My.Resources.StringResources.Canal}
                If lclNeoMaster.DLLReference.NeoConfig.zm.sources_cn IsNot Nothing Then
                    For Each mSource In lclNeoMaster.DLLReference.NeoConfig.zm.sources_cn
                        If mSource.hidden Then
                            Exit For
                        End If
                        ReDim Preserve lclTableContent(iRow)
                        lclRowData.Clear()
                        lclRowData.Add(mSource.id.ToString())
                        lclRowData.Add(mSource.name)
                        lclRowData.Add(mSource.desc)
                        ' The bundle is printed as stored here, 0 included, while the AES67 table
                        ' above blanks values outside 1 to 255.
                        lclRowData.Add(mSource.cn_bundle.ToString())
                        lclRowData.Add(mSource.cn_channel.ToString())
                        lclTableContent(iRow) = lclRowData.ToArray
                        iRow += 1
                    Next
                End If

                pWriteTable(My.Resources.StringResources.CobranetEntradas,
                            75,
                            lclTableWidths,
                            lclTableHeaders,
                            lclTableContent,
                            0,
                            5,
                            False,
                            True,
                            True)

            End If

            'Write General zone manager parameters
            lclTableWidths = {150, 100}
            ' There are two columns, parameter and value, and the number of rows depends on the
            ' controller type and on disabledSources.
            lclTableColCount = lclTableWidths.Length

            lclTableHeaders = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor}

            'Content table:
            iRow = 0
            ' This table grows one row at a time, and its length depends on IsNeoPlus and on
            ' whether disabledSources is present. iRow is advanced before each ReDim Preserve, so
            ' it always points at the last filled row.
            ReDim lclTableContent(iRow)
            lclRowData.Clear()

            lclRowData.Add(My.Resources.StringResources.DifusionDeFuentesLocales)
            ' There are three outcomes. With enable off, the disabled text is shown. Otherwise
            ' dinamic chooses between the dynamic and the permanent enable text.
            If lclNeoMaster.DLLReference.NeoConfig.zm.cnBroadcast.enable Then
                If lclNeoMaster.DLLReference.NeoConfig.zm.cnBroadcast.dinamic Then
                    lclRowData.Add(My.Resources.StringResources.HabilitacionDinamica)
                Else
                    lclRowData.Add(My.Resources.StringResources.HabilitacionPermanente)
                End If
            Else
                lclRowData.Add(My.Resources.StringResources.Deshabilitada)
            End If
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            ' For example, a NeoPlus controller with disabledSources present gives 2 + 2 + 1 + 8 =
            ' 13 rows, upper bound 12. A non-NeoPlus controller without that list gives 3 rows,
            ' upper bound 2.
            ReDim Preserve lclTableContent(iRow)
            lclRowData.Clear()
            lclRowData.Add(My.Resources.StringResources.ModoPrivado)
            If lclNeoMaster.DLLReference.NeoConfig.zm.cnBroadcast.privateMode Then
                lclRowData.Add(My.Resources.StringResources.Habilitado)
            Else
                lclRowData.Add(My.Resources.StringResources.Deshabilitado)
            End If
            ' iRow is not advanced after this row. Each later row advances it first and then grows
            ' the array, so the array never gets an unused trailing slot.
            lclTableContent(iRow) = lclRowData.ToArray

            ' The encryption and SAP rows exist only on NeoPlus controllers.
            If lclNeoMaster.IsNeoPlus Then
                iRow += 1
                ReDim Preserve lclTableContent(iRow)
                lclRowData.Clear()
                lclRowData.Add(My.Resources.StringResources.AES67HabilitarEncriptacionDeAudioMELDAREL)
                If lclNeoMaster.DLLReference.NeoConfig.zm.cnBroadcast.encryptAudio Then
                    lclRowData.Add(My.Resources.StringResources.Habilitado)
                Else
                    lclRowData.Add(My.Resources.StringResources.Deshabilitado)
                End If
                lclTableContent(iRow) = lclRowData.ToArray

                iRow += 1
                ReDim Preserve lclTableContent(iRow)
                lclRowData.Clear()
                lclRowData.Add(My.Resources.StringResources.AES67HabilitarAnuncioSAP)
                If lclNeoMaster.DLLReference.NeoConfig.zm.cnBroadcast.sapAnnouncement Then
                    lclRowData.Add(My.Resources.StringResources.Habilitado)
                Else
                    lclRowData.Add(My.Resources.StringResources.Deshabilitado)
                End If
                lclTableContent(iRow) = lclRowData.ToArray
            End If

            iRow += 1
            ReDim Preserve lclTableContent(iRow)
            lclRowData.Clear()
            lclRowData.Add(My.Resources.StringResources.BundleDeTransmision)
            ' The transmission bundle is printed as its stored number.
            lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.zm.cnBroadcast.bundle.ToString())
            lclTableContent(iRow) = lclRowData.ToArray

            ' The per-source rows need both local sources and a disabledSources list. If either is
            ' missing, the table ends at the bundle row.
            If lclNeoMaster.DLLReference.NeoConfig.zm.sources IsNot Nothing Then
                If lclNeoMaster.DLLReference.NeoConfig.zm.cnBroadcast.disabledSources IsNot Nothing Then
                    ' The broadcast list always covers local sources 1 to 8, one row each.
                    For iSource As Integer = 1 To 8
                        iRow += 1
                        ReDim Preserve lclTableContent(iRow)
                        lclRowData.Clear()
                        ' The source labels use the loop value, so the rows read source 1 to
                        ' source 8 however many local sources exist.
                        lclRowData.Add(My.Resources.StringResources.Fuente & " " & iSource.ToString())
                        ' CByte matters here. disabledSources holds Byte values and Array.IndexOf
                        ' compares elements with Equals, so an Integer 3 would never match a Byte
                        ' 3 and every source would show as enabled.
                        If Array.IndexOf(lclNeoMaster.DLLReference.NeoConfig.zm.cnBroadcast.disabledSources, CByte(iSource)) >= 0 Then
                            lclRowData.Add(My.Resources.StringResources.Deshabilitada)
                        Else
                            lclRowData.Add(My.Resources.StringResources.Habilitada)
                        End If
                        lclTableContent(iRow) = lclRowData.ToArray
                    Next
                End If
            End If

            ' The title follows the same NeoPlus split as the network input table above.
            If lclNeoMaster.IsNeoPlus Then
                ' Only the title differs between the two branches; widths, headers and rows are
                ' the same.
                pWriteTable(My.Resources.StringResources.AES67Transmision,
                            50,
                            lclTableWidths,
                            lclTableHeaders,
                            lclTableContent,
                            0,
                            5,
                            False,
                            True,
                            True)
            Else
                pWriteTable(My.Resources.StringResources.CobranetDifusion,
                            50,
                            lclTableWidths,
                            lclTableHeaders,
                            lclTableContent,
                            0,
                            5,
                            False,
                            True,
                            True)
            End If

            'Data for acsinet users
            If lclNeoMaster.IsNeoPlus Then
                Dim deviceModelStr As String = String.Empty
                ' The model and UID texts are declared once, outside the sender loop. Every branch
                ' below assigns both before they are added, so no value passes from one sender to
                ' the next.
                Dim deviceUidStr As String = String.Empty

                lclTableWidths = {100, 200, 300} 'needs a bigger column for the Uid value
                lclTableColCount = lclTableWidths.Length

                ' The third header is blank. Only the first row fills that column; the other rows
                ' add an empty cell to keep three cells.
                lclTableHeaders = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor, String.Empty}

                'Content table:
                iRow = 0
                ' There are three rows: the UID with its enabled or disabled status in the third
                ' cell, the domain name, and the concurrency. The last two add a blank third cell.
                ReDim lclTableContent(iRow)
                lclRowData.Clear()
                lclRowData.Add(My.Resources.StringResources.ZALROVIONetDominioUID)
                ' The domain UID is printed in decimal.
                lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.acsinetConfig.domainUID.ToString)
                ' The domain is reported disabled when its UID is 0 or no senders are configured.
                If lclNeoMaster.DLLReference.NeoConfig.acsinetConfig.domainUID = 0 OrElse lclNeoMaster.DLLReference.NeoConfig.acsinetConfig.senderCount = 0 Then
                    lclRowData.Add(My.Resources.StringResources.ZALROVIONetDominioDeshabilitado)
                Else
                    lclRowData.Add(My.Resources.StringResources.ZALROVIONetDominioHabilitado)
                End If
                lclTableContent(iRow) = lclRowData.ToArray
                iRow += 1
                ReDim Preserve lclTableContent(iRow)
                lclRowData.Clear()
                lclRowData.Add(My.Resources.StringResources.ZALROVIONetDominioNombre)
                ' The domain name is printed as stored.
                lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.acsinetConfig.domainName)
                lclRowData.Add(String.Empty)
                lclTableContent(iRow) = lclRowData.ToArray
                iRow += 1
                ReDim Preserve lclTableContent(iRow)
                lclRowData.Clear()
                lclRowData.Add(My.Resources.StringResources.ZALROVIONetDominioConcurrencia)
                ' The concurrency is printed as its stored number.
                lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.acsinetConfig.concurrency.ToString)
                lclRowData.Add(String.Empty)
                lclTableContent(iRow) = lclRowData.ToArray


                pWriteTable(My.Resources.StringResources.ZALROVIONetDominioConfiguracionGeneral,
                    80,
                    lclTableWidths,
                    lclTableHeaders,
                    lclTableContent,
                    0,
                    5,
                    False,
                    True,
                    True)


                'Listado de sistemas ACSInet (en nuestro dominio)
                lclTableWidths = {75, 75, 75, 100, 100}
                ' There are five columns: sender label, supervision flag, lock flag, model and
                ' UID.
                lclTableColCount = lclTableWidths.Length

                lclTableHeaders = {My.Resources.StringResources.ZALROVIONetDeviceID, My.Resources.StringResources.Supervision, My.Resources.StringResources.ZALROVIONetLock, My.Resources.StringResources.ZALROVIONetDeviceModel, My.Resources.StringResources.ZALROVIONetDeviceUID}


                iRow = 0
                ' The table is emptied first, so the length test after the loop sees only rows
                ' from this sender list.
                ReDim lclTableContent(-1)
                ' There is one row per configured sender, but a sender is skipped when either
                ' configuration list is shorter than senderCount. The table can then have fewer
                ' rows than senders, while each label keeps the sender's own number, iSender + 1.
                For iSender As Integer = 0 To lclNeoMaster.DLLReference.NeoConfig.acsinetConfig.senderCount - 1

                    lclRowData.Clear()

                    ' AndAlso keeps the second check, and all indexing below, from running once
                    ' the first list is too short. For example, senderCount 3 with a flags list of
                    ' length 2 writes only senders 1 and 2.
                    If iSender < lclNeoMaster.DLLReference.NeoConfig.acsinetConfig.senderCfgFlagsList.Length AndAlso
                            iSender < lclNeoMaster.DLLReference.NeoConfig.acsinetConfig.senderUIDList.Length Then

                        ' The table grows by one slot only for senders that pass the length
                        ' checks, so iRow counts written rows, not senders.
                        ReDim Preserve lclTableContent(iRow)
                        lclRowData.Add(My.Resources.StringResources.ZALROVIONetEmisor & " " & (iSender + 1).ToString)
                        ' Bit 0 of the sender flags drives the supervision column. For example,
                        ' flags 5 gives yes and flags 4 gives no.
                        lclRowData.Add(fsBool2YesNo((lclNeoMaster.DLLReference.NeoConfig.acsinetConfig.senderCfgFlagsList(iSender) And 1) <> 0))
                        ' The lock column is yes when the sender has a non-zero configured UID;
                        ' for example, a UID of 0 gives no.
                        lclRowData.Add(fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.acsinetConfig.senderUIDList(iSender) <> 0))
                        ' In Normal mode, model and UID come from the runtime status and the UID
                        ' is printed in decimal. In other modes there is no runtime status, so the
                        ' model is blank and the configured UID is printed as eight hex digits.
                        ' For example, 305419896 gives "12345678".
                        If Sistema.WorkMode = Sys.WorkingMode.Normal Then

                            ' The runtime list may be shorter than the configuration lists; a
                            ' missing entry gives a blank model and UID.
                            If iSender < lclNeoMaster.DLLReference.NeoConfig.acsinetRuntime.acsinetSenderStatusList.Length Then
                                ' The runtime model code is mapped in two steps: first to the
                                ' inner model name, then to the screen name used across the
                                ' report.
                                deviceModelStr = foGetInnerModelNamedFromMeldarelDeviceModelCode(lclNeoMaster.DLLReference.NeoConfig.acsinetRuntime.acsinetSenderStatusList(iSender).deviceModel)
                                deviceModelStr = fsGetScreenModelNamesFromInnerModelNames(deviceModelStr)
                                ' Unknown model codes are shown blank rather than as the unknown
                                ' marker.
                                If deviceModelStr = STR_SYS_UNKNOWN Then deviceModelStr = String.Empty
                                ' A runtime UID of 0 prints as an empty cell rather than "0".
                                If lclNeoMaster.DLLReference.NeoConfig.acsinetRuntime.acsinetSenderStatusList(iSender).deviceUID <> 0 Then
                                    deviceUidStr = lclNeoMaster.DLLReference.NeoConfig.acsinetRuntime.acsinetSenderStatusList(iSender).deviceUID.ToString
                                Else
                                    deviceUidStr = String.Empty
                                End If
                            Else
                                deviceModelStr = String.Empty
                                deviceUidStr = String.Empty
                            End If

                        Else
                            deviceModelStr = String.Empty
                            If lclNeoMaster.DLLReference.NeoConfig.acsinetConfig.senderUIDList(iSender) <> 0 Then
                                deviceUidStr = lclNeoMaster.DLLReference.NeoConfig.acsinetConfig.senderUIDList(iSender).ToString("X8")
                            Else
                                deviceUidStr = String.Empty
                            End If
                        End If

                        lclRowData.Add(deviceModelStr)
                        lclRowData.Add(deviceUidStr)
                        lclTableContent(iRow) = lclRowData.ToArray
                        ' iRow only advances for written senders, so the next sender's row takes
                        ' the next free slot.
                        iRow += 1

                    End If

                Next

                ' No table is written when no sender produced a row.
                If lclTableContent.Length > 0 Then
                    pWriteTable(My.Resources.StringResources.ZALROVIONetDominioDispositivos,
                        80,
                        lclTableWidths,
                        lclTableHeaders,
                        lclTableContent,
                        0,
                        5,
                        False,
                        True,
                        True)
                End If


            End If

            'now we gonna do the GPIO configuration tables:
            'first do a general table with the GPIO direction

            lclTableWidths = {50, 100, 100}
            ' There are three columns: the two-digit pin id, the G-prefixed pin name and the
            ' direction.
            lclTableColCount = lclTableWidths.Length

            lclTableHeaders = {My.Resources.StringResources.Id, My.Resources.StringResources.Nombre, My.Resources.StringResources.Direccion2}

            'Content table:
            iRow = 0
            ReDim lclTableContent(-1)

            lclRowData.Clear()

            'first the master
            If lclNeoMaster.DLLReference.NeoConfig.ioPins.gpio IsNot Nothing Then

                With lclNeoMaster.DLLReference.NeoConfig.ioPins
                    ' There is one row per pin. Id and name are 1-based with two digits; for
                    ' example, pin index 0 gives "01" and "G01".
                    ReDim lclTableContent(.gpio.Length - 1)
                    For pin As Integer = 0 To .gpio.Length - 1

                        lclRowData.Clear()
                        textDataAux = String.Empty

                        ' dirOutput chooses the output text. A pin without that flag is listed as
                        ' an input.
                        If .gpio(pin).dirOutput Then
                            textDataAux = My.Resources.StringResources.Salida
                        Else
                            textDataAux = My.Resources.StringResources.Entrada
                        End If

                        lclRowData.Add(String.Format("{0:00}", pin + 1))
                        lclRowData.Add(String.Format("G{0:00}", pin + 1))
                        lclRowData.Add(textDataAux)
                        lclTableContent(iRow) = lclRowData.ToArray
                        iRow += 1
                    Next

                End With
            End If
            ' The definition table is written even when gpio is Nothing, then with headers only.
            pWriteTable(My.Resources.StringResources.GPIOdefinicion & "(" & My.Resources.StringResources.GPIO & ")",
                        50,
                        lclTableWidths,
                        lclTableHeaders,
                        lclTableContent,
                        0,
                        5,
                        False,
                        True,
                        True)

            'now do the state outputs tables

            'first the state output display mode
            lclTableWidths = {200}
            lclTableColCount = lclTableWidths.Length

            ' This is a one-column table whose single header also names the setting.
            lclTableHeaders = {My.Resources.StringResources.SalidaMonitorDeEstadoConfig}

            'Content table:
            iRow = 0
            ' The single-value state tables that follow each hold exactly one row at index 0, so
            ' they use a fixed ReDim(0) instead of growing.
            ReDim lclTableContent(0)

            lclRowData.Clear()
            ' Modes 0 to 3 are the four display combinations; any other value gives an empty cell.
            Select Case lclNeoMaster.DLLReference.NeoConfig.eci.statusOutFLTDISMode
                Case 0
                    lclRowData.Add(My.Resources.StringResources.SalidaMonitorDeEstadoConfigDISsteadyFLTblink)
                Case 1
                    lclRowData.Add(My.Resources.StringResources.SalidaMonitorDeEstadoConfigDISsteadyFLToff)
                Case 2
                    lclRowData.Add(My.Resources.StringResources.SalidaMonitorDeEstadoConfigFLTsteadyDISblink)
                Case 3
                    lclRowData.Add(My.Resources.StringResources.SalidaMonitorDeEstadoConfigFLTsteadyDISoff)
                Case Else
                    lclRowData.Add(String.Empty)
            End Select
            lclTableContent(iRow) = lclRowData.ToArray

            ' The state tables in this group pass 0 as the seventh argument until the recorder
            ' table, which passes 5 like most other tables.
            pWriteTable(My.Resources.StringResources.SalidasDeEstado,
                        50,
                        lclTableWidths,
                        lclTableHeaders,
                        lclTableContent,
                        0,
                        0,
                        False,
                        True,
                        True)


            'then the state output NC mode
            lclTableWidths = {200}
            lclTableColCount = lclTableWidths.Length

            lclTableHeaders = {My.Resources.StringResources.SalidaMonitorDeEstadoModoNC}

            'Content table:
            iRow = 0
            ReDim lclTableContent(0)

            lclRowData.Clear()
            ' The normally closed flag is printed as yes or no.
            lclRowData.Add(fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.eci.statusOutNormallyClosed))
            lclTableContent(iRow) = lclRowData.ToArray

            ' No title is passed here. The state output heading comes from the table written just
            ' above.
            pWriteTable(
                Nothing,
                50,
                lclTableWidths,
                lclTableHeaders,
                lclTableContent,
                0,
                0,
                False,
                True,
                True)

            'then the recorder output state (not ECI related)
            lclTableWidths = {200}
            lclTableColCount = lclTableWidths.Length

            lclTableHeaders = {My.Resources.StringResources.RecOutActiveHigh}
            'Content table:
            iRow = 0
            ReDim lclTableContent(0)

            lclRowData.Clear()
            ' The recorder output polarity flag is printed as yes or no under its own header.
            lclRowData.Add(fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.recOutActiveHigh))
            lclTableContent(iRow) = lclRowData.ToArray

            pWriteTable(
                Nothing,
                50,
                lclTableWidths,
                lclTableHeaders,
                lclTableContent,
                0,
                5,
                False,
                True,
                True)

            'now the state inputs
            'first the ECI entry point status
            lclTableWidths = {200}
            lclTableColCount = lclTableWidths.Length

            lclTableHeaders = {My.Resources.StringResources.ECIgeneralPuntoEntrada}

            'Content table:
            iRow = 0
            ReDim lclTableContent(0)

            lclRowData.Clear()
            ' 0 means no entry point and 1 means the system controller itself. Any higher value is
            ' an extension at flexnetSlaves(value - 2); for example, 3 reads flexnetSlaves(1).
            ' flexnetSlaves must hold that entry, or the lookup fails.
            Select Case lclNeoMaster.DLLReference.NeoConfig.eci.generalEciEntryPoint
                Case 0
                    lclRowData.Add(My.Resources.StringResources.Ninguno)
                Case 1
                    ' The controller row shows entry 1 followed by the controller's own IP in
                    ' brackets. The IP is joined from ethConfig.ip the same way as the master's IP
                    ' row.
                    lclRowData.Add("1 : " & My.Resources.StringResources.SystemController & " [" & String.Join(".", lclNeoMaster.DLLReference.NeoConfig.ethConfig.ip) & "]")
                Case Else
                    ' For example, entry point 2 reads flexnetSlaves(0), the first extension. It
                    ' prints "2 : ", the extension label and that extension's IP in brackets.
                    lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.eci.generalEciEntryPoint.ToString() & " : " &
                                   My.Resources.StringResources.SystemExtension & " [" &
                                   String.Join(".", lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves(lclNeoMaster.DLLReference.NeoConfig.eci.generalEciEntryPoint - 2).IP) &
                                   "]")
            End Select
            lclTableContent(iRow) = lclRowData.ToArray

            pWriteTable(My.Resources.StringResources.EntradasDeEstado,
                        50,
                        lclTableWidths,
                        lclTableHeaders,
                        lclTableContent,
                        0,
                        0,
                        False,
                        True,
                        True)

            'then the ECI auto reset enable status
            lclTableWidths = {200}
            lclTableColCount = lclTableWidths.Length

            lclTableHeaders = {My.Resources.StringResources.ECIAutoReset}

            'Content table:
            iRow = 0
            ReDim lclTableContent(0)

            lclRowData.Clear()
            ' The auto reset flag is printed as yes or no.
            lclRowData.Add(fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.eci.enableAutoReset))
            lclTableContent(iRow) = lclRowData.ToArray

            pWriteTable(Nothing,
                        50,
                        lclTableWidths,
                        lclTableHeaders,
                        lclTableContent,
                        0,
                        0,
                        False,
                        True,
                        True)


            'then the ECI queue VA messages status
            lclTableWidths = {200}
            lclTableColCount = lclTableWidths.Length

            lclTableHeaders = {My.Resources.StringResources.ECIqueueVAmsgs}

            'Content table:
            iRow = 0
            ReDim lclTableContent(0)

            lclRowData.Clear()
            ' The header reads as the queue VA messages text, while the printed flag is
            ' avoidVaMsgCutMode.
            lclRowData.Add(fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.eci.avoidVaMsgCutMode))
            lclTableContent(iRow) = lclRowData.ToArray

            pWriteTable(Nothing,
                 50,
                 lclTableWidths,
                 lclTableHeaders,
                 lclTableContent,
                 0,
                 0,
                 False,
                 True,
                 True)


            'then the table for general/emergency, each zone and the power supervision
            lclTableWidths = {150, 100, 100, 100, 100, 100}
            ' There are six columns, and every loop pass below adds exactly six cells.
            lclTableColCount = lclTableWidths.Length

            ' The columns are description, line, fault, enabled, supervision and NC mode. Power
            ' rows fill only description, supervision and the two live cells, so their enabled and
            ' NC cells stay blank.
            lclTableHeaders = {My.Resources.StringResources.Descripcion, My.Resources.StringResources.Linea, My.Resources.StringResources.Fallo, My.Resources.StringResources.Habilitado, My.Resources.StringResources.Supervision, My.Resources.StringResources.NCMode}

            'Content table:
            iRow = 0
            ReDim lclTableContent(-1)
            lclRowData.Clear()

            Dim lclEciZoneText As String = String.Empty
            Dim lclEciZoneStatusText As String = String.Empty
            Dim lclEciZoneFaultText As String = String.Empty
            Dim lclEciZoneEnableText As String = String.Empty
            Dim lclEciZoneSupervisionText As String = String.Empty
            Dim lclEciZoneNcText As String = String.Empty

            ' The table has outputsCount + 6 rows: reset, emergency, one per zone, then AC,
            ' battery, DC and internal AC/DC. For example, outputsCount 4 gives 10 rows (upper
            ' bound 9), with zones 1 to 4 at loop values 3 to 6. With outputsCount 0 the zone
            ' range 3 To 2 is empty and the power rows follow emergency directly.
            ReDim lclTableContent(lclNeoMaster.DLLReference.NeoConfig.deviceInfo.outputsCount + 5)
            For i As Integer = 1 To lclNeoMaster.DLLReference.NeoConfig.deviceInfo.outputsCount + 6
                ' All six texts are reset on each pass. A cell that a row's branch does not set
                ' therefore prints blank rather than the previous row's value.
                lclEciZoneText = String.Empty
                lclEciZoneStatusText = String.Empty
                lclEciZoneFaultText = String.Empty
                lclEciZoneEnableText = String.Empty
                lclEciZoneSupervisionText = String.Empty
                lclEciZoneNcText = String.Empty

                Select Case i
                    ' Reset and emergency share the general supervision, NC and enable flags; only
                    ' the status source, RST_status or EMG_status, differs.
                    Case = 1
                        'general
                        lclEciZoneText = My.Resources.StringResources.Reset.ToUpper
                        lclEciZoneSupervisionText = fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.eci.generalFltEnable)
                        lclEciZoneNcText = fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.eci.generalNCMode)
                        lclEciZoneEnableText = fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.eci.generalEnable)
                        ' Line and fault texts need live data, so they are filled only in Normal
                        ' mode and only when supervision is on. Otherwise the cells stay blank.
                        If Sistema.WorkMode = Sys.WorkingMode.Normal AndAlso lclNeoMaster.DLLReference.NeoConfig.eci.generalFltEnable Then
                            lclEciZoneStatusText = fsGetCieLineText(lclNeoMaster.DLLReference.NeoConfig.eci.RST_status)
                            lclEciZoneFaultText = fsGetCieFaultText(lclNeoMaster.DLLReference.NeoConfig.eci.RST_status)
                        End If
                    Case = 2
                        lclEciZoneText = My.Resources.StringResources.Emergencia.ToUpper
                        lclEciZoneSupervisionText = fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.eci.generalFltEnable)
                        lclEciZoneNcText = fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.eci.generalNCMode)
                        lclEciZoneEnableText = fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.eci.generalEnable)
                        If Sistema.WorkMode = Sys.WorkingMode.Normal AndAlso lclNeoMaster.DLLReference.NeoConfig.eci.generalFltEnable Then
                            lclEciZoneStatusText = fsGetCieLineText(lclNeoMaster.DLLReference.NeoConfig.eci.EMG_status)
                            lclEciZoneFaultText = fsGetCieFaultText(lclNeoMaster.DLLReference.NeoConfig.eci.EMG_status)
                        End If
                    Case 3 To lclNeoMaster.DLLReference.NeoConfig.deviceInfo.outputsCount + 2
                        ' The zone label is the upper-cased zone text followed by the zone number
                        ' i - 2.
                        lclEciZoneText = My.Resources.StringResources.Zona.ToUpper & " " & (i - 2).ToString()
                        ' Zone n sits at loop value n + 2 and reads the zonal arrays at n - 1; for
                        ' example, i = 3 is zone 1 at index 0.
                        lclEciZoneSupervisionText = fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.eci.zonalFltEnable(i - 3))
                        ' zonalFltEnable, zonalNCMode, zonalEnable and Zx_status are read at
                        ' indexes 0 to outputsCount - 1, so each must hold at least outputsCount
                        ' entries.
                        lclEciZoneNcText = fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.eci.zonalNCMode(i - 3))
                        lclEciZoneEnableText = fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.eci.zonalEnable(i - 3))
                        If Sistema.WorkMode = Sys.WorkingMode.Normal AndAlso lclNeoMaster.DLLReference.NeoConfig.eci.zonalFltEnable(i - 3) Then
                            lclEciZoneStatusText = fsGetCieLineText(lclNeoMaster.DLLReference.NeoConfig.eci.Zx_status(i - 3))
                            lclEciZoneFaultText = fsGetCieFaultText(lclNeoMaster.DLLReference.NeoConfig.eci.Zx_status(i - 3))
                        End If
                    Case = lclNeoMaster.DLLReference.NeoConfig.deviceInfo.outputsCount + 3
                        lclEciZoneText = My.Resources.StringResources.FalloAC
                        ' The AC, battery and DC rows follow one pattern. Supervision is printed
                        ' from configuration. In Normal mode with supervision on, an error fills
                        ' both live cells with the fault text; otherwise OK goes in the line cell
                        ' and the fault cell stays empty.
                        lclEciZoneSupervisionText = fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.powerConfig.main_supervision)
                        ' An OK state leaves the fault cell empty; only a reported error fills
                        ' both line and fault cells.
                        If Sistema.WorkMode = Sys.WorkingMode.Normal AndAlso lclNeoMaster.DLLReference.NeoConfig.powerConfig.main_supervision Then
                            If lclNeoMaster.DLLReference.NeoConfig.powerConfig.main_error Then
                                lclEciZoneStatusText = My.Resources.StringResources.Fallo
                                lclEciZoneFaultText = My.Resources.StringResources.Fallo
                            Else
                                lclEciZoneStatusText = My.Resources.StringResources.Ok
                                lclEciZoneFaultText = String.Empty
                            End If
                        End If
                    Case = lclNeoMaster.DLLReference.NeoConfig.deviceInfo.outputsCount + 4
                        lclEciZoneText = My.Resources.StringResources.FalloBateria
                        lclEciZoneSupervisionText = fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.powerConfig.batt_supervision)
                        If Sistema.WorkMode = Sys.WorkingMode.Normal AndAlso lclNeoMaster.DLLReference.NeoConfig.powerConfig.batt_supervision Then
                            If lclNeoMaster.DLLReference.NeoConfig.powerConfig.batt_error Then
                                lclEciZoneStatusText = My.Resources.StringResources.Fallo
                                lclEciZoneFaultText = My.Resources.StringResources.Fallo
                            Else
                                lclEciZoneStatusText = My.Resources.StringResources.Ok
                                lclEciZoneFaultText = String.Empty
                            End If
                        End If
                    Case = lclNeoMaster.DLLReference.NeoConfig.deviceInfo.outputsCount + 5
                        lclEciZoneText = My.Resources.StringResources.FalloDC
                        lclEciZoneSupervisionText = fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.powerConfig.chg_supervision)
                        If Sistema.WorkMode = Sys.WorkingMode.Normal AndAlso lclNeoMaster.DLLReference.NeoConfig.powerConfig.chg_supervision Then
                            If lclNeoMaster.DLLReference.NeoConfig.powerConfig.chg_error Then
                                lclEciZoneStatusText = My.Resources.StringResources.Fallo
                                lclEciZoneFaultText = My.Resources.StringResources.Fallo
                            Else
                                lclEciZoneStatusText = My.Resources.StringResources.Ok
                                lclEciZoneFaultText = String.Empty
                            End If
                        End If
                    Case = lclNeoMaster.DLLReference.NeoConfig.deviceInfo.outputsCount + 6
                        lclEciZoneText = My.Resources.StringResources.InternalAcDcPower
                        lclEciZoneSupervisionText = fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.powerConfig.internalAcDcIMonitor)
                        ' Unlike the other power rows, this branch runs in Normal mode even with
                        ' monitoring off; the line and fault cells are then set blank.
                        If Sistema.WorkMode = Sys.WorkingMode.Normal Then
                            If lclNeoMaster.DLLReference.NeoConfig.powerConfig.internalAcDcIMonitor Then
                                ' OrElse stops at the first flag that is set. The inner test then
                                ' checks both flags to choose the combined, AC or DC fault text;
                                ' for example, an AC error alone gives the AC text.
                                If lclNeoMaster.DLLReference.NeoConfig.powerConfig.ac_pwr_input_error OrElse
                                    lclNeoMaster.DLLReference.NeoConfig.powerConfig.dc_pwr_input_error Then
                                    lclEciZoneStatusText = My.Resources.StringResources.Fallo
                                    ' Both inputs failing gives the combined text; otherwise the
                                    ' AC or DC text is used.
                                    If lclNeoMaster.DLLReference.NeoConfig.powerConfig.ac_pwr_input_error AndAlso
                                        lclNeoMaster.DLLReference.NeoConfig.powerConfig.dc_pwr_input_error Then
                                        lclEciZoneFaultText = My.Resources.StringResources.InternalAcDcPowerErrorACDC
                                    ElseIf lclNeoMaster.DLLReference.NeoConfig.powerConfig.ac_pwr_input_error Then
                                        lclEciZoneFaultText = My.Resources.StringResources.InternalAcDcPowerErrorAC
                                    ElseIf lclNeoMaster.DLLReference.NeoConfig.powerConfig.dc_pwr_input_error Then
                                        lclEciZoneFaultText = My.Resources.StringResources.InternalAcDcPowerErrorDC
                                    End If
                                Else
                                    lclEciZoneStatusText = My.Resources.StringResources.Ok
                                    lclEciZoneFaultText = String.Empty
                                End If
                            Else
                                lclEciZoneStatusText = String.Empty
                                lclEciZoneFaultText = String.Empty
                            End If
                        End If

                End Select

                lclRowData.Clear()
                lclRowData.Add(lclEciZoneText)
                lclRowData.Add(lclEciZoneStatusText)
                lclRowData.Add(lclEciZoneFaultText)
                lclRowData.Add(lclEciZoneEnableText)
                lclRowData.Add(lclEciZoneSupervisionText)
                lclRowData.Add(lclEciZoneNcText)
                ' Rows are stored at i - 1 rather than at iRow, so the loop value alone sets each
                ' position and the array is filled with no gaps.
                lclTableContent(i - 1) = lclRowData.ToArray
            Next

            pWriteTable(Nothing,
                        50,
                        lclTableWidths,
                        lclTableHeaders,
                        lclTableContent,
                        0,
                        5,
                        False,
                        True,
                        True)


            lclTableWidths = {150, 150}
            lclTableColCount = lclTableWidths.Length

            lclTableHeaders = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor}

            iRow = 0
            ReDim lclTableContent(3)
            lclRowData.Clear()

            'Then make the table for the master speaker lines status
            lclTableWidths = {50, 100, 100, 75, 75, 75, 75, 75, 75, 75, 75}
            ' There are eleven columns, and every channel row below adds exactly eleven cells.
            lclTableColCount = lclTableWidths.Length

            ' The columns are id, description, line state, measurement mode, protection, nominal
            ' impedance, nominal A, nominal B, measured impedance, deviation and EOL.
            lclTableHeaders = {My.Resources.StringResources.Id, My.Resources.StringResources.Descripcion, My.Resources.StringResources.EstadoDeLinea, My.Resources.StringResources.ImpMed, My.Resources.StringResources.ImpMedProt, My.Resources.StringResources.ImpedanciaNominal, My.Resources.StringResources.ImpedanciaNominal & " " & My.Resources.StringResources.letraA, My.Resources.StringResources.ImpedanciaNominal & " " & My.Resources.StringResources.letraB, My.Resources.StringResources.Impedancia, My.Resources.StringResources.ImpDesv, My.Resources.StringResources.EOL}

            'Content table:
            iRow = 0
            ReDim lclTableContent(-1)
            lclRowData.Clear()

            Dim lcAmpBridgeIdText As String = String.Empty
            Dim lcAmpBridgeDescriptionText As String = String.Empty
            Dim lcAmpBridgeLineText As String = String.Empty
            Dim lcAmpBridgeEolStatusText As String = String.Empty
            Dim lcAmpBridgeImpStatusText As String = String.Empty
            Dim lcAmpBridgeProcess As String = String.Empty
            Dim lcAmpBridgeImpMeasureText As String = String.Empty
            Dim lcAmpBridgeImpMeasureProtectText As String = String.Empty
            Dim lcAmpBridgeZNText As String = String.Empty 'nominal impedance
            Dim lcAmpBridgeZNAText As String = String.Empty 'nominal impedance a
            Dim lcAmpBridgeZNBText As String = String.Empty 'nominal impedance b
            Dim lcAmpBridgeZText As String = String.Empty
            Dim lcAmpBridgeZDevText As String = String.Empty
            Dim lcAmpBridgeEOLText As String = String.Empty

            Dim lclAmpImpOn As Boolean = False
            Dim lclAmpImpOnA As Boolean = False
            Dim lclAmpImpOnB As Boolean = False
            Dim lclAmpHasFastMode As Boolean = False

            ' There is one speaker line row per master output, written at index i - 1.
            ReDim lclTableContent(lclNeoMaster.DLLReference.NeoConfig.deviceInfo.outputsCount - 1)

            ' This is the byte sum of a channel's EOL enable flags. It is reset to 0 at the start
            ' of each channel so that one channel's flags are not added to the next.
            Dim lclEolLines As Byte

            ' The loop value i is the 1-based output id, and every per-channel array here is read
            ' at i - 1. zm.outputs and the supervision and EOL arrays must therefore hold at least
            ' outputsCount entries.
            For i As Integer = 1 To lclNeoMaster.DLLReference.NeoConfig.deviceInfo.outputsCount
                lclEolLines = 0

                ' {0:0000} pads the id to four digits; for example, output 7 gives "0007".
                lcAmpBridgeIdText = String.Format("{0:0000}", i)
                ' The description comes from the master's output entry for this channel, the same
                ' text as in the amplifier output table.
                lcAmpBridgeDescriptionText = lclNeoMaster.DLLReference.NeoConfig.zm.outputs(i - 1).desc

                ' These cells are reset for every channel. A backup channel relies on this reset
                ' to print blank measurement and impedance cells.
                lcAmpBridgeLineText = String.Empty
                lcAmpBridgeImpMeasureText = String.Empty
                lcAmpBridgeImpMeasureProtectText = String.Empty
                lcAmpBridgeZNText = String.Empty
                lcAmpBridgeZNAText = String.Empty
                lcAmpBridgeZNBText = String.Empty
                lcAmpBridgeZText = String.Empty
                lcAmpBridgeZDevText = String.Empty
                lcAmpBridgeEOLText = String.Empty

                ' Backup channels only get a fixed line text; apart from id and description, their
                ' other cells stay blank.
                If lclNeoMaster.DLLReference.NeoConfig.zm.outputs(i - 1).isBackupCh Then
                    lcAmpBridgeLineText = My.Resources.StringResources.EstadoSupImpEsBkpCh

                Else
                    ' The three configured flags feed the measurement mode text and the A and B
                    ' nominal cells. When the controller is online, they are read again for the
                    ' status helpers.
                    lclAmpImpOn = lclNeoMaster.DLLReference.NeoConfig.ampSupervisionConfig.lineZmeasEnable(i - 1)
                    lclAmpImpOnA = lclNeoMaster.DLLReference.NeoConfig.ampSupervisionConfig.lineAbModeEnable(i - 1)
                    lclAmpImpOnB = lclNeoMaster.DLLReference.NeoConfig.ampSupervisionConfig.lineClassAModeEnable(i - 1)

                    ' The EOL enable flags are combined into an index for
                    ' COMBO_OPS_SPK_LINES_EOL_IN. A adds 1 and B adds 2, so none gives 0, A only
                    ' gives 1, B only gives 2 and both give 3.
                    If lclNeoMaster.DLLReference.NeoConfig.lineSupervisor.eol(i - 1).enableA Then
                        lclEolLines = lclEolLines + 1
                    End If

                    If lclNeoMaster.DLLReference.NeoConfig.lineSupervisor.eol(i - 1).enableB Then
                        lclEolLines = lclEolLines + 2
                    End If

                    ' Measurement mode is read from three flags. On with neither extra flag is
                    ' single line, on with the AB flag is A and B, and on with the class A flag is
                    ' class A. Off, or both extra flags set, prints disabled.
                    If lclAmpImpOn And Not lclAmpImpOnA And Not lclAmpImpOnB Then
                        lcAmpBridgeImpMeasureText = My.Resources.StringResources.ImpMedSingleLine

                    ElseIf lclAmpImpOn And lclAmpImpOnA And Not lclAmpImpOnB Then
                        lcAmpBridgeImpMeasureText = My.Resources.StringResources.ImpMedAyB

                    ElseIf lclAmpImpOn And Not lclAmpImpOnA And lclAmpImpOnB Then
                        lcAmpBridgeImpMeasureText = My.Resources.StringResources.ImpMedClaseA

                    Else
                        lcAmpBridgeImpMeasureText = My.Resources.StringResources.Deshabilitado

                    End If

                    ' The protection cell is blank when measurement is off and shows enabled or
                    ' disabled only when it is on.
                    If lclAmpImpOn And lclNeoMaster.DLLReference.NeoConfig.ampSupervisionConfig.lineProtectEnable(i - 1) Then
                        lcAmpBridgeImpMeasureProtectText = My.Resources.StringResources.Habilitado
                    ElseIf lclAmpImpOn Then
                        lcAmpBridgeImpMeasureProtectText = My.Resources.StringResources.Deshabilitado
                    End If

                    ' The nominal impedance is printed for every non-backup channel, even when
                    ' measurement is off.
                    lcAmpBridgeZNText = lclNeoMaster.DLLReference.NeoConfig.ampSupervisionConfig.zNominal(i - 1).ToString()
                    ' The A and B nominal cells are only filled for AB or class A measurement.
                    If lclAmpImpOn And (lclAmpImpOnA Or lclAmpImpOnB) Then
                        lcAmpBridgeZNAText = lclNeoMaster.DLLReference.NeoConfig.ampSupervisionConfig.zNominalA(i - 1).ToString()
                        lcAmpBridgeZNBText = lclNeoMaster.DLLReference.NeoConfig.ampSupervisionConfig.zNominalB(i - 1).ToString()
                    End If

                    ' lclEolLines ranges from 0 to 3, so COMBO_OPS_SPK_LINES_EOL_IN must hold at
                    ' least four entries.
                    lcAmpBridgeEOLText = COMBO_OPS_SPK_LINES_EOL_IN(lclEolLines)


                    ' Live columns are only filled for an online controller; offline, only
                    ' configured values appear. Supervision data is fetched once per channel,
                    ' before the status helpers read ampSupervisionData.ch(i - 1).
                    If lclNeoMaster.DLLReference.Online Then
                        lclNeoMaster.DLLReference.foGetAmpSupervisionData(1)
                        lcAmpBridgeEolStatusText = fsGetSpeakerLineEOLSupervisionStatus(lclNeoMaster.DLLReference.NeoConfig.lineSupervisor.eol(i - 1).statusA, lclNeoMaster.DLLReference.NeoConfig.lineSupervisor.eol(i - 1).statusB)
                        ' The three flags are read again after the supervision request and before
                        ' they are handed to the status helper.
                        lclAmpImpOn = lclNeoMaster.DLLReference.NeoConfig.ampSupervisionConfig.lineZmeasEnable(i - 1)
                        lclAmpImpOnA = lclNeoMaster.DLLReference.NeoConfig.ampSupervisionConfig.lineAbModeEnable(i - 1)
                        lclAmpImpOnB = lclNeoMaster.DLLReference.NeoConfig.ampSupervisionConfig.lineClassAModeEnable(i - 1)

                        ' The impedance status comes from the configured flags, the channel's live
                        ' status and AB flags, the firmware version in etxFwVer and
                        ' lclAmpHasFastMode.
                        lcAmpBridgeImpStatusText = fsGetSpeakerLineImpedanceSupervisionStatus(lclAmpImpOn, lclAmpImpOnA, lclAmpImpOnB,
                                                                                           lclNeoMaster.DLLReference.ampSupervisionData.ch(i - 1).statusFlags,
                                                                                           lclNeoMaster.DLLReference.ampSupervisionData.ch(i - 1).statusAbFlags,
                                                                                           lclNeoMaster.DLLReference.NeoConfig.deviceInfo.etxFwVer,
                                                                                           lclAmpHasFastMode)
                        ' The measured impedance and deviation cells come back through the last
                        ' two arguments. If they stay empty, no ohm suffix is added below.
                        fsGetSpeakerLineImpedanceMeasureResult(lclAmpImpOn, lclAmpHasFastMode,
                                                           lclNeoMaster.DLLReference.ampSupervisionData.ch(i - 1).accuracy, lclNeoMaster.DLLReference.ampSupervisionData.ch(i - 1).zSense_mean,
                                                           lclNeoMaster.DLLReference.NeoConfig.ampSupervisionConfig.zNominal(i - 1), lcAmpBridgeZText, lcAmpBridgeZDevText)
                        If lclNeoMaster.DLLReference.NeoConfig.ampSupervisionConfig.zCalibrationState IsNot Nothing Then
                            lcAmpBridgeProcess = fsGetSpeakerLineCalibrationResult(lclNeoMaster.DLLReference.NeoConfig.ampSupervisionConfig.zCalibrationState(i - 1))
                        End If

                        ' Line state priority: a calibration result wins over the impedance state,
                        ' which wins over the EOL state. If all three are empty, the cell stays
                        ' blank.
                        If lcAmpBridgeProcess <> String.Empty Then
                            ' The calibration result goes on a second line, after the result label
                            ' and a colon.
                            lcAmpBridgeLineText = My.Resources.StringResources.CalibracionResultado & ":" & vbCrLf & lcAmpBridgeProcess
                        ElseIf lcAmpBridgeImpStatusText <> String.Empty Then
                            lcAmpBridgeLineText = lcAmpBridgeImpStatusText
                        ElseIf lcAmpBridgeEolStatusText <> String.Empty Then
                            lcAmpBridgeLineText = lcAmpBridgeEolStatusText
                        End If

                    End If

                End If

                ' The ohm suffix is only added to non-empty values, so blank cells do not print a
                ' lone unit.
                If lcAmpBridgeZNText <> String.Empty Then
                    ' For example, a zNominal of 8 prints as "8", a space and the ohm
                    ' abbreviation.
                    lcAmpBridgeZNText = lcAmpBridgeZNText & " " & My.Resources.StringResources.OhmAbrv
                End If

                If lcAmpBridgeZNAText <> String.Empty Then
                    lcAmpBridgeZNAText = lcAmpBridgeZNAText & " " & My.Resources.StringResources.OhmAbrv
                End If

                If lcAmpBridgeZNBText <> String.Empty Then
                    lcAmpBridgeZNBText = lcAmpBridgeZNBText & " " & My.Resources.StringResources.OhmAbrv
                End If

                If lcAmpBridgeZText <> String.Empty Then
                    lcAmpBridgeZText = lcAmpBridgeZText & " " & My.Resources.StringResources.OhmAbrv
                End If

                lclRowData.Clear()
                lclRowData.Add(lcAmpBridgeIdText)
                lclRowData.Add(lcAmpBridgeDescriptionText)
                lclRowData.Add(lcAmpBridgeLineText)
                lclRowData.Add(lcAmpBridgeImpMeasureText)
                lclRowData.Add(lcAmpBridgeImpMeasureProtectText)
                lclRowData.Add(lcAmpBridgeZNText)
                lclRowData.Add(lcAmpBridgeZNAText)
                lclRowData.Add(lcAmpBridgeZNBText)
                lclRowData.Add(lcAmpBridgeZText)
                lclRowData.Add(lcAmpBridgeZDevText)
                lclRowData.Add(lcAmpBridgeEOLText)
                ' Rows are stored at i - 1, so the rows follow output id order.
                lclTableContent(i - 1) = lclRowData.ToArray
            Next

            ' This table passes 0 as the seventh argument, and the tolerance table that follows
            ' passes 5.
            pWriteTable(My.Resources.StringResources.LineasDeAltavoces,
                         90,
                         lclTableWidths,
                         lclTableHeaders,
                         lclTableContent,
                         0,
                         0,
                         False,
                         True,
                         True)


            'write the tolerances at the end
            lclTableWidths = {200, 200}
            ' There are two columns, the lower and the upper tolerance, and one row.
            lclTableColCount = lclTableWidths.Length

            lclTableHeaders = {My.Resources.StringResources.ImpTolInf, My.Resources.StringResources.ImpTolSup}

            'Content table:
            iRow = 0
            ' A single row holds both tolerances, so the array has one slot.
            ReDim lclTableContent(0)

            lclRowData.Clear()
            ' Tolerances are printed as stored, followed by a percent sign; for example, 20 gives
            ' "20%".
            lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.ampSupervisionConfig.zLowerTolerance.ToString & "%")
            lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.ampSupervisionConfig.zUpperTolerance.ToString & "%")

            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            ' No title is passed, so the tolerance row follows the speaker line table under its
            ' heading.
            pWriteTable(Nothing, 90,
                           lclTableWidths,
                           lclTableHeaders,
                           lclTableContent,
                           0,
                           5,
                           False,
                           True,
                           True)


            '===============================================================
            'RS232PA
            '===============================================================

            lclTableWidths = {200, 100}
            ' There are two columns, parameter and value. The PA port table has five rows.
            lclTableColCount = lclTableWidths.Length

            lclTableHeaders = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor}

            iRow = 0
            ' ReDim with iRow 0 makes the first slot. Each later row grows the array by one before
            ' it is filled.
            ReDim lclTableContent(iRow)
            lclRowData.Clear()
            lclRowData.Add(My.Resources.StringResources.BaudRate)
            ' baud_rate, parity and mode are used directly as indexes into their option lists.
            lclRowData.Add(COMBO_OPS_SERIAL_PORT_BAUDRATE_PA(lclNeoMaster.DLLReference.NeoConfig.serialPorts.PA.baud_rate))
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            ReDim Preserve lclTableContent(iRow)
            lclRowData.Add(My.Resources.StringResources.Paridad)
            ' parity is used directly as an index into the parity option list.
            lclRowData.Add(COMBO_OPS_SERIAL_PORT_PARITY(lclNeoMaster.DLLReference.NeoConfig.serialPorts.PA.parity))
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            ReDim Preserve lclTableContent(iRow)
            lclRowData.Add(My.Resources.StringResources.BitsDeParada)
            ' stopBits starts at 1 while the option list starts at 0. For example, stopBits 1
            ' reads entry 0 and stopBits 2 reads entry 1.
            lclRowData.Add(COMBO_OPS_SERIAL_PORT_STOPBITS(lclNeoMaster.DLLReference.NeoConfig.serialPorts.PA.stopBits - 1))
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            ReDim Preserve lclTableContent(iRow)
            lclRowData.Add(My.Resources.StringResources.Modo)
            ' The PA mode is used directly as an index into the PA mode list.
            lclRowData.Add(COMBO_OPS_SERIAL_PORT_MODE_PA(lclNeoMaster.DLLReference.NeoConfig.serialPorts.PA.mode))
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            ReDim Preserve lclTableContent(iRow)
            lclRowData.Add(My.Resources.StringResources.VCCModoEspecial)
            ' The VCC mode row shows the active or inactive text from workingInVccMode.
            If lclNeoMaster.DLLReference.NeoConfig.serialPorts.PA.workingInVccMode Then
                lclRowData.Add(My.Resources.StringResources.Activo)
            Else
                lclRowData.Add(My.Resources.StringResources.Inactivo)
            End If
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1
            lclRowData.Clear()

            ' The PA serial port table has its own title. The VA table below reuses the same
            ' widths and headers.
            pWriteTable(My.Resources.StringResources.PuertoSeriePA,
                    50,
                    lclTableWidths,
                    lclTableHeaders,
                    lclTableContent,
                    0,
                    5,
                    False,
                    True,
                    True)


            '===============================================================
            'RS232VA
            '===============================================================

            lclTableWidths = {200, 100}
            lclTableColCount = lclTableWidths.Length

            lclTableHeaders = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor}

            iRow = 0
            ReDim lclTableContent(iRow)
            lclRowData.Clear()
            lclRowData.Add(My.Resources.StringResources.BaudRate)
            ' The VA port uses its own baud rate and mode lists but shares the parity and stop bit
            ' lists with the PA port.
            lclRowData.Add(COMBO_OPS_SERIAL_PORT_BAUDRATE_VA(lclNeoMaster.DLLReference.NeoConfig.serialPorts.VA.baud_rate))
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            ReDim Preserve lclTableContent(iRow)
            lclRowData.Add(My.Resources.StringResources.Paridad)
            lclRowData.Add(COMBO_OPS_SERIAL_PORT_PARITY(lclNeoMaster.DLLReference.NeoConfig.serialPorts.VA.parity))
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            ReDim Preserve lclTableContent(iRow)
            lclRowData.Add(My.Resources.StringResources.BitsDeParada)
            lclRowData.Add(COMBO_OPS_SERIAL_PORT_STOPBITS(lclNeoMaster.DLLReference.NeoConfig.serialPorts.VA.stopBits - 1))
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            ReDim Preserve lclTableContent(iRow)
            lclRowData.Add(My.Resources.StringResources.Modo)
            lclRowData.Add(COMBO_OPS_SERIAL_PORT_MODE_VA(lclNeoMaster.DLLReference.NeoConfig.serialPorts.VA.mode))
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1
            lclRowData.Clear()

            ' The VA port table has four rows; it has no VCC mode row.
            pWriteTable(My.Resources.StringResources.PuertoSerieVA,
                    50,
                    lclTableWidths,
                    lclTableHeaders,
                    lclTableContent,
                    0,
                    5,
                    False,
                    True,
                    True)

            'Write some device global parameters
            lclTableWidths = {150, 150}
            lclTableColCount = lclTableWidths.Length

            lclTableHeaders = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor}

            'Content table:
            iRow = 0
            ReDim lclTableContent(iRow)
            lclRowData.Clear()

            'VLAN DATOS
            'VLAN SONIDO
            lclRowData.Add(My.Resources.StringResources.VLANdatos)
            ' Both VLAN ids are printed as their stored numbers.
            lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.ethConfig.vlan_datos.ToString)
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            ReDim Preserve lclTableContent(iRow)
            lclRowData.Add(My.Resources.StringResources.VLANaudio)
            lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.ethConfig.vlan_audio.ToString)
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            ReDim Preserve lclTableContent(iRow)
            lclRowData.Add(My.Resources.StringResources.HabilitarModoBroadcastSubred)
            ' The subnet broadcast flag is printed as yes or no.
            lclRowData.Add(fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.deviceInfo.enableFlexnetSubnetBroadcast))
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1
            lclRowData.Clear()

            ' The FlexNet table holds the two VLAN rows and the broadcast flag.
            pWriteTable(My.Resources.StringResources.FlexNet,
                    50,
                    lclTableWidths,
                    lclTableHeaders,
                    lclTableContent,
                    0,
                    5,
                    False,
                    True,
                    True)

            lclTableWidths = {150, 150}
            lclTableColCount = lclTableWidths.Length

            lclTableHeaders = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor}

            'Content table:
            iRow = 0
            ' Five fixed rows, indexes 0 to 4, are filled below, so this table needs no ReDim
            ' Preserve.
            ReDim lclTableContent(4)
            lclRowData.Clear()

            'Habilitacion de Microfono en DD de estaciones PA
            'Habilitacion de Microfono en DD de estaciones VA
            'Supervision de PTT
            'Habilitacion de Microfono en Boton de Llamada General
            lclRowData.Add(My.Resources.StringResources.HabilitarDingDongPA)
            ' The five PTT rows print their deviceInfo flags as yes or no.
            lclRowData.Add(fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.deviceInfo.Ptt_ding_dong_in_PA))
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            lclRowData.Add(My.Resources.StringResources.HabilitarDingDongVA)
            lclRowData.Add(fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.deviceInfo.Ptt_ding_dong_in_VA))
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            lclRowData.Add(My.Resources.StringResources.DeshabilitarSupervisionPTT)
            ' This flag is printed without inversion, unlike the loop link row of the advanced
            ' table.
            lclRowData.Add(fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.deviceInfo.Ptt_supervision_disabled))
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            lclRowData.Add(My.Resources.StringResources.PTTEnableAllCallPA)
            lclRowData.Add(fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.deviceInfo.enableAllCallPttPa))
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            lclRowData.Add(My.Resources.StringResources.PTTEnableAllCallVA)
            lclRowData.Add(fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.deviceInfo.enableAllCallPttVa))
            ' The last row does not advance iRow, because the array was sized for exactly these
            ' five rows.
            lclTableContent(iRow) = lclRowData.ToArray

            lclRowData.Clear()

            pWriteTable(My.Resources.StringResources.ConfiguracionMicrofonoPTT,
                    50,
                    lclTableWidths,
                    lclTableHeaders,
                    lclTableContent,
                    0,
                    5,
                    False,
                    True,
                    True)

            '  High Level Settings
            'Write some device global parameters
            lclTableWidths = {150, 150}
            lclTableColCount = lclTableWidths.Length

            lclTableHeaders = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor}

            'Content table:
            iRow = 0
            ReDim lclTableContent(iRow)
            lclRowData.Clear()

            lclRowData.Add(My.Resources.StringResources.HabilitarEcoTriggersUDP)
            ' The advanced table grows one row at a time. With the optional NeoPlus row, it
            ' reaches ten rows, upper bound 9.
            lclRowData.Add(fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.deviceInfo.enableUDPTriggerEcho))
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            ReDim Preserve lclTableContent(iRow)
            lclRowData.Add(My.Resources.StringResources.HabilitarOverridesConMicrofonosPA)
            lclRowData.Add(fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.deviceInfo.enableOverrideWithPAMics))
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            ReDim Preserve lclTableContent(iRow)
            lclRowData.Add(My.Resources.StringResources.DeshabilitarPitidoDelSistema)
            lclRowData.Add(fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.deviceInfo.Disable_system_beep))
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            ReDim Preserve lclTableContent(iRow)
            lclRowData.Add(My.Resources.StringResources.SalvapantallasActivar)
            ' The screensaver enable flag is printed as yes or no; the two brightness rows follow.
            lclRowData.Add(fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.deviceInfo.ScreenSaver.enable))
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            ReDim Preserve lclTableContent(iRow)
            lclRowData.Add(My.Resources.StringResources.SalvapantallasNivelBrilloAlto)
            ' Brightness levels are printed with a spaced percent sign; for example, 80 gives "80
            ' %".
            lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.deviceInfo.ScreenSaver.hiLevel.ToString & " %")
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            ReDim Preserve lclTableContent(iRow)
            lclRowData.Add(My.Resources.StringResources.SalvapantallasNivelBrilloBajo)
            lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.deviceInfo.ScreenSaver.loLevel.ToString & " %")
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            ReDim Preserve lclTableContent(iRow)
            lclRowData.Add(My.Resources.StringResources.ACSIbusMode)
            ' busConfiguredMode indexes COMBO_OPS_ZALROVIO_BUS_MODE directly, so the stored mode
            ' must be a valid index into that list.
            lclRowData.Add(COMBO_OPS_ZALROVIO_BUS_MODE(lclNeoMaster.DLLReference.NeoConfig.zalrovio.busConfiguredMode))
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            ReDim Preserve lclTableContent(iRow)
            lclRowData.Add(My.Resources.StringResources.HabilitarSupervisionEnlaceAudio)
            lclRowData.Add(fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.deviceInfo.enableAudioLinkSupervision))
            lclTableContent(iRow) = lclRowData.ToArray
            iRow += 1

            lclRowData.Clear()
            ' The loop link supervision row exists only for NeoPlus controllers.
            If lclNeoMaster.IsNeoPlus Then
                ' For a NeoPlus controller, the loop link row takes the slot at the current iRow,
                ' which the audio link row already advanced. Other controllers end the table at
                ' the audio link row.
                ReDim Preserve lclTableContent(iRow)
                lclRowData.Add(My.Resources.StringResources.HabilitarSupervisionDeEnlaceBucle)
                ' The configuration stores a disable flag while this row reports the enabled
                ' state, hence the Not.
                lclRowData.Add(fsBool2YesNo(Not lclNeoMaster.DLLReference.NeoConfig.deviceInfo.disableNetworkBackupLinkSupervision))
                lclTableContent(iRow) = lclRowData.ToArray
                lclRowData.Clear()
            End If

            pWriteTable(My.Resources.StringResources.ConfiguracionAvanzada,
                        50,
                        lclTableWidths,
                        lclTableHeaders,
                        lclTableContent,
                        0,
                        5,
                        False,
                        True,
                        True)

        Else
            ' Without a master, no controller tables are written; the extension section still
            ' follows.
            pWriteCrLf(1)

            'If we get here this means that the system controller is porbably not connected or the QuerySystem job has not yet been completed
            pWriteText(My.Resources.StringResources.NoHayNeoMaster, smallFontNormalBlack, 3)
            ' Two line breaks follow the message, as after each fallback text in this method.
            pWriteCrLf(1)
            pWriteCrLf(1)


        End If

        'Then write the extensions
        pdfFile.NewPage()
        ' The extension heading starts a new page and is written whether or not any extension
        ' exists.
        pWriteText(My.Resources.StringResources.Extensiones & ":", baseFontBoldBlack, 1)
        ' There are ten columns, and each extension row below adds exactly ten cells, ending with
        ' the output range.
        lclTableWidths = {50,
                      75,
                      100,
                      60,
                      65,
                      75,
                      90,
                      100,
                      90,
                      60}
        lclTableColCount = lclTableWidths.Length

        lclTableHeaders = {My.Resources.StringResources.FlexNet & " " & My.Resources.StringResources.Id,
                           My.Resources.StringResources.ModeloDeEquipo,
                           My.Resources.StringResources.Ubicación,
                           My.Resources.StringResources.SN,
                           My.Resources.StringResources.SO,
                           My.Resources.StringResources.AP,
                           My.Resources.StringResources.IP,
                           My.Resources.StringResources.DireccionMAC,
                           My.Resources.StringResources.PuertaEnlace,
                           My.Resources.StringResources.Salidas}

        iRow = 0
        ReDim lclTableContent(-1)
        lclRowData.Clear()
        ' This starts False and is set only when the extension list has entries. It then decides
        ' between the extension tables and the no-extensions text.
        deviceHasExtensions = False

        ' Extension tables need both a master and a non-empty flexnetSlaves list; otherwise the
        ' "no extensions" text is written.
        If lclNeoMaster IsNot Nothing AndAlso lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves IsNot Nothing AndAlso lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves.Length > 0 Then
            deviceHasExtensions = True
            ' There is one row per flexnetSlaves entry, written at iExtension.
            ReDim lclTableContent(lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves.Length - 1)
            lcextension = Nothing

            ' Every extension loop in this section walks the master's flexnetSlaves list, so the
            ' table order follows that list, not FlexNet id order.
            For iExtension = 0 To lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves.Length - 1
                ' The result is used without a check, so every id in flexnetSlaves must resolve to
                ' an extension in the system equipment. Each later per-extension loop repeats this
                ' lookup.
                lcextension = Sistema.getEquipmentNEOextensionByFlexnetId(lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves(iExtension).id)
                ' FlexnetId is padded to three digits, so 2 prints as "002", matching the fixed
                ' "001" of the master.
                lclRowData.Add(lcextension.FlexnetId.ToString("000"))
                lclRowData.Add(fsGetScreenModelNamesFromInnerModelNames(lcextension.Model))
                lclRowData.Add(lcextension.DLLReference.NeoConfig.deviceInfo.place)
                lclRowData.Add(lcextension.DLLReference.NeoConfig.deviceInfo.serial)
                lclRowData.Add(lcextension.DLLReference.NeoConfig.deviceInfo.so_ver)
                lclRowData.Add(lcextension.DLLReference.NeoConfig.deviceInfo.ap_ver)
                lclRowData.Add(String.Join(".", lcextension.DLLReference.NeoConfig.ethConfig.ip))
                ' Unlike the master table, extensions check both the MAC and the gateway for
                ' Nothing. A missing value gives an empty cell.
                If lcextension.DLLReference.NeoConfig.deviceInfo.mac IsNot Nothing Then
                    lclRowData.Add(lcextension.DLLReference.NeoConfig.deviceInfo.mac(0).ToString("X2") & ":" &
                               lcextension.DLLReference.NeoConfig.deviceInfo.mac(1).ToString("X2") & ":" &
                               lcextension.DLLReference.NeoConfig.deviceInfo.mac(2).ToString("X2") & ":" &
                               lcextension.DLLReference.NeoConfig.deviceInfo.mac(3).ToString("X2") & ":" &
                               lcextension.DLLReference.NeoConfig.deviceInfo.mac(4).ToString("X2") & ":" &
                               lcextension.DLLReference.NeoConfig.deviceInfo.mac(5).ToString("X2"))
                Else
                    lclRowData.Add("")
                End If
                If lcextension.DLLReference.NeoConfig.ethConfig.gateway IsNot Nothing Then
                    lclRowData.Add(String.Join(".", lcextension.DLLReference.NeoConfig.ethConfig.gateway))
                Else
                    lclRowData.Add("")
                End If
                ' The output range runs from the first to the last global channel; for example,
                ' firstOutputId 5 with 4 outputs gives "5-8".
                lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves(iExtension).firstOutputId.ToString() & "-" & (CUShort(lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves(iExtension).firstOutputId + lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves(iExtension).outputsCount) - 1).ToString())
                ' The row is written at iExtension, and the shared list is cleared after each row
                ' rather than before it.
                lclTableContent(iExtension) = lclRowData.ToArray
                lclRowData.Clear()
            Next

        End If

        If deviceHasExtensions Then

            'Then write advanced table for each extension
            pWriteTable("",
                    100,
                    lclTableWidths,
                    lclTableHeaders,
                    lclTableContent,
                    0,
                    5,
                    False,
                    True,
                    True)

            lcextension = Nothing

            '  High Level Settings
            'Write some device global parameters
            For iExtension = 0 To lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves.Length - 1

                ' The lookup is repeated here and in every later loop, so lcextension always
                ' matches the current flexnetSlaves entry.
                lcextension = Sistema.getEquipmentNEOextensionByFlexnetId(lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves(iExtension).id)

                lclTableWidths = {150, 150}
                lclTableColCount = lclTableWidths.Length

                lclTableHeaders = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor}

                'Content table:
                iRow = 0
                ReDim lclTableContent(iRow)
                lclRowData.Clear()

                ReDim Preserve lclTableContent(iRow)
                lclRowData.Add(My.Resources.StringResources.HabilitarSupervisionEnlaceAudio)
                ' The advanced table of an extension has a single row, its audio link supervision
                ' flag.
                lclRowData.Add(fsBool2YesNo(lcextension.DLLReference.NeoConfig.deviceInfo.enableAudioLinkSupervision))
                lclTableContent(iRow) = lclRowData.ToArray
                lclRowData.Clear()

                ' Extension titles follow one pattern: the three-digit FlexNet id, the screen
                ' model, a dash and the IP, then a line break and the table name.
                pWriteTable(lcextension.FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(lcextension.Model) & " - " & lcextension.IP & vbCrLf & My.Resources.StringResources.ConfiguracionAvanzada,
                        50,
                        lclTableWidths,
                        lclTableHeaders,
                        lclTableContent,
                        0,
                        5,
                        False,
                        True,
                        True)

                ' Only SOCA310N_B1 extensions carry live sources. Their live source table here and
                ' their transmission table below are written for that model alone.
                If lcextension.ModelCode = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.SOCA310N_B1 Then

                    'live sources configuration
                    lclTableWidths = {50, 100, 100, 100}
                    ' There are four columns: live source id, priority level, system volume
                    ' override and volume.
                    lclTableColCount = lclTableWidths.Length

                    lclTableHeaders = {My.Resources.StringResources.Id, My.Resources.StringResources.FuentesLivePrioridadDeFuente, My.Resources.StringResources.FuentesLiveSysVolOverride, My.Resources.StringResources.Volumen}

                    'Content table:
                    iRow = 0
                    ReDim lclTableContent(-1)
                    ' With no live sources, this table is written with headers only, because it
                    ' was emptied just above.
                    If lcextension.DLLReference.NeoConfig.zm_ex.liveSources IsNot Nothing Then
                        ReDim lclTableContent(lcextension.DLLReference.NeoConfig.zm_ex.liveSources.Length - 1)
                        For i As Integer = 0 To lcextension.DLLReference.NeoConfig.zm_ex.liveSources.Length - 1
                            lclRowData.Clear()
                            ' Live source ids are 1-based with two digits; for example, index 0
                            ' gives "01".
                            lclRowData.Add((i + 1).ToString("00"))
                            ' prioLevel goes through CInt before ToString, so the cell shows its
                            ' numeric value.
                            lclRowData.Add(CInt(lcextension.DLLReference.NeoConfig.zm_ex.liveSources(i).prioLevel).ToString())
                            lclRowData.Add(fsBool2YesNo(lcextension.DLLReference.NeoConfig.zm_ex.liveSources(i).overridesSysVol))
                            lclRowData.Add(lcextension.DLLReference.NeoConfig.zm_ex.liveSources(i).volume.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                            ' Rows are stored at the live source index i, so the array is filled
                            ' without gaps.
                            lclTableContent(i) = lclRowData.ToArray
                        Next
                    End If

                    pWriteTable(lcextension.FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(lcextension.Model) & " - " & lcextension.IP & vbCrLf & My.Resources.StringResources.FuentesLive,
                            50,
                            lclTableWidths,
                            lclTableHeaders,
                            lclTableContent,
                            0,
                            5,
                            False,
                            True,
                            True)

                End If
            Next

            'write the amplifier outputs of each extension
            For iExtension As Integer = 0 To lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves.Length - 1

                lcextension = Sistema.getEquipmentNEOextensionByFlexnetId(lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves(iExtension).id)

                iRow = 0
                ReDim lclTableContent(-1)
                lclRowData.Clear()
                ' These widths match the master output table except for the EQ column, which is 35
                ' wide here instead of 30.
                lclTableWidths = {40, 100, 100, 120, 50, 40, 60, 35, 75, 75, 100}
                lclTableColCount = lclTableWidths.Length

                lclTableHeaders = {My.Resources.StringResources.Id,
                                   My.Resources.StringResources.Dispositivo,
                                   My.Resources.StringResources.Nombre,
                                   My.Resources.StringResources.Descripcion,
                                   My.Resources.StringResources.Volumen,
                                   My.Resources.StringResources.Mute,
                                   My.Resources.StringResources.Loudness,
                                   My.Resources.StringResources.Eq,
                                   My.Resources.StringResources.SupervisionAmplificador,
                                   My.Resources.StringResources.EsReserva,
                                   My.Resources.StringResources.CanalReserva}
                ' Without zm_ex.outputs, the table is written with headers only and no delay
                ' column.
                If lcextension.DLLReference.NeoConfig.zm_ex.outputs IsNot Nothing Then

                    Dim lclShowOutputDelay As Boolean = False
                    ' The delay column is added only for four-output extensions whose delay array
                    ' has exactly four entries. Widths and headers grow together, and every row
                    ' below adds one extra cell while lclShowOutputDelay is set, so the cell count
                    ' keeps matching the headers.
                    If lcextension.DLLReference.NeoConfig.deviceInfo.outputsCount = 4 AndAlso
                        lcextension.DLLReference.NeoConfig.adau.outputDelay.valueMs IsNot Nothing AndAlso
                        lcextension.DLLReference.NeoConfig.adau.outputDelay.valueMs.Length = 4 Then
                        ' ReDim Preserve arr(arr.Length) adds one slot at the end and keeps the
                        ' rest; for example, 11 widths become 12, and the last one is set next.
                        ReDim Preserve lclTableWidths(lclTableWidths.Length)
                        ' The added delay column is 75 wide, and the matching header is set on the
                        ' next lines.
                        lclTableWidths(lclTableWidths.Length - 1) = 75
                        ReDim Preserve lclTableHeaders(lclTableHeaders.Length)
                        lclTableHeaders(lclTableHeaders.Length - 1) = My.Resources.StringResources.SalidaRetardoMs
                        lclShowOutputDelay = True
                    End If

                    ' The array is sized by the extension's outputsCount; rows are taken from
                    ' zm_ex.outputs in order.
                    ReDim lclTableContent(lcextension.DLLReference.NeoConfig.deviceInfo.outputsCount - 1)
                    ' Rows are read from zm_ex.outputs by index, and iRow advances with iOutput.
                    ' zm_ex.outputs must therefore hold no more entries than outputsCount.
                    For iOutput As Integer = 0 To lcextension.DLLReference.NeoConfig.zm_ex.outputs.Length - 1
                        lclRowData.Clear()
                        Dim lcBackupStateText As String = String.Empty
                        Dim lcBackupState As Boolean = False
                        Dim lcBackupForChId As UShort = 0
                        Dim lcOutputChId As UShort = 0
                        Dim lcExOutput As MELDAREL.Device.NEO240EN.sT_EX_OUTPUT_STATUS = lcextension.DLLReference.NeoConfig.zm_ex.outputs(iOutput)
                        ' The device cell puts the three-digit FlexNet id, the screen model and
                        ' the IP on one line, while master rows put the IP on a second line.
                        lcBackupStateText = lcextension.FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(lcextension.Model) & " " & lcextension.IP
                        lcBackupState = lcExOutput.isBackupCh
                        lcBackupForChId = lcExOutput.bkpChannel
                        ' bkpChannel is the extension's local channel number, so it is shifted to
                        ' the global channel number before printing. For example,
                        ' FirstOutputChannelId 9 with bkpChannel 2 gives 10. A value of 0 is left
                        ' alone and still means no backup channel.
                        If lcBackupForChId > 0 Then
                            lcBackupForChId = CUShort(lcBackupForChId + lcextension.FirstOutputChannelId - 1)
                        End If
                        ' This is the global channel id of the output. For example,
                        ' FirstOutputChannelId 9 and iOutput 0 give 9, and iOutput 3 gives 12.
                        lcOutputChId = CUShort(lcextension.FirstOutputChannelId + iOutput)
                        ' The id is the global channel printed with four digits; for example, 12
                        ' gives "0012".
                        lclRowData.Add(lcOutputChId.ToString("0000"))
                        lclRowData.Add(lcBackupStateText)
                        ' Name, description, gain, mute, loudness and EQ flag come from the
                        ' master's zm.outputs at the global id minus one. Supervision and backup
                        ' state come from the extension's own arrays at the local index. Both
                        ' lists must therefore hold this channel.
                        lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.zm.outputs(lcOutputChId - 1).name)
                        lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.zm.outputs(lcOutputChId - 1).desc)
                        lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.zm.outputs(lcOutputChId - 1).gain.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                        lclRowData.Add(fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.zm.outputs(lcOutputChId - 1).mute))
                        lclRowData.Add(fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.zm.outputs(lcOutputChId - 1).loudness))
                        lclRowData.Add(fsBool2YesNo(lclNeoMaster.DLLReference.NeoConfig.zm.outputs(lcOutputChId - 1).equalizer))
                        ' Amplifier supervision is read from the extension's own chEnable at the
                        ' local index iOutput.
                        lclRowData.Add(fsBool2YesNo(lcextension.DLLReference.NeoConfig.ampSupervisionConfig.chEnable(iOutput)))
                        lclRowData.Add(fsBool2YesNo(lcBackupState))
                        ' The backup channel cell follows the master rule: N/A for a backup
                        ' channel, the none text for 0, and otherwise the global channel number
                        ' computed above.
                        If lcBackupState Then
                            lclRowData.Add(My.Resources.StringResources.NA)
                        ElseIf lcBackupForChId = 0 Then
                            lclRowData.Add(My.Resources.StringResources.Ninguno)
                        Else
                            lclRowData.Add(My.Resources.StringResources.Canal & " " & lcBackupForChId.ToString())
                        End If
                        If lclShowOutputDelay Then
                            ' The delay is read at the local index iOutput and converted to text
                            ' as stored.
                            lclRowData.Add(CStr(lcextension.DLLReference.NeoConfig.adau.outputDelay.valueMs(iOutput)))
                        End If
                        lclTableContent(iRow) = lclRowData.ToArray
                        iRow += 1
                    Next
                End If

                ' The output table is written for every extension, with headers only when it has
                ' no outputs.
                pWriteTable(lcextension.FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(lcextension.Model) & " - " & lcextension.IP & vbCrLf & My.Resources.StringResources.SalidasDeAmplificacion,
                        100,
                        lclTableWidths,
                        lclTableHeaders,
                        lclTableContent,
                        0,
                        5,
                        False,
                        True,
                        True)
            Next

            'write the EQs of the outputs of each extension
            For iExtension As Integer = 0 To lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves.Length - 1

                lcextension = Sistema.getEquipmentNEOextensionByFlexnetId(lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves(iExtension).id)

                lclTableWidths = {25, 100, 50, 50, 50, 100, 100, 100, 100, 100}
                lclTableColCount = lclTableWidths.Length

                lclTableHeaders = {String.Empty, My.Resources.StringResources.EqFilter,
                       My.Resources.StringResources.Freq, My.Resources.StringResources.Q, My.Resources.StringResources.Gain,
                       My.Resources.StringResources.EqFilterIIRCoefficientB0, My.Resources.StringResources.EqFilterIIRCoefficientB1, My.Resources.StringResources.EqFilterIIRCoefficientB2,
                       My.Resources.StringResources.EqFilterIIRCoefficientA1, My.Resources.StringResources.EqFilterIIRCoefficientA2}
                If lcextension.DLLReference.NeoConfig.zm_ex.outputs IsNot Nothing Then
                    For iOutput As Integer = 0 To lcextension.DLLReference.NeoConfig.zm_ex.outputs.Length - 1
                        Dim lcExOutput As MELDAREL.Device.NEO240EN.sT_EX_OUTPUT_STATUS = lcextension.DLLReference.NeoConfig.zm_ex.outputs(iOutput)
                        ' This is the global id, used for the master's EQ flag and for the table
                        ' title; for example, FirstOutputChannelId 9 and iOutput 1 give 10.
                        Dim lcOutputChId As Integer = lcextension.FirstOutputChannelId + iOutput
                        'Content table:
                        iRow = 0
                        ' The EQ enable flag is read from the master's output entry for the global
                        ' id. The bars themselves come from the extension's own outProc at localId
                        ' - 1.
                        If lclNeoMaster.DLLReference.NeoConfig.zm.outputs(lcOutputChId - 1).equalizer Then
                            ' Seven bar rows are prepared for each equalized extension output, one
                            ' per bar.
                            ReDim lclTableContent(6)
                            Dim lcOutputCh As MELDAREL.Device.NEO240EN.sNEO240EN_OUT_CHANNEL_CONFIG = lcextension.DLLReference.NeoConfig.adau.outProc(lcExOutput.localId - 1)
                            For barIdx = 0 To 6
                                lclRowData.Clear()
                                Dim lcEqBar As MELDAREL.Device.NEO240EN.sNEO240EN_EQ_BAR = lcOutputCh.eq_bar(barIdx)
                                Dim textDataAux3 As String = String.Empty
                                Dim noEqBarText As Boolean = False
                                Dim noTextFreqQBoost As Boolean = False
                                lclRowData.Add((barIdx + 1).ToString)
                                ' The filter labels and the three cell layouts are the same as in
                                ' the master output equalizer table.
                                Select Case lcEqBar.type
                                    Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_OFF
                                        textDataAux3 = My.Resources.StringResources.EqFilterNone
                                        noEqBarText = True
                                    Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_PK
                                        textDataAux3 = My.Resources.StringResources.EqFilterPeaking
                                    Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_LP
                                        textDataAux3 = My.Resources.StringResources.EqFilterLowPass
                                    Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_HP
                                        textDataAux3 = My.Resources.StringResources.EqFilterHighPass
                                    Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_LS
                                        textDataAux3 = My.Resources.StringResources.EqFilterLowShelf
                                    Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_HS
                                        textDataAux3 = My.Resources.StringResources.EqFilterHighShelf
                                    Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_BUTTERWORTH_LP
                                        textDataAux3 = My.Resources.StringResources.EqFilterLowPassButterworth
                                    Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_BUTTERWORTH_HP
                                        textDataAux3 = My.Resources.StringResources.EqFilterHighPassButterworth
                                    Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_IIR_PROVIDED
                                        textDataAux3 = My.Resources.StringResources.EqFilterIIRCoefficient
                                        noTextFreqQBoost = True
                                    Case MELDAREL.Device.NEO240EN.EQ_BAR_TYPE.EQ_FILTER_BP
                                End Select
                                lclRowData.Add(textDataAux3)
                                If Not noEqBarText And Not noTextFreqQBoost Then
                                    lclRowData.Add(lcEqBar.freq.ToString & " " & My.Resources.StringResources.Hz)
                                    lclRowData.Add(lcEqBar.Q_Slope.ToString)
                                    lclRowData.Add(lcEqBar.boost.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                                Else
                                    lclRowData.Add(String.Empty)
                                    lclRowData.Add(String.Empty)
                                    lclRowData.Add(String.Empty)
                                End If
                                If Not noEqBarText And noTextFreqQBoost Then
                                    lclRowData.Add(lcEqBar.coef(0).ToString("0.00000000"))
                                    lclRowData.Add(lcEqBar.coef(1).ToString("0.00000000"))
                                    lclRowData.Add(lcEqBar.coef(2).ToString("0.00000000"))
                                    lclRowData.Add(lcEqBar.coef(3).ToString("0.00000000"))
                                    lclRowData.Add(lcEqBar.coef(4).ToString("0.00000000"))
                                Else
                                    lclRowData.Add(String.Empty)
                                    lclRowData.Add(String.Empty)
                                    lclRowData.Add(String.Empty)
                                    lclRowData.Add(String.Empty)
                                    lclRowData.Add(String.Empty)
                                End If
                                lclTableContent(iRow) = lclRowData.ToArray
                                iRow += 1
                            Next

                            ' The title puts the extension header first, then the global output id
                            ' on the second line.
                            pWriteTable(lcextension.FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(lcextension.Model) & " - " & lcextension.IP & vbCrLf &
                                        My.Resources.StringResources.SalidaDeAmplificación & " " & lcOutputChId.ToString() & " - " & My.Resources.StringResources.Ecualizador,
                                   100,
                                   lclTableWidths,
                                   lclTableHeaders,
                                   lclTableContent,
                                   0,
                                   5,
                                   False,
                                   True,
                                   True)
                        End If
                    Next
                End If
            Next

            'write the live sources transmission configuration of each extension
            For iExtension As Integer = 0 To lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves.Length - 1

                lcextension = Sistema.getEquipmentNEOextensionByFlexnetId(lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves(iExtension).id)

                If lcextension.ModelCode = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.SOCA310N_B1 Then

                    lclTableWidths = {150, 100}
                    ' There are two columns, parameter and value: two fixed rows, then one row per
                    ' live source.
                    lclTableColCount = lclTableWidths.Length

                    lclTableHeaders = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor}

                    'Content table:
                    iRow = 0
                    If lcextension.DLLReference.NeoConfig.zm_ex.liveSources IsNot Nothing Then

                        ' The table has two fixed rows (private mode and bundle) plus one per live
                        ' source. For example, 3 live sources give upper bound 4 and five rows.
                        ' Live source i is written at index 2 + i.
                        ReDim lclTableContent(1 + lcextension.DLLReference.NeoConfig.zm_ex.liveSources.Length)

                        lclRowData.Clear()
                        lclRowData.Add(My.Resources.StringResources.ModoPrivado)
                        If lcextension.DLLReference.NeoConfig.zm_ex.liveSourceTxPrivateMode Then
                            lclRowData.Add(My.Resources.StringResources.Habilitado)
                        Else
                            lclRowData.Add(My.Resources.StringResources.Deshabilitado)
                        End If
                        lclTableContent(0) = lclRowData.ToArray

                        lclRowData.Clear()
                        lclRowData.Add(My.Resources.StringResources.BundleDeTransmision)
                        ' The transmission bundle is printed as its stored number.
                        lclRowData.Add(lcextension.DLLReference.NeoConfig.zm_ex.liveSourceTxBundle.ToString())
                        lclTableContent(1) = lclRowData.ToArray


                        For i As Integer = 0 To lcextension.DLLReference.NeoConfig.zm_ex.liveSources.Length - 1
                            lclRowData.Clear()
                            lclRowData.Add(My.Resources.StringResources.FuenteLive & " " & (i + 1).ToString())
                            ' txDisabled is turned into text: when it is set, the row shows the
                            ' disabled text.
                            If lcextension.DLLReference.NeoConfig.zm_ex.liveSources(i).txDisabled Then
                                lclRowData.Add(My.Resources.StringResources.Deshabilitada)
                            Else
                                lclRowData.Add(My.Resources.StringResources.Habilitada)
                            End If
                            lclTableContent(1 + 1 + i) = lclRowData.ToArray
                        Next

                    End If

                    ' The title is chosen by the project type, not by the extension model.
                    If Sistema.isNeoPlusProject Then
                        pWriteTable(lcextension.FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(lcextension.Model) & " - " & lcextension.IP & vbCrLf & My.Resources.StringResources.AES67Transmision,
                                50,
                                lclTableWidths,
                                lclTableHeaders,
                                lclTableContent,
                                0,
                                5,
                                False,
                                True,
                                True)
                    Else
                        pWriteTable(lcextension.FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(lcextension.Model) & " - " & lcextension.IP & vbCrLf & My.Resources.StringResources.CobranetDifusion,
                                50,
                                lclTableWidths,
                                lclTableHeaders,
                                lclTableContent,
                                0,
                                5,
                                False,
                                True,
                                True)
                    End If

                End If
            Next

            'write the state outputs configuration for each extension
            For iExtension As Integer = 0 To lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves.Length - 1

                lcextension = Sistema.getEquipmentNEOextensionByFlexnetId(lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves(iExtension).id)

                'first the state output display mode
                lclTableWidths = {200}
                lclTableColCount = lclTableWidths.Length

                lclTableHeaders = {My.Resources.StringResources.SalidaMonitorDeEstadoConfig}

                'Content table:
                iRow = 0
                ReDim lclTableContent(0)

                lclRowData.Clear()
                ' The extension uses the same display mode mapping, 0 to 3, as the master. Any
                ' other value gives an empty cell.
                Select Case lcextension.DLLReference.NeoConfig.eci.statusOutFLTDISMode
                    Case 0
                        lclRowData.Add(My.Resources.StringResources.SalidaMonitorDeEstadoConfigDISsteadyFLTblink)
                    Case 1
                        lclRowData.Add(My.Resources.StringResources.SalidaMonitorDeEstadoConfigDISsteadyFLToff)
                    Case 2
                        lclRowData.Add(My.Resources.StringResources.SalidaMonitorDeEstadoConfigFLTsteadyDISblink)
                    Case 3
                        lclRowData.Add(My.Resources.StringResources.SalidaMonitorDeEstadoConfigFLTsteadyDISoff)
                    Case Else
                        lclRowData.Add(String.Empty)
                End Select
                lclTableContent(iRow) = lclRowData.ToArray

                ' The display mode table passes 0 as the seventh argument, and the NC mode table
                ' that follows passes 5.
                pWriteTable(lcextension.FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(lcextension.Model) & " - " & lcextension.IP & vbCrLf & My.Resources.StringResources.SalidasDeEstado,
                         50,
                         lclTableWidths,
                         lclTableHeaders,
                         lclTableContent,
                         0,
                         0,
                         False,
                         True,
                         True)

                'then the state output NC mode
                lclTableWidths = {200}
                lclTableColCount = lclTableWidths.Length

                lclTableHeaders = {My.Resources.StringResources.SalidaMonitorDeEstadoModoNC}

                'Content table:
                iRow = 0
                ReDim lclTableContent(0)

                lclRowData.Clear()
                ' The extension's normally closed flag is printed as yes or no, with no title,
                ' under the display mode table.
                lclRowData.Add(fsBool2YesNo(lcextension.DLLReference.NeoConfig.eci.statusOutNormallyClosed))
                lclTableContent(iRow) = lclRowData.ToArray

                pWriteTable(
                         Nothing,
                         50,
                         lclTableWidths,
                         lclTableHeaders,
                         lclTableContent,
                         0,
                         5,
                         False,
                         True,
                         True)

            Next

            'now do the state inputs tables
            'write the state inputs ECI related tables
            For iExtension As Integer = 0 To lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves.Length - 1

                lcextension = Sistema.getEquipmentNEOextensionByFlexnetId(lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves(iExtension).id)

                'table for general/emergency, each zone and the power supervision
                lclTableWidths = {150, 100, 100, 100, 100}
                ' There are five columns, one fewer than in the master's status input table,
                ' because there is no enable column.
                lclTableColCount = lclTableWidths.Length

                ' Extension status inputs have no enable column, so these rows have five cells.
                lclTableHeaders = {My.Resources.StringResources.Descripcion, My.Resources.StringResources.Linea, My.Resources.StringResources.Fallo, My.Resources.StringResources.Supervision, My.Resources.StringResources.NCMode}

                'Content table:
                iRow = 0
                ReDim lclTableContent(-1)
                lclRowData.Clear()

                Dim lclEciZoneText As String = String.Empty
                Dim lclEciZoneStatusText As String = String.Empty
                Dim lclEciZoneFaultText As String = String.Empty
                Dim lclEciZoneSupervisionText As String = String.Empty
                Dim lclEciZoneNcText As String = String.Empty

                lcNextension = lcextension

                ' The count comes from the master's flexnetSlaves entry, not from the extension's
                ' deviceInfo. The layout is the same as the master's status input table, outputs
                ' count + 6 rows. For example, 4 outputs give 10 rows with zones 1 to 4 at loop
                ' values 3 to 6.
                Dim lcExtensionOutCount As Byte = lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves(iExtension).outputsCount
                ' ReDim with count + 5 gives count + 6 slots, one for each loop value from 1 to
                ' count + 6.
                ReDim lclTableContent(lcExtensionOutCount + 5)
                For i As Integer = 1 To lcExtensionOutCount + 6
                    lclEciZoneText = String.Empty
                    lclEciZoneStatusText = String.Empty
                    lclEciZoneFaultText = String.Empty
                    lclEciZoneSupervisionText = String.Empty
                    lclEciZoneNcText = String.Empty

                    Select Case i
                        Case = 1
                            'general
                            lclEciZoneText = My.Resources.StringResources.Reset.ToUpper
                            lclEciZoneSupervisionText = fsBool2YesNo(lcNextension.DLLReference.NeoConfig.eci.generalFltEnable)
                            lclEciZoneNcText = fsBool2YesNo(lcNextension.DLLReference.NeoConfig.eci.generalNCMode)
                            If Sistema.WorkMode = Sys.WorkingMode.Normal AndAlso lcNextension.DLLReference.NeoConfig.eci.generalFltEnable Then
                                lclEciZoneStatusText = fsGetCieLineText(lcNextension.DLLReference.NeoConfig.eci.RST_status)
                                lclEciZoneFaultText = fsGetCieFaultText(lcNextension.DLLReference.NeoConfig.eci.RST_status)
                            End If
                        Case = 2
                            lclEciZoneText = My.Resources.StringResources.Emergencia.ToUpper
                            lclEciZoneSupervisionText = fsBool2YesNo(lcNextension.DLLReference.NeoConfig.eci.generalFltEnable)
                            lclEciZoneNcText = fsBool2YesNo(lcNextension.DLLReference.NeoConfig.eci.generalNCMode)
                            If Sistema.WorkMode = Sys.WorkingMode.Normal AndAlso lcNextension.DLLReference.NeoConfig.eci.generalFltEnable Then
                                lclEciZoneStatusText = fsGetCieLineText(lcNextension.DLLReference.NeoConfig.eci.EMG_status)
                                lclEciZoneFaultText = fsGetCieFaultText(lcNextension.DLLReference.NeoConfig.eci.EMG_status)
                            End If
                        Case 3 To lcExtensionOutCount + 2
                            lclEciZoneText = My.Resources.StringResources.Zona.ToUpper & " " & (i - 2).ToString()
                            ' The extension's zonal arrays are read at i - 3, so each must hold at
                            ' least as many values as the slave entry's outputsCount.
                            lclEciZoneSupervisionText = fsBool2YesNo(lcNextension.DLLReference.NeoConfig.eci.zonalFltEnable(i - 3))
                            lclEciZoneNcText = fsBool2YesNo(lcNextension.DLLReference.NeoConfig.eci.zonalNCMode(i - 3))
                            If Sistema.WorkMode = Sys.WorkingMode.Normal AndAlso lcNextension.DLLReference.NeoConfig.eci.zonalFltEnable(i - 3) Then
                                lclEciZoneStatusText = fsGetCieLineText(lcNextension.DLLReference.NeoConfig.eci.Zx_status(i - 3))
                                lclEciZoneFaultText = fsGetCieFaultText(lcNextension.DLLReference.NeoConfig.eci.Zx_status(i - 3))
                            End If
                        Case = lcExtensionOutCount + 3
                            lclEciZoneText = My.Resources.StringResources.FalloAC
                            lclEciZoneSupervisionText = fsBool2YesNo(lcNextension.DLLReference.NeoConfig.powerConfig.main_supervision)
                            If Sistema.WorkMode = Sys.WorkingMode.Normal AndAlso lcNextension.DLLReference.NeoConfig.powerConfig.main_supervision Then
                                If lcNextension.DLLReference.NeoConfig.powerConfig.main_error Then
                                    lclEciZoneStatusText = My.Resources.StringResources.Fallo
                                    lclEciZoneFaultText = My.Resources.StringResources.Fallo
                                Else
                                    ' An AC OK state leaves the fault cell at its blank start
                                    ' value; the battery and DC rows below do the same.
                                    lclEciZoneStatusText = My.Resources.StringResources.Ok
                                End If
                            End If
                        Case = lcExtensionOutCount + 4
                            lclEciZoneText = My.Resources.StringResources.FalloBateria
                            lclEciZoneSupervisionText = fsBool2YesNo(lcNextension.DLLReference.NeoConfig.powerConfig.batt_supervision)
                            If Sistema.WorkMode = Sys.WorkingMode.Normal AndAlso lcNextension.DLLReference.NeoConfig.powerConfig.batt_supervision Then
                                If lcNextension.DLLReference.NeoConfig.powerConfig.batt_error Then
                                    lclEciZoneStatusText = My.Resources.StringResources.Fallo
                                    lclEciZoneFaultText = My.Resources.StringResources.Fallo
                                Else
                                    lclEciZoneStatusText = My.Resources.StringResources.Ok
                                End If
                            End If
                        Case = lcExtensionOutCount + 5
                            lclEciZoneText = My.Resources.StringResources.FalloDC
                            lclEciZoneSupervisionText = fsBool2YesNo(lcNextension.DLLReference.NeoConfig.powerConfig.chg_supervision)
                            If Sistema.WorkMode = Sys.WorkingMode.Normal AndAlso lcNextension.DLLReference.NeoConfig.powerConfig.chg_supervision Then

                                If lcNextension.DLLReference.NeoConfig.powerConfig.chg_error Then
                                    lclEciZoneStatusText = My.Resources.StringResources.Fallo
                                    lclEciZoneFaultText = My.Resources.StringResources.Fallo
                                Else
                                    lclEciZoneStatusText = My.Resources.StringResources.Ok
                                End If
                            End If
                        Case = lcExtensionOutCount + 6
                            lclEciZoneText = My.Resources.StringResources.InternalAcDcPower
                            ' The internal power row follows the master rule: in Normal mode, it
                            ' shows OK, the fault texts or blanks depending on
                            ' internalAcDcIMonitor and the two input error flags.
                            lclEciZoneSupervisionText = fsBool2YesNo(lcNextension.DLLReference.NeoConfig.powerConfig.internalAcDcIMonitor)
                            If Sistema.WorkMode = Sys.WorkingMode.Normal Then
                                If lcNextension.DLLReference.NeoConfig.powerConfig.internalAcDcIMonitor Then
                                    If lcNextension.DLLReference.NeoConfig.powerConfig.ac_pwr_input_error OrElse
                                        lcNextension.DLLReference.NeoConfig.powerConfig.dc_pwr_input_error Then
                                        lclEciZoneStatusText = My.Resources.StringResources.Fallo
                                        If lcNextension.DLLReference.NeoConfig.powerConfig.ac_pwr_input_error AndAlso
                                            lcNextension.DLLReference.NeoConfig.powerConfig.dc_pwr_input_error Then
                                            lclEciZoneFaultText = My.Resources.StringResources.InternalAcDcPowerErrorACDC
                                        ElseIf lcNextension.DLLReference.NeoConfig.powerConfig.ac_pwr_input_error Then
                                            lclEciZoneFaultText = My.Resources.StringResources.InternalAcDcPowerErrorAC
                                        ElseIf lcNextension.DLLReference.NeoConfig.powerConfig.dc_pwr_input_error Then
                                            lclEciZoneFaultText = My.Resources.StringResources.InternalAcDcPowerErrorDC
                                        End If
                                    Else
                                        lclEciZoneStatusText = My.Resources.StringResources.Ok
                                        lclEciZoneFaultText = String.Empty
                                    End If
                                Else
                                    lclEciZoneStatusText = String.Empty
                                    lclEciZoneFaultText = String.Empty
                                End If
                            End If

                    End Select

                    lclRowData.Clear()
                    lclRowData.Add(lclEciZoneText)
                    lclRowData.Add(lclEciZoneStatusText)
                    lclRowData.Add(lclEciZoneFaultText)
                    lclRowData.Add(lclEciZoneSupervisionText)
                    lclRowData.Add(lclEciZoneNcText)
                    ' Rows are stored at i - 1 with five cells each, in header order.
                    lclTableContent(i - 1) = lclRowData.ToArray
                Next

                lcNextension = Nothing

                ' The status input table is written for every extension, after the reference to
                ' the alias has been cleared.
                pWriteTable(lcextension.FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(lcextension.Model) & " - " & lcextension.IP & vbCrLf & My.Resources.StringResources.EntradasDeEstado,
                         50,
                         lclTableWidths,
                         lclTableHeaders,
                         lclTableContent,
                         0,
                         5,
                         False,
                         True,
                         True)

            Next

            'write the speaker lines of each extension
            For iExtension As Integer = 0 To lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves.Length - 1

                lcextension = Sistema.getEquipmentNEOextensionByFlexnetId(lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves(iExtension).id)

                lclTableWidths = {50, 100, 100, 75, 75, 75, 75, 75, 75, 75, 75}
                lclTableColCount = lclTableWidths.Length

                ' These headers and widths are the same as in the master speaker line table, so
                ' every row adds eleven cells.
                lclTableHeaders = {My.Resources.StringResources.Id, My.Resources.StringResources.Descripcion, My.Resources.StringResources.EstadoDeLinea, My.Resources.StringResources.ImpMed, My.Resources.StringResources.ImpMedProt, My.Resources.StringResources.ImpedanciaNominal, My.Resources.StringResources.ImpedanciaNominal & " " & My.Resources.StringResources.letraA, My.Resources.StringResources.ImpedanciaNominal & " " & My.Resources.StringResources.letraB, My.Resources.StringResources.Impedancia, My.Resources.StringResources.ImpDesv, My.Resources.StringResources.EOL}

                'Content table:
                iRow = 0
                ReDim lclTableContent(-1)
                lclRowData.Clear()

                Dim lcAmpBridgeIdText As String = String.Empty
                Dim lcAmpBridgeDescriptionText As String = String.Empty
                Dim lcAmpBridgeLineText As String = String.Empty
                Dim lcAmpBridgeEolStatusText As String = String.Empty
                Dim lcAmpBridgeImpStatusText As String = String.Empty
                Dim lcAmpBridgeProcess As String = String.Empty
                Dim lcAmpBridgeImpMeasureText As String = String.Empty
                Dim lcAmpBridgeImpMeasureProtectText As String = String.Empty
                Dim lcAmpBridgeZNText As String = String.Empty 'nominal impedance
                Dim lcAmpBridgeZNAText As String = String.Empty 'nominal impedance a
                Dim lcAmpBridgeZNBText As String = String.Empty 'nominal impedance b
                Dim lcAmpBridgeZText As String = String.Empty
                Dim lcAmpBridgeZDevText As String = String.Empty
                Dim lcAmpBridgeEOLText As String = String.Empty

                Dim lclAmpImpOn As Boolean = False
                Dim lclAmpImpOnA As Boolean = False
                Dim lclAmpImpOnB As Boolean = False
                Dim lclAmpHasFastMode As Boolean = False

                ' The channel count comes from the master's slave entry. zm_ex.outputs and the
                ' extension's supervision and EOL arrays must hold at least that many entries.
                Dim lcAmpChCnt As Byte = lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves(iExtension).outputsCount
                ' A count of 0 makes ReDim(-1), an empty table, and the loop from 1 to 0 does not
                ' run.
                ReDim lclTableContent(lcAmpChCnt - 1)

                Dim lclEolLines As Byte

                For i As Integer = 1 To lcAmpChCnt
                    lclEolLines = 0

                    ' The printed id is global; for example, FirstOutputChannelId 9 with i 1 gives
                    ' "0009". The description is read from the master's outputs at that global id
                    ' minus one.
                    lcAmpBridgeIdText = String.Format("{0:0000}", (i + lcextension.FirstOutputChannelId - 1))
                    lcAmpBridgeDescriptionText = lclNeoMaster.DLLReference.NeoConfig.zm.outputs(i - 1 + lcextension.FirstOutputChannelId - 1).desc

                    lcAmpBridgeLineText = String.Empty
                    lcAmpBridgeImpMeasureText = String.Empty
                    lcAmpBridgeImpMeasureProtectText = String.Empty
                    lcAmpBridgeZNText = String.Empty
                    lcAmpBridgeZNAText = String.Empty
                    lcAmpBridgeZNBText = String.Empty
                    lcAmpBridgeZText = String.Empty
                    lcAmpBridgeZDevText = String.Empty
                    lcAmpBridgeEOLText = String.Empty

                    ' The backup flag comes from the extension's local output list at index i - 1.
                    If lcextension.DLLReference.NeoConfig.zm_ex.outputs(i - 1).isBackupCh Then
                        lcAmpBridgeLineText = My.Resources.StringResources.EstadoSupImpEsBkpCh

                    Else
                        ' The extension's supervision arrays are read at the local index i - 1,
                        ' unlike the description, which uses the global id.
                        lclAmpImpOn = lcextension.DLLReference.NeoConfig.ampSupervisionConfig.lineZmeasEnable(i - 1)
                        lclAmpImpOnA = lcextension.DLLReference.NeoConfig.ampSupervisionConfig.lineAbModeEnable(i - 1)
                        lclAmpImpOnB = lcextension.DLLReference.NeoConfig.ampSupervisionConfig.lineClassAModeEnable(i - 1)

                        If lcextension.DLLReference.NeoConfig.lineSupervisor.eol(i - 1).enableA Then
                            lclEolLines = lclEolLines + 1
                        End If

                        If lcextension.DLLReference.NeoConfig.lineSupervisor.eol(i - 1).enableB Then
                            lclEolLines = lclEolLines + 2
                        End If

                        If lclAmpImpOn And Not lclAmpImpOnA And Not lclAmpImpOnB Then
                            lcAmpBridgeImpMeasureText = My.Resources.StringResources.ImpMedSingleLine

                        ElseIf lclAmpImpOn And lclAmpImpOnA And Not lclAmpImpOnB Then
                            lcAmpBridgeImpMeasureText = My.Resources.StringResources.ImpMedAyB

                        ElseIf lclAmpImpOn And Not lclAmpImpOnA And lclAmpImpOnB Then
                            lcAmpBridgeImpMeasureText = My.Resources.StringResources.ImpMedClaseA

                        Else
                            lcAmpBridgeImpMeasureText = My.Resources.StringResources.Deshabilitado

                        End If

                        If lclAmpImpOn And lcextension.DLLReference.NeoConfig.ampSupervisionConfig.lineProtectEnable(i - 1) Then
                            lcAmpBridgeImpMeasureProtectText = My.Resources.StringResources.Habilitado
                        ElseIf lclAmpImpOn Then
                            lcAmpBridgeImpMeasureProtectText = My.Resources.StringResources.Deshabilitado
                        End If

                        lcAmpBridgeZNText = lcextension.DLLReference.NeoConfig.ampSupervisionConfig.zNominal(i - 1).ToString()
                        If lclAmpImpOn And (lclAmpImpOnA Or lclAmpImpOnB) Then
                            lcAmpBridgeZNAText = lcextension.DLLReference.NeoConfig.ampSupervisionConfig.zNominalA(i - 1).ToString()
                            lcAmpBridgeZNBText = lcextension.DLLReference.NeoConfig.ampSupervisionConfig.zNominalB(i - 1).ToString()
                        End If

                        ' The EOL text uses the same 0 to 3 index as the master table, built from
                        ' the extension's own EOL flags.
                        lcAmpBridgeEOLText = COMBO_OPS_SPK_LINES_EOL_IN(lclEolLines)


                        ' The same live rules as the master table apply: status is only filled
                        ' when this extension is online, and supervision data is fetched once per
                        ' channel before it is read.
                        If lcextension.DLLReference.Online Then
                            ' The supervision request goes to the extension's own reference, and
                            ' the status helpers below read that extension's ampSupervisionData.
                            lcextension.DLLReference.foGetAmpSupervisionData(1)
                            lcAmpBridgeEolStatusText = fsGetSpeakerLineEOLSupervisionStatus(lcextension.DLLReference.NeoConfig.lineSupervisor.eol(i - 1).statusA, lcextension.DLLReference.NeoConfig.lineSupervisor.eol(i - 1).statusB)
                            lclAmpImpOn = lcextension.DLLReference.NeoConfig.ampSupervisionConfig.lineZmeasEnable(i - 1)
                            lclAmpImpOnA = lcextension.DLLReference.NeoConfig.ampSupervisionConfig.lineAbModeEnable(i - 1)
                            lclAmpImpOnB = lcextension.DLLReference.NeoConfig.ampSupervisionConfig.lineClassAModeEnable(i - 1)

                            lcAmpBridgeImpStatusText = fsGetSpeakerLineImpedanceSupervisionStatus(lclAmpImpOn, lclAmpImpOnA, lclAmpImpOnB,
                                                                                               lcextension.DLLReference.ampSupervisionData.ch(i - 1).statusFlags,
                                                                                               lcextension.DLLReference.ampSupervisionData.ch(i - 1).statusAbFlags,
                                                                                               lcextension.DLLReference.NeoConfig.deviceInfo.etxFwVer,
                                                                                               lclAmpHasFastMode)
                            fsGetSpeakerLineImpedanceMeasureResult(lclAmpImpOn, lclAmpHasFastMode,
                                                               lcextension.DLLReference.ampSupervisionData.ch(i - 1).accuracy, lcextension.DLLReference.ampSupervisionData.ch(i - 1).zSense_mean,
                                                               lcextension.DLLReference.NeoConfig.ampSupervisionConfig.zNominal(i - 1), lcAmpBridgeZText, lcAmpBridgeZDevText)
                            If lcextension.DLLReference.NeoConfig.ampSupervisionConfig.zCalibrationState IsNot Nothing Then
                                lcAmpBridgeProcess = fsGetSpeakerLineCalibrationResult(lcextension.DLLReference.NeoConfig.ampSupervisionConfig.zCalibrationState(i - 1))
                            End If

                            ' The line state uses the master's priority rule: calibration result
                            ' first, then impedance state, then EOL state.
                            If lcAmpBridgeProcess <> String.Empty Then
                                lcAmpBridgeLineText = My.Resources.StringResources.CalibracionResultado & ":" & vbCrLf & lcAmpBridgeProcess
                            ElseIf lcAmpBridgeImpStatusText <> String.Empty Then
                                lcAmpBridgeLineText = lcAmpBridgeImpStatusText
                            ElseIf lcAmpBridgeEolStatusText <> String.Empty Then
                                lcAmpBridgeLineText = lcAmpBridgeEolStatusText
                            End If

                        End If

                    End If

                    ' The ohm suffix is added only to non-empty values, as in the master table.
                    If lcAmpBridgeZNText <> String.Empty Then
                        lcAmpBridgeZNText = lcAmpBridgeZNText & " " & My.Resources.StringResources.OhmAbrv
                    End If

                    If lcAmpBridgeZNAText <> String.Empty Then
                        lcAmpBridgeZNAText = lcAmpBridgeZNAText & " " & My.Resources.StringResources.OhmAbrv
                    End If

                    If lcAmpBridgeZNBText <> String.Empty Then
                        lcAmpBridgeZNBText = lcAmpBridgeZNBText & " " & My.Resources.StringResources.OhmAbrv
                    End If

                    If lcAmpBridgeZText <> String.Empty Then
                        lcAmpBridgeZText = lcAmpBridgeZText & " " & My.Resources.StringResources.OhmAbrv
                    End If

                    lclRowData.Clear()
                    lclRowData.Add(lcAmpBridgeIdText)
                    lclRowData.Add(lcAmpBridgeDescriptionText)
                    lclRowData.Add(lcAmpBridgeLineText)
                    lclRowData.Add(lcAmpBridgeImpMeasureText)
                    lclRowData.Add(lcAmpBridgeImpMeasureProtectText)
                    lclRowData.Add(lcAmpBridgeZNText)
                    lclRowData.Add(lcAmpBridgeZNAText)
                    lclRowData.Add(lcAmpBridgeZNBText)
                    lclRowData.Add(lcAmpBridgeZText)
                    lclRowData.Add(lcAmpBridgeZDevText)
                    lclRowData.Add(lcAmpBridgeEOLText)
                    ' Rows are stored at i - 1, so they follow the extension's local channel
                    ' order.
                    lclTableContent(i - 1) = lclRowData.ToArray
                Next

                pWriteTable(lcextension.FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(lcextension.Model) & " - " & lcextension.IP & vbCrLf & My.Resources.StringResources.LineasDeAltavoces,
                             90,
                             lclTableWidths,
                             lclTableHeaders,
                             lclTableContent,
                             0,
                             0,
                             False,
                             True,
                             True)


                'write the tolerances at the end
                lclTableWidths = {200, 200}
                lclTableColCount = lclTableWidths.Length

                lclTableHeaders = {My.Resources.StringResources.ImpTolInf, My.Resources.StringResources.ImpTolSup}

                'Content table:
                iRow = 0
                ReDim lclTableContent(0)

                lclRowData.Clear()
                ' The tolerances come from the extension's own supervision configuration and are
                ' printed with a percent sign.
                lclRowData.Add(lcextension.DLLReference.NeoConfig.ampSupervisionConfig.zLowerTolerance.ToString & "%")
                lclRowData.Add(lcextension.DLLReference.NeoConfig.ampSupervisionConfig.zUpperTolerance.ToString & "%")

                lclTableContent(iRow) = lclRowData.ToArray
                iRow += 1

                lclRowData.Clear()
                pWriteTable(Nothing, 90,
                               lclTableWidths,
                               lclTableHeaders,
                               lclTableContent,
                               0,
                               5,
                               False,
                               True,
                               True)

            Next


            'priority configuration per extension

            For iExtension As Integer = 0 To lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves.Length - 1

                lcextension = Sistema.getEquipmentNEOextensionByFlexnetId(lclNeoMaster.DLLReference.NeoConfig.flexnetSlaves(iExtension).id)

                ' This is a one-column table with the extension's input priority volume.
                lclTableWidths = {100}
                lclTableColCount = lclTableWidths.Length

                lclTableHeaders = {My.Resources.StringResources.PrioVolEntrada}

                'Content table:
                iRow = 0
                ReDim lclTableContent(0)
                lclRowData.Clear()

                'Prio volumen de entrada
                lclRowData.Add(lcextension.DLLReference.NeoConfig.zm_ex.prioInVol.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                lclTableContent(0) = lclRowData.ToArray

                ' This table passes 20 and then 0, 10, True, True, False, where most tables in
                ' this method pass 0, 5, False, True, True after their content.
                pWriteTable(lcextension.FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(lcextension.Model) & " - " & lcextension.IP & vbCrLf & My.Resources.StringResources.PrioConfig, 20,
                               lclTableWidths,
                               lclTableHeaders,
                               lclTableContent,
                               0, 10, True, True, False)

                'Table start:
                lclTableWidths = {50, 100, 100, 100, 100}
                ' There are five columns: global id, priority gain and the three priority mode
                ' flags.
                lclTableColCount = lclTableWidths.Length

                lclTableHeaders = {My.Resources.StringResources.Id, My.Resources.StringResources.Volumen, My.Resources.StringResources.PrioMuteOverride, My.Resources.StringResources.PrioVolOverride, My.Resources.StringResources.PrioVolOffset}

                'Content table:
                iRow = 0

                If lcextension.DLLReference.NeoConfig.zm_ex.outputs IsNot Nothing Then
                    ReDim lclTableContent(lcextension.DLLReference.NeoConfig.zm_ex.outputs.Length - 1)
                    For i As Integer = 0 To lcextension.DLLReference.NeoConfig.zm_ex.outputs.Length - 1
                        lclRowData.Clear()
                        ' The printed id is global; for example, FirstOutputChannelId 9 with i 2
                        ' gives "0011".
                        lclRowData.Add((lcextension.FirstOutputChannelId + i).ToString("0000"))
                        ' The priority gain is printed followed by the decibel abbreviation. The
                        ' three mode flags are printed as yes or no.
                        lclRowData.Add(lcextension.DLLReference.NeoConfig.zm_ex.outputs(i).prio_gain.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                        lclRowData.Add(fsBool2YesNo(lcextension.DLLReference.NeoConfig.zm_ex.outputs(i).prio_modeMuteOverride))
                        lclRowData.Add(fsBool2YesNo(lcextension.DLLReference.NeoConfig.zm_ex.outputs(i).prio_modeVolOverride))
                        lclRowData.Add(fsBool2YesNo(lcextension.DLLReference.NeoConfig.zm_ex.outputs(i).prio_modeVolOffset))
                        lclTableContent(i) = lclRowData.ToArray
                    Next
                End If

                ' Unlike the other per-extension tables, this title has no extension header. It
                ' follows the priority input table, which has one.
                pWriteTable(My.Resources.StringResources.PrioConfigOutputs,
                               50,
                               lclTableWidths,
                               lclTableHeaders,
                               lclTableContent,
                               0,
                               5,
                               False,
                               True,
                               True)

            Next
        Else
            pWriteCrLf(1)

            'If we get here this means that the system controller is porbably not connected or the QuerySystem job has not yet been completed
            pWriteText(My.Resources.StringResources.NoHayExtensiones, smallFontNormalBlack, 3)
            pWriteCrLf(1)
            pWriteCrLf(1)

        End If

        lclTableWidths = {75, 100, 125, 100, 100, 100, 100}
        ' There are seven columns. Every matched PA microphone adds exactly seven cells, including
        ' both volumes.
        lclTableColCount = lclTableWidths.Length

        lclTableHeaders = {My.Resources.StringResources.ACSIdirprio, My.Resources.StringResources.ModeloDeEquipo, My.Resources.StringResources.Descripcion,
                           My.Resources.StringResources.Supervision, My.Resources.StringResources.ACSIcustomPrio,
                           My.Resources.StringResources.VolumenPA, My.Resources.StringResources.VolumenVA}

        iRow = 0
        ReDim lclTableContent(-1)
        lclRowData.Clear()
        deviceHasExtensions = False
        ' PA microphones of type "mpsmic" or "mpsmicplus" are matched by bus address against the
        ' master's zalrovio.devicesV2, and each match adds one row. Here deviceHasExtensions only
        ' means that at least one row was found.
        For Each mic As IEquipment In Sistema.Equipment
            ' Or evaluates both comparisons. Only the type string chooses which class the address
            ' is read from below.
            If mic.Type = "mpsmic" Or mic.Type = "mpsmicplus" Then '"mpsmic" if not plus is the old APC
                'Get an array of all the Mics
                If lclNeoMaster IsNot Nothing AndAlso lclNeoMaster.DLLReference.NeoConfig.zalrovio.devicesV2 IsNot Nothing Then
                    Dim deviceAddress As Byte
                    For iMic As Integer = 0 To lclNeoMaster.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                        If mic.Type = "mpsmic" Then
                            ' The address cast depends on the type string; CByte raises an
                            ' overflow error for an address above 255.
                            deviceAddress = CByte(CType(mic, MPS).Address)
                        Else
                            ' The address is worked out again for each devicesV2 entry, but it
                            ' does not change inside this loop.
                            deviceAddress = CByte(CType(mic, MPSplus).Address)
                        End If
                        ' Every devicesV2 entry with the same address adds a row, so duplicate
                        ' addresses give duplicate rows.
                        If lclNeoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(iMic).addr = deviceAddress Then
                            ' Each match grows the table by one row, so rows follow the order of
                            ' Sistema.Equipment first and devicesV2 second.
                            ReDim Preserve lclTableContent(iRow)
                            ' The address column prints the Byte value with no padding.
                            lclRowData.Add(deviceAddress.ToString)
                            lclRowData.Add(fsGetScreenModelNamesFromInnerModelNames(mic.Model))
                            lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(iMic).description)
                            If lclNeoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(iMic).supervision Then
                                lclRowData.Add(My.Resources.StringResources.Habilitada)
                            Else
                                lclRowData.Add(My.Resources.StringResources.Deshabilitada)
                            End If
                            ' The custom priority is printed as its stored number.
                            lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(iMic).customPrio.ToString)
                            ' The PA and VA volumes are each printed followed by the decibel
                            ' abbreviation.
                            lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(iMic).volPA.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                            lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(iMic).volVA.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                            lclTableContent(iRow) = lclRowData.ToArray
                            lclRowData.Clear()
                            iRow += 1
                            deviceHasExtensions = True
                        End If
                    Next
                End If
            End If
        Next
        ' The heading is written after the rows are gathered, so it appears whether a table or the
        ' fallback text follows.
        pWriteText(My.Resources.StringResources.MicrofonosPA & ":", baseFontBoldBlack, 1)
        pWriteCrLf(1)

        If deviceHasExtensions Then
            pWriteTable("",
                        75,
                        lclTableWidths,
                        lclTableHeaders,
                        lclTableContent,
                        0,
                        5,
                        False,
                        True,
                        True)
        Else

            'If we get here this means that the system controller is porbably not connected or the QuerySystem job has not yet been completed
            pWriteText(My.Resources.StringResources.NoHayMicrofonosPA, smallFontNormalBlack, 3)
            pWriteCrLf(1)
            pWriteCrLf(1)

        End If

        lclTableWidths = {75, 100, 125, 100, 100, 100}
        ' There are six columns. Every matched VA microphone adds exactly six cells.
        lclTableColCount = lclTableWidths.Length

        lclTableHeaders = {My.Resources.StringResources.ACSIdirprio, My.Resources.StringResources.ModeloDeEquipo, My.Resources.StringResources.Descripcion,
                           My.Resources.StringResources.Supervision, My.Resources.StringResources.ACSIcustomPrio,
                           My.Resources.StringResources.VolumenVA}

        iRow = 0
        ReDim lclTableContent(-1)
        lclRowData.Clear()
        deviceHasExtensions = False
        ' VA microphones of type "vapmic" or "vapdemic" use the same address matching as the PA
        ' list. They have no PA volume column, so each row has six cells.
        For Each mic As IEquipment In Sistema.Equipment
            If mic.Type = "vapmic" Or mic.Type = "vapdemic" Then
                'Get an array of all the Mics
                If lclNeoMaster IsNot Nothing AndAlso lclNeoMaster.DLLReference.NeoConfig.zalrovio.devicesV2 IsNot Nothing Then
                    Dim deviceAddress As Byte
                    For iMic As Integer = 0 To lclNeoMaster.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                        If mic.Type = "vapmic" Then
                            ' vapmic addresses are read through FPMic and other types through
                            ' VAP1DE. As in the PA list, CByte raises an overflow error for an
                            ' address above 255.
                            deviceAddress = CByte(CType(mic, FPMic).Address)
                        Else
                            deviceAddress = CByte(CType(mic, VAP1DE).Address)
                        End If
                        If lclNeoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(iMic).addr = deviceAddress Then
                            ReDim Preserve lclTableContent(iRow)
                            lclRowData.Add(deviceAddress.ToString)
                            lclRowData.Add(fsGetScreenModelNamesFromInnerModelNames(mic.Model))
                            lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(iMic).description)
                            If lclNeoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(iMic).supervision Then
                                lclRowData.Add(My.Resources.StringResources.Habilitada)
                            Else
                                lclRowData.Add(My.Resources.StringResources.Deshabilitada)
                            End If
                            lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(iMic).customPrio.ToString)
                            ' Only the VA volume is printed, followed by the decibel abbreviation.
                            lclRowData.Add(lclNeoMaster.DLLReference.NeoConfig.zalrovio.devicesV2(iMic).volVA.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                            lclTableContent(iRow) = lclRowData.ToArray
                            lclRowData.Clear()
                            iRow += 1
                            deviceHasExtensions = True
                        End If
                    Next
                End If
            End If
        Next
        ' The heading is written after the rows are gathered, so it appears whether the table or
        ' the fallback text follows.
        pWriteText(My.Resources.StringResources.MicrofonosVA & ":", baseFontBoldBlack, 1)
        pWriteCrLf(1)

        If deviceHasExtensions Then
            pWriteTable("",
                        75,
                        lclTableWidths,
                        lclTableHeaders,
                        lclTableContent,
                        0,
                        5,
                        False,
                        True,
                        True)
        Else

            'If we get here this means that the system controller is porbably not connected or the QuerySystem job has not yet been completed
            pWriteText(My.Resources.StringResources.NoHayMicrofonosEmergencia, smallFontNormalBlack, 3)
            pWriteCrLf(1)
            pWriteCrLf(1)

        End If


        'imprimir los pazc
        lclTableWidths = {100, 100, 200}
        ' There are three columns: address, zone and description.
        lclTableColCount = lclTableWidths.Length

        lclTableHeaders = {My.Resources.StringResources.Direccion, My.Resources.StringResources.Zona, My.Resources.StringResources.Descripcion}

        iRow = 0
        ReDim lclTableContent(-1)
        lclRowData.Clear()
        deviceHasExtensions = False
        ' The loop variable is named mic but holds any equipment. Only entries of type "pazc" are
        ' used.
        For Each mic As IEquipment In Sistema.Equipment
            ' Zone controllers come straight from the system equipment with no lookup on the
            ' master, so they are listed even when no master was found.
            If mic.Type = "pazc" Then
                ReDim Preserve lclTableContent(iRow)
                deviceHasExtensions = True
                ' The address and zone are printed as stored on the VCC object, with no
                ' formatting.
                lclRowData.Add(CType(mic, VCC).Address)
                lclRowData.Add(CType(mic, VCC).Zone)
                ' The description comes from the equipment entry itself.
                lclRowData.Add(mic.Description)
                lclTableContent(iRow) = lclRowData.ToArray
                lclRowData.Clear()
                iRow += 1
            End If
        Next
        ' This heading is also written after the rows are gathered, as for both microphone lists.
        pWriteText(My.Resources.StringResources.ControladoresZonasPA & ":", baseFontBoldBlack, 1)
        pWriteCrLf(1)

        ' With no rows, the fallback text is written instead of an empty table, as for both
        ' microphone lists above.
        If deviceHasExtensions Then
            pWriteTable("",
                        50,
                        lclTableWidths,
                        lclTableHeaders,
                        lclTableContent,
                        0,
                        5,
                        False,
                        True,
                        True)
        Else

            'If we get here this means that the system controller is porbably not connected or the QuerySystem job has not yet been completed
            pWriteText(My.Resources.StringResources.NoHayPAZC, smallFontNormalBlack, 3)
            pWriteCrLf(1)
            pWriteCrLf(1)

        End If

    End Sub

End Module
