' Converts NEO device model codes to and from their internal, on-screen and OEM string forms. It
' also runs a periodic check of whether the main controller, the backup controller and the NEO
' extensions are up to date. The string converters read Sistema.isNeoPlusProject to pick the plus
' variant of a model. Parsing maps plain and plus strings to the same code, so the plus
' distinction comes back only from that project flag. The check shares module state with other
' code: the Sistema status fields, neoDataUpdated, and the neoUpdate* flags, some of which are
' guarded by mutexes. Those flags are raised once each time the system goes from not-on-date (or
' unchecked) to fully on date, and are re-armed whenever a device drops out.
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports filteredComboBox
Imports log4net
Imports LOG
Imports MELDAREL.Device
Imports MELDAREL.Device.NEO240EN
Imports MELDAREL.Utils
Imports NEOc.General
Imports Utility

Partial Module mdlMain
    '----------------------------
    '********* public **********


    Friend Function foGetNEOModelCodeFromNEOModelString(model As String) As NEO_DEVICE_MODELS
        ' Starts unassigned, but every branch of the Select, including Case Else, sets it before
        ' the Return.
        Dim noCurrNEOModel As NEO_DEVICE_MODELS
        ' Trailing asterisks are stripped so that a screen string carrying an asterisk still
        ' matches, e.g. "X*" becomes "X". The model argument must not be Nothing, because TrimEnd
        ' is called on it directly.
        Select Case model.TrimEnd("*"c)
            ' Internal and screen strings, plain and plus, all map to one code here, so
            ' STR_SYS_CTRL_8060_PLUS and STR_SCREEN_SYS_CTRL_8060 both give
            ' SYSTEM_CONTROLLER_8060.
            Case STR_SYS_CTRL_8060, STR_SCREEN_SYS_CTRL_8060, STR_SYS_CTRL_8060_PLUS, STR_SCREEN_SYS_CTRL_8060_PLUS
                noCurrNEOModel = NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060
            Case STR_SYS_CTRL_8060_STANDALONE, STR_SCREEN_SYS_CTRL_8060_STANDALONE
                noCurrNEOModel = NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060_STAND_ALONE
            Case STR_SYS_EXT_8120, STR_SCREEN_SYS_EXT_8120
                noCurrNEOModel = NEO_DEVICE_MODELS.SYSTEM_EXTENDER_8120
            Case STR_SYS_EXT_8250, STR_SCREEN_SYS_EXT_8250, STR_SYS_EXT_8250_PLUS, STR_SCREEN_SYS_EXT_8250_PLUS
                noCurrNEOModel = NEO_DEVICE_MODELS.SYSTEM_EXTENDER_8250
            Case STR_SYS_EXT_4250, STR_SCREEN_SYS_EXT_4250, STR_SYS_EXT_4250_PLUS, STR_SCREEN_SYS_EXT_4250_PLUS
                noCurrNEOModel = NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4250
            Case STR_SYS_EXT_4250_L, STR_SCREEN_SYS_EXT_4250_L
                noCurrNEOModel = NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4250_L
            Case STR_SYS_EXT_4500, STR_SCREEN_SYS_EXT_4500, STR_SYS_EXT_4500_PLUS, STR_SCREEN_SYS_EXT_4500_PLUS
                noCurrNEOModel = NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4500
            Case STR_SYS_EXT_4500_L, STR_SCREEN_SYS_EXT_4500_L, STR_SYS_EXT_4500_L_PLUS, STR_SCREEN_SYS_EXT_4500_L_PLUS
                noCurrNEOModel = NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4500_L
            ' The resource strings SYS_EX_..._PLUS_DISC are also accepted and map to the same base
            ' codes as the plain model strings.
            Case My.Resources.MELDAREL.SYS_EX_4250_PLUS_DISC
                noCurrNEOModel = NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4250
            Case My.Resources.MELDAREL.SYS_EX_4500_PLUS_DISC
                noCurrNEOModel = NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4500
            Case My.Resources.MELDAREL.SYS_EX_4500L_PLUS_DISC
                noCurrNEOModel = NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4500_L
            Case My.Resources.MELDAREL.SYS_EX_8250_PLUS_DISC
                noCurrNEOModel = NEO_DEVICE_MODELS.SYSTEM_EXTENDER_8250
            ' Any unmatched text, including an empty string, gives UNCONFIGURED.
            Case Else
                noCurrNEOModel = NEO_DEVICE_MODELS.UNCONFIGURED
        End Select

        Return noCurrNEOModel
    End Function

    ''' <summary>
    ''' Inverse of foGetNEOModelCodeFromNEOModelString for internal strings. 8060, 8250, 4250, 4500
    ''' and 4500_L return the plus string when Sistema.isNeoPlusProject is set. Stand-alone, 8120
    ''' and 4250_L have a single string, so Sistema is read only in the branches that have a plus
    ''' variant.
    ''' </summary>
    Friend Function fsGetInnerModelStringFromModelCode(modelCode As NEO_DEVICE_MODELS) As String
        Select Case modelCode
            Case NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060
                If Sistema.isNeoPlusProject Then
                    Return STR_SYS_CTRL_8060_PLUS
                Else
                    Return STR_SYS_CTRL_8060
                End If
            Case NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060_STAND_ALONE
                Return STR_SYS_CTRL_8060_STANDALONE
            Case NEO_DEVICE_MODELS.SYSTEM_EXTENDER_8120
                Return STR_SYS_EXT_8120
            Case NEO_DEVICE_MODELS.SYSTEM_EXTENDER_8250
                If Sistema.isNeoPlusProject Then
                    Return STR_SYS_EXT_8250_PLUS
                Else
                    Return STR_SYS_EXT_8250
                End If
            Case NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4250
                If Sistema.isNeoPlusProject Then
                    Return STR_SYS_EXT_4250_PLUS
                Else
                    Return STR_SYS_EXT_4250
                End If
            Case NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4250_L
                Return STR_SYS_EXT_4250_L
            Case NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4500
                If Sistema.isNeoPlusProject Then
                    Return STR_SYS_EXT_4500_PLUS
                Else
                    Return STR_SYS_EXT_4500
                End If
            Case NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4500_L
                If Sistema.isNeoPlusProject Then
                    Return STR_SYS_EXT_4500_L_PLUS
                Else
                    Return STR_SYS_EXT_4500_L
                End If
        End Select

        ' UNCONFIGURED, or any code not listed above, falls through the Select to an empty string.
        Return String.Empty
    End Function
    ''' <summary>
    ''' restituisce la versione a schermo (con eventuale asterisco) del codice interno modello
    ''' in caso di unconfigured torna Vuoto
    ''' </summary>
    ''' <param name="modelCode">Codice univoco per modelli NEO</param>
    Friend Function fsGetScreenModelStringFromModelCode(modelCode As NEO_DEVICE_MODELS) As String
        ' Uses the same branching as fsGetInnerModelStringFromModelCode but returns screen
        ' strings. Feeding the result back into foGetNEOModelCodeFromNEOModelString gives the
        ' original code, since that parser accepts both screen variants and strips any trailing
        ' asterisk.
        Select Case modelCode
            Case NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060
                If Sistema.isNeoPlusProject Then
                    Return STR_SCREEN_SYS_CTRL_8060_PLUS
                Else
                    Return STR_SCREEN_SYS_CTRL_8060
                End If
            Case NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060_STAND_ALONE
                Return STR_SCREEN_SYS_CTRL_8060_STANDALONE
            Case NEO_DEVICE_MODELS.SYSTEM_EXTENDER_8120
                Return STR_SCREEN_SYS_EXT_8120
            Case NEO_DEVICE_MODELS.SYSTEM_EXTENDER_8250
                If Sistema.isNeoPlusProject Then
                    Return STR_SCREEN_SYS_EXT_8250_PLUS
                Else
                    Return STR_SCREEN_SYS_EXT_8250
                End If
            Case NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4250
                If Sistema.isNeoPlusProject Then
                    Return STR_SCREEN_SYS_EXT_4250_PLUS
                Else
                    Return STR_SCREEN_SYS_EXT_4250
                End If
            Case NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4250_L
                Return STR_SCREEN_SYS_EXT_4250_L
            Case NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4500
                If Sistema.isNeoPlusProject Then
                    Return STR_SCREEN_SYS_EXT_4500_PLUS
                Else
                    Return STR_SCREEN_SYS_EXT_4500
                End If
            Case NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4500_L
                If Sistema.isNeoPlusProject Then
                    Return STR_SCREEN_SYS_EXT_4500_L_PLUS
                Else
                    Return STR_SCREEN_SYS_EXT_4500_L
                End If
        End Select

        ' Unconfigured or unlisted codes end here and give an empty string, as the summary states.
        Return String.Empty
    End Function


    ''' <summary>
    ''' converte i nomi standard dei modelli nei nomi oem 
    ''' </summary>
    ''' <param name="modelName">nome modello standard</param>
    ''' <returns>nome oem</returns>
    ''' <remarks>USATO IN LOG</remarks>
    Friend Function fsTranslateToOEMModelNames(modelName As String) As String
        ' Always returns the plain, non-plus internal string, whatever the project type, e.g.
        ' "SYSTEM_EXTENDER_4500" gives STR_SYS_EXT_4500.
        Select Case modelName
            ' The input is matched against enum member names, not display strings.
            Case NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060.ToString
                Return STR_SYS_CTRL_8060
            Case NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060_STAND_ALONE.ToString
                Return STR_SYS_CTRL_8060_STANDALONE
            Case NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4250_L.ToString
                Return STR_SYS_EXT_4250_L
            Case NEO_DEVICE_MODELS.SYSTEM_EXTENDER_8120.ToString
                Return STR_SYS_EXT_8120
            Case NEO_DEVICE_MODELS.SYSTEM_EXTENDER_8250.ToString
                Return STR_SYS_EXT_8250
            Case NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4250.ToString
                Return STR_SYS_EXT_4250
            Case NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4500.ToString
                Return STR_SYS_EXT_4500
            Case NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4500_L.ToString
                Return STR_SYS_EXT_4500_L
            ' Unlike the other converters, an unknown name gives the text "UNCONFIGURED" rather
            ' than an empty string.
            Case Else
                Return NEO_DEVICE_MODELS.UNCONFIGURED.ToString
        End Select
    End Function


    ''' <summary>
    ''' Decides whether every linked NEO device reports TEXTS data that is on date and ETX firmware
    ''' that passes fbCheckCompatibleEtxFirmware, then updates Sistema.SysStatus. When everything is
    ''' on date for the first time since the last reset, it raises the update flags and refreshes
    ''' the views. Any exception inside is caught and ignored, so the status keeps whatever values
    ''' were last written.
    ''' </summary>
    Private Sub hAPI_NeoOnDate()
        Static firstTime As Date = Date.MinValue
        ' Starts True and is ANDed with each device's result. Once it is False, the backup check
        ' is skipped and the extension loop exits early.
        Dim neoOnDate As Boolean = True
        Dim newDevice As Boolean = False

        ' Static, so its value persists between calls.
        Static neoDataAlreadySend As Boolean = True

        Dim en As NEO

        Dim enBkp As NEO

        ' With no Sistema instance, nothing is checked or changed.
        If Sistema IsNot Nothing Then
            Try
                en = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
                enBkp = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)

                If en IsNot Nothing Then
                    ' The data checks run only if the main controller or the backup controller is
                    ' linked. Otherwise the Else branch further down writes the default status.
                    If en.Linked OrElse (enBkp IsNot Nothing AndAlso enBkp.Linked) Then
                        If en.DLLReference IsNot Nothing Then
                            If (Sistema.WorkMode = Sys.WorkingMode.online) Then
                                If en.DLLReference.Connected Then
                                    ' VB's And does not short-circuit, so OnDate and the firmware
                                    ' check are both evaluated even when the first one is False.
                                    neoOnDate = neoOnDate And en.DLLReference.OnDate(NEO_DATA_VERSIONS.TEXTS) And fbCheckCompatibleEtxFirmware(en.DLLReference.EtxFwVer)
                                Else
                                    ' A disconnected main controller is not counted as out of
                                    ' date. It sets newDevice instead, which later forces the same
                                    ' reset.
                                    newDevice = True
                                End If
                                ' The backup is examined only when master/backup is enabled, it
                                ' has a DLL reference, and the main controller's result is still
                                ' True.
                                If Sistema.MasterBackupEnabled Then
                                    If enBkp IsNot Nothing AndAlso enBkp.DLLReference IsNot Nothing Then
                                        ' anche il fw etx va controllato solo se il dato primario e bkp sono OK
                                        If neoOnDate Then
                                            If enBkp.DLLReference.Connected Then
                                                neoOnDate = neoOnDate And enBkp.DLLReference.OnDate(NEO_DATA_VERSIONS.TEXTS) And fbCheckCompatibleEtxFirmware(enBkp.DLLReference.EtxFwVer)
                                            Else
                                                newDevice = newDevice Or True
                                            End If
                                        End If
                                    End If
                                End If
                                ' Equipment is indexed from 1 to Count. GetType Is requires the
                                ' exact type, so types derived from NEOExtension are not checked
                                ' here.
                                For i = 1 To Sistema.Equipment.Count
                                    If neoOnDate = False Then Exit For
                                    If Sistema.Equipment(i).GetType Is GetType(NEOExtension) Then
                                        If CType(Sistema.Equipment(i), NEOExtension).DLLReference.Connected Then
                                            neoOnDate = neoOnDate And CType(Sistema.Equipment(i), NEOExtension).DLLReference.OnDate(NEO_DATA_VERSIONS.TEXTS) And fbCheckCompatibleEtxFirmware(CType(Sistema.Equipment(i), NEOExtension).DLLReference.EtxFwVer)
                                        Else
                                            newDevice = newDevice Or True
                                        End If
                                    End If
                                Next
                                ' Any out-of-date or disconnected device clears the on-date flags
                                ' and neoDataUpdated. This re-arms the update block below for the
                                ' next call in which everything is on date again.
                                If neoOnDate = False OrElse newDevice Then
                                    neoDataAlreadySend = False
                                    'reset istanza sistema NEO
                                    Sistema.SysStatus.SysCtrlOnDate = False
                                    Sistema.SysStatus.SysCtrlBackupOnDate = False
                                    neoDataUpdated = False
                                Else
                                    ' neoDataUpdated makes the flags fire once per transition. For
                                    ' example, call 1 finds all devices on date and raises the
                                    ' flags. Call 2, still on date, does nothing. After a device
                                    ' disconnects and then reconnects on date, the flags are
                                    ' raised again.
                                    If neoDataUpdated = False Then
                                        neoDataAlreadySend = True
                                        ' eventi e informazioni sui pdl -------------------------------------------------
                                        mutexProcessingEvents.WaitOne()
                                        neoUpdateEvents = True
                                        mutexProcessingEvents.ReleaseMutex()

                                        ' zones -------------------------------------------------------------------------
                                        mutProcessingZones.WaitOne()
                                        neoUpdateZones = True
                                        mutProcessingZones.ReleaseMutex()

                                        ' presets -----------------------------------------------------------------------
                                        neoUpdatePresets = True

                                        ' microfoni ciclico ------------------------------------------------------------
                                        mutProcessingPaMics.WaitOne()
                                        neoUpdateZALROVIOMics = True
                                        mutProcessingPaMics.ReleaseMutex()

                                        'altro 
                                        mutProcessingOther.WaitOne()
                                        neoUpdateOther = True
                                        mutProcessingOther.ReleaseMutex()
                                        ' The views are refreshed only after all update flags are
                                        ' raised.
                                        pSys2GUIviews()

                                        ' These are set last, so the status reports on date only
                                        ' after the update has been requested.
                                        neoDataUpdated = True
                                        Sistema.SysStatus.SysCtrlOnDate = True
                                        If Sistema.MasterBackupEnabled Then
                                            Sistema.SysStatus.SysCtrlBackupOnDate = True
                                        End If
                                    End If

                                End If

                                'stato variabili di sistema
                                If enBkp Is Nothing Then
                                    ' With no backup controller, the EMG, FLT and DIS states come
                                    ' from the main controller, and it is marked as the active
                                    ' one.
                                    Sistema.SysStatus.SysEmg = en.DLLReference.NeoConfig.systemStatus.EMG_Active
                                    Sistema.SysStatus.SysFlt = en.DLLReference.NeoConfig.systemStatus.FLT_Active
                                    Sistema.SysStatus.SysDis = en.DLLReference.NeoConfig.systemStatus.DIS_Active

                                    Sistema.SysStatus.SysCtrlActive = True
                                    Sistema.SysStatus.SysCtrlBackupActive = False
                                Else
                                    ' With a backup present, the main controller is preferred if
                                    ' it is online and not hibernating. Otherwise the backup is
                                    ' used under the same conditions.
                                    If Sistema.SysStatus.SysCtrlOnline AndAlso Not en.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.modeHibernationActive Then
                                        Sistema.SysStatus.SysEmg = en.DLLReference.NeoConfig.systemStatus.EMG_Active
                                        Sistema.SysStatus.SysFlt = en.DLLReference.NeoConfig.systemStatus.FLT_Active
                                        Sistema.SysStatus.SysDis = en.DLLReference.NeoConfig.systemStatus.DIS_Active

                                        Sistema.SysStatus.SysCtrlActive = True
                                        Sistema.SysStatus.SysCtrlBackupActive = False
                                    ElseIf Sistema.SysStatus.SysCtrlBackupOnline AndAlso Not enBkp.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.modeHibernationActive Then
                                        Sistema.SysStatus.SysEmg = enBkp.DLLReference.NeoConfig.systemStatus.EMG_Active
                                        Sistema.SysStatus.SysFlt = enBkp.DLLReference.NeoConfig.systemStatus.FLT_Active
                                        Sistema.SysStatus.SysDis = enBkp.DLLReference.NeoConfig.systemStatus.DIS_Active

                                        Sistema.SysStatus.SysCtrlActive = False
                                        Sistema.SysStatus.SysCtrlBackupActive = True
                                    Else
                                        ' If neither controller is usable, all alarm states are
                                        ' cleared and no controller is marked active.
                                        Sistema.SysStatus.SysEmg = False
                                        Sistema.SysStatus.SysFlt = False
                                        Sistema.SysStatus.SysDis = False

                                        Sistema.SysStatus.SysCtrlActive = False
                                        Sistema.SysStatus.SysCtrlBackupActive = False
                                    End If

                                End If
                            Else
                                ' Outside online work mode, no device is queried and the system is
                                ' reported as on date, with clear alarms and the main controller
                                ' active.
                                Sistema.SysStatus.SysCtrlOnDate = True
                                Sistema.SysStatus.SysCtrlBackupOnDate = True
                                Sistema.SysStatus.SysEmg = False
                                Sistema.SysStatus.SysFlt = False
                                Sistema.SysStatus.SysDis = False
                                Sistema.SysStatus.SysCtrlActive = True
                                Sistema.SysStatus.SysCtrlBackupActive = False
                            End If
                        End If
                    Else
                        ' If neither the main nor the backup controller is linked, the same
                        ' defaults are written as outside online mode.
                        Sistema.SysStatus.SysCtrlOnDate = True
                        Sistema.SysStatus.SysCtrlBackupOnDate = True
                        Sistema.SysStatus.SysEmg = False
                        Sistema.SysStatus.SysFlt = False
                        Sistema.SysStatus.SysDis = False
                        Sistema.SysStatus.SysCtrlActive = True
                        Sistema.SysStatus.SysCtrlBackupActive = False
                    End If
                Else
                    ' If there is no main controller equipment, the same defaults apply.
                    Sistema.SysStatus.SysCtrlOnDate = True
                    Sistema.SysStatus.SysCtrlBackupOnDate = True
                    Sistema.SysStatus.SysEmg = False
                    Sistema.SysStatus.SysFlt = False
                    Sistema.SysStatus.SysDis = False
                    Sistema.SysStatus.SysCtrlActive = True
                    Sistema.SysStatus.SysCtrlBackupActive = False
                End If

            Catch ex As Exception

            End Try

        End If


    End Sub

    Private Sub pShowOnDateStatus()

    End Sub


End Module
