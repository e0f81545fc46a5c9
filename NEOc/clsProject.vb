Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

<Serializable()> _
Public Class clsProject
    Implements IDisposable

#Region "Constructor"
    ''' <summary>
    ''' Stores the temp folder and the extension used to build every temporary project path. Nothing
    ''' is created on disk here; CreateNewProject creates the folder when it first needs it.
    ''' </summary>
    Public Sub New(ByVal tmpFolder As String, ByVal fileExtension As String)
        _DEFAULT_TEMP_FILES_FULLPATH = tmpFolder
        _EXTENSION_FILE_PROJECT = fileExtension
    End Sub
#End Region

#Region "Dispose"
    ''' <summary>
    ''' Releases the shared General.Sistema through Dispose(True). GC.SuppressFinalize is called so
    ''' the runtime does not also queue a finalizer call for this instance.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Does work only when disposing is True, so a call with False changes nothing. _disposed is
    ''' set before the system is released, which makes a second Dispose a no-op. General.Sistema is
    ''' shared state, so disposing this object also tears down the system that CloseProject would
    ''' otherwise release.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If _disposed = False Then
            If disposing = True Then
                _disposed = True
                If Not General.Sistema Is Nothing Then
                    General.Sistema.Dispose()
                End If
                General.Sistema = Nothing
            End If
        End If
    End Sub
#End Region

