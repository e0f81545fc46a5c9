Imports NEOc.NEOExtension
Imports System.Environment

Imports iTextSharp
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html


Partial Module mdlPrintProject

    '****************************************************************************************************
    '************************************ PRIVATE FUNCTIONS *********************************************
    '****************************************************************************************************

    'Escribe reporte de equipos
    Private Sub pWriteEquipmentReport()

        'Declaraciones
        Dim tmpNEO As NEO
        Dim hasExtensions As Boolean
        Dim deviceFound As Boolean
        ' width, COL_NAMES, body, iRow and arraySub are shared by every table. Each section resets
        ' them before filling, and width and COL_NAMES must have one entry per cell of each row.
        Dim width() As Integer = {}
        Dim COL_NAMES() As String = {}
        ' body holds one String array per row. A table either grows it one row at a time with
        ' ReDim Preserve, or sizes it up front with ReDim and then fills slots by index. Both
        ' ways, pWriteTable receives exactly the rows built for the current table.
        Dim body()() As String = {}
        ' arraySub collects the cells of a single row until ToArray copies them into body. In the
        ' extension sections it also holds the table title, which is handed to pWriteTable through
        ' String.Concat. It must therefore be cleared before the next row or title is started.
        Dim arraySub As New List(Of String)
        ' iRow is the index of the next free row in body. Some loops that size body up front write
        ' body(i), body(i - 1) or body(sourceIdx) directly and leave iRow untouched.
        Dim iRow As Integer = 0

        '--------------------------------------------------------------------------------------------------
        'equipos del sistema
        '--------------------------------------------------------------------------------------------------
        currentPrintSection = My.Resources.StringResources.EquiposDelSistema
        ' Section order: controller tables, then extension tables per section, then PA
        ' microphones, VA microphones and zone controllers.
        pWriteText(My.Resources.StringResources.EquiposDelSistema.ToUpper, baseFontBoldBlack, 0)
        pWriteCrLf(2)

        'controlador del sistema
        pWriteText(My.Resources.StringResources.ControladorDelSistema & ":", baseFontBoldBlack, 1)
        ' Nothing here means no controller in the project. All controller tables are then replaced
        ' by the message in the Else branch.
        tmpNEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
        If Not (tmpNEO Is Nothing) Then
            pWriteCrLf(1)

            '******************************************************************************************
            'table configuraciones de red
            '******************************************************************************************
            width = {150, 150}
            ' Parameter and value: every row of this table adds exactly two cells, the label first
            ' and the value second, to match these two headers.
            COL_NAMES = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor}
            ' These two strings are reused for the L2 and L3 rows. The first holds the access-mode
            ' text and the second an optional suffix. The cell is the two joined, so clearing both
            ' before each row keeps L2's suffix out of L3.
            Dim nivelAccesoStr, nivelAccesoExtraStr As String
            iRow = 0
            body = {}
            arraySub.Clear()


            'add flexnet id
            arraySub.Add(My.Resources.StringResources.FlexNet & " " & My.Resources.StringResources.Id)
            ' The controller's FlexNet id is always printed as "001", matching the device label in
            ' the output table.
            arraySub.Add("001")
            ' Each row grows body by one slot and fills it at iRow. arraySub is cleared
            ' afterwards; List.ToArray returns a new array, so clearing does not touch the stored
            ' row.
            ReDim Preserve body(iRow)
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            'add screen model name
            arraySub.Add(My.Resources.StringResources.ModeloDeEquipo)
            ' The model cell and the table title at the end of this section both pass tmpNEO.Model
            ' through fsGetScreenModelNamesFromInnerModelNames, so the two always show the same
            ' model text.
            arraySub.Add(fsGetScreenModelNamesFromInnerModelNames(tmpNEO.Model))
            ReDim Preserve body(iRow)
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            'add Ubicacion
            arraySub.Add(My.Resources.StringResources.Ubicación)
            ' Place, serial number, OS version and AP version are strings read from deviceInfo and
            ' printed unchanged, one row each, in that order.
            arraySub.Add(tmpNEO.DLLReference.NeoConfig.deviceInfo.place)
            ReDim Preserve body(iRow)
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            'add SN
            arraySub.Add(My.Resources.StringResources.SN)
            arraySub.Add(tmpNEO.DLLReference.NeoConfig.deviceInfo.serial)
            ReDim Preserve body(iRow)
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            'add add SO ver
            arraySub.Add(My.Resources.StringResources.SO)
            arraySub.Add(tmpNEO.DLLReference.NeoConfig.deviceInfo.so_ver)
            ReDim Preserve body(iRow)
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            'add add AP ver
            arraySub.Add(My.Resources.StringResources.AP)
            arraySub.Add(tmpNEO.DLLReference.NeoConfig.deviceInfo.ap_ver)
            ReDim Preserve body(iRow)
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            'add IP
            arraySub.Add(My.Resources.StringResources.DireccionIP)
            ' String.Join puts a dot between elements, so an ip of {192, 168, 1, 10} prints
            ' 192.168.1.10. This row has no Nothing test, so ethConfig.ip must be set whenever a
            ' controller exists.
            arraySub.Add(String.Join(".", tmpNEO.DLLReference.NeoConfig.ethConfig.ip))
            ReDim Preserve body(iRow)
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            'add Gateway
            arraySub.Add(My.Resources.StringResources.PuertaEnlace)
            ' The gateway is joined the same way, so {192, 168, 1, 1} prints 192.168.1.1. The
            ' extensions table tests the gateway for Nothing, but this controller row expects it
            ' to be set.
            arraySub.Add(String.Join(".", tmpNEO.DLLReference.NeoConfig.ethConfig.gateway))
            ReDim Preserve body(iRow)
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            'add MAC
            arraySub.Add(My.Resources.StringResources.DireccionMAC)
            If Not (tmpNEO.DLLReference.NeoConfig.deviceInfo.mac Is Nothing) Then
                ' Six bytes as two uppercase hex digits each, separated by colons: {0, 26, 43, 60,
                ' 77, 94} prints "00:1A:2B:3C:4D:5E". The array needs at least six entries.
                ' Nothing leaves the cell blank.
                arraySub.Add(tmpNEO.DLLReference.NeoConfig.deviceInfo.mac(0).ToString("X2") & ":" & tmpNEO.DLLReference.NeoConfig.deviceInfo.mac(1).ToString("X2") & ":" & tmpNEO.DLLReference.NeoConfig.deviceInfo.mac(2).ToString("X2") & ":" & tmpNEO.DLLReference.NeoConfig.deviceInfo.mac(3).ToString("X2") & ":" & tmpNEO.DLLReference.NeoConfig.deviceInfo.mac(4).ToString("X2") & ":" & tmpNEO.DLLReference.NeoConfig.deviceInfo.mac(5).ToString("X2"))
            Else
                arraySub.Add("")
            End If

            ReDim Preserve body(iRow)
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            'add nivel de acceso L2
            nivelAccesoStr = String.Empty
            nivelAccesoExtraStr = String.Empty
            ' With a PIN set, the cell shows Pin followed by the configured value in parentheses.
            ' Otherwise it shows Confirmar.
            If (tmpNEO.DLLReference.NeoConfig.deviceInfo.passL2Enable) Then
                nivelAccesoStr = My.Resources.StringResources.Pin
                ' passL2 is concatenated as stored between parentheses. A PIN of 1234 produces the
                ' Pin text followed by " (1234)" in the value cell.
                nivelAccesoExtraStr = " (" & tmpNEO.DLLReference.NeoConfig.deviceInfo.passL2 & ")"
            Else
                nivelAccesoStr = My.Resources.StringResources.Confirmar
                nivelAccesoExtraStr = String.Empty
            End If
            ' The label is the access-level text with " L2" appended. The L3 row below differs
            ' only in its suffix and in reading passL3Enable and passL3 instead of the L2 fields.
            arraySub.Add(My.Resources.StringResources.NivelDeAcceso & " L2")
            arraySub.Add(nivelAccesoStr & nivelAccesoExtraStr)
            ReDim Preserve body(iRow)
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            'add nivel de acceso L3
            nivelAccesoStr = String.Empty
            nivelAccesoExtraStr = String.Empty
            If (tmpNEO.DLLReference.NeoConfig.deviceInfo.passL3Enable) Then
                nivelAccesoStr = My.Resources.StringResources.Pin
                nivelAccesoExtraStr = " (" & tmpNEO.DLLReference.NeoConfig.deviceInfo.passL3 & ")"
            Else
                nivelAccesoStr = My.Resources.StringResources.Confirmar
                nivelAccesoExtraStr = String.Empty
            End If
            arraySub.Add(My.Resources.StringResources.NivelDeAcceso & " L3")
            arraySub.Add(nivelAccesoStr & nivelAccesoExtraStr)
            ReDim Preserve body(iRow)
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            pWriteTable(fsGetScreenModelNamesFromInnerModelNames(tmpNEO.Model) & " - " & tmpNEO.IP, 50, width, COL_NAMES, body, 0, 5, False, True, True)

            '************************************************************************************************
            'convertidor NEO+
            '************************************************************************************************
            If (General.Sistema.isNeoPlusProject) Then
                iRow = 0
                Dim convertCfgStr As String
                body = {}
                arraySub.Clear()
                ' Two columns, parameter and value, with the value column twice as wide as the
                ' label column. Each of the four rows below adds two cells.
                width = {100, 200}
                COL_NAMES = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor}

                'add Estado MasterBackup
                convertCfgStr = String.Empty
                ' The master/backup state is known only in ONLINE mode. Offline, the row is still
                ' written with a blank value.
                If (General.Sistema.WorkMode = Sys.WorkingMode.ONLINE) Then
                    ' With master/backup enabled, the cell is the role text followed by the
                    ' activity text in parentheses. A backup unit that is hibernating gives the
                    ' backup text, then " (", the hibernating text and ")". With it disabled, only
                    ' the disabled text is printed.
                    If (tmpNEO.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable = True) Then
                        If (tmpNEO.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.iAmBackup = True) Then
                            convertCfgStr = My.Resources.StringResources.NeoPlusMasterBackupBackup
                        Else
                            convertCfgStr = My.Resources.StringResources.NeoPlusMasterBackupMaster
                        End If
                        If (tmpNEO.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.modeHibernationActive = True) Then
                            convertCfgStr = convertCfgStr & " (" & My.Resources.StringResources.NeoPlusMasterBackupHibernando & ")"
                        Else
                            convertCfgStr = convertCfgStr & " (" & My.Resources.StringResources.NeoPlusMasterBackupActivo & ")"
                        End If
                    Else
                        convertCfgStr = My.Resources.StringResources.Deshabilitado
                    End If
                End If
                ' The state row is always the first of the four. The enable row, main master IP
                ' and backup master IP follow in that order, so the table always has four rows.
                arraySub.Add(My.Resources.StringResources.NeoPlusMasterBackupEstado)
                arraySub.Add(convertCfgStr)
                ReDim Preserve body(iRow)
                body(iRow) = arraySub.ToArray
                iRow += 1
                arraySub.Clear()

                'add enable
                arraySub.Add(My.Resources.StringResources.NeoPlusMasterBackupHabilitado)
                ' The enable row comes from configuration, so it prints in both modes.
                If (tmpNEO.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable = True) Then
                    arraySub.Add(My.Resources.StringResources.Habilitado)
                Else
                    arraySub.Add(My.Resources.StringResources.Deshabilitado)
                End If
                ReDim Preserve body(iRow)
                body(iRow) = arraySub.ToArray
                iRow += 1
                arraySub.Clear()

                'add Ip de grabadora Master principal
                arraySub.Add(My.Resources.StringResources.NeoPlusMasterBackupMasterIp)
                ' A missing address array prints as a blank cell.
                If Not (tmpNEO.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.MainMasterIP Is Nothing) Then
                    ' The main master address is joined with dots like the controller IP, so {10,
                    ' 0, 0, 2} prints 10.0.0.2.
                    arraySub.Add(String.Join(".", tmpNEO.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.MainMasterIP))
                Else
                    arraySub.Add(String.Empty)
                End If
                ReDim Preserve body(iRow)
                body(iRow) = arraySub.ToArray
                iRow += 1
                arraySub.Clear()

                'add Ip de grabadora Master backup
                arraySub.Add(My.Resources.StringResources.NeoPlusMasterBackupBackupIp)
                ' The backup master address follows the same rule: joined with dots when the array
                ' exists, a blank cell when it is Nothing.
                If Not (tmpNEO.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.BackupMasterIP Is Nothing) Then
                    arraySub.Add(String.Join(".", tmpNEO.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.BackupMasterIP))
                Else
                    arraySub.Add(String.Empty)
                End If
                ReDim Preserve body(iRow)
                body(iRow) = arraySub.ToArray
                iRow += 1
                arraySub.Clear()

                pWriteTable(My.Resources.StringResources.NeoPlusMasterBackupConfiguracion, 50, width, COL_NAMES, body, 0, 5, False, True, True)
            End If


            '******************************************************************************************
            'input sources table
            '******************************************************************************************
            iRow = 0
            body = {}
            arraySub.Clear()

            ' Nine widths for the nine headers. Every row below, whether local, ZALROVIO or
            ' remote, adds nine cells, so row length and header count stay equal.
            width = {65, 100, 100, 120, 75, 75, 50, 50, 50}
            COL_NAMES = {My.Resources.StringResources.Id, My.Resources.StringResources.Tipo, My.Resources.StringResources.Nombre, My.Resources.StringResources.Descripcion, My.Resources.StringResources.Volumen, My.Resources.StringResources.VolumenVA, My.Resources.StringResources.Mute, My.Resources.StringResources.LSE, My.Resources.StringResources.Eq}

            If Not (tmpNEO.DLLReference.NeoConfig.zm.sources Is Nothing) Then

                'render max number of allowed sources
                ReDim body(tmpNEO.DLLReference.NeoConfig.zm.sources.Length - 1)

                ' body already holds one slot per local source. The remote rows below are appended
                ' with ReDim Preserve starting from iRow, so they always follow the local rows.
                For Each sourceCfg As MELDAREL.Device.NEO240EN.sT_SOURCE_STATUS In tmpNEO.DLLReference.NeoConfig.zm.sources
                    ' arraySub is cleared at the start of each source rather than after storing
                    ' the row. Either way, each row starts with no cells.
                    arraySub.Clear()
                    ' Ids 6, 7 and 8 get fixed labels. Every other id is zero-padded to four
                    ' digits, so id 3 prints "0003".
                    If (sourceCfg.id = 6) Then
                        arraySub.Add(My.Resources.StringResources.EMIC)
                    ElseIf sourceCfg.id = 7 Then
                        arraySub.Add(My.Resources.StringResources.MSG & "1")
                    ElseIf sourceCfg.id = 8 Then
                        arraySub.Add(My.Resources.StringResources.MSG & "2")
                    Else
                        arraySub.Add(sourceCfg.id.ToString("0000"))
                    End If
                    ' Every entry of zm.sources is marked as a local source. Remote entries get
                    ' the Remota text in the second loop, which reads sources_cn.
                    arraySub.Add(My.Resources.StringResources.Local)

                    ' Source 5 becomes the ZALROVIO row when the ZALROVIO bus has a discovered list. It
                    ' still gets seven cells after Id and Tipo, matching the nine headers, with
                    ' only Description filled. And evaluates both sides, which is harmless here
                    ' because the right side is only a Nothing test.
                    If (sourceCfg.id = 5 And Not (tmpNEO.DLLReference.NeoConfig.zalrovio.discovered Is Nothing)) Then
                        arraySub.Add(String.Empty)
                        arraySub.Add(My.Resources.StringResources.ZALROVIO)
                        arraySub.Add(String.Empty)
                        arraySub.Add(String.Empty)
                        arraySub.Add(String.Empty)
                        arraySub.Add(String.Empty)
                        arraySub.Add(String.Empty)
                    Else
                        ' Name and description print as stored. Gain is turned into text with
                        ' ToString and followed by a space and the dB abbreviation, so a gain of
                        ' -3 prints "-3" and then the abbreviation.
                        arraySub.Add(sourceCfg.name)
                        arraySub.Add(sourceCfg.desc)
                        ' Volumes carry the dB suffix. The VA volume cell shows Deshabilitado when
                        ' VA gain is off.
                        arraySub.Add(sourceCfg.gain.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                        If Not (sourceCfg.gainVAenabled) Then
                            arraySub.Add(My.Resources.StringResources.Deshabilitado)
                        Else
                            arraySub.Add(sourceCfg.gainVA.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                        End If
                        ' The mute, enhancer and equalizer flags go through fsBool2YesNo and fill
                        ' the Mute, LSE and Eq columns in that order, which closes the nine cells
                        ' of the row.
                        arraySub.Add(mdlGeneralGUI.fsBool2YesNo(sourceCfg.mute))
                        arraySub.Add(mdlGeneralGUI.fsBool2YesNo(sourceCfg.enhancer))
                        arraySub.Add(mdlGeneralGUI.fsBool2YesNo(sourceCfg.equalizer))
                    End If

                    ' body was sized to sources.Length before the loop and iRow rises by one per
                    ' source. Every local slot is therefore filled before the first remote row is
                    ' appended.
                    body(iRow) = arraySub.ToArray
                    iRow += 1
                Next

                'add additional row for observable remote source
                If Not (tmpNEO.DLLReference.NeoConfig.zm.sources_cn Is Nothing) Then
                    For Each sourceCfg As MELDAREL.Device.NEO240EN.sT_SOURCE_CN_STATUS In tmpNEO.DLLReference.NeoConfig.zm.sources_cn
                        arraySub.Clear()
                        ' Exit For stops at the first hidden entry, so hidden entries must follow
                        ' all visible ones. A visible entry placed after a hidden one is never
                        ' listed.
                        If (sourceCfg.hidden) Then
                            Exit For
                        End If
                        ' Each visible remote entry grows body by one slot. With 8 local sources
                        ' and 3 visible remote entries before the first hidden one, body ends with
                        ' 11 rows.
                        ReDim Preserve body(iRow)

                        ' Remote ids are zero-padded to four digits with no special labels, so a
                        ' remote id 6 prints "0006" rather than the EMIC text used for local
                        ' source 6.
                        arraySub.Add(sourceCfg.id.ToString("0000"))
                        arraySub.Add(My.Resources.StringResources.Remota)
                        arraySub.Add(sourceCfg.name)
                        arraySub.Add(sourceCfg.desc)
                        ' Gain and VA gain follow the same formatting and VA-disabled rule as the
                        ' local rows, so both row kinds read alike in the Volumen and VolumenVA
                        ' columns.
                        arraySub.Add(sourceCfg.gain.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                        If Not (sourceCfg.gainVAenabled) Then
                            arraySub.Add(My.Resources.StringResources.Deshabilitado)
                        Else
                            arraySub.Add(sourceCfg.gainVA.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                        End If
                        arraySub.Add(mdlGeneralGUI.fsBool2YesNo(sourceCfg.mute))
                        ' Remote sources have no enhancer or equalizer settings, so those two
                        ' cells stay blank.
                        arraySub.Add(String.Empty)
                        arraySub.Add(String.Empty)

                        body(iRow) = arraySub.ToArray
                        iRow += 1
                    Next
                End If

            End If

            ' The input table title carries no device prefix. It follows the controller tables
            ' opened by the title that names model and IP.
            pWriteTable(My.Resources.StringResources.EntradasDeAudio, 90, width, COL_NAMES, body, 0, 5, False, True, True)

            '******************************************************************************************
            'source eqs (uno por tabla)
            '******************************************************************************************
            If Not (tmpNEO.DLLReference.NeoConfig.zm.sources Is Nothing) Then
                width = {25, 100, 50, 50, 50}
                COL_NAMES = {String.Empty, My.Resources.StringResources.EqFilter, My.Resources.StringResources.Freq, My.Resources.StringResources.Q, My.Resources.StringResources.Gain}
                ' These are declared once for all sources. filterStr and filterIsNone are reset at
                ' the start of every band, so no value carries from one band into the next.
                Dim bandId As Integer
                Dim filterStr As String
                Dim filterIsNone As Boolean

                For Each sourceCfg As MELDAREL.Device.NEO240EN.sT_SOURCE_STATUS In tmpNEO.DLLReference.NeoConfig.zm.sources
                    ' iRow restarts for each source, because each equalizer table has its own
                    ' seven-row body.
                    iRow = 0

                    ' This is the same test as in the input table, so a source 5 standing for ZALROVIO
                    ' never gets an equalizer table.
                    If Not (sourceCfg.id = 5 And Not (tmpNEO.DLLReference.NeoConfig.zalrovio.discovered Is Nothing)) Then
                        ' A source with its equalizer flag off produces no table. The number of
                        ' equalizer tables printed therefore equals the number of local sources
                        ' with the flag set.
                        If (sourceCfg.equalizer) Then
                            Dim sourceName As String = String.Empty
                            If (sourceCfg.id = 6) Then
                                sourceName = My.Resources.StringResources.EMIC
                            ElseIf (sourceCfg.id = 7) Then
                                sourceName = My.Resources.StringResources.MSG
                            Else
                                sourceCfg.id.ToString
                            End If
                            ' Source ids are 1-based and inProc is 0-based, so source 1 reads
                            ' inProc(0).
                            Dim tmpLocalSource As MELDAREL.Device.NEO240EN.sNEO240EN_IN_CHANNEL_CONFIG = tmpNEO.DLLReference.NeoConfig.adau.inProc(sourceCfg.id - 1)
                            ' Every equalizer has exactly seven bands. Rows 0 to 6 are filled by
                            ' the loop below, and eq_bar must hold at least seven entries.
                            ReDim body(6)
                            For bandId = 0 To 6
                                arraySub.Clear()
                                ' Bands 0 to 6 of this source's inProc entry are read in order.
                                ' The band printed as 1 is eq_bar(0) and the band printed as 7 is
                                ' eq_bar(6).
                                Dim eqBar As MELDAREL.Device.NEO240EN.sNEO240EN_EQ_BAR = tmpLocalSource.eq_bar(bandId)
                                filterStr = String.Empty
                                filterIsNone = False
                                arraySub.Add((bandId + 1).ToString)
                                ' Band types are numeric codes. Code 0 is no filter and blanks
                                ' frequency, Q and gain. A code that sets no name leaves the
                                ' filter cell empty, but still prints the three values.
                                Select Case eqBar.type
                                    Case 0
                                        filterStr = My.Resources.StringResources.EqFilterNone
                                        filterIsNone = True
                                    Case 160
                                        filterStr = My.Resources.StringResources.EqFilterPeaking
                                    Case 163
                                        filterStr = My.Resources.StringResources.EqFilterLowPass
                                    Case 164
                                        filterStr = My.Resources.StringResources.EqFilterHighPass
                                    Case 161
                                        filterStr = My.Resources.StringResources.EqFilterLowShelf
                                    Case 162
                                        filterStr = My.Resources.StringResources.EqFilterHighShelf
                                    Case 166
                                        filterStr = My.Resources.StringResources.EqFilterLowPassButterworth
                                    Case 167
                                        filterStr = My.Resources.StringResources.EqFilterHighPassButterworth
                                    Case 165
                                End Select
                                arraySub.Add(filterStr)
                                ' Any code other than 0 prints frequency, Q and gain. A band at
                                ' 1000 with Q_Slope 0.7 and boost 3 prints 1000 plus the Hz text,
                                ' 0.7, and 3 plus the dB abbreviation. Number formatting follows
                                ' the current culture.
                                If Not (filterIsNone) Then
                                    arraySub.Add(eqBar.freq.ToString & " " & My.Resources.StringResources.Hz)
                                    arraySub.Add(eqBar.Q_Slope.ToString)
                                    arraySub.Add(eqBar.boost.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                                Else
                                    arraySub.Add(String.Empty)
                                    arraySub.Add(String.Empty)
                                    arraySub.Add(String.Empty)
                                End If
                                ' The input equalizer table has no coefficient columns. Each row
                                ' holds five cells to match its five headers and is stored at iRow
                                ' 0 to 6.
                                body(iRow) = arraySub.ToArray
                                iRow += 1
                            Next
                            ' The title uses the numeric id, even for the sources shown above as
                            ' EMIC or MSG.
                            pWriteTable(My.Resources.StringResources.EntradaDeAudio & " " & sourceCfg.id.ToString & " - " & My.Resources.StringResources.Ecualizador, 75, width, COL_NAMES, body, 0, 5, False, True, True)
                        End If
                    End If
                Next
            End If


            '******************************************************************************************
            'digital output
            '******************************************************************************************
            iRow = 0
            body = {}
            arraySub.Clear()

            ' Eleven widths for the eleven headers. Each output row below adds exactly eleven
            ' cells.
            width = {40, 100, 100, 120, 50, 40, 60, 30, 75, 75, 100}
            COL_NAMES = {My.Resources.StringResources.Id, My.Resources.StringResources.Dispositivo, My.Resources.StringResources.Nombre, My.Resources.StringResources.Descripcion, My.Resources.StringResources.Volumen, My.Resources.StringResources.Mute, My.Resources.StringResources.Loudness, My.Resources.StringResources.Eq, My.Resources.StringResources.SupervisionAmplificador, My.Resources.StringResources.EsReserva, My.Resources.StringResources.CanalReserva}

            If Not (tmpNEO.DLLReference.NeoConfig.zm.outputs Is Nothing) Then
                ' body is sized by outputsCount, not by the length of the outputs list. The loop
                ' below stops at the first id above outputsCount, so outputs must come in
                ' ascending id order for every row up to outputsCount to be filled.
                ReDim body(tmpNEO.DLLReference.NeoConfig.deviceInfo.outputsCount - 1)
                ' These are reset at the top of every pass. Each row starts from an empty device
                ' label, no backup flag and backup channel 0 before the entry's values are copied
                ' in.
                Dim equipamentLabelStr As String
                Dim tmpOutputIsBackupCh As Boolean
                Dim tmpOutputBackupForChId As UInt16
                For Each outputCfg As MELDAREL.Device.NEO240EN.sT_OUTPUT_STATUS In tmpNEO.DLLReference.NeoConfig.zm.outputs
                    arraySub.Clear()
                    equipamentLabelStr = String.Empty
                    tmpOutputIsBackupCh = False
                    tmpOutputBackupForChId = 0
                    ' Exit For ends the whole table, not just this entry. Every later output is
                    ' skipped as well.
                    If (outputCfg.id > tmpNEO.DLLReference.NeoConfig.deviceInfo.outputsCount) Then
                        Exit For
                    End If

                    ' The device cell puts the IP on a second line.
                    equipamentLabelStr = "001" & " " & fsGetScreenModelNamesFromInnerModelNames(tmpNEO.Model) & " " & vbCrLf & tmpNEO.IP
                    ' isBackupCh and bkpChannel feed the last two columns: the reserve flag, and
                    ' the text naming the reserve channel.
                    tmpOutputIsBackupCh = outputCfg.isBackupCh
                    tmpOutputBackupForChId = outputCfg.bkpChannel
                    ' Output ids are zero-padded to four digits, so output 5 prints "0005".
                    arraySub.Add(outputCfg.id.ToString(("0000")))
                    arraySub.Add(equipamentLabelStr)
                    arraySub.Add(outputCfg.name)
                    arraySub.Add(outputCfg.desc)
                    ' Gain prints as its ToString value plus the dB abbreviation. Mute, loudness
                    ' and equalizer then print through fsBool2YesNo in header order.
                    arraySub.Add(outputCfg.gain.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                    arraySub.Add(fsBool2YesNo(outputCfg.mute))
                    arraySub.Add(fsBool2YesNo(outputCfg.loudness))
                    arraySub.Add(fsBool2YesNo(outputCfg.equalizer))
                    ' Amplifier supervision flags are 0-based, so output id 1 reads index 0.
                    arraySub.Add(fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.ampSupervisionConfig.chEnable(outputCfg.id - 1)))
                    arraySub.Add(fsBool2YesNo(tmpOutputIsBackupCh))
                    ' A backup channel shows N/A. Otherwise 0 means no backup assigned, and any
                    ' other value is the channel number.
                    If (tmpOutputIsBackupCh = True) Then
                        arraySub.Add(My.Resources.StringResources.NA)
                    Else
                        If (tmpOutputBackupForChId = 0) Then
                            arraySub.Add(My.Resources.StringResources.Ninguno)
                        Else
                            ' For a normal output with bkpChannel 3, the cell is the Canal text, a
                            ' space and 3.
                            arraySub.Add(My.Resources.StringResources.Canal & " " & tmpOutputBackupForChId.ToString)
                        End If
                    End If
                    ' iRow is the row index, not the output id. With ascending ids starting at 1,
                    ' row 0 holds output 1 and the two differ by one.
                    body(iRow) = arraySub.ToArray
                    iRow += 1
                Next
            End If
            ' The title is the amplifier-outputs text alone, without model or IP. It follows the
            ' other controller tables under the controller's titled table.
            pWriteTable(My.Resources.StringResources.SalidasDeAmplificacion, 100, width, COL_NAMES, body, 0, 5, False, True, True)

            ' Each equalized output gets its own table. Unlike the input equalizers, these carry
            ' five extra coefficient columns.
            If Not (tmpNEO.DLLReference.NeoConfig.zm.outputs Is Nothing) Then
                ' Ten widths: band number, filter, frequency, Q, gain and the five coefficients
                ' b0, b1, b2, a1, a2. Every row adds ten cells, with blanks where a value does not
                ' apply to the band type.
                width = {25, 100, 50, 50, 50, 100, 100, 100, 100, 100}
                COL_NAMES = {String.Empty, My.Resources.StringResources.EqFilter, My.Resources.StringResources.Freq, My.Resources.StringResources.Q, My.Resources.StringResources.Gain, My.Resources.StringResources.EqFilterIIRCoefficientB0, My.Resources.StringResources.EqFilterIIRCoefficientB1, My.Resources.StringResources.EqFilterIIRCoefficientB2, My.Resources.StringResources.EqFilterIIRCoefficientA1, My.Resources.StringResources.EqFilterIIRCoefficientA2}
                ' Tables are written only for outputs with the equalizer on, in list order.
                For i As Integer = 0 To tmpNEO.DLLReference.NeoConfig.zm.outputs.Length - 1

                    ' The entry is copied into a local variable once. Only its equalizer flag and
                    ' id are read below. The bands themselves come from adau.outProc.
                    Dim tmpOutput As MELDAREL.Device.NEO240EN.sT_OUTPUT_STATUS = tmpNEO.DLLReference.NeoConfig.zm.outputs(i)

                    iRow = 0

                    If (tmpOutput.equalizer) Then
                        ' body is recreated with seven empty slots for each equalized output, so
                        ' one output's table never shows rows left from the previous output.
                        ReDim body(6)
                        ' The id check runs only for equalized outputs. Exit For ends all
                        ' remaining equalizer tables, which again relies on ascending id order.
                        If (tmpOutput.id > tmpNEO.DLLReference.NeoConfig.deviceInfo.outputsCount) Then
                            Exit For
                        End If
                        ' outProc is 0-based and output ids are 1-based, so output 1 reads
                        ' outProc(0).
                        Dim tmpLocalOutput As MELDAREL.Device.NEO240EN.sNEO240EN_OUT_CHANNEL_CONFIG = tmpNEO.DLLReference.NeoConfig.adau.outProc(tmpOutput.id - 1)
                        Dim bandId As Integer
                        Dim filterStr As String
                        ' filterIIR is reset for each band together with filterIsNone. Only code
                        ' 168 sets it.
                        Dim filterIsNone, filterIIR As Boolean
                        For bandId = 0 To 6
                            arraySub.Clear()
                            Dim eqBar As MELDAREL.Device.NEO240EN.sNEO240EN_EQ_BAR = tmpLocalOutput.eq_bar(bandId)
                            filterStr = String.Empty
                            filterIIR = False
                            filterIsNone = False
                            arraySub.Add((bandId + 1).ToString)
                            Select Case eqBar.type
                                Case 0
                                    filterStr = My.Resources.StringResources.EqFilterNone
                                    filterIsNone = True
                                Case 160
                                    filterStr = My.Resources.StringResources.EqFilterPeaking
                                Case 163
                                    filterStr = My.Resources.StringResources.EqFilterLowPass
                                Case 164
                                    filterStr = My.Resources.StringResources.EqFilterHighPass
                                Case 161
                                    filterStr = My.Resources.StringResources.EqFilterLowShelf
                                Case 162
                                    filterStr = My.Resources.StringResources.EqFilterHighShelf
                                Case 166
                                    filterStr = My.Resources.StringResources.EqFilterLowPassButterworth
                                Case 167
                                    filterStr = My.Resources.StringResources.EqFilterHighPassButterworth
                                ' Code 168 carries raw filter coefficients instead of frequency, Q
                                ' and gain. Those three cells stay blank, and the five
                                ' coefficients fill the last columns in header order b0, b1, b2,
                                ' a1, a2.
                                Case 168
                                    filterStr = My.Resources.StringResources.EqFilterIIRCoefficient
                                    filterIIR = True
                                Case 165
                            End Select
                            ' The filter name is always the second cell. A code outside the listed
                            ' ones leaves that cell blank, but the row still gets all ten cells.
                            arraySub.Add(filterStr)
                            ' Frequency, Q and gain are left blank both for code 0 and for code
                            ' 168. For code 168 the coefficients below take their place.
                            If Not (filterIsNone Or filterIIR) Then
                                arraySub.Add(eqBar.freq.ToString & " " & My.Resources.StringResources.Hz)
                                arraySub.Add(eqBar.Q_Slope.ToString)
                                arraySub.Add(eqBar.boost.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                            Else
                                arraySub.Add(String.Empty)
                                arraySub.Add(String.Empty)
                                arraySub.Add(String.Empty)
                            End If
                            ' This reads as "filterIIR and not filterIsNone". Only code 168 sets
                            ' filterIIR and only code 0 sets filterIsNone, so it holds exactly for
                            ' code 168.
                            If Not (filterIsNone Or Not filterIIR) Then
                                ' The fixed eight-decimal format prints 0.5 as "0.50000000". The
                                ' decimal separator follows the current culture.
                                arraySub.Add(eqBar.coef(0).ToString("0.00000000"))
                                arraySub.Add(eqBar.coef(1).ToString("0.00000000"))
                                arraySub.Add(eqBar.coef(2).ToString("0.00000000"))
                                arraySub.Add(eqBar.coef(3).ToString("0.00000000"))
                                arraySub.Add(eqBar.coef(4).ToString("0.00000000"))
                            Else
                                arraySub.Add(String.Empty)
                                arraySub.Add(String.Empty)
                                arraySub.Add(String.Empty)
                                arraySub.Add(String.Empty)
                                arraySub.Add(String.Empty)
                            End If
                            body(iRow) = arraySub.ToArray
                            iRow += 1
                        Next

                        ' The title carries the output id. Output 3 gives the output text, " 3 - "
                        ' and the equalizer text.
                        pWriteTable(My.Resources.StringResources.SalidaDeAmplificación & " " & tmpOutput.id.ToString & " - " & My.Resources.StringResources.Ecualizador, 100, width, COL_NAMES, body, 0, 5, False, True, True)

                    End If

                Next
            End If

            '****************************************************************************************************
            '************************************ ... NEO plus specifics ****************************************
            '****************************************************************************************************
            If (tmpNEO.IsNeoPlus) Then
                ' NEO+ controllers list AES67 inputs. The Else branch lists CobraNet inputs with a
                ' shorter column set.
                Dim streamId, stream_name As String
                ' The payload type is passed to the stream lookup together with the id and name
                ' strings. The code reads their values only when that lookup returns True.
                Dim stream_payload_type As UInt16
                Dim streamDetailStr As String

                ' Initialized once before the loop and then passed to the lookup for every entry.
                ' streamDetailStr is reassigned on every pass, so an earlier stream's details
                ' never appear on a later row.
                streamId = String.Empty
                stream_name = String.Empty
                streamDetailStr = String.Empty

                '******************************************************************************************
                'AES67 input configuration
                '******************************************************************************************
                iRow = 0
                body = {}
                arraySub.Clear()

                ' Seven widths for the seven AES67 headers: local id, name, description, stream
                ' identifier, channel, pre-linked flag and stream details. Each row adds seven
                ' cells.
                width = {65, 75, 75, 75, 75, 75, 120}
                COL_NAMES = {My.Resources.StringResources.IdLocal, My.Resources.StringResources.Nombre, My.Resources.StringResources.Descripcion, My.Resources.StringResources.AES67IdentificadorStream, My.Resources.StringResources.Canal, My.Resources.StringResources.AES67RxStreamPreLinked, My.Resources.StringResources.AES67DetalleStream}
                If Not (tmpNEO.DLLReference.NeoConfig.zm.sources_cn Is Nothing) Then
                    For Each sourceCfg As MELDAREL.Device.NEO240EN.sT_SOURCE_CN_STATUS In tmpNEO.DLLReference.NeoConfig.zm.sources_cn
                        If (sourceCfg.hidden) Then
                            Exit For
                        End If
                        ' As in the input table, each visible entry grows body by one row, and the
                        ' loop ends at the first hidden entry.
                        ReDim Preserve body(iRow)
                        arraySub.Clear()
                        ' The local id is printed with plain ToString, so id 3 prints "3" here,
                        ' not the "0003" used in the input table.
                        arraySub.Add(sourceCfg.id.ToString)
                        arraySub.Add(sourceCfg.name)
                        arraySub.Add(sourceCfg.desc)
                        ' Only bundle numbers 1 to 255 are printed. Any other value leaves the
                        ' cell blank, but the stream lookup below still receives the raw bundle.
                        If (sourceCfg.cn_bundle >= 1 AndAlso sourceCfg.cn_bundle <= 255) Then
                            arraySub.Add(sourceCfg.cn_bundle.ToString)
                        Else
                            arraySub.Add("")
                        End If
                        ' The channel is printed as stored, with no range check, unlike the bundle
                        ' cell just above.
                        arraySub.Add(sourceCfg.cn_channel.ToString)
                        ' fastLink fills the pre-linked column: the enabled text when set, the
                        ' disabled text otherwise.
                        If (sourceCfg.fastLink) Then
                            arraySub.Add(My.Resources.StringResources.Habilitado)
                        Else
                            arraySub.Add(My.Resources.StringResources.Deshabilitado)
                        End If
                        ' The details cell is filled only when the lookup returns True, and is
                        ' empty otherwise.
                        If tmpNEO.DLLReference.fbGetAesStreamInfoAdv(sourceCfg.cn_bundle, streamId, stream_name, stream_payload_type) Then
                            ' The format string comes from the resources. Stream id, stream name
                            ' and payload type are its arguments 0, 1 and 2, in that order.
                            streamDetailStr = String.Format(My.Resources.StringResources.AES67RxStreamDetailsFormat, streamId, stream_name, stream_payload_type)
                        Else
                            streamDetailStr = String.Empty
                        End If
                        arraySub.Add(streamDetailStr)
                        body(iRow) = arraySub.ToArray
                        iRow += 1
                    Next
                End If
                pWriteTable(My.Resources.StringResources.AES67Entradas, 75, width, COL_NAMES, body, 0, 5, False, True, True)

            Else

                '******************************************************************************************
                'cobranet input configuration
                '******************************************************************************************
                iRow = 0
                body = {}
                arraySub.Clear()

                ' Five widths for id, name, description, bundle and channel. Each row below adds
                ' five cells.
                width = {65, 75, 75, 100, 120}
                COL_NAMES = {My.Resources.StringResources.Id, My.Resources.StringResources.Nombre, My.Resources.StringResources.Descripcion, My.Resources.StringResources.Bundle, My.Resources.StringResources.Canal}
                If Not (tmpNEO.DLLReference.NeoConfig.zm.sources_cn Is Nothing) Then
                    For Each sourceCfg As MELDAREL.Device.NEO240EN.sT_SOURCE_CN_STATUS In tmpNEO.DLLReference.NeoConfig.zm.sources_cn
                        If (sourceCfg.hidden) Then
                            Exit For
                        End If
                        ReDim Preserve body(iRow)
                        arraySub.Clear()
                        arraySub.Add(sourceCfg.id.ToString)
                        arraySub.Add(sourceCfg.name)
                        arraySub.Add(sourceCfg.desc)
                        ' On CobraNet the bundle is printed as stored, without a range check.
                        arraySub.Add(sourceCfg.cn_bundle.ToString)
                        arraySub.Add(sourceCfg.cn_channel.ToString)
                        body(iRow) = arraySub.ToArray
                        iRow += 1
                    Next
                End If
                pWriteTable(My.Resources.StringResources.CobranetEntradas, 75, width, COL_NAMES, body, 0, 5, False, True, True)

            End If


            '******************************************************************************************
            'Remote multicast Tx configuration
            '******************************************************************************************
            width = {150, 100}
            COL_NAMES = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor}
            iRow = 0
            body = {}
            arraySub.Clear()

            'add casting mode
            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.DifusionDeFuentesLocales)
            ' Enabled and dynamic reads as dynamic enabling. Enabled alone reads as permanent.
            ' Otherwise the row reads as disabled.
            If (tmpNEO.DLLReference.NeoConfig.zm.cnBroadcast.enable) Then
                If (tmpNEO.DLLReference.NeoConfig.zm.cnBroadcast.dinamic) Then
                    arraySub.Add(My.Resources.StringResources.HabilitacionDinamica)
                Else
                    arraySub.Add(My.Resources.StringResources.HabilitacionPermanente)
                End If
            Else
                arraySub.Add(My.Resources.StringResources.Deshabilitada)
            End If
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            'add private mode
            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.ModoPrivado)
            ' privateMode maps to the enabled text when set and to the disabled text otherwise,
            ' the same pattern as the encryption and SAP rows.
            If (tmpNEO.DLLReference.NeoConfig.zm.cnBroadcast.privateMode) Then
                arraySub.Add(My.Resources.StringResources.Habilitado)
            Else
                arraySub.Add(My.Resources.StringResources.Deshabilitado)
            End If
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            ' The encryption and SAP rows exist only on NEO+. The table title below follows the
            ' same test.
            If (tmpNEO.IsNeoPlus) Then
                'add encrypt mode
                ReDim Preserve body(iRow)
                arraySub.Add(My.Resources.StringResources.AES67HabilitarEncriptacionDeAudioMELDAREL)
                If (tmpNEO.DLLReference.NeoConfig.zm.cnBroadcast.encryptAudio) Then
                    arraySub.Add(My.Resources.StringResources.Habilitado)
                Else
                    arraySub.Add(My.Resources.StringResources.Deshabilitado)
                End If
                body(iRow) = arraySub.ToArray
                iRow += 1
                arraySub.Clear()

                'SAP announcement
                ReDim Preserve body(iRow)
                arraySub.Add(My.Resources.StringResources.AES67HabilitarAnuncioSAP)
                If (tmpNEO.DLLReference.NeoConfig.zm.cnBroadcast.sapAnnouncement) Then
                    arraySub.Add(My.Resources.StringResources.Habilitado)
                Else
                    arraySub.Add(My.Resources.StringResources.Deshabilitado)
                End If
                body(iRow) = arraySub.ToArray
                iRow += 1
                arraySub.Clear()
            End If

            'add bundle de transmision
            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.BundleDeTransmision)
            ' The transmit bundle prints as stored with ToString, with no range check.
            arraySub.Add(tmpNEO.DLLReference.NeoConfig.zm.cnBroadcast.bundle.ToString)
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            'add disabled sources
            If ((Not tmpNEO.DLLReference.NeoConfig.zm.sources Is Nothing) AndAlso (Not tmpNEO.DLLReference.NeoConfig.zm.cnBroadcast.disabledSources Is Nothing)) Then
                ' Rows are written for source ids 1 to 8 whatever the length of the sources list.
                ' A source reads as disabled when its id, as a Byte, appears in disabledSources.
                For sourceId As Integer = 1 To 8
                    ' One slot per source id, appended after the fixed rows. On NEO+ the five
                    ' fixed rows put sources 1 to 8 at rows 5 to 12. Otherwise the three fixed
                    ' rows put them at rows 3 to 10.
                    ReDim Preserve body(iRow)
                    arraySub.Clear()
                    arraySub.Add(My.Resources.StringResources.Fuente & " " & sourceId.ToString)
                    ' With disabledSources {2, 5}, Fuente 2 and Fuente 5 read disabled and the
                    ' other six read enabled.
                    If (Array.IndexOf(tmpNEO.DLLReference.NeoConfig.zm.cnBroadcast.disabledSources, CByte(sourceId)) >= 0) Then
                        arraySub.Add(My.Resources.StringResources.Deshabilitada)
                    Else
                        arraySub.Add(My.Resources.StringResources.Habilitada)
                    End If
                    body(iRow) = arraySub.ToArray
                    iRow += 1
                    arraySub.Clear()
                Next
            End If

            ' Both titles are given the same body. Only the heading text depends on IsNeoPlus.
            If (tmpNEO.IsNeoPlus) Then
                pWriteTable(My.Resources.StringResources.AES67Transmision, 50, width, COL_NAMES, body, 0, 5, False, True, True)
            Else
                pWriteTable(My.Resources.StringResources.CobranetDifusion, 50, width, COL_NAMES, body, 0, 5, False, True, True)
            End If

            '******************************************************************************************
            'ZALROVIONet configuration
            '******************************************************************************************
            If (tmpNEO.IsNeoPlus) Then
                ' Both are assigned for every sender in each branch below before being added, so a
                ' sender never shows the previous sender's label or serial.
                Dim deviceLabel, deviceSerial As String
                deviceLabel = String.Empty
                deviceSerial = String.Empty

                '------------------------------------------------------------------------------
                'global ZALROVIONet
                '------------------------------------------------------------------------------
                width = {100, 200, 300}
                COL_NAMES = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor, String.Empty}

                iRow = 0
                body = {}
                arraySub.Clear()

                'add domain uid
                ReDim Preserve body(iRow)
                arraySub.Add(My.Resources.StringResources.ZALROVIONetDominioUID)
                ' The UID prints in decimal with ToString. Its third cell states whether the
                ' domain reads as enabled or disabled.
                arraySub.Add(tmpNEO.DLLReference.NeoConfig.acsinetConfig.domainUID.ToString)
                ' The domain reads as disabled when its UID is 0 or no senders are configured.
                If ((tmpNEO.DLLReference.NeoConfig.acsinetConfig.domainUID = 0) OrElse (tmpNEO.DLLReference.NeoConfig.acsinetConfig.senderCount = 0)) Then
                    arraySub.Add(My.Resources.StringResources.ZALROVIONetDominioDeshabilitado)
                Else
                    arraySub.Add(My.Resources.StringResources.ZALROVIONetDominioHabilitado)
                End If
                body(iRow) = arraySub.ToArray
                iRow += 1
                arraySub.Clear()

                'add domain name
                ReDim Preserve body(iRow)
                arraySub.Add(My.Resources.StringResources.ZALROVIONetDominioNombre)
                arraySub.Add(tmpNEO.DLLReference.NeoConfig.acsinetConfig.domainName)
                ' A blank third cell keeps three cells per row to match the three headers.
                arraySub.Add(String.Empty)
                body(iRow) = arraySub.ToArray
                iRow += 1
                arraySub.Clear()

                'add concurrency
                ReDim Preserve body(iRow)
                arraySub.Add(My.Resources.StringResources.ZALROVIONetDominioConcurrencia)
                ' Concurrency prints as stored, with a blank third cell like the domain-name row.
                arraySub.Add(tmpNEO.DLLReference.NeoConfig.acsinetConfig.concurrency.ToString)
                arraySub.Add(String.Empty)
                body(iRow) = arraySub.ToArray
                iRow += 1
                arraySub.Clear()

                'write general configuration table
                pWriteTable(My.Resources.StringResources.ZALROVIONetDominioConfiguracionGeneral, 80, width, COL_NAMES, body, 0, 5, False, True, True)

                '------------------------------------------------------------------------------
                'sender devices ZALROVIONet
                '------------------------------------------------------------------------------
                width = {75, 75, 75, 100, 100}
                ' Five widths for sender label, supervision, lock, model and serial. Every sender
                ' row adds five cells in that order.
                COL_NAMES = {My.Resources.StringResources.ZALROVIONetDeviceID, My.Resources.StringResources.Supervision, My.Resources.StringResources.ZALROVIONetLock, My.Resources.StringResources.ZALROVIONetDeviceModel, My.Resources.StringResources.ZALROVIONetDeviceUID}

                iRow = 0
                ' body starts empty so that the Length test after the loop can tell whether any
                ' sender produced a row.
                body = {}

                ' With senderCount 0 the loop does not run. A sender is skipped unless both config
                ' lists have an entry at its index, so body can end empty.
                For senderIdx As Integer = 0 To tmpNEO.DLLReference.NeoConfig.acsinetConfig.senderCount - 1

                    arraySub.Clear()
                    ' senderIdx must be within both senderCfgFlagsList and senderUIDList, because
                    ' both are indexed by it for the same row. A sender beyond either list is left
                    ' out.
                    If (senderIdx < tmpNEO.DLLReference.NeoConfig.acsinetConfig.senderCfgFlagsList.Length) Then
                        If (senderIdx < tmpNEO.DLLReference.NeoConfig.acsinetConfig.senderUIDList.Length) Then

                            ' Supervision is bit 0 of the sender flags, so flags 1 or 3 print yes
                            ' and 2 prints no. Lock is yes whenever a UID is configured
                            ' (non-zero).
                            ReDim Preserve body(iRow)

                            'add device label
                            arraySub.Add(My.Resources.StringResources.ZALROVIONetEmisor & " " & (senderIdx + 1).ToString)

                            'add supervision
                            arraySub.Add(fsBool2YesNo((tmpNEO.DLLReference.NeoConfig.acsinetConfig.senderCfgFlagsList(senderIdx) And 1) <> 0))

                            'add lock
                            arraySub.Add(fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.acsinetConfig.senderUIDList(senderIdx) <> 0))

                            ' ONLINE mode takes model and serial from the runtime status, with the
                            ' serial in decimal. Offline mode has no model, and the serial comes
                            ' from the configured UID as eight hex digits, so 255 prints
                            ' "000000FF".
                            If (General.Sistema.WorkMode = Sys.WorkingMode.ONLINE) Then


                                ' A runtime list shorter than the config gives blank model and
                                ' serial cells for the extra senders.
                                If (senderIdx < tmpNEO.DLLReference.NeoConfig.acsinetRuntime.acsinetSenderStatusList.Length) Then
                                    ' The runtime deviceModel code goes through
                                    ' foGetInnerModelNamedFromMeldarelDeviceModelCode, and the
                                    ' result through the same screen-name conversion used for the
                                    ' stored models in the other tables.
                                    deviceLabel = mdlOEM.foGetInnerModelNamedFromMeldarelDeviceModelCode(tmpNEO.DLLReference.NeoConfig.acsinetRuntime.acsinetSenderStatusList(senderIdx).deviceModel)
                                    deviceLabel = mdlOEM.fsGetScreenModelNamesFromInnerModelNames(deviceLabel)
                                    ' An unknown model prints as a blank cell rather than the
                                    ' unknown marker.
                                    If (deviceLabel = mdlOEM.STR_SYS_UNKNOWN) Then
                                        deviceLabel = String.Empty
                                    End If
                                    If (tmpNEO.DLLReference.NeoConfig.acsinetRuntime.acsinetSenderStatusList(senderIdx).deviceUID <> 0) Then
                                        deviceSerial = tmpNEO.DLLReference.NeoConfig.acsinetRuntime.acsinetSenderStatusList(senderIdx).deviceUID.ToString
                                    Else
                                        deviceSerial = String.Empty
                                    End If
                                Else
                                    deviceLabel = String.Empty
                                    deviceSerial = String.Empty
                                End If

                            Else
                                deviceLabel = String.Empty
                                If (tmpNEO.DLLReference.NeoConfig.acsinetConfig.senderUIDList(senderIdx) <> 0) Then
                                    deviceSerial = tmpNEO.DLLReference.NeoConfig.acsinetConfig.senderUIDList(senderIdx).ToString("X8")
                                Else
                                    deviceSerial = String.Empty
                                End If
                            End If

                            'add device label
                            arraySub.Add(deviceLabel)

                            'add device serial number
                            arraySub.Add(deviceSerial)

                            ' iRow advances only for senders that passed both length tests, so the
                            ' rows stay contiguous even when a sender is skipped. The sender label
                            ' keeps the original index, so a gap shows in the numbering.
                            body(iRow) = arraySub.ToArray
                            iRow += 1
                            arraySub.Clear()
                        End If
                    End If
                Next
                ' The device table is omitted when no sender produced a row.
                If (body.Length > 0) Then
                    pWriteTable(My.Resources.StringResources.ZALROVIONetDominioDispositivos, 80, width, COL_NAMES, body, 0, 5, False, True, True)
                End If
            End If

            '******************************************************************************************
            'GPIO configuration
            '******************************************************************************************
            width = {50, 100, 100}
            COL_NAMES = {My.Resources.StringResources.Id, My.Resources.StringResources.Nombre, My.Resources.StringResources.Direccion2}
            iRow = 0
            body = {}
            arraySub.Clear()

            ' A Nothing gpio list leaves body empty. The GPIO table is still written below with
            ' its headers.
            If (tmpNEO.DLLReference.NeoConfig.ioPins.gpio IsNot Nothing) Then
                Dim gpioRef As MELDAREL.Device.NEO240EN.stIO_PINS = tmpNEO.DLLReference.NeoConfig.ioPins
                ' Id and name are both derived from the index (i = 0 gives "01" and "G01"). Only
                ' the direction comes from the configuration.
                ReDim body(gpioRef.gpio.Length - 1)
                For i As Integer = 0 To gpioRef.gpio.Length - 1
                    arraySub.Clear()
                    Dim outDirStr As String = String.Empty
                    ' dirOutput True gives the output text and False the input text. This is the
                    ' only cell taken from the pin's configuration.
                    If (gpioRef.gpio(i).dirOutput) Then
                        outDirStr = My.Resources.StringResources.Salida
                    Else
                        outDirStr = My.Resources.StringResources.Entrada
                    End If
                    ' The "{0:00}" format pads to two digits, so the first pin prints "01" and the
                    ' tenth (i = 9) prints "10". The name cell uses the same number with a leading
                    ' G.
                    arraySub.Add(String.Format("{0:00}", i + 1))
                    arraySub.Add(String.Format("G{0:00}", i + 1))
                    arraySub.Add(outDirStr)
                    body(iRow) = arraySub.ToArray
                    iRow += 1
                Next
                gpioRef = Nothing
            End If

            ' The title is the GPIO definition text followed directly by the GPIO text in
            ' parentheses, with no space between them.
            pWriteTable(My.Resources.StringResources.GPIOdefinicion & String.Concat("(", My.Resources.StringResources.GPIO, ")"), 50, width, COL_NAMES, body, 0, 5, False, True, True)

            '******************************************************************************************
            'Status Out Configuration
            '******************************************************************************************
            width = {200}
            COL_NAMES = {My.Resources.StringResources.SalidaMonitorDeEstadoConfig}
            iRow = 0
            body = {}
            arraySub.Clear()

            ReDim Preserve body(iRow)
            ' The mode is read into a local, so the Select Case compares one value against the
            ' four known modes.
            Dim tmpStatusOutMode As MELDAREL.Device.NEO240EN.ECI_STATUS_OUT_FLTDIS_MODES = tmpNEO.DLLReference.NeoConfig.eci.statusOutFLTDISMode
            ' Modes 0 to 3 have text. Any other stored value gives a blank cell.
            Select Case tmpStatusOutMode
                Case 0
                    arraySub.Add(My.Resources.StringResources.SalidaMonitorDeEstadoConfigDISsteadyFLTblink)
                Case 1
                    arraySub.Add(My.Resources.StringResources.SalidaMonitorDeEstadoConfigDISsteadyFLToff)
                Case 2
                    arraySub.Add(My.Resources.StringResources.SalidaMonitorDeEstadoConfigFLTsteadyDISblink)
                Case 3
                    arraySub.Add(My.Resources.StringResources.SalidaMonitorDeEstadoConfigFLTsteadyDISoff)
                Case Else
                    arraySub.Add(String.Empty)
            End Select
            ' This is a single-row table. iRow stays 0 and is not advanced, because nothing else
            ' is added to this body.
            body(iRow) = arraySub.ToArray

            ' This and the next two tables each hold one row: status-out mode, normally-closed
            ' flag and recording-output polarity. Only the first carries a title.
            pWriteTable(My.Resources.StringResources.SalidasDeEstado, 50, width, COL_NAMES, body, 0, 0, False, True, True)

            width = {200}
            COL_NAMES = {My.Resources.StringResources.SalidaMonitorDeEstadoModoNC}
            iRow = 0
            body = {}
            arraySub.Clear()

            ReDim Preserve body(iRow)
            ' statusOutNormallyClosed goes through fsBool2YesNo. The header names the setting, so
            ' the cell holds only the yes/no text.
            arraySub.Add(fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.eci.statusOutNormallyClosed))
            body(iRow) = arraySub.ToArray

            ' A Nothing title makes this table a continuation of the status-out group. Like the
            ' first table, it passes 0 where the group's last table passes 5.
            pWriteTable(Nothing, 50, width, COL_NAMES, body, 0, 0, False, True, True)

            width = {200}
            COL_NAMES = {My.Resources.StringResources.RecOutActiveHigh}
            iRow = 0
            body = {}
            arraySub.Clear()

            ReDim Preserve body(iRow)
            ' recOutActiveHigh is read directly from NeoConfig rather than from eci, but it is
            ' printed as the last table of the same status-out group.
            arraySub.Add(fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.recOutActiveHigh))
            body(iRow) = arraySub.ToArray

            ' The last table of the group is the only one that passes 5 in that position.
            pWriteTable(Nothing, 50, width, COL_NAMES, body, 0, 5, False, True, True)
            '******************************************************************************************
            'ECI Configuration - General Point
            '******************************************************************************************
            width = {200}
            COL_NAMES = {My.Resources.StringResources.ECIgeneralPuntoEntrada}
            iRow = 0
            body = {}
            arraySub.Clear()

            ReDim Preserve body(iRow)
            ' 0 means no entry point and 1 is the controller itself. Any higher value n is the
            ' extension at flexnetSlaves(n - 2), so entry point 3 prints the IP of
            ' flexnetSlaves(1). flexnetSlaves must hold at least n - 1 entries for the stored
            ' value.
            Dim entryPoint As UInt16 = tmpNEO.DLLReference.NeoConfig.eci.generalEciEntryPoint
            Select Case entryPoint
                Case 0
                    arraySub.Add(My.Resources.StringResources.Ninguno)
                Case 1
                    arraySub.Add("1 : " & My.Resources.StringResources.SystemController & " [" & String.Join(".", tmpNEO.DLLReference.NeoConfig.ethConfig.ip) & "]")
                Case Else
                    ' Entry point 2 reads flexnetSlaves(0). The number before the colon is the
                    ' stored entry point, not the extension's FlexNet id, and the IP is joined
                    ' with dots like the controller's.
                    arraySub.Add(tmpNEO.DLLReference.NeoConfig.eci.generalEciEntryPoint.ToString & " : " & My.Resources.StringResources.SystemExtension & " [" & String.Join(".", tmpNEO.DLLReference.NeoConfig.flexnetSlaves(tmpNEO.DLLReference.NeoConfig.eci.generalEciEntryPoint - 2).IP) & "]")
            End Select
            body(iRow) = arraySub.ToArray

            ' This is the titled first table of the status-input group. The auto-reset, VA-queue
            ' and input tables that follow are untitled, and only the last of them passes 5.
            pWriteTable(My.Resources.StringResources.EntradasDeEstado, 50, width, COL_NAMES, body, 0, 0, False, True, True)


            width = {200}
            COL_NAMES = {My.Resources.StringResources.ECIAutoReset}
            iRow = 0
            body = {}
            arraySub.Clear()

            ReDim Preserve body(iRow)
            ' enableAutoReset, and avoidVaMsgCutMode in the next table, are each printed as one
            ' yes/no cell under their own header.
            arraySub.Add(fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.eci.enableAutoReset))
            body(iRow) = arraySub.ToArray

            pWriteTable(Nothing, 50, width, COL_NAMES, body, 0, 0, False, True, True)

            width = {200}
            COL_NAMES = {My.Resources.StringResources.ECIqueueVAmsgs}
            iRow = 0
            body = {}
            arraySub.Clear()

            ReDim Preserve body(iRow)
            arraySub.Add(fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.eci.avoidVaMsgCutMode))
            body(iRow) = arraySub.ToArray

            pWriteTable(Nothing, 50, width, COL_NAMES, body, 0, 0, False, True, True)

            '******************************************************************************************
            'ECI Configuration - General/Zonal inputs
            '******************************************************************************************
            width = {150, 100, 100, 100, 100, 100}
            ' Six headers: description, line, fault, enabled, supervision and NC mode. Each loop
            ' pass below adds six cells in this order.
            COL_NAMES = {My.Resources.StringResources.Descripcion, My.Resources.StringResources.Linea, My.Resources.StringResources.Fallo, My.Resources.StringResources.Habilitado, My.Resources.StringResources.Supervision, My.Resources.StringResources.NCMode}
            iRow = 0
            body = {}
            arraySub.Clear()

            ' Declared once and reset at the top of every pass. A row that its case fills only in
            ' part shows blanks, never the previous row's text.
            Dim gpieLabelStr, gpieLineStr, gpieFaultStr, gpieEnableStr, gpieSupervisionStr, gpieModeStr As String

            gpieLabelStr = String.Empty
            gpieLineStr = String.Empty
            gpieFaultStr = String.Empty
            gpieEnableStr = String.Empty
            gpieSupervisionStr = String.Empty
            gpieModeStr = String.Empty

            ' One row per loop value, so body needs outputsCount + 6 slots, which is what an upper
            ' bound of outputsCount + 5 gives. With 8 outputs the loop runs 1 to 14: zones are
            ' rows 3 to 10, main power 11, battery 12, charger 13 and internal AC/DC 14.
            ReDim body(tmpNEO.DLLReference.NeoConfig.deviceInfo.outputsCount + 5) 'RESET & EMERGENCY & Zonas & PowerMain & PowerBatt & PowerChg & InternalAcDc
            For i As Integer = 1 To tmpNEO.DLLReference.NeoConfig.deviceInfo.outputsCount + 6
                gpieLabelStr = String.Empty
                gpieLineStr = String.Empty
                gpieFaultStr = String.Empty
                gpieEnableStr = String.Empty
                gpieSupervisionStr = String.Empty
                gpieModeStr = String.Empty

                ' The case bounds move with outputsCount. The ranges never overlap, and Select
                ' Case takes the first case that matches.
                Select Case (i)
                    Case 1 'General RESET
                        ' The RESET and EMERGENCY labels are the resource texts converted to upper
                        ' case.
                        gpieLabelStr = My.Resources.StringResources.Reset.ToUpper
                        ' RESET and EMERGENCY share the general supervision, NC mode and enable
                        ' flags. Only the status word they decode differs.
                        gpieSupervisionStr = fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.eci.generalFltEnable)
                        gpieModeStr = fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.eci.generalNCMode)
                        gpieEnableStr = fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.eci.generalEnable)
                        ' Line and fault text are filled only in ONLINE work mode with fault
                        ' supervision on for this input. Otherwise both cells keep the empty value
                        ' set at the top of the loop.
                        If (General.Sistema.WorkMode = Sys.WorkingMode.ONLINE) Then
                            If (tmpNEO.DLLReference.NeoConfig.eci.generalFltEnable = True) Then
                                ' Line text and fault text are decoded from the same status word:
                                ' RST_status in this row, EMG_status in the EMERGENCY row.
                                gpieLineStr = mdlNeoStatusInputs.fsGetCieLineText(tmpNEO.DLLReference.NeoConfig.eci.RST_status)
                                gpieFaultStr = mdlNeoStatusInputs.fsGetCieFaultText(tmpNEO.DLLReference.NeoConfig.eci.RST_status)
                            End If
                        End If

                    Case 2 'General EMERGENCY
                        gpieLabelStr = My.Resources.StringResources.Emergencia.ToUpper
                        gpieSupervisionStr = fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.eci.generalFltEnable)
                        gpieModeStr = fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.eci.generalNCMode)
                        gpieEnableStr = fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.eci.generalEnable)
                        If (General.Sistema.WorkMode = Sys.WorkingMode.ONLINE) Then
                            If (tmpNEO.DLLReference.NeoConfig.eci.generalFltEnable = True) Then
                                gpieLineStr = mdlNeoStatusInputs.fsGetCieLineText(tmpNEO.DLLReference.NeoConfig.eci.EMG_status)
                                gpieFaultStr = mdlNeoStatusInputs.fsGetCieFaultText(tmpNEO.DLLReference.NeoConfig.eci.EMG_status)
                            End If
                        End If

                    ' With outputsCount 0, the range 3 To 2 matches nothing. The loop then runs 1
                    ' to 6, and values 3 to 6 become the four power rows.
                    Case 3 To tmpNEO.DLLReference.NeoConfig.deviceInfo.outputsCount + 2 'Zona x
                        ' Zone rows are numbered by the loop value minus 2. i = 3 prints the
                        ' upper-cased zone text, a space and 1.
                        gpieLabelStr = My.Resources.StringResources.Zona.ToUpper & " " & (i - 2).ToString
                        ' Zone n is loop value n + 2, so its flags and status sit at index n - 1.
                        ' Zone 1 (i = 3) reads index 0.
                        gpieSupervisionStr = fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.eci.zonalFltEnable(i - 3))
                        gpieModeStr = fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.eci.zonalNCMode(i - 3))
                        gpieEnableStr = fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.eci.zonalEnable(i - 3))
                        If (General.Sistema.WorkMode = Sys.WorkingMode.ONLINE) Then
                            If (tmpNEO.DLLReference.NeoConfig.eci.zonalFltEnable(i - 3) = True) Then
                                gpieLineStr = mdlNeoStatusInputs.fsGetCieLineText(tmpNEO.DLLReference.NeoConfig.eci.Zx_status(i - 3))
                                gpieFaultStr = mdlNeoStatusInputs.fsGetCieFaultText(tmpNEO.DLLReference.NeoConfig.eci.Zx_status(i - 3))
                            End If
                        End If

                    ' The four power rows fill only label, supervision, line and fault. Their
                    ' Enable and NC mode cells stay blank.
                    Case tmpNEO.DLLReference.NeoConfig.deviceInfo.outputsCount + 3 'Main
                        ' Power rows use fixed labels that are not upper-cased, and they read
                        ' supervision from powerConfig instead of eci.
                        gpieLabelStr = My.Resources.StringResources.FalloAC
                        gpieSupervisionStr = fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.powerConfig.main_supervision)
                        If (General.Sistema.WorkMode = Sys.WorkingMode.ONLINE) Then
                            If (tmpNEO.DLLReference.NeoConfig.powerConfig.main_supervision = True) Then
                                ' A main-power fault writes Fallo into both Line and Fault. A
                                ' healthy input writes Ok into Line and leaves Fault blank.
                                If (tmpNEO.DLLReference.NeoConfig.powerConfig.main_error = True) Then
                                    gpieLineStr = My.Resources.StringResources.Fallo
                                    gpieFaultStr = My.Resources.StringResources.Fallo
                                Else
                                    gpieLineStr = My.Resources.StringResources.Ok
                                End If
                            End If
                        End If
                    Case tmpNEO.DLLReference.NeoConfig.deviceInfo.outputsCount + 4 'batt
                        gpieLabelStr = My.Resources.StringResources.FalloBateria
                        ' The battery row follows the main-power pattern, using batt_supervision
                        ' and batt_error.
                        gpieSupervisionStr = fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.powerConfig.batt_supervision)
                        If (General.Sistema.WorkMode = Sys.WorkingMode.ONLINE) Then
                            If (tmpNEO.DLLReference.NeoConfig.powerConfig.batt_supervision = True) Then
                                If (tmpNEO.DLLReference.NeoConfig.powerConfig.batt_error = True) Then
                                    gpieLineStr = My.Resources.StringResources.Fallo
                                    gpieFaultStr = My.Resources.StringResources.Fallo
                                Else
                                    gpieLineStr = My.Resources.StringResources.Ok
                                End If
                            End If
                        End If
                    Case tmpNEO.DLLReference.NeoConfig.deviceInfo.outputsCount + 5 'chg
                        gpieLabelStr = My.Resources.StringResources.FalloDC
                        ' The charger row follows the same pattern, using chg_supervision and
                        ' chg_error.
                        gpieSupervisionStr = fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.powerConfig.chg_supervision)
                        If (General.Sistema.WorkMode = Sys.WorkingMode.ONLINE) Then
                            If (tmpNEO.DLLReference.NeoConfig.powerConfig.chg_supervision = True) Then
                                If (tmpNEO.DLLReference.NeoConfig.powerConfig.chg_error = True) Then
                                    gpieLineStr = My.Resources.StringResources.Fallo
                                    gpieFaultStr = My.Resources.StringResources.Fallo
                                Else
                                    gpieLineStr = My.Resources.StringResources.Ok
                                End If
                            End If
                        End If
                    Case tmpNEO.DLLReference.NeoConfig.deviceInfo.outputsCount + 6 'iac
                        gpieLabelStr = My.Resources.StringResources.InternalAcDcPower
                        ' Supervision for internal AC/DC is internalAcDcIMonitor. Its fault cell
                        ' tells the two inputs apart instead of repeating the fault text.
                        gpieSupervisionStr = fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.powerConfig.internalAcDcIMonitor)
                        If (General.Sistema.WorkMode = Sys.WorkingMode.ONLINE) Then
                            If (tmpNEO.DLLReference.NeoConfig.powerConfig.internalAcDcIMonitor = True) Then
                                ' Either input error marks the line as failed. The fault cell then
                                ' says whether AC, DC or both are in error.
                                If (tmpNEO.DLLReference.NeoConfig.powerConfig.ac_pwr_input_error = True OrElse tmpNEO.DLLReference.NeoConfig.powerConfig.dc_pwr_input_error = True) Then
                                    gpieLineStr = My.Resources.StringResources.Fallo
                                    ' AC error alone gives the AC text, DC error alone gives the
                                    ' DC text, and both together give the combined text. The
                                    ' AndAlso test comes first, so the combined case is never
                                    ' reported as AC only.
                                    If (tmpNEO.DLLReference.NeoConfig.powerConfig.ac_pwr_input_error = True AndAlso tmpNEO.DLLReference.NeoConfig.powerConfig.dc_pwr_input_error = True) Then
                                        gpieFaultStr = My.Resources.StringResources.InternalAcDcPowerErrorACDC
                                    ElseIf (tmpNEO.DLLReference.NeoConfig.powerConfig.ac_pwr_input_error = True) Then
                                        gpieFaultStr = My.Resources.StringResources.InternalAcDcPowerErrorAC
                                    ElseIf (tmpNEO.DLLReference.NeoConfig.powerConfig.dc_pwr_input_error = True) Then
                                        gpieFaultStr = My.Resources.StringResources.InternalAcDcPowerErrorDC
                                    End If
                                Else
                                    gpieLineStr = My.Resources.StringResources.Ok
                                    gpieFaultStr = String.Empty
                                End If
                            Else
                                gpieLineStr = String.Empty
                                gpieFaultStr = String.Empty
                            End If
                        End If

                End Select

                ' Cells go in header order: description, line, fault, enabled, supervision, NC
                ' mode.
                arraySub.Clear()
                arraySub.Add(gpieLabelStr)
                arraySub.Add(gpieLineStr)
                arraySub.Add(gpieFaultStr)
                arraySub.Add(gpieEnableStr)
                arraySub.Add(gpieSupervisionStr)
                arraySub.Add(gpieModeStr)

                ' Loop values start at 1 and rows at 0, so value i lands in row i - 1.
                body(i - 1) = arraySub.ToArray
            Next

            ' Untitled. This input table follows the single-row tables under the status-input
            ' title, and it passes 5 where those passed 0.
            pWriteTable(Nothing, 50, width, COL_NAMES, body, 0, 5, False, True, True)

            '******************************************************************************************
            'ECI Configuration Speaker Lines
            '******************************************************************************************
            width = {150, 150}
            COL_NAMES = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor}
            iRow = 0
            ReDim body(3)
            arraySub.Clear()

            ' Eleven headers for the speaker-line table. Each line row below adds eleven cells in
            ' this order.
            width = {50, 100, 100, 75, 75, 75, 75, 75, 75, 75, 75}
            COL_NAMES = {My.Resources.StringResources.Id, My.Resources.StringResources.Descripcion, My.Resources.StringResources.EstadoDeLinea, My.Resources.StringResources.ImpMed, My.Resources.StringResources.ImpMedProt, My.Resources.StringResources.ImpedanciaNominal, My.Resources.StringResources.ImpedanciaNominal & " " & My.Resources.StringResources.letraA, My.Resources.StringResources.ImpedanciaNominal & " " & My.Resources.StringResources.letraB, My.Resources.StringResources.Impedancia, My.Resources.StringResources.ImpDesv, My.Resources.StringResources.EOL}
            iRow = 0
            body = {}
            arraySub.Clear()

            ' Declared outside the loop. The per-line fields are reset at the top of each line.
            ' localEolSupStr and localImpSupStr are assigned in the online branch before they are
            ' read.
            Dim idLocalStr, localDescStr, localEolStr, localEolSupStr, localImpSupStr, localCalibStr, localImpMedStr, localImpProtStr, localDcSeriesStr, localDcModeAStr, localDcModeBStr, localImpModStr, localImpDesvStr, localEolConnState As String
            idLocalStr = String.Empty
            localDescStr = String.Empty
            localEolStr = String.Empty
            localEolSupStr = String.Empty
            localImpSupStr = String.Empty
            localCalibStr = String.Empty
            localImpMedStr = String.Empty
            localImpProtStr = String.Empty
            localDcSeriesStr = String.Empty
            localDcModeAStr = String.Empty
            localDcModeBStr = String.Empty
            localImpModStr = String.Empty
            localImpDesvStr = String.Empty
            localEolConnState = String.Empty
            Dim tmpLocalZmeas, tmpLocalAbMode, tmpLocalClassMode, tmpLocalIsDeviating As Boolean
            tmpLocalZmeas = False
            tmpLocalAbMode = False
            tmpLocalClassMode = False
            tmpLocalIsDeviating = False

            ' One row per output, 1 to outputsCount. zm.outputs, the eol list and the supervision
            ' lists are all read at i - 1, so each must hold at least outputsCount entries.
            ReDim body(tmpNEO.DLLReference.NeoConfig.deviceInfo.outputsCount - 1)
            For i As Integer = 1 To tmpNEO.DLLReference.NeoConfig.deviceInfo.outputsCount
                ' tmpBitfield restarts at 0 for each line, so one line's EOL flags never add to
                ' the next line's index.
                Dim tmpBitfield As Byte = 0

                idLocalStr = String.Format("{0:0000}", i)
                ' The description comes from zm.outputs, the same list the output table uses, so
                ' it matches that table's description column.
                localDescStr = tmpNEO.DLLReference.NeoConfig.zm.outputs(i - 1).desc
                localEolStr = String.Empty
                localImpMedStr = String.Empty
                localImpProtStr = String.Empty
                localDcSeriesStr = String.Empty
                localDcModeAStr = String.Empty
                localDcModeBStr = String.Empty
                localImpModStr = String.Empty
                localImpDesvStr = String.Empty
                localEolConnState = String.Empty

                ' A backup channel gets only id, description and the backup label. Every
                ' supervision and impedance cell stays blank.
                If (tmpNEO.DLLReference.NeoConfig.zm.outputs(i - 1).isBackupCh = True) Then
                    localEolStr = My.Resources.StringResources.EstadoSupImpEsBkpCh
                Else

                    ' These three flags decide the measuring-mode text, the protection text, and
                    ' whether the A and B nominal values are printed.
                    tmpLocalZmeas = tmpNEO.DLLReference.NeoConfig.ampSupervisionConfig.lineZmeasEnable(i - 1)
                    tmpLocalAbMode = tmpNEO.DLLReference.NeoConfig.ampSupervisionConfig.lineAbModeEnable(i - 1)
                    tmpLocalClassMode = tmpNEO.DLLReference.NeoConfig.ampSupervisionConfig.lineClassAModeEnable(i - 1)

                    ' EOL enable A adds 1 and B adds 2, giving an index 0 to 3 into
                    ' COMBO_OPS_SPK_LINES_EOL_IN. Both enabled gives index 3.
                    If (tmpNEO.DLLReference.NeoConfig.lineSupervisor.eol(i - 1).enableA = True) Then
                        tmpBitfield = tmpBitfield + 1
                    End If
                    If (tmpNEO.DLLReference.NeoConfig.lineSupervisor.eol(i - 1).enableB = True) Then
                        tmpBitfield = tmpBitfield + 2
                    End If

                    ' A mode name appears only with impedance measuring on and at most one of A/B
                    ' or class A set. Both set, or measuring off, prints Deshabilitado.
                    If (tmpLocalZmeas = True And tmpLocalAbMode = False And tmpLocalClassMode = False) Then
                        localImpMedStr = My.Resources.StringResources.ImpMedSingleLine
                    ElseIf (tmpLocalZmeas = True And tmpLocalAbMode = True And tmpLocalClassMode = False) Then
                        localImpMedStr = My.Resources.StringResources.ImpMedAyB
                    ElseIf (tmpLocalZmeas = True And tmpLocalAbMode = False And tmpLocalClassMode = True) Then
                        localImpMedStr = My.Resources.StringResources.ImpMedClaseA
                    Else
                        localImpMedStr = My.Resources.StringResources.Deshabilitado
                    End If
                    ' With impedance measuring off, the protection cell stays blank rather than
                    ' reading Deshabilitado.
                    If (tmpLocalZmeas = True And tmpNEO.DLLReference.NeoConfig.ampSupervisionConfig.lineProtectEnable(i - 1) = True) Then
                        localImpProtStr = My.Resources.StringResources.Habilitado
                    ElseIf (tmpLocalZmeas = True) Then
                        localImpProtStr = My.Resources.StringResources.Deshabilitado
                    End If
                    ' The nominal impedance is printed for every non-backup line, whether or not
                    ' measuring is on.
                    localDcSeriesStr = tmpNEO.DLLReference.NeoConfig.ampSupervisionConfig.zNominal(i - 1).ToString
                    ' Per-leg nominal values appear only when measuring in A/B or class A mode. In
                    ' single-line mode those two cells stay blank.
                    If (tmpLocalZmeas = True And (tmpLocalAbMode = True Or tmpLocalClassMode = True)) Then
                        localDcModeAStr = tmpNEO.DLLReference.NeoConfig.ampSupervisionConfig.zNominalA(i - 1).ToString
                        localDcModeBStr = tmpNEO.DLLReference.NeoConfig.ampSupervisionConfig.zNominalB(i - 1).ToString
                    End If

                    ' With only enable B set, the index is 2, so the EOL cell is entry 2 of the
                    ' list. With neither set, it is entry 0.
                    localEolConnState = COMBO_OPS_SPK_LINES_EOL_IN(tmpBitfield)

                    ' Live status depends on the DLL connection state here, not on the project
                    ' work mode used by the status-input tables.
                    If (tmpNEO.DLLReference.Online) Then

                        ' The fetch is issued once per line, inside the loop, before this line's
                        ' ampSupervisionData is read.
                        tmpNEO.DLLReference.foGetAmpSupervisionData(1) 'medida lentas

                        ' The EOL status text is built from the A and B status of this line's eol
                        ' entry, read after the supervision fetch.
                        localEolSupStr = fsGetSpeakerLineEOLSupervisionStatus(tmpNEO.DLLReference.NeoConfig.lineSupervisor.eol(i - 1).statusA, tmpNEO.DLLReference.NeoConfig.lineSupervisor.eol(i - 1).statusB)

                        ' The three mode flags are read again after the fetch. The status decode
                        ' below uses these values, not the ones read above.
                        tmpLocalZmeas = tmpNEO.DLLReference.NeoConfig.ampSupervisionConfig.lineZmeasEnable(i - 1)
                        tmpLocalAbMode = tmpNEO.DLLReference.NeoConfig.ampSupervisionConfig.lineAbModeEnable(i - 1)
                        tmpLocalClassMode = tmpNEO.DLLReference.NeoConfig.ampSupervisionConfig.lineClassAModeEnable(i - 1)

                        ' This decode must run before the measure-result call, which takes
                        ' tmpLocalIsDeviating as an input.
                        localImpSupStr = fsGetSpeakerLineImpedanceSupervisionStatus(tmpLocalZmeas, tmpLocalAbMode, tmpLocalClassMode, tmpNEO.DLLReference.ampSupervisionData.ch(i - 1).statusFlags, tmpNEO.DLLReference.ampSupervisionData.ch(i - 1).statusAbFlags, tmpNEO.DLLReference.NeoConfig.deviceInfo.etxFwVer, tmpLocalIsDeviating)
                        ' The last two arguments receive the measured impedance and deviation
                        ' text. Both were emptied for this line, so whatever the call does not
                        ' fill stays blank.
                        fsGetSpeakerLineImpedanceMeasureResult(tmpLocalZmeas, tmpLocalIsDeviating, tmpNEO.DLLReference.ampSupervisionData.ch(i - 1).accuracy, tmpNEO.DLLReference.ampSupervisionData.ch(i - 1).zSense_mean, tmpNEO.DLLReference.NeoConfig.ampSupervisionConfig.zNominal(i - 1), localImpModStr, localImpDesvStr)

                        ' With no calibration-state list, no calibration text is looked up.
                        If Not (tmpNEO.DLLReference.NeoConfig.ampSupervisionConfig.zCalibrationState Is Nothing) Then
                            localCalibStr = fsGetSpeakerLineCalibrationResult(tmpNEO.DLLReference.NeoConfig.ampSupervisionConfig.zCalibrationState(i - 1))
                        End If

                        ' Line-state precedence is calibration result, then impedance status, then
                        ' EOL status. The first non-empty one wins.
                        If (localCalibStr <> String.Empty) Then
                            ' The calibration text comes after its label, a colon and a line
                            ' break, so the cell shows two lines.
                            localEolStr = My.Resources.StringResources.CalibracionResultado & ":" & vbCrLf & localCalibStr
                        ElseIf (localImpSupStr <> String.Empty) Then
                            localEolStr = localImpSupStr
                        ElseIf (localEolSupStr <> String.Empty) Then
                            localEolStr = localEolSupStr
                        End If

                    End If


                End If

                ' The ohm unit is added only to non-empty values, so blank cells stay blank. A
                ' nominal of 8 prints as 8 followed by the ohm abbreviation.
                If Not (localDcSeriesStr = String.Empty) Then
                    localDcSeriesStr = localDcSeriesStr & " " & My.Resources.StringResources.OhmAbrv
                End If
                If Not (localDcModeAStr = String.Empty) Then
                    localDcModeAStr = localDcModeAStr & " " & My.Resources.StringResources.OhmAbrv
                End If
                If Not (localDcModeBStr = String.Empty) Then
                    localDcModeBStr = localDcModeBStr & " " & My.Resources.StringResources.OhmAbrv
                End If
                If Not (localImpModStr = String.Empty) Then
                    localImpModStr = localImpModStr & " " & My.Resources.StringResources.OhmAbrv
                End If

                ' Cells go in header order: id, description, line state, measuring mode,
                ' protection, nominal, nominal A, nominal B, measured impedance, deviation, EOL.
                arraySub.Clear()
                arraySub.Add(idLocalStr)
                arraySub.Add(localDescStr)
                arraySub.Add(localEolStr)
                arraySub.Add(localImpMedStr)
                arraySub.Add(localImpProtStr)
                arraySub.Add(localDcSeriesStr)
                arraySub.Add(localDcModeAStr)
                arraySub.Add(localDcModeBStr)
                arraySub.Add(localImpModStr)
                arraySub.Add(localImpDesvStr)
                arraySub.Add(localEolConnState)
                ' Line i is stored at row i - 1 rather than at iRow. Every line gets a row, backup
                ' channels included.
                body(i - 1) = arraySub.ToArray
            Next

            ' Passes 0 where most tables pass 5. The untitled tolerance table after it passes 5.
            pWriteTable(My.Resources.StringResources.LineasDeAltavoces, 90, width, COL_NAMES, body, 0, 0, False, True, True)

            '---
            'render Z tolerance
            width = {200, 200}
            COL_NAMES = {My.Resources.StringResources.ImpTolInf, My.Resources.StringResources.ImpTolSup}
            iRow = 0
            body = {}
            arraySub.Clear()

            ReDim Preserve body(iRow)
            ' Tolerances print as stored with a % sign and no space, so 20 prints "20%".
            arraySub.Add(tmpNEO.DLLReference.NeoConfig.ampSupervisionConfig.zLowerTolerance.ToString & "%")
            arraySub.Add(tmpNEO.DLLReference.NeoConfig.ampSupervisionConfig.zUpperTolerance.ToString & "%")
            body(iRow) = arraySub.ToArray
            iRow += 1

            pWriteTable(Nothing, 90, width, COL_NAMES, body, 0, 5, False, True, True)
            '******************************************************************************************
            'serial ports
            '******************************************************************************************
            'PA serial port config
            width = {200, 100}
            COL_NAMES = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor}
            iRow = 0
            body = {}
            arraySub.Clear()

            'baud rate
            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.BaudRate)
            ' The stored baud rate is an index into the combo list, not a rate. Parity and mode
            ' below are indexes in the same way.
            arraySub.Add(COMBO_OPS_SERIAL_PORT_BAUDRATE_PA(tmpNEO.DLLReference.NeoConfig.serialPorts.PA.baud_rate))
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            'parity
            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.Paridad)
            ' parity is an index into COMBO_OPS_SERIAL_PORT_PARITY, the same list the VA port
            ' reads.
            arraySub.Add(COMBO_OPS_SERIAL_PORT_PARITY(tmpNEO.DLLReference.NeoConfig.serialPorts.PA.parity))
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            'stopbits
            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.BitsDeParada)
            ' stopBits is 1-based while the list is 0-based, so a value of 1 reads entry 0.
            arraySub.Add(COMBO_OPS_SERIAL_PORT_STOPBITS(tmpNEO.DLLReference.NeoConfig.serialPorts.PA.stopBits - 1))
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            'mode
            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.Modo)
            ' The PA mode is looked up in COMBO_OPS_SERIAL_PORT_MODE_PA. The VA port reads its own
            ' mode list.
            arraySub.Add(COMBO_OPS_SERIAL_PORT_MODE_PA(tmpNEO.DLLReference.NeoConfig.serialPorts.PA.mode))
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            'vccs mode
            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.VCCModoEspecial)
            ' Only the PA port has the special VCC mode row.
            If (tmpNEO.DLLReference.NeoConfig.serialPorts.PA.workingInVccMode) Then
                arraySub.Add(My.Resources.StringResources.Activo)
            Else
                arraySub.Add(My.Resources.StringResources.Inactivo)
            End If
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            pWriteTable(My.Resources.StringResources.PuertoSeriePA, 50, width, COL_NAMES, body, 0, 5, False, True, True)

            'VA serial port config
            width = {200, 100}
            COL_NAMES = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor}
            iRow = 0
            body = {}
            arraySub.Clear()

            'baud rate
            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.BaudRate)
            arraySub.Add(COMBO_OPS_SERIAL_PORT_BAUDRATE_VA(tmpNEO.DLLReference.NeoConfig.serialPorts.VA.baud_rate))
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            'parity
            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.Paridad)
            arraySub.Add(COMBO_OPS_SERIAL_PORT_PARITY(tmpNEO.DLLReference.NeoConfig.serialPorts.VA.parity))
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            'stopbits
            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.BitsDeParada)
            ' Same 1-based stop-bits index as on the PA port.
            arraySub.Add(COMBO_OPS_SERIAL_PORT_STOPBITS(tmpNEO.DLLReference.NeoConfig.serialPorts.VA.stopBits - 1))
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            'mode
            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.Modo)
            arraySub.Add(COMBO_OPS_SERIAL_PORT_MODE_VA(tmpNEO.DLLReference.NeoConfig.serialPorts.VA.mode))
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            pWriteTable(My.Resources.StringResources.PuertoSerieVA, 50, width, COL_NAMES, body, 0, 5, False, True, True)

            '******************************************************************************************
            'flexnet configurations
            '******************************************************************************************
            width = {150, 150}
            COL_NAMES = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor}
            iRow = 0
            body = {}
            arraySub.Clear()

            'add vlan datos
            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.VLANdatos)
            arraySub.Add(tmpNEO.DLLReference.NeoConfig.ethConfig.vlan_datos.ToString)
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            'add vlan audio
            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.VLANaudio)
            arraySub.Add(tmpNEO.DLLReference.NeoConfig.ethConfig.vlan_audio.ToString)
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            'add broadcast on subnet
            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.HabilitarModoBroadcastSubred)
            arraySub.Add(fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.deviceInfo.enableFlexnetSubnetBroadcast))
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            pWriteTable(My.Resources.StringResources.FlexNet, 50, width, COL_NAMES, body, 0, 5, False, True, True)

            '******************************************************************************************
            'ptt microphones configuration
            '******************************************************************************************
            width = {150, 150}
            COL_NAMES = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor}
            iRow = 0
            ' Fixed at five rows, with no ReDim Preserve below. Adding a row needs a larger bound
            ' here.
            ReDim body(4)
            arraySub.Clear()

            ' The rows fill iRow 0 to 4, exactly the five slots created above.
            arraySub.Add(My.Resources.StringResources.HabilitarDingDongPA)
            arraySub.Add(fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.deviceInfo.Ptt_ding_dong_in_PA))
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            arraySub.Add(My.Resources.StringResources.HabilitarDingDongVA)
            arraySub.Add(fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.deviceInfo.Ptt_ding_dong_in_VA))
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            arraySub.Add(My.Resources.StringResources.DeshabilitarSupervisionPTT)
            arraySub.Add(fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.deviceInfo.Ptt_supervision_disabled))
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            arraySub.Add(My.Resources.StringResources.PTTEnableAllCallPA)
            arraySub.Add(fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.deviceInfo.enableAllCallPttPa))
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            arraySub.Add(My.Resources.StringResources.PTTEnableAllCallVA)
            arraySub.Add(fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.deviceInfo.enableAllCallPttVa))
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            pWriteTable(My.Resources.StringResources.ConfiguracionMicrofonoPTT, 50, width, COL_NAMES, body, 0, 5, False, True, True)

            '******************************************************************************************
            'Advanced Configuration
            '******************************************************************************************
            width = {150, 150}
            COL_NAMES = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor}
            iRow = 0
            body = {}
            arraySub.Clear()

            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.HabilitarEcoTriggersUDP)
            arraySub.Add(fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.deviceInfo.enableUDPTriggerEcho))
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.HabilitarOverridesConMicrofonosPA)
            arraySub.Add(fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.deviceInfo.enableOverrideWithPAMics))
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.DeshabilitarPitidoDelSistema)
            arraySub.Add(fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.deviceInfo.Disable_system_beep))
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.SalvapantallasActivar)
            arraySub.Add(fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.deviceInfo.ScreenSaver.enable))
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.SalvapantallasNivelBrilloAlto)
            ' Brightness levels print with a space before the percent sign, so 80 prints "80 %".
            ' The impedance tolerances have no space.
            arraySub.Add(tmpNEO.DLLReference.NeoConfig.deviceInfo.ScreenSaver.hiLevel.ToString & " %")
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.SalvapantallasNivelBrilloBajo)
            arraySub.Add(tmpNEO.DLLReference.NeoConfig.deviceInfo.ScreenSaver.loLevel.ToString & " %")
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.ACSIbusMode)
            ' busConfiguredMode is an index into COMBO_OPS_ZALROVIO_BUS_MODE, and the list entry
            ' is printed.
            arraySub.Add(COMBO_OPS_ZALROVIO_BUS_MODE(tmpNEO.DLLReference.NeoConfig.zalrovio.busConfiguredMode))
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            ReDim Preserve body(iRow)
            arraySub.Add(My.Resources.StringResources.HabilitarSupervisionEnlaceAudio)
            arraySub.Add(fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.deviceInfo.enableAudioLinkSupervision))
            body(iRow) = arraySub.ToArray
            iRow += 1
            arraySub.Clear()

            ' On NEO+ the advanced table has nine rows, otherwise eight.
            If (tmpNEO.IsNeoPlus) Then
                ReDim Preserve body(iRow)
                arraySub.Add(My.Resources.StringResources.HabilitarSupervisionDeEnlaceBucle)
                ' The setting is stored as a disable flag and inverted, so the row reads as an
                ' enable setting.
                arraySub.Add(fsBool2YesNo(Not (tmpNEO.DLLReference.NeoConfig.deviceInfo.disableNetworkBackupLinkSupervision)))
                body(iRow) = arraySub.ToArray
                iRow += 1
                arraySub.Clear()
            End If

            pWriteTable(My.Resources.StringResources.ConfiguracionAvanzada, 50, width, COL_NAMES, body, 0, 5, False, True, True)

        Else

            pWriteCrLf(1)
            ' Without a controller this message replaces every controller table. The extension
            ' heading and the microphone and zone-controller lists below still run.
            pWriteText(My.Resources.StringResources.NoHayNeoMaster, smallFontNormalBlack, 3)
            pWriteCrLf(1)
            pWriteCrLf(1)
        End If

        '--------------------------------------------------------------------------------------------------
        'extensiones
        '--------------------------------------------------------------------------------------------------
        pdfFile.NewPage()
        ' The extensions part always starts on a new page, even when no controller was found.
        pWriteText(My.Resources.StringResources.Extensiones & ":", baseFontBoldBlack, 1)

        'table
        width = {50, 75, 100, 60, 65, 75, 90, 100, 90, 60}
        ' Ten headers: FlexNet id, model, place, serial, OS, AP, IP, MAC, gateway and outputs.
        ' Each extension row adds ten cells in this order.
        COL_NAMES = {My.Resources.StringResources.FlexNet & " " & My.Resources.StringResources.Id, My.Resources.StringResources.ModeloDeEquipo, My.Resources.StringResources.Ubicación, My.Resources.StringResources.SN, My.Resources.StringResources.SO, My.Resources.StringResources.AP, My.Resources.StringResources.IP, My.Resources.StringResources.DireccionMAC, My.Resources.StringResources.PuertaEnlace, My.Resources.StringResources.Salidas}
        iRow = 0
        body = {}
        arraySub.Clear()
        hasExtensions = False

        'fill first column extensiones
        If (tmpNEO IsNot Nothing) AndAlso Not (tmpNEO.DLLReference.NeoConfig.flexnetSlaves Is Nothing) Then
            ' hasExtensions turns True only when the controller exists and lists at least one slave.
            ' It gates this table, all per-extension sections and the no-extensions message, so
            ' tmpNEO is never Nothing inside those blocks.
            If (tmpNEO.DLLReference.NeoConfig.flexnetSlaves.Length > 0) Then
                hasExtensions = True
                ' One slot per listed slave. Row i is filled from slave i, so the table follows
                ' the controller's slave order.
                ReDim body(tmpNEO.DLLReference.NeoConfig.flexnetSlaves.Length - 1)
                Dim tmpExtension As NEOExtension = Nothing
                For i As Integer = 0 To tmpNEO.DLLReference.NeoConfig.flexnetSlaves.Length - 1

                    ' Every listed slave must resolve to an extension, because the result is used
                    ' without a Nothing check. The same holds in every per-extension loop below.
                    tmpExtension = General.Sistema.getEquipmentNEOextensionByFlexnetId(tmpNEO.DLLReference.NeoConfig.flexnetSlaves(i).id)

                    'add flexnet id
                    arraySub.Add(tmpExtension.FlexnetId.ToString("000"))

                    'add screen model name
                    arraySub.Add(fsGetScreenModelNamesFromInnerModelNames(tmpExtension.Model))

                    ' Place, serial and the two version strings come from the extension's own
                    ' configuration, not from the controller's slave entry.
                    arraySub.Add(tmpExtension.DLLReference.NeoConfig.deviceInfo.place)
                    arraySub.Add(tmpExtension.DLLReference.NeoConfig.deviceInfo.serial)
                    arraySub.Add(tmpExtension.DLLReference.NeoConfig.deviceInfo.so_ver)
                    arraySub.Add(tmpExtension.DLLReference.NeoConfig.deviceInfo.ap_ver)

                    ' The extension IP is joined with dots, so {192, 168, 1, 20} prints
                    ' 192.168.1.20. ethConfig.ip must be set.
                    arraySub.Add(String.Join(".", tmpExtension.DLLReference.NeoConfig.ethConfig.ip))

                    ' The MAC follows the controller rule: six hex pairs separated by colons, or a
                    ' blank cell when the array is Nothing.
                    If Not (tmpExtension.DLLReference.NeoConfig.deviceInfo.mac Is Nothing) Then
                        arraySub.Add(tmpExtension.DLLReference.NeoConfig.deviceInfo.mac(0).ToString("X2") & ":" & tmpExtension.DLLReference.NeoConfig.deviceInfo.mac(1).ToString("X2") & ":" & tmpExtension.DLLReference.NeoConfig.deviceInfo.mac(2).ToString("X2") & ":" & tmpExtension.DLLReference.NeoConfig.deviceInfo.mac(3).ToString("X2") & ":" & tmpExtension.DLLReference.NeoConfig.deviceInfo.mac(4).ToString("X2") & ":" & tmpExtension.DLLReference.NeoConfig.deviceInfo.mac(5).ToString("X2"))
                    Else
                        arraySub.Add("")
                    End If
                    ' A Nothing gateway gives a blank cell. Otherwise the gateway is joined with
                    ' dots like the IP.
                    If (tmpExtension.DLLReference.NeoConfig.ethConfig.gateway IsNot Nothing) Then
                        arraySub.Add(String.Join(".", tmpExtension.DLLReference.NeoConfig.ethConfig.gateway))
                    Else
                        arraySub.Add("")
                    End If

                    ' Range of global output ids: first output 9 with 4 outputs prints "9-12".
                    arraySub.Add(tmpNEO.DLLReference.NeoConfig.flexnetSlaves(i).firstOutputId.ToString & "-" & (tmpNEO.DLLReference.NeoConfig.flexnetSlaves(i).firstOutputId + tmpNEO.DLLReference.NeoConfig.flexnetSlaves(i).outputsCount - 1).ToString)

                    ' The row index is the loop index i. This table does not use iRow.
                    body(i) = arraySub.ToArray
                    arraySub.Clear()
                Next
            End If
        End If


        ' With no controller or no slaves, the Else branch below prints the no-extensions text
        ' instead.
        If (hasExtensions) Then
            ' The extensions table has an empty title. Its heading was written above with
            ' pWriteText.
            pWriteTable(String.Empty, 100, width, COL_NAMES, body, 0, 5, False, True, True)
        End If


        '******************************************************************************************
        'flexnets audio para el caso de neoplus
        '******************************************************************************************
        If (hasExtensions) Then
            Dim tmpNEOextension As NEOExtension = Nothing

            ' This pass writes the advanced configuration table for every extension, and the
            ' live-source table for extensions with model code 6.
            For i_extension As Integer = 0 To tmpNEO.DLLReference.NeoConfig.flexnetSlaves.Length - 1

                ' Each pass looks the extension up again by the FlexNet id taken from the
                ' controller's slave list.
                tmpNEOextension = General.Sistema.getEquipmentNEOextensionByFlexnetId(tmpNEO.DLLReference.NeoConfig.flexnetSlaves(i_extension).id)

                width = {150, 150}
                COL_NAMES = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor}
                iRow = 0
                ' Single-row table: ReDim body(0) followed by ReDim Preserve body(0) leaves one
                ' slot.
                ReDim body(iRow)
                arraySub.Clear()

                '-------------------------------------------
                'enable Audio Link Supervision (global)
                ReDim Preserve body(iRow)
                ' An extension's advanced table has only the audio-link supervision row.
                arraySub.Add(My.Resources.StringResources.HabilitarSupervisionEnlaceAudio)
                arraySub.Add(fsBool2YesNo(tmpNEOextension.DLLReference.NeoConfig.deviceInfo.enableAudioLinkSupervision))
                body(iRow) = arraySub.ToArray
                iRow += 1
                arraySub.Clear()

                '-------------------------------------------
                arraySub.Add(tmpNEOextension.FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(tmpNEOextension.Model) & " - " & tmpNEOextension.IP & vbCrLf & My.Resources.StringResources.ConfiguracionAvanzada)
                ' arraySub is reused here to build the title and cleared right after, so the next
                ' row starts empty.
                pWriteTable(String.Concat(arraySub.ToArray), 50, width, COL_NAMES, body, 0, 5, False, True, True)
                arraySub.Clear()

                ' Only extensions with model code 6 get the live-source table here and the
                ' transmit table further down.
                If (tmpNEOextension.ModelCode = CType(6, MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS)) Then

                    '******************************************************************************************
                    'live sources
                    '******************************************************************************************
                    width = {50, 100, 100, 100}
                    ' Four headers: id, priority, system-volume override and volume. Each live
                    ' source adds four cells.
                    COL_NAMES = {My.Resources.StringResources.Id, My.Resources.StringResources.FuentesLivePrioridadDeFuente, My.Resources.StringResources.FuentesLiveSysVolOverride, My.Resources.StringResources.Volumen}
                    iRow = 0
                    body = {}

                    ' A Nothing liveSources list leaves body empty. The live-source table is still
                    ' written with its title.
                    If (tmpNEOextension.DLLReference.NeoConfig.zm_ex.liveSources IsNot Nothing) Then
                        ReDim body(tmpNEOextension.DLLReference.NeoConfig.zm_ex.liveSources.Length - 1)
                        For sourceIdx As Integer = 0 To tmpNEOextension.DLLReference.NeoConfig.zm_ex.liveSources.Length - 1
                            arraySub.Clear()
                            ' Live-source ids are padded to two digits, so the first prints "01".
                            arraySub.Add((sourceIdx + 1).ToString("00"))
                            ' CInt makes the priority print as a plain number.
                            arraySub.Add(CInt(tmpNEOextension.DLLReference.NeoConfig.zm_ex.liveSources(sourceIdx).prioLevel).ToString)
                            arraySub.Add(fsBool2YesNo(tmpNEOextension.DLLReference.NeoConfig.zm_ex.liveSources(sourceIdx).overridesSysVol))
                            ' The volume prints with the dB abbreviation, so -10 prints "-10"
                            ' followed by the abbreviation.
                            arraySub.Add(tmpNEOextension.DLLReference.NeoConfig.zm_ex.liveSources(sourceIdx).volume.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                            ' Stored at sourceIdx directly. body was sized to the list, so every
                            ' slot is filled.
                            body(sourceIdx) = arraySub.ToArray
                        Next
                    End If
                    arraySub.Clear()
                    ' Extension titles share one pattern: FlexNet id as three digits, screen
                    ' model, " - ", IP, a line break, then the table name. FlexNet id 2 gives
                    ' "002" at the start of the first line.
                    arraySub.Add(tmpNEOextension.FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(tmpNEOextension.Model) & " - " & tmpNEOextension.IP & vbCrLf & My.Resources.StringResources.FuentesLive)
                    pWriteTable(String.Concat(arraySub.ToArray), 50, width, COL_NAMES, body, 0, 5, False, True, True)
                    arraySub.Clear()

                End If

            Next

            ' Each section loops over every extension, so all extensions appear in one section
            ' before the next section begins.
            For i_extension As Integer = 0 To tmpNEO.DLLReference.NeoConfig.flexnetSlaves.Length - 1

                ' Second pass: one amplifier-output table per extension.
                tmpNEOextension = General.Sistema.getEquipmentNEOextensionByFlexnetId(tmpNEO.DLLReference.NeoConfig.flexnetSlaves(i_extension).id)

                '******************************************************************************************
                'digital output - ampli parameter configuration
                '******************************************************************************************
                iRow = 0
                body = {}
                arraySub.Clear()

                Dim outputStr As String

                ' width and COL_NAMES are rebuilt for every extension, so the delay column added
                ' below never builds up across extensions.
                width = {40, 100, 100, 120, 50, 40, 60, 35, 75, 75, 100}
                COL_NAMES = {My.Resources.StringResources.Id, My.Resources.StringResources.Dispositivo, My.Resources.StringResources.Nombre, My.Resources.StringResources.Descripcion, My.Resources.StringResources.Volumen, My.Resources.StringResources.Mute, My.Resources.StringResources.Loudness, My.Resources.StringResources.Eq, My.Resources.StringResources.SupervisionAmplificador, My.Resources.StringResources.EsReserva, My.Resources.StringResources.CanalReserva}

                ' Without a zm_ex.outputs list body stays empty, but the output table is still
                ' written with its title.
                If Not (tmpNEOextension.DLLReference.NeoConfig.zm_ex.outputs Is Nothing) Then

                    Dim addDelayColumn As Boolean = False
                    ' The delay column is added only for four-output devices that report exactly
                    ' four delay values. width and COL_NAMES each grow by one entry so they stay
                    ' as long as each row.
                    If (tmpNEOextension.DLLReference.NeoConfig.deviceInfo.outputsCount = 4) Then
                        If Not (tmpNEOextension.DLLReference.NeoConfig.adau.outputDelay.valueMs Is Nothing) Then
                            If (tmpNEOextension.DLLReference.NeoConfig.adau.outputDelay.valueMs.Length = 4) Then
                                ' ReDim Preserve to width.Length adds one slot, so the eleven
                                ' widths become twelve, with 75 in the last.
                                ReDim Preserve width(width.Length)
                                width(width.Length - 1) = 75
                                ReDim Preserve COL_NAMES(COL_NAMES.Length)
                                COL_NAMES(COL_NAMES.Length - 1) = My.Resources.StringResources.SalidaRetardoMs
                                addDelayColumn = True
                            End If
                        End If
                    End If

                    ' Rows are sized by the extension's outputsCount but filled per zm_ex.outputs
                    ' entry. The list must not be longer than outputsCount.
                    ReDim body(tmpNEOextension.DLLReference.NeoConfig.deviceInfo.outputsCount - 1)
                    ' When zm_ex.outputs is shorter than outputsCount, the trailing slots of body
                    ' are left unassigned.
                    For i As Integer = 0 To tmpNEOextension.DLLReference.NeoConfig.zm_ex.outputs.Length - 1

                        arraySub.Clear()
                        outputStr = String.Empty

                        Dim tmpOutputIsBackupCh As Boolean = False
                        Dim tmpOutputBackupForChId As UInt16 = 0

                        Dim tmpOutput As MELDAREL.Device.NEO240EN.sT_EX_OUTPUT_STATUS = tmpNEOextension.DLLReference.NeoConfig.zm_ex.outputs(i)
                        ' The device cell here is id, model and IP on one line with no line break.
                        ' The controller's device cell puts the IP on a second line.
                        outputStr = tmpNEOextension.FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(tmpNEOextension.Model) & " " & tmpNEOextension.IP
                        tmpOutputIsBackupCh = tmpOutput.isBackupCh
                        tmpOutputBackupForChId = tmpOutput.bkpChannel

                        ' bkpChannel is a 1-based local channel, and 0 means none. Non-zero values
                        ' are moved to the global numbering: local 2 with first channel 9 prints
                        ' channel 10.
                        If (tmpOutputBackupForChId > 0) Then
                            tmpOutputBackupForChId = tmpOutputBackupForChId + tmpNEOextension.FirstOutputChannelId - 1
                        End If

                        ' The global output id is FirstOutputChannelId + i. Name, description,
                        ' volume, mute, loudness and Eq come from the controller's output list at
                        ' global id - 1. Amplifier supervision comes from the extension's own list
                        ' at local index i. With first channel 9 and i = 0 the row is "0009", read
                        ' from the controller's outputs(8).
                        Dim linked_out_id As UInt16 = tmpNEOextension.FirstOutputChannelId + i

                        ' The id column prints the global id, so first channel 9 with i = 2 prints
                        ' "0011".
                        arraySub.Add(linked_out_id.ToString(("0000")))
                        arraySub.Add(outputStr)
                        arraySub.Add(tmpNEO.DLLReference.NeoConfig.zm.outputs(linked_out_id - 1).name)
                        arraySub.Add(tmpNEO.DLLReference.NeoConfig.zm.outputs(linked_out_id - 1).desc)
                        arraySub.Add(tmpNEO.DLLReference.NeoConfig.zm.outputs(linked_out_id - 1).gain.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                        arraySub.Add(fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.zm.outputs(linked_out_id - 1).mute))
                        arraySub.Add(fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.zm.outputs(linked_out_id - 1).loudness))
                        arraySub.Add(fsBool2YesNo(tmpNEO.DLLReference.NeoConfig.zm.outputs(linked_out_id - 1).equalizer))
                        ' Supervision reads the extension's chEnable at local index i. The
                        ' extension list must hold one flag per output.
                        arraySub.Add(fsBool2YesNo(tmpNEOextension.DLLReference.NeoConfig.ampSupervisionConfig.chEnable(i)))
                        arraySub.Add(fsBool2YesNo(tmpOutputIsBackupCh))
                        If (tmpOutputIsBackupCh = True) Then
                            arraySub.Add(My.Resources.StringResources.NA)
                        Else
                            If (tmpOutputBackupForChId = 0) Then
                                arraySub.Add(My.Resources.StringResources.Ninguno)
                            Else
                                arraySub.Add(My.Resources.StringResources.Canal & " " & tmpOutputBackupForChId.ToString)
                            End If
                        End If
                        ' The delay cell is added only when the twelfth header was added above, so
                        ' every row keeps the header count.
                        If (addDelayColumn) Then
                            ' Delay values are converted with CStr, so decimals follow the current
                            ' culture.
                            arraySub.Add(CStr(tmpNEOextension.DLLReference.NeoConfig.adau.outputDelay.valueMs(i)))
                        End If
                        ' iRow advances once per output entry and matches i, since no entry is
                        ' skipped.
                        body(iRow) = arraySub.ToArray
                        iRow += 1
                    Next
                End If
                arraySub.Clear()
                arraySub.Add(tmpNEOextension.FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(tmpNEOextension.Model) & " - " & tmpNEOextension.IP & vbCrLf & My.Resources.StringResources.SalidasDeAmplificacion)
                pWriteTable(String.Concat(arraySub.ToArray), 100, width, COL_NAMES, body, 0, 5, False, True, True)
                arraySub.Clear()

            Next
            ' Third pass: an equalizer table for each equalized output of each extension.
            For i_extension As Integer = 0 To tmpNEO.DLLReference.NeoConfig.flexnetSlaves.Length - 1

                tmpNEOextension = General.Sistema.getEquipmentNEOextensionByFlexnetId(tmpNEO.DLLReference.NeoConfig.flexnetSlaves(i_extension).id)

                '******************************************************************************************
                'digital output - eqs configuration
                '******************************************************************************************
                width = {25, 100, 50, 50, 50, 100, 100, 100, 100, 100}
                COL_NAMES = {String.Empty, My.Resources.StringResources.EqFilter, My.Resources.StringResources.Freq, My.Resources.StringResources.Q, My.Resources.StringResources.Gain, My.Resources.StringResources.EqFilterIIRCoefficientB0, My.Resources.StringResources.EqFilterIIRCoefficientB1, My.Resources.StringResources.EqFilterIIRCoefficientB2, My.Resources.StringResources.EqFilterIIRCoefficientA1, My.Resources.StringResources.EqFilterIIRCoefficientA2}

                If Not (tmpNEOextension.DLLReference.NeoConfig.zm_ex.outputs Is Nothing) Then

                    For i As Integer = 0 To tmpNEOextension.DLLReference.NeoConfig.zm_ex.outputs.Length - 1

                        Dim tmpOutput As MELDAREL.Device.NEO240EN.sT_EX_OUTPUT_STATUS = tmpNEOextension.DLLReference.NeoConfig.zm_ex.outputs(i)
                        ' The global channel id is FirstOutputChannelId + i. It selects the
                        ' controller's output entry and appears in the table title.
                        Dim tmpOutputChannelId As UShort = tmpNEOextension.FirstOutputChannelId + i

                        iRow = 0

                        ' The equalizer on/off flag comes from the controller's entry for the
                        ' global channel. The bands come from the extension's outProc at localId -
                        ' 1.
                        If (tmpNEO.DLLReference.NeoConfig.zm.outputs(tmpOutputChannelId - 1).equalizer) Then
                            ' Each equalized output gets a fresh seven-row body. Outputs without
                            ' the equalizer flag produce no table.
                            ReDim body(6)

                            Dim tmpLocalOutput As MELDAREL.Device.NEO240EN.sNEO240EN_OUT_CHANNEL_CONFIG = tmpNEOextension.DLLReference.NeoConfig.adau.outProc(tmpOutput.localId - 1)
                            Dim bandId As Integer
                            Dim filterStr As String
                            Dim filterIsNone, filterIIR As Boolean
                            For bandId = 0 To 6
                                arraySub.Clear()
                                Dim eqBar As MELDAREL.Device.NEO240EN.sNEO240EN_EQ_BAR = tmpLocalOutput.eq_bar(bandId)
                                filterStr = String.Empty
                                filterIIR = False
                                filterIsNone = False
                                arraySub.Add((bandId + 1).ToString)
                                Select Case eqBar.type
                                    Case 0
                                        filterStr = My.Resources.StringResources.EqFilterNone
                                        filterIsNone = True
                                    Case 160
                                        filterStr = My.Resources.StringResources.EqFilterPeaking
                                    Case 163
                                        filterStr = My.Resources.StringResources.EqFilterLowPass
                                    Case 164
                                        filterStr = My.Resources.StringResources.EqFilterHighPass
                                    Case 161
                                        filterStr = My.Resources.StringResources.EqFilterLowShelf
                                    Case 162
                                        filterStr = My.Resources.StringResources.EqFilterHighShelf
                                    Case 166
                                        filterStr = My.Resources.StringResources.EqFilterLowPassButterworth
                                    Case 167
                                        filterStr = My.Resources.StringResources.EqFilterHighPassButterworth
                                    Case 168
                                        filterStr = My.Resources.StringResources.EqFilterIIRCoefficient
                                        filterIIR = True
                                    Case 165
                                End Select
                                arraySub.Add(filterStr)
                                ' The same rule as the controller tables: values are blank for
                                ' code 0 and for code 168.
                                If Not (filterIsNone Or filterIIR) Then
                                    arraySub.Add(eqBar.freq.ToString & " " & My.Resources.StringResources.Hz)
                                    arraySub.Add(eqBar.Q_Slope.ToString)
                                    arraySub.Add(eqBar.boost.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                                Else
                                    arraySub.Add(String.Empty)
                                    arraySub.Add(String.Empty)
                                    arraySub.Add(String.Empty)
                                End If
                                ' The same test as in the controller table: only code 168 prints
                                ' the five coefficients.
                                If Not (filterIsNone = True Or Not (filterIIR)) Then
                                    arraySub.Add(eqBar.coef(0).ToString("0.00000000"))
                                    arraySub.Add(eqBar.coef(1).ToString("0.00000000"))
                                    arraySub.Add(eqBar.coef(2).ToString("0.00000000"))
                                    arraySub.Add(eqBar.coef(3).ToString("0.00000000"))
                                    arraySub.Add(eqBar.coef(4).ToString("0.00000000"))
                                Else
                                    arraySub.Add(String.Empty)
                                    arraySub.Add(String.Empty)
                                    arraySub.Add(String.Empty)
                                    arraySub.Add(String.Empty)
                                    arraySub.Add(String.Empty)
                                End If
                                body(iRow) = arraySub.ToArray
                                iRow += 1
                            Next

                            arraySub.Clear()
                            ' The title names the global output id. Channel 9 gives the output
                            ' text, " 9 - " and the equalizer text on the second line.
                            arraySub.Add(tmpNEOextension.FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(tmpNEOextension.Model) & " - " & tmpNEOextension.IP & vbCrLf & My.Resources.StringResources.SalidaDeAmplificación & " " & tmpOutputChannelId.ToString & " - " & My.Resources.StringResources.Ecualizador)
                            pWriteTable(String.Concat(arraySub.ToArray), 100, width, COL_NAMES, body, 0, 5, False, True, True)
                            arraySub.Clear()

                        End If
                    Next
                End If
            Next

            ' Fourth pass: the transmit table, written only for extensions with model code 6.
            For i_extension As Integer = 0 To tmpNEO.DLLReference.NeoConfig.flexnetSlaves.Length - 1

                tmpNEOextension = General.Sistema.getEquipmentNEOextensionByFlexnetId(tmpNEO.DLLReference.NeoConfig.flexnetSlaves(i_extension).id)

                If (tmpNEOextension.ModelCode = CType(6, MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS)) Then

                    '******************************************************************************************
                    'neoplus cobranet tx
                    '******************************************************************************************
                    width = {150, 100}
                    COL_NAMES = {My.Resources.StringResources.Parametro, My.Resources.StringResources.Valor}
                    iRow = 0

                    'add casting mode
                    If (tmpNEOextension.DLLReference.NeoConfig.zm_ex.liveSources IsNot Nothing) Then
                        ' Two fixed rows plus one per live source: an upper bound of 1 + n gives n
                        ' + 2 slots.
                        ReDim body(1 + tmpNEOextension.DLLReference.NeoConfig.zm_ex.liveSources.Length)
                        arraySub.Clear()

                        ' Row 0 is the private-mode flag and row 1 the transmit bundle.
                        ' Live-source rows start at row 2.
                        arraySub.Add(My.Resources.StringResources.ModoPrivado)
                        If (tmpNEOextension.DLLReference.NeoConfig.zm_ex.liveSourceTxPrivateMode) Then
                            arraySub.Add(My.Resources.StringResources.Habilitado)
                        Else
                            arraySub.Add(My.Resources.StringResources.Deshabilitado)
                        End If
                        body(iRow) = arraySub.ToArray
                        iRow += 1
                        arraySub.Clear()

                        'add bundle de transmision
                        arraySub.Add(My.Resources.StringResources.BundleDeTransmision)
                        arraySub.Add(tmpNEOextension.DLLReference.NeoConfig.zm_ex.liveSourceTxBundle.ToString)
                        body(iRow) = arraySub.ToArray
                        iRow += 1
                        arraySub.Clear()

                        'add disabled sources
                        For sourceId As Integer = 0 To tmpNEOextension.DLLReference.NeoConfig.zm_ex.liveSources.Length - 1
                            arraySub.Clear()
                            arraySub.Add(My.Resources.StringResources.FuenteLive & " " & (sourceId + 1).ToString)
                            ' Each live source has its own txDisabled flag here, unlike the
                            ' controller, which reads a shared disabledSources list.
                            If (tmpNEOextension.DLLReference.NeoConfig.zm_ex.liveSources(sourceId).txDisabled) Then
                                arraySub.Add(My.Resources.StringResources.Deshabilitada)
                            Else
                                arraySub.Add(My.Resources.StringResources.Habilitada)
                            End If
                            body(iRow) = arraySub.ToArray
                            iRow += 1
                            arraySub.Clear()
                        Next

                    End If
                    ' The title follows the project-wide NEO+ flag, not the extension model.
                    If (General.Sistema.isNeoPlusProject) Then
                        arraySub.Add(tmpNEOextension.FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(tmpNEOextension.Model) & " - " & tmpNEOextension.IP & vbCrLf & My.Resources.StringResources.AES67Transmision)
                    Else
                        arraySub.Add(tmpNEOextension.FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(tmpNEOextension.Model) & " - " & tmpNEOextension.IP & vbCrLf & My.Resources.StringResources.CobranetDifusion)
                    End If
                    pWriteTable(String.Concat(arraySub.ToArray), 50, width, COL_NAMES, body, 0, 5, False, True, True)
                    arraySub.Clear()

                End If

            Next

            'status_out_config
            For i_extension As Integer = 0 To tmpNEO.DLLReference.NeoConfig.flexnetSlaves.Length - 1

                ' Fifth pass: two single-row status-out tables per extension.
                tmpNEOextension = General.Sistema.getEquipmentNEOextensionByFlexnetId(tmpNEO.DLLReference.NeoConfig.flexnetSlaves(i_extension).id)

                '******************************************************************************************
                'Status Out Configuration
                '******************************************************************************************
                width = {200}
                COL_NAMES = {My.Resources.StringResources.SalidaMonitorDeEstadoConfig}
                iRow = 0
                ReDim body(0)
                arraySub.Clear()
                Dim tmpStatusOutMode As MELDAREL.Device.NEO240EN.ECI_STATUS_OUT_FLTDIS_MODES = tmpNEOextension.DLLReference.NeoConfig.eci.statusOutFLTDISMode
                ' The same mode mapping as the controller: modes 0 to 3 have text, and any other
                ' value gives a blank cell.
                Select Case tmpStatusOutMode
                    Case 0
                        arraySub.Add(My.Resources.StringResources.SalidaMonitorDeEstadoConfigDISsteadyFLTblink)
                    Case 1
                        arraySub.Add(My.Resources.StringResources.SalidaMonitorDeEstadoConfigDISsteadyFLToff)
                    Case 2
                        arraySub.Add(My.Resources.StringResources.SalidaMonitorDeEstadoConfigFLTsteadyDISblink)
                    Case 3
                        arraySub.Add(My.Resources.StringResources.SalidaMonitorDeEstadoConfigFLTsteadyDISoff)
                    Case Else
                        arraySub.Add(String.Empty)
                End Select
                body(iRow) = arraySub.ToArray
                arraySub.Clear()
                arraySub.Add(tmpNEOextension.FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(tmpNEOextension.Model) & " - " & tmpNEOextension.IP & vbCrLf & My.Resources.StringResources.SalidasDeEstado)
                ' Passes 0 and is followed by the untitled normally-closed table, which passes 5.
                pWriteTable(String.Concat(arraySub.ToArray), 50, width, COL_NAMES, body, 0, 0, False, True, True)
                arraySub.Clear()

                width = {200}
                COL_NAMES = {My.Resources.StringResources.SalidaMonitorDeEstadoModoNC}
                iRow = 0
                ReDim body(0)
                arraySub.Clear()
                arraySub.Add(fsBool2YesNo(tmpNEOextension.DLLReference.NeoConfig.eci.statusOutNormallyClosed))
                body(iRow) = arraySub.ToArray
                arraySub.Clear()

                pWriteTable(Nothing, 50, width, COL_NAMES, body, 0, 5, False, True, True)

            Next

            ' Sixth pass: the status-input table of each extension.
            For i_extension As Integer = 0 To tmpNEO.DLLReference.NeoConfig.flexnetSlaves.Length - 1

                tmpNEOextension = General.Sistema.getEquipmentNEOextensionByFlexnetId(tmpNEO.DLLReference.NeoConfig.flexnetSlaves(i_extension).id)

                '******************************************************************************************
                'ECI Configuration
                '******************************************************************************************
                width = {150, 100, 100, 100, 100}
                ' Five headers, one fewer than the controller table: this table has no Enabled
                ' column.
                COL_NAMES = {My.Resources.StringResources.Descripcion, My.Resources.StringResources.Linea, My.Resources.StringResources.Fallo, My.Resources.StringResources.Supervision, My.Resources.StringResources.NCMode}
                iRow = 0
                body = {}
                arraySub.Clear()

                Dim gpieLabelStr, gpieLineStr, gpieFaultStr, gpieModeStr, gpieEnableStr As String
                gpieLabelStr = String.Empty
                gpieLineStr = String.Empty
                gpieFaultStr = String.Empty
                gpieModeStr = String.Empty
                gpieEnableStr = String.Empty

                ' Inside the With block, .DLLReference is tmpNEOextension.DLLReference. The
                ' explicit tmpNEOextension references below read the same object.
                With tmpNEOextension
                    ' The output count comes from the controller's slave entry, not from the
                    ' extension's own deviceInfo. The + 5 and + 6 below are computed as Integer.
                    Dim slaveOutputsCount As Byte = tmpNEO.DLLReference.NeoConfig.flexnetSlaves(i_extension).outputsCount
                    ' As in the controller table: RESET, EMERGENCY, one row per zone and four
                    ' power rows, giving slaveOutputsCount + 6 slots.
                    ReDim body(slaveOutputsCount + 5) 'RESET & EMERGENCY & Zonas & PowerMain & PowerBatt & PowerChg & InternalAcDc
                    ' With 4 outputs the loop runs 1 to 10: RESET, EMERGENCY, zones at 3 to 6,
                    ' then main 7, battery 8, charger 9 and internal AC/DC 10.
                    For i As Integer = 1 To slaveOutputsCount + 6
                        gpieLabelStr = String.Empty
                        gpieLineStr = String.Empty
                        gpieFaultStr = String.Empty
                        gpieModeStr = String.Empty
                        gpieEnableStr = String.Empty

                        Select Case (i)
                            Case 1 'General RESET
                                gpieLabelStr = My.Resources.StringResources.Reset.ToUpper
                                ' Here the fourth cell sits under the Supervision header and is
                                ' filled from the fault-supervision flags. This table has no
                                ' separate Enable column.
                                gpieEnableStr = fsBool2YesNo(.DLLReference.NeoConfig.eci.generalFltEnable)
                                gpieModeStr = fsBool2YesNo(.DLLReference.NeoConfig.eci.generalNCMode)
                                If (General.Sistema.WorkMode = Sys.WorkingMode.ONLINE) Then
                                    If (tmpNEOextension.DLLReference.NeoConfig.eci.generalFltEnable = True) Then
                                        gpieLineStr = mdlNeoStatusInputs.fsGetCieLineText(.DLLReference.NeoConfig.eci.RST_status)
                                        gpieFaultStr = mdlNeoStatusInputs.fsGetCieFaultText(.DLLReference.NeoConfig.eci.RST_status)
                                    End If
                                End If
                            Case 2 'General EMERGENCY
                                gpieLabelStr = My.Resources.StringResources.Emergencia.ToUpper
                                gpieEnableStr = fsBool2YesNo(.DLLReference.NeoConfig.eci.generalFltEnable)
                                gpieModeStr = fsBool2YesNo(.DLLReference.NeoConfig.eci.generalNCMode)
                                If (General.Sistema.WorkMode = Sys.WorkingMode.ONLINE) Then
                                    If (tmpNEOextension.DLLReference.NeoConfig.eci.generalFltEnable = True) Then
                                        gpieLineStr = mdlNeoStatusInputs.fsGetCieLineText(.DLLReference.NeoConfig.eci.EMG_status)
                                        gpieFaultStr = mdlNeoStatusInputs.fsGetCieFaultText(.DLLReference.NeoConfig.eci.EMG_status)
                                    End If
                                End If

                            ' Zone n is loop value n + 2 and reads index n - 1, the same as in the
                            ' controller table.
                            Case 3 To slaveOutputsCount + 2 'Zona x
                                gpieLabelStr = My.Resources.StringResources.Zona.ToUpper & " " & (i - 2).ToString
                                gpieEnableStr = fsBool2YesNo(.DLLReference.NeoConfig.eci.zonalFltEnable(i - 3))
                                gpieModeStr = fsBool2YesNo(.DLLReference.NeoConfig.eci.zonalNCMode(i - 3))
                                If (General.Sistema.WorkMode = Sys.WorkingMode.ONLINE) Then
                                    If (tmpNEOextension.DLLReference.NeoConfig.eci.zonalFltEnable(i - 3) = True) Then
                                        gpieLineStr = mdlNeoStatusInputs.fsGetCieLineText(.DLLReference.NeoConfig.eci.Zx_status(i - 3))
                                        gpieFaultStr = mdlNeoStatusInputs.fsGetCieFaultText(.DLLReference.NeoConfig.eci.Zx_status(i - 3))
                                    End If
                                End If

                            Case slaveOutputsCount + 3 'Main
                                gpieLabelStr = My.Resources.StringResources.FalloAC
                                ' Power rows put the supervision flag in the fourth cell, under
                                ' the Supervision header, and leave NC mode blank.
                                gpieEnableStr = fsBool2YesNo(.DLLReference.NeoConfig.powerConfig.main_supervision)
                                If (General.Sistema.WorkMode = Sys.WorkingMode.ONLINE) Then
                                    If (tmpNEOextension.DLLReference.NeoConfig.powerConfig.main_supervision = True) Then
                                        If (tmpNEOextension.DLLReference.NeoConfig.powerConfig.main_error = True) Then
                                            gpieLineStr = My.Resources.StringResources.Fallo
                                            gpieFaultStr = My.Resources.StringResources.Fallo
                                        Else
                                            gpieLineStr = My.Resources.StringResources.Ok
                                        End If
                                    End If
                                End If
                            Case slaveOutputsCount + 4 'batt
                                gpieLabelStr = My.Resources.StringResources.FalloBateria
                                gpieEnableStr = fsBool2YesNo(.DLLReference.NeoConfig.powerConfig.batt_supervision)
                                If (General.Sistema.WorkMode = Sys.WorkingMode.ONLINE) Then
                                    If (tmpNEOextension.DLLReference.NeoConfig.powerConfig.batt_supervision = True) Then
                                        If (tmpNEOextension.DLLReference.NeoConfig.powerConfig.batt_error = True) Then
                                            gpieLineStr = My.Resources.StringResources.Fallo
                                            gpieFaultStr = My.Resources.StringResources.Fallo
                                        Else
                                            gpieLineStr = My.Resources.StringResources.Ok
                                        End If
                                    End If
                                End If
                            Case slaveOutputsCount + 5 'chg
                                gpieLabelStr = My.Resources.StringResources.FalloDC
                                gpieEnableStr = fsBool2YesNo(.DLLReference.NeoConfig.powerConfig.chg_supervision)
                                If (General.Sistema.WorkMode = Sys.WorkingMode.ONLINE) Then
                                    If (tmpNEOextension.DLLReference.NeoConfig.powerConfig.chg_supervision = True) Then
                                        If (tmpNEOextension.DLLReference.NeoConfig.powerConfig.chg_error = True) Then
                                            gpieLineStr = My.Resources.StringResources.Fallo
                                            gpieFaultStr = My.Resources.StringResources.Fallo
                                        Else
                                            gpieLineStr = My.Resources.StringResources.Ok
                                        End If
                                    End If
                                End If

                            Case slaveOutputsCount + 6 'iac
                                gpieLabelStr = My.Resources.StringResources.InternalAcDcPower
                                gpieEnableStr = fsBool2YesNo(.DLLReference.NeoConfig.powerConfig.internalAcDcIMonitor)
                                If (General.Sistema.WorkMode = Sys.WorkingMode.ONLINE) Then
                                    If (tmpNEOextension.DLLReference.NeoConfig.powerConfig.internalAcDcIMonitor = True) Then
                                        If (tmpNEOextension.DLLReference.NeoConfig.powerConfig.ac_pwr_input_error = True OrElse tmpNEOextension.DLLReference.NeoConfig.powerConfig.dc_pwr_input_error = True) Then
                                            gpieLineStr = My.Resources.StringResources.Fallo
                                            If (tmpNEOextension.DLLReference.NeoConfig.powerConfig.ac_pwr_input_error = True AndAlso tmpNEOextension.DLLReference.NeoConfig.powerConfig.dc_pwr_input_error = True) Then
                                                gpieFaultStr = My.Resources.StringResources.InternalAcDcPowerErrorACDC
                                            ElseIf (tmpNEOextension.DLLReference.NeoConfig.powerConfig.ac_pwr_input_error = True) Then
                                                gpieFaultStr = My.Resources.StringResources.InternalAcDcPowerErrorAC
                                            ElseIf (tmpNEOextension.DLLReference.NeoConfig.powerConfig.dc_pwr_input_error = True) Then
                                                gpieFaultStr = My.Resources.StringResources.InternalAcDcPowerErrorDC
                                            End If
                                        Else
                                            gpieLineStr = My.Resources.StringResources.Ok
                                            gpieFaultStr = String.Empty
                                        End If
                                    Else
                                        gpieLineStr = String.Empty
                                        gpieFaultStr = String.Empty
                                    End If
                                End If

                        End Select

                        ' Five cells in header order: description, line, fault, supervision, NC
                        ' mode.
                        arraySub.Clear()
                        arraySub.Add(gpieLabelStr)
                        arraySub.Add(gpieLineStr)
                        arraySub.Add(gpieFaultStr)
                        arraySub.Add(gpieEnableStr)
                        arraySub.Add(gpieModeStr)

                        body(i - 1) = arraySub.ToArray
                    Next
                End With

                arraySub.Clear()
                arraySub.Add(tmpNEOextension.FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(tmpNEOextension.Model) & " - " & tmpNEOextension.IP & vbCrLf & My.Resources.StringResources.EntradasDeEstado)
                pWriteTable(String.Concat(arraySub.ToArray), 50, width, COL_NAMES, body, 0, 5, False, True, True)
                arraySub.Clear()

            Next

            '******************************************************************************************
            'speaker lines (one per extension)
            '******************************************************************************************
            For i_extension As Integer = 0 To tmpNEO.DLLReference.NeoConfig.flexnetSlaves.Length - 1

                ' Seventh pass: the speaker-line table and the tolerance table of each extension.
                tmpNEOextension = General.Sistema.getEquipmentNEOextensionByFlexnetId(tmpNEO.DLLReference.NeoConfig.flexnetSlaves(i_extension).id)

                ' The same eleven headers as the controller's speaker-line table. Each local line
                ' below adds eleven cells.
                width = {50, 100, 100, 75, 75, 75, 75, 75, 75, 75, 75}
                COL_NAMES = {My.Resources.StringResources.Id, My.Resources.StringResources.Descripcion, My.Resources.StringResources.EstadoDeLinea, My.Resources.StringResources.ImpMed, My.Resources.StringResources.ImpMedProt, My.Resources.StringResources.ImpedanciaNominal, My.Resources.StringResources.ImpedanciaNominal & " " & My.Resources.StringResources.letraA, My.Resources.StringResources.ImpedanciaNominal & " " & My.Resources.StringResources.letraB, My.Resources.StringResources.Impedancia, My.Resources.StringResources.ImpDesv, My.Resources.StringResources.EOL}
                iRow = 0
                body = {}
                arraySub.Clear()

                Dim idLocalStr, localDescStr, localEolStr, localEolSupStr, localImpSupStr, localCalibStr, localImpMedStr, localImpProtStr, localDcSeriesStr, localDcModeAStr, localDcModeBStr, localImpModStr, localImpDesvStr, localEolConnState As String
                idLocalStr = String.Empty
                localDescStr = String.Empty
                localEolStr = String.Empty
                localEolSupStr = String.Empty
                localImpSupStr = String.Empty
                localCalibStr = String.Empty
                localImpMedStr = String.Empty
                localImpProtStr = String.Empty
                localDcSeriesStr = String.Empty
                localDcModeAStr = String.Empty
                localDcModeBStr = String.Empty
                localImpModStr = String.Empty
                localImpDesvStr = String.Empty
                localEolConnState = String.Empty
                Dim tmpLocalZmeas, tmpLocalAbMode, tmpLocalClassMode, tmpLocalIsDeviating As Boolean
                tmpLocalZmeas = False
                tmpLocalAbMode = False
                tmpLocalClassMode = False
                tmpLocalIsDeviating = False

                Dim slaveOutputsCount As Byte = tmpNEO.DLLReference.NeoConfig.flexnetSlaves(i_extension).outputsCount
                ' The sum is computed as Integer, so an extension with zero outputs gives ReDim
                ' body(-1), an empty array, and the loop below does not run.
                ReDim body(slaveOutputsCount - 1)
                With tmpNEOextension
                    For i As Integer = 1 To slaveOutputsCount
                        Dim tmpBitfield As Byte = 0

                        idLocalStr = String.Format("{0:0000}", i + .FirstOutputChannelId - 1)
                        ' The description comes from the controller's output list at the global
                        ' index, so that line reads zm.outputs(8).
                        localDescStr = tmpNEO.DLLReference.NeoConfig.zm.outputs(i - 1 + .FirstOutputChannelId - 1).desc
                        localEolStr = String.Empty
                        localImpMedStr = String.Empty
                        localImpProtStr = String.Empty
                        localDcSeriesStr = String.Empty
                        localDcModeAStr = String.Empty
                        localDcModeBStr = String.Empty
                        localImpModStr = String.Empty
                        localImpDesvStr = String.Empty
                        localEolConnState = String.Empty

                        ' The backup flag, EOL and supervision settings are read from the
                        ' extension at local index i - 1, not from the controller.
                        If (.DLLReference.NeoConfig.zm_ex.outputs(i - 1).isBackupCh = True) Then
                            localEolStr = My.Resources.StringResources.EstadoSupImpEsBkpCh
                        Else

                            tmpLocalZmeas = tmpNEOextension.DLLReference.NeoConfig.ampSupervisionConfig.lineZmeasEnable(i - 1)
                            tmpLocalAbMode = tmpNEOextension.DLLReference.NeoConfig.ampSupervisionConfig.lineAbModeEnable(i - 1)
                            tmpLocalClassMode = tmpNEOextension.DLLReference.NeoConfig.ampSupervisionConfig.lineClassAModeEnable(i - 1)

                            If (.DLLReference.NeoConfig.lineSupervisor.eol(i - 1).enableA = True) Then
                                tmpBitfield = tmpBitfield + 1
                            End If
                            If (.DLLReference.NeoConfig.lineSupervisor.eol(i - 1).enableB = True) Then
                                tmpBitfield = tmpBitfield + 2
                            End If

                            If (tmpLocalZmeas = True And tmpLocalAbMode = False And tmpLocalClassMode = False) Then
                                localImpMedStr = My.Resources.StringResources.ImpMedSingleLine
                            ElseIf (tmpLocalZmeas = True And tmpLocalAbMode = True And tmpLocalClassMode = False) Then
                                localImpMedStr = My.Resources.StringResources.ImpMedAyB
                            ElseIf (tmpLocalZmeas = True And tmpLocalAbMode = False And tmpLocalClassMode = True) Then
                                localImpMedStr = My.Resources.StringResources.ImpMedClaseA
                            Else
                                localImpMedStr = My.Resources.StringResources.Deshabilitado
                            End If
                            If (tmpLocalZmeas = True And .DLLReference.NeoConfig.ampSupervisionConfig.lineProtectEnable(i - 1) = True) Then
                                localImpProtStr = My.Resources.StringResources.Habilitado
                            ElseIf (tmpLocalZmeas = True) Then
                                localImpProtStr = My.Resources.StringResources.Deshabilitado
                            End If
                            localDcSeriesStr = .DLLReference.NeoConfig.ampSupervisionConfig.zNominal(i - 1).ToString
                            If (tmpLocalZmeas = True And (tmpLocalAbMode = True Or tmpLocalClassMode = True)) Then
                                localDcModeAStr = .DLLReference.NeoConfig.ampSupervisionConfig.zNominalA(i - 1).ToString
                                localDcModeBStr = .DLLReference.NeoConfig.ampSupervisionConfig.zNominalB(i - 1).ToString
                            End If

                            localEolConnState = COMBO_OPS_SPK_LINES_EOL_IN(tmpBitfield)

                            If (.DLLReference.Online) Then
                                ' Online state and supervision data come from the extension's own
                                ' DLLReference, not the controller's.
                                .DLLReference.foGetAmpSupervisionData(1) 'medida lentas

                                localEolSupStr = fsGetSpeakerLineEOLSupervisionStatus(.DLLReference.NeoConfig.lineSupervisor.eol(i - 1).statusA, .DLLReference.NeoConfig.lineSupervisor.eol(i - 1).statusB)

                                tmpLocalZmeas = tmpNEOextension.DLLReference.NeoConfig.ampSupervisionConfig.lineZmeasEnable(i - 1)
                                tmpLocalAbMode = tmpNEOextension.DLLReference.NeoConfig.ampSupervisionConfig.lineAbModeEnable(i - 1)
                                tmpLocalClassMode = tmpNEOextension.DLLReference.NeoConfig.ampSupervisionConfig.lineClassAModeEnable(i - 1)

                                ' The firmware version passed in is the extension's etxFwVer.
                                localImpSupStr = fsGetSpeakerLineImpedanceSupervisionStatus(tmpLocalZmeas, tmpLocalAbMode, tmpLocalClassMode, .DLLReference.ampSupervisionData.ch(i - 1).statusFlags, .DLLReference.ampSupervisionData.ch(i - 1).statusAbFlags, .DLLReference.NeoConfig.deviceInfo.etxFwVer, tmpLocalIsDeviating)
                                fsGetSpeakerLineImpedanceMeasureResult(tmpLocalZmeas, tmpLocalIsDeviating, .DLLReference.ampSupervisionData.ch(i - 1).accuracy, .DLLReference.ampSupervisionData.ch(i - 1).zSense_mean, .DLLReference.NeoConfig.ampSupervisionConfig.zNominal(i - 1), localImpModStr, localImpDesvStr)

                                If Not (.DLLReference.NeoConfig.ampSupervisionConfig.zCalibrationState Is Nothing) Then
                                    localCalibStr = fsGetSpeakerLineCalibrationResult(.DLLReference.NeoConfig.ampSupervisionConfig.zCalibrationState(i - 1))
                                End If

                                If (localCalibStr <> String.Empty) Then
                                    localEolStr = My.Resources.StringResources.CalibracionResultado & ":" & vbCrLf & localCalibStr
                                ElseIf (localImpSupStr <> String.Empty) Then
                                    localEolStr = localImpSupStr
                                ElseIf (localEolSupStr <> String.Empty) Then
                                    localEolStr = localEolSupStr
                                End If

                            End If

                        End If

                        If Not (localDcSeriesStr = String.Empty) Then
                            localDcSeriesStr = localDcSeriesStr & " " & My.Resources.StringResources.OhmAbrv
                        End If
                        If Not (localDcModeAStr = String.Empty) Then
                            localDcModeAStr = localDcModeAStr & " " & My.Resources.StringResources.OhmAbrv
                        End If
                        If Not (localDcModeBStr = String.Empty) Then
                            localDcModeBStr = localDcModeBStr & " " & My.Resources.StringResources.OhmAbrv
                        End If
                        If Not (localImpModStr = String.Empty) Then
                            localImpModStr = localImpModStr & " " & My.Resources.StringResources.OhmAbrv
                        End If

                        arraySub.Clear()
                        arraySub.Add(idLocalStr)
                        arraySub.Add(localDescStr)
                        arraySub.Add(localEolStr)
                        arraySub.Add(localImpMedStr)
                        arraySub.Add(localImpProtStr)
                        arraySub.Add(localDcSeriesStr)
                        arraySub.Add(localDcModeAStr)
                        arraySub.Add(localDcModeBStr)
                        arraySub.Add(localImpModStr)
                        arraySub.Add(localImpDesvStr)
                        arraySub.Add(localEolConnState)
                        body(i - 1) = arraySub.ToArray
                    Next
                End With


                arraySub.Clear()
                arraySub.Add(tmpNEOextension.FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(tmpNEOextension.Model) & " - " & tmpNEOextension.IP & vbCrLf & My.Resources.StringResources.LineasDeAltavoces)
                ' Passes 0, followed by the untitled tolerance table, which passes 5.
                pWriteTable(String.Concat(arraySub.ToArray), 90, width, COL_NAMES, body, 0, 0, False, True, True)
                arraySub.Clear()

                '---
                'render Z tolerance
                width = {200, 200}
                COL_NAMES = {My.Resources.StringResources.ImpTolInf, My.Resources.StringResources.ImpTolSup}
                iRow = 0
                ReDim body(0)

                arraySub.Clear()
                ' Tolerances come from the extension's configuration and print like the
                ' controller's, so 15 prints "15%".
                arraySub.Add(tmpNEOextension.DLLReference.NeoConfig.ampSupervisionConfig.zLowerTolerance.ToString & "%")
                arraySub.Add(tmpNEOextension.DLLReference.NeoConfig.ampSupervisionConfig.zUpperTolerance.ToString & "%")
                body(iRow) = arraySub.ToArray
                iRow += 1
                arraySub.Clear()

                pWriteTable(Nothing, 90, width, COL_NAMES, body, 0, 5, False, True, True)

            Next

            '******************************************************************************************
            'priovol configuration
            '******************************************************************************************
            For i_extension As Integer = 0 To tmpNEO.DLLReference.NeoConfig.flexnetSlaves.Length - 1

                ' Eighth pass: the priority configuration tables of each extension.
                tmpNEOextension = General.Sistema.getEquipmentNEOextensionByFlexnetId(tmpNEO.DLLReference.NeoConfig.flexnetSlaves(i_extension).id)

                '******************************************************************************************
                'prio general config
                '******************************************************************************************
                width = {100}
                ' A single column holding the priority input volume.
                COL_NAMES = {My.Resources.StringResources.PrioVolEntrada}
                iRow = 0
                ReDim body(0)
                arraySub.Clear()
                ' prioInVol prints with the dB abbreviation, so -6 prints "-6" followed by the
                ' abbreviation.
                arraySub.Add(tmpNEOextension.DLLReference.NeoConfig.zm_ex.prioInVol.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                body(iRow) = arraySub.ToArray

                arraySub.Clear()
                arraySub.Add(tmpNEOextension.FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(tmpNEOextension.Model) & " - " & tmpNEOextension.IP & vbCrLf & My.Resources.StringResources.PrioConfig)
                ' This is the only call in this method ending with the arguments 10, True, True,
                ' False.
                pWriteTable(String.Concat(arraySub.ToArray), 20, width, COL_NAMES, body, 0, 10, True, True, False)

                width = {50, 100, 100, 100, 100}
                COL_NAMES = {My.Resources.StringResources.Id, My.Resources.StringResources.Volumen, My.Resources.StringResources.PrioMuteOverride, My.Resources.StringResources.PrioVolOverride, My.Resources.StringResources.PrioVolOffset}
                iRow = 0

                If Not (tmpNEOextension.DLLReference.NeoConfig.zm_ex.outputs Is Nothing) Then

                    ' One row per zm_ex.outputs entry, stored at outputIdx.
                    ReDim body(tmpNEOextension.DLLReference.NeoConfig.zm_ex.outputs.Length - 1)

                    'output prio config
                    For outputIdx As Integer = 0 To tmpNEOextension.DLLReference.NeoConfig.zm_ex.outputs.Length - 1
                        ' Rows are numbered by global output id, starting at FirstOutputChannelId.
                        arraySub.Clear()

                        'add output id
                        arraySub.Add((tmpNEOextension.FirstOutputChannelId + outputIdx).ToString("0000"))

                        'add prio gain
                        arraySub.Add(tmpNEOextension.DLLReference.NeoConfig.zm_ex.outputs(outputIdx).prio_gain.ToString & " " & My.Resources.StringResources.DecibeliosAbr)

                        'add prio vol override
                        arraySub.Add(fsBool2YesNo(tmpNEOextension.DLLReference.NeoConfig.zm_ex.outputs(outputIdx).prio_modeMuteOverride))
                        ' The three priority flags print in header order: mute override, volume
                        ' override, volume offset.
                        arraySub.Add(fsBool2YesNo(tmpNEOextension.DLLReference.NeoConfig.zm_ex.outputs(outputIdx).prio_modeVolOverride))
                        arraySub.Add(fsBool2YesNo(tmpNEOextension.DLLReference.NeoConfig.zm_ex.outputs(outputIdx).prio_modeVolOffset))

                        'add row to table
                        body(outputIdx) = arraySub.ToArray
                    Next

                End If
                ' The outputs table title has no extension prefix. It follows the titled priority
                ' table of the same extension.
                pWriteTable(My.Resources.StringResources.PrioConfigOutputs, 50, width, COL_NAMES, body, 0, 5, False, True, True)

            Next

        Else
            pWriteCrLf(1)
            ' Shown when there is no controller or the controller lists no slaves.
            pWriteText(My.Resources.StringResources.NoHayExtensiones, smallFontNormalBlack, 3)
            pWriteCrLf(1)
            pWriteCrLf(1)
        End If

        '******************************************************************************************
        'table micropas
        '******************************************************************************************
        Dim deviceAddr As Byte
        ' Seven headers: address, model, description, supervision, custom priority, PA volume and
        ' VA volume.
        width = {75, 100, 125, 100, 100, 100, 100}
        COL_NAMES = {My.Resources.StringResources.ACSIdirprio, My.Resources.StringResources.ModeloDeEquipo, My.Resources.StringResources.Descripcion, My.Resources.StringResources.Supervision, My.Resources.StringResources.ACSIcustomPrio, My.Resources.StringResources.VolumenPA, My.Resources.StringResources.VolumenVA}
        iRow = 0
        body = {}
        arraySub.Clear()
        deviceFound = False

        ' Equipment is picked by its type string, so rows follow the project's equipment order.
        For Each tmpEquipment As IEquipment In General.Sistema.Equipment
            'filtro por tipo de equipamiento
            If tmpEquipment.Type = "mpsmic" Or tmpEquipment.Type = "mpsmicplus" Then

                'buscar el mic zalrovio en la lista de discovered devices
                If (tmpNEO IsNot Nothing) AndAlso Not (tmpNEO.DLLReference.NeoConfig.zalrovio.devicesV2 Is Nothing) Then
                    ' Every discovered entry with a matching address adds a row, so duplicate
                    ' addresses in devicesV2 give duplicate rows.
                    For i As Integer = 0 To tmpNEO.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                        ' The address is computed again on every pass through the same type test.
                        ' Only the cast differs between the two microphone types.
                        If tmpEquipment.Type = "mpsmic" Then
                            ' CByte throws OverflowException for an address outside 0 to 255.
                            deviceAddr = CByte(CType(tmpEquipment, MPS).Address)
                        Else
                            deviceAddr = CByte(CType(tmpEquipment, MPSplus).Address)
                        End If
                        ' A project microphone is matched to a discovered device by bus address.
                        ' Description, supervision, priority and volumes come from the discovered
                        ' entry.
                        If (tmpNEO.DLLReference.NeoConfig.zalrovio.devicesV2(i).addr = deviceAddr) Then
                            ' The address prints in decimal, so 12 prints "12".
                            arraySub.Add(deviceAddr.ToString)
                            arraySub.Add(fsGetScreenModelNamesFromInnerModelNames(tmpEquipment.Model))
                            arraySub.Add(tmpNEO.DLLReference.NeoConfig.zalrovio.devicesV2(i).description)
                            If (tmpNEO.DLLReference.NeoConfig.zalrovio.devicesV2(i).supervision = True) Then
                                arraySub.Add(My.Resources.StringResources.Habilitada)
                            Else
                                arraySub.Add(My.Resources.StringResources.Deshabilitada)
                            End If
                            ' customPrio prints as stored. The PA and VA volumes print with the dB
                            ' abbreviation.
                            arraySub.Add(tmpNEO.DLLReference.NeoConfig.zalrovio.devicesV2(i).customPrio.ToString)
                            arraySub.Add(tmpNEO.DLLReference.NeoConfig.zalrovio.devicesV2(i).volPA.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                            arraySub.Add(tmpNEO.DLLReference.NeoConfig.zalrovio.devicesV2(i).volVA.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                            ' body grows by one slot only when a match is found.
                            ReDim Preserve body(iRow)
                            body(iRow) = arraySub.ToArray
                            arraySub.Clear()
                            iRow += 1

                            deviceFound = True
                        End If
                    Next
                End If
            End If
        Next

        ' The heading is written whether or not any microphone matched.
        pWriteText(My.Resources.StringResources.MicrofonosPA & ":", baseFontBoldBlack, 1)
        pWriteCrLf(1)
        ' The table is printed only when at least one microphone matched. Otherwise the
        ' no-microphones text is shown.
        If (deviceFound) Then
            pWriteTable(String.Empty, 75, width, COL_NAMES, body, 0, 5, False, True, True)
        Else
            pWriteText(My.Resources.StringResources.NoHayMicrofonosPA, smallFontNormalBlack, 3)
            pWriteCrLf(1)
            pWriteCrLf(1)
        End If

        '******************************************************************************************
        'VA devices volume config
        '******************************************************************************************
        width = {75, 100, 125, 100, 100, 100}
        ' Six headers: the PA list without the PA volume column.
        COL_NAMES = {My.Resources.StringResources.ACSIdirprio, My.Resources.StringResources.ModeloDeEquipo, My.Resources.StringResources.Descripcion, My.Resources.StringResources.Supervision, My.Resources.StringResources.ACSIcustomPrio, My.Resources.StringResources.VolumenVA}
        iRow = 0
        body = {}
        arraySub.Clear()
        deviceFound = False

        For Each tmpEquipment As IEquipment In General.Sistema.Equipment
            ' VA microphones use the same address match as the PA list but have no PA volume
            ' column.
            If tmpEquipment.Type = "vapmic" Or tmpEquipment.Type = "vapdemic" Then

                'buscar el mic zalrovio en la lista de discovered devices
                If (tmpNEO IsNot Nothing) AndAlso Not (tmpNEO.DLLReference.NeoConfig.zalrovio.devicesV2 Is Nothing) Then
                    For i As Integer = 0 To tmpNEO.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                        If tmpEquipment.Type = "vapmic" Then
                            ' vapmic equipment is cast to FPMic and vapdemic to VAP1DE to read the
                            ' address. CByte has the same 0 to 255 limit as in the PA list.
                            deviceAddr = CByte(CType(tmpEquipment, FPMic).Address)
                        Else
                            deviceAddr = CByte(CType(tmpEquipment, VAP1DE).Address)
                        End If
                        ' The same address match as the PA list: every matching discovered entry
                        ' adds a row.
                        If (tmpNEO.DLLReference.NeoConfig.zalrovio.devicesV2(i).addr = deviceAddr) Then
                            arraySub.Add(deviceAddr.ToString)
                            arraySub.Add(fsGetScreenModelNamesFromInnerModelNames(tmpEquipment.Model))
                            arraySub.Add(tmpNEO.DLLReference.NeoConfig.zalrovio.devicesV2(i).description)
                            If (tmpNEO.DLLReference.NeoConfig.zalrovio.devicesV2(i).supervision = True) Then
                                arraySub.Add(My.Resources.StringResources.Habilitada)
                            Else
                                arraySub.Add(My.Resources.StringResources.Deshabilitada)
                            End If
                            arraySub.Add(tmpNEO.DLLReference.NeoConfig.zalrovio.devicesV2(i).customPrio.ToString)
                            ' Only the VA volume is printed, with the dB abbreviation.
                            arraySub.Add(tmpNEO.DLLReference.NeoConfig.zalrovio.devicesV2(i).volVA.ToString & " " & My.Resources.StringResources.DecibeliosAbr)
                            ReDim Preserve body(iRow)
                            body(iRow) = arraySub.ToArray
                            arraySub.Clear()
                            iRow += 1

                            deviceFound = True
                        End If
                    Next
                End If
            End If
        Next

        pWriteText(My.Resources.StringResources.MicrofonosVA & ":", baseFontBoldBlack, 1)
        pWriteCrLf(1)
        If (deviceFound) Then
            pWriteTable(String.Empty, 75, width, COL_NAMES, body, 0, 5, False, True, True)
        Else
            pWriteText(My.Resources.StringResources.NoHayMicrofonosEmergencia, smallFontNormalBlack, 3)
            pWriteCrLf(1)
            pWriteCrLf(1)
        End If


        '******************************************************************************************
        'tabla micros emergencia (antes controladores zona)
        '******************************************************************************************
        width = {100, 100, 200}
        ' Three headers: address, zone and description.
        COL_NAMES = {My.Resources.StringResources.Direccion, My.Resources.StringResources.Zona, My.Resources.StringResources.Descripcion}
        iRow = 0
        body = {}
        arraySub.Clear()
        deviceFound = False

        For Each tmpEquipment As IEquipment In General.Sistema.Equipment
            ' Zone controllers come straight from the project equipment with no device lookup, so
            ' they are listed even without a controller.
            If tmpEquipment.Type = "pazc" Then
                ' body grows by one slot per pazc equipment, in the project's equipment order.
                ReDim Preserve body(iRow)
                deviceFound = True
                ' Address and zone are added as they are to the string list.
                arraySub.Add(CType(tmpEquipment, VCC).Address)
                arraySub.Add(CType(tmpEquipment, VCC).Zone)
                ' The description is the equipment's own, not a discovered-device description as
                ' in the microphone lists.
                arraySub.Add(tmpEquipment.Description)
                body(iRow) = arraySub.ToArray
                arraySub.Clear()
                iRow += 1

            End If
        Next

        ' The heading is written whether or not any zone controller exists. Either the table or
        ' the empty-list text follows.
        pWriteText(My.Resources.StringResources.ControladoresZonasPA & ":", baseFontBoldBlack, 1)
        pWriteCrLf(1)
        If (deviceFound) Then
            pWriteTable(String.Empty, 50, width, COL_NAMES, body, 0, 5, False, True, True)
        Else
            pWriteText(My.Resources.StringResources.NoHayPAZC, smallFontNormalBlack, 3)
            pWriteCrLf(1)
            pWriteCrLf(1)
        End If

    End Sub

End Module