#Region "Campos"
#Region "Constantes"
    ''' <summary>
    ''' These are the result codes returned by fbOpen. fbOpenProject treats only PROJECT_OPEN_OK and
    ''' PROJECT_OPEN_OK_130to140 as a successful open. With any other code it clears the name, the
    ''' path and the full file name.
    ''' </summary>
    Public Const PROJECT_OPEN_OK As Integer = 0
    Public Const PROJECT_OPEN_WRONG_SERIALIZATION As Integer = 1
    Public Const PROJECT_OPEN_FILE_READ_ERROR As Integer = 2
    Public Const PROJECT_ALREADY_OPEN As Integer = 3
    Public Const PROJECT_OPEN_FILE_NOT_FOUND As Integer = 4
    Public Const PROJECT_OPEN_FILE_GREATER_VERSION As Integer = 5
    Public Const PROJECT_OPEN_OK_130to140 As Integer = 6
#End Region
#Region "Parámetros"
    ''' <summary>
    ''' These two fields combine with resource names to form the fixed temporary file paths. A new
    ''' project lives in that temporary file until it is saved with Save As.
    ''' </summary>
    Private _DEFAULT_TEMP_FILES_FULLPATH As String = String.Empty
    Private _EXTENSION_FILE_PROJECT As String = String.Empty
#End Region
#Region "Variables"
    ''' <summary>
    ''' An empty _name means no project is open. fbNew, fbOpen, fbClose and fbIsProjectOpen all test
    ''' this field.
    ''' </summary>
    Private _name As String = String.Empty
    ''' <summary>
    ''' True means there are no unsaved changes. SetModifiedProject clears it, and a completed save
    ''' or a close sets it again.
    ''' </summary>
    Private _save As Boolean = True
    ''' <summary>
    ''' True while the project is the unsaved temporary one from CreateNewProject. fbSaveProject
    ''' then refuses to save, and fbCheckSystemChanged always reports a change.
    ''' </summary>
    Private _temp As Boolean = False
    Private _path As String = String.Empty
    ''' <summary>
    ''' Holds the full path of the last file opened or saved. It is not set by CreateNewProject, and
    ''' fsProjectFileExists checks this value.
    ''' </summary>
    Private _filenamepath As String = String.Empty
    Private _disposed As Boolean = False
    ''' <summary>
    ''' Holds the result written by OpenSystem on its worker thread. fbOpenProject reads it only
    ''' after that thread has ended.
    ''' </summary>
    Private _ProjectOpenResult As Integer
#End Region
#End Region

#Region "Metodos Publicos"
    ''' <summary>
    ''' Returns False without touching anything if a project is already open, so the caller must
    ''' call fbClose first.
    ''' </summary>
    Public Function fbNew() As Boolean
        fbNew = True
        If _name = String.Empty Then
            CreateNewProject()
        Else
            fbNew = False
        End If
    End Function
    ''' <summary>
    ''' Opens the file only when no project is open; otherwise it returns PROJECT_ALREADY_OPEN. In
    ''' all other cases the code from fbOpenProject is passed through unchanged.
    ''' </summary>
    Public Function fbOpen(ByVal fullFileName As String) As Integer
        fbOpen = PROJECT_OPEN_OK
        If _name = String.Empty Then
            fbOpen = fbOpenProject(fullFileName)
        Else
            fbOpen = PROJECT_ALREADY_OPEN
        End If
    End Function
    ''' <summary>
    ''' Returns False when nothing is open. Otherwise it discards the temporary file and the system,
    ''' and unsaved changes are not written first.
    ''' </summary>
    Public Function fbClose() As Boolean
        fbClose = True
        If _name <> String.Empty Then
            CloseProject()
        Else
            fbClose = False
        End If
    End Function
    Public Function fbSave() As Boolean
        fbSave = fbSaveProject()
    End Function
    Public Function fbSaveAs(ByVal fullName As String) As Boolean
        fbSaveAs = fbSaveAsProject(fullName)
    End Function
    ''' <summary>
    ''' Writes the current system to any file and always returns True. It leaves _name, _path,
    ''' _filenamepath and _save unchanged, so the open project keeps its own file.
    ''' </summary>
    Public Function fbSaveAsFree(ByVal fullName As String) As Boolean
        fbSaveAsFree = True
        SaveProjectFree(fullName)
    End Function
    Public Function fbPrint() As Boolean
        fbPrint = True
    End Function
    ''' <summary>
    ''' Any mode other than Offline is stored as Online. General.Sistema must already exist, so a
    ''' project has to be open or new first.
    ''' </summary>
    Public Sub WorkMode(ByVal mode As Sys.WorkingMode)
        If mode = Sys.WorkingMode.Offline Then
            General.Sistema.WorkMode = Sys.WorkingMode.Offline
        Else
            General.Sistema.WorkMode = Sys.WorkingMode.Online
        End If
    End Sub
    ''' <summary>
    ''' Marks the project as having unsaved changes.
    ''' </summary>
    Public Sub SetModifiedProject()
        _save = False
    End Sub
    Public Function fbIsProjectOpen() As Boolean
        fbIsProjectOpen = _name <> String.Empty
    End Function
    Public Function fbIsProjectSaved() As Boolean
        fbIsProjectSaved = _save
    End Function
    Public Function fbIsProjectTemp() As Boolean
        fbIsProjectTemp = _temp
    End Function
    Public Function fsGetProjectName() As String
        fsGetProjectName = _name
    End Function
    Public Function fsGetProjectPath() As String
        fsGetProjectPath = _path
    End Function
    Public Function fsGetFilenamePath() As String
        fsGetFilenamePath = _filenamepath
    End Function
    Public Function foGetProjectSystem() As Sys
        foGetProjectSystem = General.Sistema
    End Function

    Public Function fbCheckVersionOlderThan(appVer As String,
                                            appVerRef() As UShort) As Boolean
        Dim bRetVal As Boolean = False
        Dim errOutOfRange As Boolean = False
        ' Each dotted part must parse as UShort (0 to 65535); otherwise UShort.Parse throws. Parts
        ' after the fourth are parsed but never compared.
        Dim aProjectVer() As UShort = appVer.Split("."c).ToList.ConvertAll(Of UShort)(Function(str) UShort.Parse(str)).ToArray
        ' Either version having fewer than four parts leads to the generic exception below.
        ' OpenSystem turns that exception into PROJECT_OPEN_FILE_READ_ERROR.
        If appVerRef.Length >= 4 And aProjectVer.Length >= 4 Then
            For i As Integer = 0 To 3
                If aProjectVer(i) < appVerRef(i) Then
                    bRetVal = True
                    Exit For
                End If
                If aProjectVer(i) > appVerRef(i) Then
                    bRetVal = False
                    Exit For
                End If
            Next
        Else
            errOutOfRange = True
        End If
        If errOutOfRange Then
            Throw New Exception()
        End If
        Return bRetVal
    End Function

#End Region

#Region "Metodos Privados"
    'Metodos sobre File System y temporales
    Private Sub CreateNewProject()
        ' Creates the temp folder if it is absent, then replaces any leftover temporary file with
        ' a new empty hidden one under the default new-project name. _save is False, so the new
        ' project counts as unsaved until Save As gives it a real path.
        Directory.CreateDirectory(_DEFAULT_TEMP_FILES_FULLPATH)
        DeleteTemporalFile() 'Si existiera un archivo temporal de un modelo borrado recientemente, lo borro
        _name = _
              My.Resources.StringResources.NombreNuevoProyectoPorDefecto & "." & _
              _EXTENSION_FILE_PROJECT
        _path = _DEFAULT_TEMP_FILES_FULLPATH
        _temp = True
        _save = False ' Un proyecto nuevo, se salva apenas lo grabo
        'Creo un sistema nuevo
        General.Sistema = New Sys
        ' The empty file only reserves the temporary name. The system itself lives in memory as
        ' General.Sistema and is first written out by fbSaveAsProject.
        Dim _filename As String = _path & "\" & _name
        Dim _stream As New FileStream(_filename, FileMode.Create, FileAccess.Write, FileShare.None)
        _stream.Close()
        File.SetAttributes(_filename, FileAttributes.Hidden)
    End Sub
    ''' <summary>
    ''' Sets the name, path and flags before starting the worker, because OpenSystem reads _path and
    ''' _name to build the file path. The caller blocks by polling IsAlive every millisecond, so
    ''' this method returns only after the worker has set _ProjectOpenResult.
    ''' </summary>
    Private Function fbOpenProject(ByVal fullFileName As String) As Integer
        DeleteTemporalFile()
        _name = Path.GetFileName(fullFileName)
        _path = Path.GetDirectoryName(fullFileName)
        _filenamepath = fullFileName
        _temp = False
        _save = True
        _ProjectOpenResult = PROJECT_OPEN_OK
        Dim oOpenThread As New Threading.Thread(AddressOf OpenSystem)
        oOpenThread.Start()
        Do Until Not oOpenThread.IsAlive
            Threading.Thread.Sleep(1)
        Loop
        oOpenThread = Nothing
        ' On failure, the file fields are reset so that fbIsProjectOpen reports no open project.
        ' General.Sistema keeps whatever the worker assigned before the failure.
        If _ProjectOpenResult <> PROJECT_OPEN_OK And _ProjectOpenResult <> PROJECT_OPEN_OK_130to140 Then
            _name = String.Empty
            _path = String.Empty
            _filenamepath = String.Empty
        End If
        fbOpenProject = _ProjectOpenResult
    End Function
    ''' <summary>
    ''' Runs on the worker thread started by fbOpenProject. The restricted binder is attached before
    ''' deserializing, so a file holding a disallowed type raises SerializationException. Exceptions
    ''' are mapped to open codes, with the most specific Catch matched first.
    ''' </summary>
    Private Sub OpenSystem()

        Dim _filename As String
        Dim _formatter As IFormatter
        Dim _stream As Stream = Nothing

        Try
            _filename = _path & "\" & _name
            _formatter = New BinaryFormatter
            _formatter.Binder = New clsProjectBinder()
            _stream = New FileStream(_filename, FileMode.Open, FileAccess.Read)
            ' pUpdateSysCtrls runs right after deserialization and before any version check reads
            ' AppVer or the equipment list.
            General.Sistema = CType(_formatter.Deserialize(_stream), Sys)
            General.Sistema.pUpdateSysCtrls()
            _stream.Close()

            'Chk version greater than current
            If fbCheckVersionOlderThan(Application.ProductVersion,
                                       General.Sistema.AppVer.Split("."c).ToList.ConvertAll(Of UShort)(Function(str) UShort.Parse(str)).ToArray) Then
                ' Application.ProductVersion being older than the AppVer stored in the file means
                ' the file came from a newer program. In that case the compatibility upgrades are
                ' skipped.
                _ProjectOpenResult = PROJECT_OPEN_FILE_GREATER_VERSION
            Else
                'Check older version compat
                pCheckOlderProjectAppVersions()
            End If
            Dim ver240() As UShort = {2, 40, 0, 0}
            ' This check runs whatever the result of the previous branch was, and it can replace
            ' PROJECT_OPEN_OK with the 130to140 success code.
            If fbCheckVersionOlderThan(General.Sistema.AppVer, ver240) Then _ProjectOpenResult = PROJECT_OPEN_OK_130to140
            'If esta corriendo el Visual Studio, hay que poner Sleep(0) para que 
            'la próxima instrucción sea ejecutada
            Threading.Thread.Sleep(1)

        Catch ex As SerializationException
            ' Covers binder rejections and malformed data. FileNotFoundException is caught next,
            ' and every other failure, including a bad version string, becomes a read error.
            _ProjectOpenResult = PROJECT_OPEN_WRONG_SERIALIZATION
        Catch ex As FileNotFoundException
            _ProjectOpenResult = PROJECT_OPEN_FILE_NOT_FOUND
        Catch ex As Exception
            _ProjectOpenResult = PROJECT_OPEN_FILE_READ_ERROR
        Finally
            ' Closes the stream even if deserialization failed part way. The stream was already
            ' closed on the success path, so this call repeats that close.
            If Not _stream Is Nothing Then
                _stream.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the temporary file, resets every field to the "no project" state, and disposes the
    ''' shared system.
    ''' </summary>
    Private Sub CloseProject()
        DeleteTemporalFile()
        _name = String.Empty
        _path = String.Empty
        _filenamepath = String.Empty
        _temp = False
        _save = True
        If Not General.Sistema Is Nothing Then
            General.Sistema.Dispose()
        End If
        General.Sistema = Nothing
    End Sub
    ''' <summary>
    ''' Refuses to save a temporary project and returns False, so the caller has to use fbSaveAs to
    ''' supply a real path.
    ''' </summary>
    Private Function fbSaveProject() As Boolean
        fbSaveProject = True
        If _temp Then
            fbSaveProject = False
        Else
            SaveChanges()
        End If
    End Function
    ''' <summary>
    ''' Points _name and _path at the new file before SaveChanges, because SaveSystem builds its
    ''' target from those two fields. The temporary file is deleted first because the project no
    ''' longer needs it.
    ''' </summary>
    Private Function fbSaveAsProject(ByVal fullFileName As String) As Boolean
        fbSaveAsProject = True
        DeleteTemporalFile()
        _name = Path.GetFileName(fullFileName)
        _path = Path.GetDirectoryName(fullFileName)
        _temp = False
        SaveChanges()
    End Function
    ''' <summary>
    ''' The serialization runs on its own thread while this thread polls until it ends. _save is set
    ''' only after the thread has finished.
    ''' </summary>
    Private Sub SaveChanges()
        Dim oSaveThread As New Threading.Thread(AddressOf SaveSystem)
        oSaveThread.Start()
        Do Until Not oSaveThread.IsAlive
            Threading.Thread.Sleep(1)
        Loop
        _save = True
    End Sub
    ''' <summary>
    ''' FileMode.Create overwrites an existing file. _filenamepath is updated only after the stream
    ''' has closed, so it points at the file just written.
    ''' </summary>
    Private Sub SaveSystem()
        Dim _filename As String = Path.Combine(_path, _name) ' la ruta que queda en Proyectos recientes, igual a la de abrir
        Dim _formatter As IFormatter = New BinaryFormatter
        Dim _stream As Stream = New FileStream(_filename, _
                              FileMode.Create)
        Try
            _formatter.Serialize(_stream, General.Sistema)
        Finally
            _stream.Close()
        End Try
        'If esta corriendo el Visual Studio, hay que poner Sleep(0) para que 
        'la próxima instrucción sea ejecutada
        Threading.Thread.Sleep(1)
        _filenamepath = _filename
    End Sub
    ''' <summary>
    ''' fileName is an Object so it can be passed through Thread.Start's single parameter to
    ''' thrSaveProjectFree.
    ''' </summary>
    Private Sub SaveProjectFree(ByVal fileName As Object)
        Dim oSaveThread As New Threading.Thread(AddressOf thrSaveProjectFree)
        oSaveThread.Start(fileName)
        Do Until Not oSaveThread.IsAlive
            Threading.Thread.Sleep(1)
        Loop
    End Sub
    Private Sub thrSaveProjectFree(ByVal fileName As String)
        Dim _formatter As IFormatter = New BinaryFormatter
        Dim _stream As Stream = New FileStream(fileName, FileMode.Create)
        Try
            _formatter.Serialize(_stream, General.Sistema)
        Finally
            _stream.Close()
        End Try
        'If esta corriendo el Visual Studio, hay que poner Sleep(0) para que 
        'la próxima instrucción sea ejecutada
        Threading.Thread.Sleep(1)
    End Sub
    Private Function AppDataPath() As String
        AppDataPath = Application.UserAppDataPath
    End Function
    ''' <summary>
    ''' Removes both possible temporary files, the one under the NuevoProyecto resource name and the
    ''' one under NombreNuevoProyectoPorDefecto. A missing file is simply skipped.
    ''' </summary>
    Private Sub DeleteTemporalFile()
        ' Si ya existe un archivo, lo borro
        If My.Computer.FileSystem.FileExists( _
                _DEFAULT_TEMP_FILES_FULLPATH & "\" & _
                My.Resources.StringResources.NuevoProyecto & "." & _
                _EXTENSION_FILE_PROJECT) Then
            My.Computer.FileSystem.DeleteFile(_DEFAULT_TEMP_FILES_FULLPATH & "\" & _
                    My.Resources.StringResources.NuevoProyecto & "." & _
                    _EXTENSION_FILE_PROJECT)
        End If
        If My.Computer.FileSystem.FileExists( _
                _DEFAULT_TEMP_FILES_FULLPATH & "\" & _
                My.Resources.StringResources.NombreNuevoProyectoPorDefecto & "." & _
                _EXTENSION_FILE_PROJECT) Then
            My.Computer.FileSystem.DeleteFile(_DEFAULT_TEMP_FILES_FULLPATH & "\" & _
                    My.Resources.StringResources.NombreNuevoProyectoPorDefecto & "." & _
                    _EXTENSION_FILE_PROJECT)
        End If
    End Sub
    'Proyecto diferente a su versión salvada?
    Public Function fbCheckSystemChanged() As Boolean
        ' Decides whether the in-memory system differs from the saved file. It reads the file
        ' again, serializes both copies to memory and compares the bytes.
        fbCheckSystemChanged = False
        Dim _filename As String
        Dim _oStreamMem1 As MemoryStream
        Dim _oStreamMem2 As MemoryStream
        Dim _NEOcSys As Sys
        Dim _formatter As IFormatter
        Dim _stream As Stream = Nothing

        ' A temporary project has no saved file, so it always counts as changed.
        If _temp Then fbCheckSystemChanged = True : Exit Function

        _formatter = New BinaryFormatter
        _formatter.Binder = New clsProjectBinder() ' el archivo del proyecto, leído como en OpenSystem
        _filename = _path & "\" & _name
        ' A saved project whose file has since disappeared also counts as changed.
        If File.Exists(_filename) Then
            _stream = New FileStream(_filename, FileMode.Open, FileAccess.Read)
            Try
                _NEOcSys = CType(_formatter.Deserialize(_stream), Sys)
            Finally
                _stream.Close()
            End Try
            _NEOcSys.pUpdateSysCtrls() ' como en OpenSystem: sin ello no tiene controlador y el proyecto se ve siempre cambiado
            _oStreamMem1 = New MemoryStream
            _oStreamMem2 = New MemoryStream
            _stream.Close()
            _stream.Dispose()
            ' When a system has no active controller, the integer 0 is serialized in its place.
            ' Two systems that both lack an active controller therefore produce identical bytes
            ' and compare as unchanged.
            If Not _NEOcSys.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER) Is Nothing Then
                _formatter.Serialize(_oStreamMem1, _NEOcSys)
            Else
                _formatter.Serialize(_oStreamMem1, 0)
            End If
            If Not General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER) Is Nothing Then
                _formatter.Serialize(_oStreamMem2, General.Sistema)
            Else
                _formatter.Serialize(_oStreamMem2, 0)
            End If
            _oStreamMem1.Seek(0, SeekOrigin.Begin)
            _oStreamMem2.Seek(0, SeekOrigin.Begin)
            ' The byte arrays differ if either their length or any single byte differs.
            If Not fbCompareByteArrays(_oStreamMem1.ToArray, _oStreamMem2.ToArray) Then
                fbCheckSystemChanged = True
            End If
            _oStreamMem1.Close()
            _oStreamMem2.Close()
        Else
            fbCheckSystemChanged = True
        End If

    End Function
    ''' <summary>
    ''' Checks the path of the last file opened or saved. For a new project it checks whatever
    ''' _filenamepath still holds, which may be empty.
    ''' </summary>
    Public Function fsProjectFileExists() As Boolean
        fsProjectFileExists = File.Exists(_filenamepath)
    End Function
    ''' <summary>
    ''' Returns False at the first length or byte mismatch and True only after every byte matches.
    ''' Two empty arrays compare equal.
    ''' </summary>
    Private Function fbCompareByteArrays(ByVal a1() As Byte, ByVal a2() As Byte)
        If a1.Length <> a2.Length Then
            fbCompareByteArrays = False
            Exit Function
        End If
        For index = 0 To a1.Length - 1
            If a1(index) <> a2(index) Then
                fbCompareByteArrays = False
                Exit Function
            End If
        Next
        fbCompareByteArrays = True
    End Function

    Private Sub pCheckOlderProjectAppVersions()
        If fbCheckVersionOlderThan(General.Sistema.AppVer, {0, 2, 2, 7}) Then
            For Each oEquipment As IEquipment In General.Sistema.Equipment
                If oEquipment.GetType = GetType(NEO) Then
                    DirectCast(oEquipment, NEO).DLLReference.foSetLineZMeasConfig(5, 500, 15, 15)
                ElseIf oEquipment.GetType() = GetType(NEOExtension) Then
                    If (DirectCast(oEquipment, NEOExtension).DLLReference.NeoConfig.deviceInfo.modelCode =
                        MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.NEO_R8080) Then
                        DirectCast(oEquipment, NEOExtension).DLLReference.foSetLineZMeasConfig(2, 300, 30, 30)
                    Else
                        DirectCast(oEquipment, NEOExtension).DLLReference.foSetLineZMeasConfig(5, 500, 15, 15)
                    End If
                End If
            Next
        End If
        If fbCheckVersionOlderThan(General.Sistema.AppVer, {0, 2, 3, 0}) Then
            For Each oEquipment As IEquipment In General.Sistema.Equipment
                If oEquipment.GetType = GetType(NEO) Then
                    With DirectCast(oEquipment, NEO).DLLReference
                        .foSetRecOutActiveHigh(False)
                        .foSetECIAutoResetEnable(False)
                        .foSetFlexnetSubnetBroadcastEnable(False)
                        .foSetEnablePortXDataOnEMG(True, False)
                        .foSetEciGeneralNCMode(False)
                        .foSetEciZonalNCMode(False, 0)
                        .foSetStatusOutMode(False, MELDAREL.Device.NEO240EN.ECI_STATUS_OUT_FLTDIS_MODES.STATUS_OUT_PORT_A_TO_G_STATUS)
                        .foSetSystemBeepDisable(False, False)
                        .foSetDinamicLimitersDisable(False, False)
                        .foSetCM2SupervisionDisable(False, False)
                        .foSetConductorPriority(128)
                        .foSetAmpSupervisionParameters(10, -40, 25)
                        .foSetAmpTemperatureThresholds(35, 60, 80)
                        .foSetAmpVIMeasureThresholds(2, 40, 4, 3000)
                        .foSetLineZMeasConfig(5, 500, .NeoConfig.ampSupervisionConfig.zLowerTolerance, .NeoConfig.ampSupervisionConfig.zUpperTolerance)
                        .foSetNoiseTypePink()
                        ' Channels are numbered from 1 up to outProc.Length, and each one is muted
                        ' for noise and given the same tone mixer values.
                        For i = 1 To .NeoConfig.adau.outProc.Length
                            .foSetNoiseChMute(i, True)
                            .foSetToneMixer(2, i, -25, 0, -20, False)
                        Next
                    End With
                ElseIf oEquipment.GetType = GetType(NEOExtension) Then
                    ' The model code is read once and then selects the supervision, temperature,
                    ' impedance and filter values below.
                    Dim sModelNEOExtension As MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS =
                        DirectCast(oEquipment, NEOExtension).DLLReference.NeoConfig.deviceInfo.modelCode
                    With DirectCast(oEquipment, NEOExtension).DLLReference
                        .foSetEciGeneralNCMode(False)
                        .foSetEciZonalNCMode(False, 0)
                        .foSetStatusOutMode(False, MELDAREL.Device.NEO240EN.ECI_STATUS_OUT_FLTDIS_MODES.STATUS_OUT_PORT_A_TO_G_STATUS)
                        .foSetDinamicLimitersDisable(False, False)
                        .foSetCM2SupervisionDisable(False, False)
                        .foSetConductorPriority(0)
                        If sModelNEOExtension = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.NEO_2011_REV3 Then
                            .foSetAmpSupervisionParameters(30, -40, 25)   'Segun Hoja de especificaciones TPI 038.1. Rev2
                        Else
                            .foSetAmpSupervisionParameters(10, -40, 25)
                        End If

                        ' Temperature thresholds are set only for these six models. Other models
                        ' keep their stored thresholds.
                        If sModelNEOExtension = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.NEO_2011_REV3 Or
                           sModelNEOExtension = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.NEO_3040_4Z Or
                           sModelNEOExtension = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.NEO_3040_8Z Then
                            .foSetAmpTemperatureThresholds(35, 60, 80)  'Segun Hoja de especificaciones TPI 038.1. Rev2
                        ElseIf sModelNEOExtension = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.NEO_R5040 Or
                                sModelNEOExtension = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.NEO_R8080 Or
                                sModelNEOExtension = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.NEO_3040_PLUS Then
                            .foSetAmpTemperatureThresholds(20, 70, 80)
                        End If
                        .foSetAmpVIMeasureThresholds(2, 40, 4, 3000)
                        ' Only NEO_R8080 gets (2, 300). The listed models and the Case Else branch
                        ' all get (5, 500) with the tolerances already stored.
                        Select Case sModelNEOExtension
                            Case MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.NEO_3040_4Z,
                                MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.NEO_2011_REV3,
                                MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.NEO_3040_PLUS,
                                MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.NEO_R5040
                                .foSetLineZMeasConfig(5, 500, .NeoConfig.ampSupervisionConfig.zLowerTolerance, .NeoConfig.ampSupervisionConfig.zUpperTolerance)
                            Case MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.NEO_R8080
                                .foSetLineZMeasConfig(2, 300, .NeoConfig.ampSupervisionConfig.zLowerTolerance, .NeoConfig.ampSupervisionConfig.zUpperTolerance)
                            Case Else
                                .foSetLineZMeasConfig(5, 500, .NeoConfig.ampSupervisionConfig.zLowerTolerance, .NeoConfig.ampSupervisionConfig.zUpperTolerance)
                        End Select
                        .foSetNoiseTypePink()
                        ' The filter setting differs only by model: the fifth argument is 40 for
                        ' NEO_R8080 and 70 for every other model.
                        For i = 1 To .NeoConfig.adau.outProc.Length
                            .foSetNoiseChMute(i, True)
                            .foSetToneMixer(2, i, -25, 0, -20, False)
                            If sModelNEOExtension = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.NEO_R8080 Then
                                .foSetFilter(2, i, True, 164, 40, 0, 0, 0.8F, False)
                            Else
                                .foSetFilter(2, i, True, 164, 70, 0, 0, 0.8F, False)
                            End If
                        Next
                    End With
                End If
            Next
        End If
        If fbCheckVersionOlderThan(General.Sistema.AppVer, {2, 30, 0, 0}) Then
            For Each oEquipment As IEquipment In General.Sistema.Equipment
                If oEquipment.GetType = GetType(NEO) Then
                    DirectCast(oEquipment, NEO).DLLReference.foSetECIAvoidVaMessagesCut(True)
                    Exit For
                End If
            Next
        End If
        ' Runs for every file. Any description that contains "controller" in any case is reset to
        ' "NEO Controller" or "NEO+ Controller", so repeating the step leaves the description
        ' unchanged.
        For Each oEquipment As IEquipment In General.Sistema.Equipment
            If oEquipment.Description.ToLower().IndexOf("controller") >= 0 Then
                oEquipment.Description = "Controller"
                If General.Sistema.isNeoPlusProject Then
                    oEquipment.Description = "NEO+ " & oEquipment.Description
                Else
                    oEquipment.Description = "NEO " & oEquipment.Description
                End If
            End If
        Next
        ' getEquipmentNEO can return Nothing, and in that case the screen-saver check is skipped.
        Dim oMainNeo As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
        If oMainNeo IsNot Nothing Then
            ' An inverted range is repaired by setting both levels to loLevel. For example, hi 10
            ' and lo 30 become 30 and 30.
            If oMainNeo.DLLReference.NeoConfig.deviceInfo.ScreenSaver.hiLevel < oMainNeo.DLLReference.NeoConfig.deviceInfo.ScreenSaver.loLevel Then
                oMainNeo.DLLReference.foSetScreenSaverConfig(oMainNeo.DLLReference.NeoConfig.deviceInfo.ScreenSaver.enable,
                                                             oMainNeo.DLLReference.NeoConfig.deviceInfo.ScreenSaver.loLevel,
                                                             oMainNeo.DLLReference.NeoConfig.deviceInfo.ScreenSaver.loLevel)
            End If
        End If
        If fbCheckVersionOlderThan(General.Sistema.AppVer, {2, 41, 0, 0}) Then
            For Each oEquipment As IEquipment In General.Sistema.Equipment
                If oEquipment.GetType = GetType(NEO) Then
                    DirectCast(oEquipment, NEO).DLLReference.foSetAudioLinkSupervisionEnable(True, False)
                ElseIf oEquipment.GetType() = GetType(NEOExtension) Then
                    DirectCast(oEquipment, NEOExtension).DLLReference.foSetAudioLinkSupervisionEnable(True, False)
                End If
            Next
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Limita los tipos que se pueden leer de un archivo de proyecto
    ''' </summary>
    Private NotInheritable Class clsProjectBinder
        Inherits SerializationBinder

        ''' <summary>
        ''' A project file holds a Sys: the program's and the device library's own types, the
        ''' Collections (on Windows with the CultureInfo they compare keys in), IP addresses, and
        ''' primitives, strings, enums and arrays of them; List and Dictionary of these, with the
        ''' default comparer a Dictionary keeps, are let through too. Any other type throws, and
        ''' OpenSystem reports PROJECT_OPEN_WRONG_SERIALIZATION.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            ' Type.GetType is called with False, so an unresolvable name returns Nothing instead
            ' of throwing. Both that case and a disallowed type throw SerializationException with
            ' the type name.
            Dim t As Type = Type.GetType(typeName & ", " & assemblyName, False)
            If t Is Nothing OrElse Not fbAllowedType(t) Then Throw New SerializationException(typeName)
            Return t
        End Function

        Private Shared Function fbAllowedType(ByVal t As Type) As Boolean
            ' An array is checked through its element type, so an array of arrays is checked at
            ' each level down to its base element.
            If t.IsArray Then Return fbAllowedType(t.GetElementType())
            ' Every generic argument must itself be allowed. For example, List(Of String) passes,
            ' while a List of a type from an assembly not listed below fails here.
            If Not t.GetGenericArguments().All(AddressOf fbAllowedType) Then Return False
            ' Generic types are compared through their open definition, so List(Of Integer)
            ' matches GetType(List(Of )).
            Dim def As Type = If(t.IsGenericType, t.GetGenericTypeDefinition(), t)
            If def Is GetType(List(Of )) OrElse def Is GetType(Dictionary(Of ,)) OrElse def Is GetType(KeyValuePair(Of ,)) Then Return True
            ' Equality comparer types from the core library are let through here, before the
            ' general rejection of other generic types.
            If def.Assembly Is GetType(Object).Assembly AndAlso def.Namespace = "System.Collections.Generic" AndAlso def.Name Like "*EqualityComparer*" Then Return True
            ' Any other generic type is rejected, even one defined in an allowed assembly.
            If t.IsGenericType Then Return False
            If t.IsPrimitive OrElse t.IsEnum OrElse t Is GetType(Object) OrElse t Is GetType(String) OrElse t Is GetType(Decimal) OrElse
               t Is GetType(Date) OrElse t Is GetType(TimeSpan) OrElse t Is GetType(Guid) OrElse t Is GetType(Collection) OrElse t Is GetType(Net.IPAddress) Then Return True
            If t.Assembly Is GetType(Object).Assembly AndAlso t.Namespace = "System.Globalization" Then Return True
            ' Non-generic types pass when their assembly's simple name is one of these four names.
            Return {"NEOc", "MELDAREL.Device", "MELDAREL.Tools", "LOG"}.Contains(t.Assembly.GetName().Name)
        End Function
    End Class
End Class
