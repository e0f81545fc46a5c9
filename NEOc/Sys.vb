' Keeps the whole project's device list in a VB Collection keyed by each device's Key. Beside it
' sit collections of keys, numeric ids and IP strings, plus one counter per device family and a
' running total of output channels. addEquipment asks IsPossibleAddEquipment first, then updates
' counters, numbers extensions (FlexnetId, first output channel) and sets the main or backup
' controller reference. removeEquipment reverses these steps, and removing a main controller
' clears the whole project. Custom serialization stores only the collections, counters, project
' flags and version. Work mode, SysStatus and the controller references restart empty, so
' getEquipmentNEO returns Nothing until pUpdateSysCtrls has rebuilt them.
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports FIP
Imports MELDAREL

''' <summary>
''' Estrutura com informações sobre o sistema (projeto) como um todo
''' </summary>
<Serializable()>
Partial Public Class Sys
    Implements IDisposable,
    ISerializable

#Region "Member Variables "

    ''' <summary>
    ''' Every device of the project, keyed by IEquipment.Key; the counters below must stay in step
    ''' with what this holds.
    ''' </summary>
    Private _equipment As Collection
    ''' <summary>
    ''' Not serialized, so a loaded project always starts in the enum's zero value, Offline.
    ''' </summary>
    <NonSerialized> Private _workMode As WorkingMode
    ''' <summary>
    ''' Set on the first Dispose call so later calls skip disposing the devices again.
    ''' </summary>
    Private _disposed As Boolean = False
    ''' <summary>
    ''' Key strings registered through addKey, stored with the key as both item and lookup key;
    ''' addEquipment does not add to it.
    ''' </summary>
    Private _keys As Collection

    ' ---------------------------------------------------------------------------
    '   Contadores de equipamentos
    ' ---------------------------------------------------------------------------
    Private countNEOMaster As Integer = Nothing
    ''' <summary>
    ''' Counts both extension types and is the source of FlexnetEquipmentCount; each new extension
    ''' gets FlexnetId = this count + 1 after incrementing, so FlexnetIds start at 2.
    ''' </summary>
    Private countNEOExtension As Integer = Nothing
    Private countRCP As Integer = Nothing
    ''' <summary>
    ''' Shared by all five microphone and bus device types listed in IsPossibleAddEquipment.
    ''' </summary>
    Private countBusZALROVIO As Integer = Nothing
    ''' <summary>
    ''' Checked against MAX_PAZC_DEVS (8) before each add.
    ''' </summary>
    Private countPAZC As Integer = Nothing

    ' ---------------------------------------------------------------------------
    '   Ids dos equipamentos
    ' ---------------------------------------------------------------------------
    Private _equipmentIds As Collection
    ''' <summary>
    ''' Public structure field holding connection and state flags; not serialized, so it is rebuilt
    ''' after each load.
    ''' </summary>
    <NonSerialized> Public SysStatus As systemStatus
    ''' <summary>
    ''' IP strings of NEO and NEOExtension devices, each stored with the IP itself as key; fbFreeIP
    ''' and addEquipmentIP look here.
    ''' </summary>
    Private _equipmentIPs As Collection

    ''' <summary>
    ''' Running total of output channels; the next extension's FirstOutputChannelId is this value +
    ''' 1.
    ''' </summary>
    Private countOutputChannels As Integer = Nothing

    Private _appVer As String
    Private _eventsEditModeActive As Boolean = False
    ''' <summary>
    ''' Set by adding the first Master+ and cleared when the main Master+ is removed; it selects
    ''' which rules IsPossibleAddEquipment applies.
    ''' </summary>
    Private _isNeoPlusProject As Boolean = False
    ''' <summary>
    ''' Only meaningful when _isNeoPlusProject is True; the MasterBackupEnabled property masks it
    ''' otherwise.
    ''' </summary>
    Private _masterBackupEnabled As Boolean = False

    ''' <summary>
    ''' Cached main and backup controllers, returned by getEquipmentNEO; set by addEquipment and
    ''' pUpdateSysCtrls, cleared on controller removal.
    ''' </summary>
    <NonSerialized> Private _sysCtrlMainRef As NEO = Nothing
    <NonSerialized> Private _sysCtrlBackupRef As NEO = Nothing

    ''' <summary>
    ''' Outcome of IsPossibleAddEquipment; addEquipment proceeds only on OK.
    ''' </summary>
    Enum ADD_EQUIPMENT_RESULT
        OK
        MAX_DEVICES_REACHED
        DEVICE_NOT_COMPATIBLE
    End Enum

    ''' <summary>
    ''' Which controller getEquipmentNEO returns; ACTIVE_CONTROLLER picks one from live connection
    ''' state.
    ''' </summary>
    Enum SYSCTRL_SELECTION
        MAIN_CONTROLLER = 0
        BACKUP_CONTROLLER = 1
        ACTIVE_CONTROLLER = 2
    End Enum

    Enum SYSCTRL_TARGET
        MAIN_CONTROLLER = 0
        BACKUP_CONTROLLER = 1
        BOTH = 2
    End Enum

    Enum WorkingMode
        Offline = 0
        Online = 1
    End Enum

#End Region

#Region "Methods"

    ''' <summary>
    ''' Starts an empty project: empty collections, every listed controller flag False, and the
    ''' current application version.
    ''' </summary>
    Public Sub New()
        Me._equipment = New Collection()
        Me._equipmentIds = New Collection()
        Me._equipmentIPs = New Collection()

        Me._keys = New Collection

        ' With on the field works on the structure stored in this instance, not on a copy.
        With Me.SysStatus
            .SysCtrlDefined = False
            .SysCtrlAttached = False
            .SysCtrlLinked = False
            .SysCtrlOnline = False
            .SysCtrlOnDate = False
            .SysCtrlActive = False

            .SysCtrlBackupDefined = False
            .SysCtrlBackupAttached = False
            .SysCtrlBackupLinked = False
            .SysCtrlBackupOnline = False
            .SysCtrlBackupOnDate = False
            .SysCtrlBackupActive = False

            .SIMEcontrol = False
        End With

        ' Stored with the project by GetObjectData under "appVersion".
        Me._appVer = (System.Windows.Forms.Application.ProductVersion)

    End Sub

    ''' <summary>
    ''' Runs the shared disposal path with disposing = True, then GC.SuppressFinalize.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Libera los equipos del sistema (cierra sus conexiones); las llamadas siguientes no hacen
    ''' nada.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposed Then
            Me._disposed = True
            ' With disposing False only the flag is set and the devices are left untouched.
            If disposing AndAlso Me._equipment IsNot Nothing Then
                For Each equipo As IEquipment In Me._equipment
                    equipo.Dispose()
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deserialization constructor; names must match those written in GetObjectData. The first nine
    ''' entries are read directly, so a missing one makes GetValue throw, while the later four fall
    ''' back to defaults.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        Me._equipment = DirectCast(info.GetValue("equipment", GetType(Collection)), Collection)
        Me._keys = DirectCast(info.GetValue("keys", GetType(Collection)), Collection)
        Me._equipmentIds = DirectCast(info.GetValue("equipmentIds", GetType(Collection)), Collection)
        Me._equipmentIPs = DirectCast(info.GetValue("equipmentIPs", GetType(Collection)), Collection)
        Me.countNEOMaster = CInt(info.GetValue("countNEOMaster", GetType(Integer)))
        Me.countNEOExtension = CInt(info.GetValue("countNEOExtension", GetType(Integer)))
        Me.countRCP = CInt(info.GetValue("countRCP", GetType(Integer)))
        Me.countBusZALROVIO = CInt(info.GetValue("countBusZALROVIO", GetType(Integer)))
        Me.countPAZC = info.GetValue("countPAZC", GetType(Integer))

        ' A stream without this entry makes GetValue throw; the Catch then loads it as a non-plus
        ' project.
        Try
            Me._isNeoPlusProject = info.GetValue("isNeoPlusProject", GetType(Boolean))
        Catch ex As Exception
            Me._isNeoPlusProject = False
        End Try
        Try
            Me._masterBackupEnabled = info.GetValue("masterBackupEnabled", GetType(Boolean))
        Catch ex As Exception
            Me._masterBackupEnabled = False
        End Try

        ' Files without this entry start the channel total at 0, so extensions added afterwards
        ' are numbered from channel 1.
        Try
            Me.countOutputChannels = info.GetValue("countOutputChannels", GetType(Integer))
        Catch ex As Exception
            Me.countOutputChannels = 0
        End Try

        Try
            Me._appVer = info.GetValue("appVersion", GetType(String))
        Catch ex As Exception
            Me._appVer = "0.0.0.0"
        End Try

    End Sub

    ''' <summary>
    ''' Writes only the listed fields; SysStatus, work mode, the edit-mode flag and the controller
    ''' references are not stored and come back at their defaults.
    ''' </summary>
    <SecurityPermission(SecurityAction.LinkDemand,
                        Flags:=SecurityPermissionFlag.SerializationFormatter)>
    Public Sub GetObjectData(info As SerializationInfo,
                             context As StreamingContext) Implements ISerializable.GetObjectData

        info.AddValue("equipment", Me._equipment, GetType(Collection))
        info.AddValue("keys", Me._keys, GetType(Collection))
        info.AddValue("equipmentIds", Me._equipmentIds, GetType(Collection))
        info.AddValue("equipmentIPs", Me._equipmentIPs, GetType(Collection))
        info.AddValue("countNEOMaster", Me.countNEOMaster)
        info.AddValue("countNEOExtension", Me.countNEOExtension)
        info.AddValue("countRCP", Me.countRCP)
        info.AddValue("countBusZALROVIO", Me.countBusZALROVIO)
        info.AddValue("countPAZC", Me.countPAZC)

        info.AddValue("countOutputChannels", Me.countOutputChannels)

        info.AddValue("isNeoPlusProject", Me._isNeoPlusProject)
        info.AddValue("masterBackupEnabled", Me._masterBackupEnabled)

        info.AddValue("appVersion", Me._appVer)

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' getEquipmentNEO reads the work mode of General.Sistema when choosing the active controller.
    ''' </summary>
    Public Property WorkMode() As WorkingMode
        Get
            WorkMode = Me._workMode
        End Get
        Set(ByVal value As WorkingMode)
            Me._workMode = value
        End Set
    End Property

    Public ReadOnly Property EquipmentCount As Integer
        Get
            ' Counts every kind of device, not just controllers.
            EquipmentCount = Me._equipment.Count
        End Get
    End Property

    ''' <summary>
    ''' Returns the live collection itself; adding or removing through it bypasses the counters, id
    ''' and IP bookkeeping of addEquipment and removeEquipment.
    ''' </summary>
    Public ReadOnly Property Equipment() As Collection
        Get
            Equipment = Me._equipment
        End Get
    End Property

    ''' <summary>
    ''' Declared without a type, so it returns Object; its value is the number of extensions, one
    ''' less than the highest FlexnetId.
    ''' </summary>
    Public ReadOnly Property FlexnetEquipmentCount
        Get
            Return Me.countNEOExtension
        End Get
    End Property

    Public ReadOnly Property Keys() As Collection
        Get
            Keys = Me._keys
        End Get
    End Property


    Public Property AppVer() As String
        Get
            AppVer = Me._appVer
        End Get
        Set(ByVal value As String)
            Me._appVer = value
        End Set
    End Property

    ''' <summary>
    ''' Raised only through pRaiseOnDate.
    ''' </summary>
    Public Event evSystemOnDate()

    Public Property EventEditActive As Boolean
        Get
            Return Me._eventsEditModeActive
        End Get
        Set(value As Boolean)
            Me._eventsEditModeActive = value
        End Set
    End Property

    Public Property isNeoPlusProject As Boolean
        Get
            Return Me._isNeoPlusProject
        End Get
        Set(value As Boolean)
            Me._isNeoPlusProject = value
        End Set
    End Property

    ''' <summary>
    ''' Reads True only when the project is NEO-Plus and master-backup is on; in a non-plus project
    ''' a set of True stores False, so the flag can never stay on there.
    ''' </summary>
    Public Property MasterBackupEnabled As Boolean
        Get
            Return Me._isNeoPlusProject And Me._masterBackupEnabled
        End Get
        Set(value As Boolean)
            If Me._isNeoPlusProject = True Then
                Me._masterBackupEnabled = value
            Else
                Me._masterBackupEnabled = False
            End If
        End Set
    End Property

#End Region

#Region "User Methods"

    ''' <summary>
    ''' Rebuilds the cached controller references by scanning devices in collection order. Only
    ''' exact NEO objects are considered (subclasses fail the GetType test). Call it after loading a
    ''' project, since the references are not serialized.
    ''' </summary>
    Public Sub pUpdateSysCtrls()

        Me._sysCtrlMainRef = Nothing
        Me._sysCtrlBackupRef = Nothing

        If Not Me._equipment Is Nothing Then

            For Each item As Object In Me._equipment
                If item.GetType Is GetType(NEO) Then
                    Dim neoItem As NEO = DirectCast(item, NEO)
                    ' In a NEO-Plus project only NeoPlus units count; backups fill the backup
                    ' slot, others the main slot.
                    If Me._isNeoPlusProject Then
                        If neoItem.IsNeoPlus Then
                            If neoItem.IsBackup Then
                                Me._sysCtrlBackupRef = DirectCast(item, NEO)
                                ' Stops as soon as both slots are filled, or once the main is
                                ' found when master-backup is off.
                                If Me._sysCtrlMainRef IsNot Nothing Then
                                    Exit For
                                End If
                            Else
                                Me._sysCtrlMainRef = DirectCast(item, NEO)
                                If Me._masterBackupEnabled = False Then
                                    Exit For
                                Else
                                    If Me._sysCtrlBackupRef IsNot Nothing Then
                                        Exit For
                                    End If

                                End If
                            End If
                        End If
                    Else
                        ' In a classic project the first NEO found is the main controller and
                        ' there is never a backup.
                        Me._sysCtrlBackupRef = Nothing
                        Me._sysCtrlMainRef = DirectCast(item, NEO)
                        Exit For
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Adds the device only when IsPossibleAddEquipment returns OK and otherwise does nothing;
    ''' callers needing the reason must call that function themselves. The device Key and, for NEO
    ''' and NEOExtension, the IP become Collection keys, so both must be unique or Collection.Add
    ''' raises an error.
    ''' </summary>
    Public Sub addEquipment(ByVal equipment As IEquipment)

        If IsPossibleAddEquipment(equipment.Type) = ADD_EQUIPMENT_RESULT.OK Then

            Select Case equipment.Type

                Case Sys.DEVICE_NEO_MASTER_TYPE

                    Me.countNEOMaster += 1
                    ' Master models 0, 1, 8 and 9 contribute 8 output channels; other model codes
                    ' add none.
                    Select Case (DirectCast(equipment, NEO).ModelCode)
                        Case Is = 0, 1, 8, 9
                            countOutputChannels += 8
                    End Select

                    Me.SysStatus.SysCtrlDefined = True
                    Me._sysCtrlMainRef = DirectCast(equipment, NEO)
                    Me._sysCtrlBackupRef = Nothing

                ' The first Master+ becomes main controller and turns the project into NEO-Plus;
                ' the second (countNEOMaster = 2, the limit) is flagged as backup and enables
                ' master-backup.
                Case Sys.DEVICE_NEO_MASTER_PLUS_TYPE

                    Me.countNEOMaster += 1
                    If Me.countNEOMaster = 1 Then
                        ' Only the main Master+ adds channels, 8 for model codes 0 and 1; the
                        ' backup adds none.
                        Select Case (DirectCast(equipment, NEO).ModelCode)
                            Case Is = 0, 1
                                countOutputChannels += 8
                        End Select
                        Me.SysStatus.SysCtrlDefined = True
                        Me._isNeoPlusProject = True
                        Me._sysCtrlMainRef = DirectCast(equipment, NEO)
                    Else
                        DirectCast(equipment, NEO).IsBackup = True
                        Me.SysStatus.SysCtrlBackupDefined = True
                        Me._masterBackupEnabled = True
                        Me._sysCtrlBackupRef = DirectCast(equipment, NEO)
                    End If


                Case Sys.DEVICE_MPS_TYPE,
                     Sys.DEVICE_MPS_PLUS_TYPE,
                     Sys.DEVICE_FPMIC_TYPE,
                     Sys.DEVICE_FPMICDE_TYPE,
                     Sys.DEVICE_NEXO_ZALROVIO_TYPE
                    Me.countBusZALROVIO += 1
                ' Extensions are numbered in add order. Example: a master model 0 gives 8
                ' channels. The first extension (model 2) gets FlexnetId 2 and
                ' FirstOutputChannelId 9, and the total becomes 16. A second extension gets
                ' FlexnetId 3 and first channel 17.
                Case Sys.DEVICE_NEO_EXTENSION_TYPE,
                     Sys.DEVICE_NEO_EXTENSION_PLUS_TYPE
                    Me.countNEOExtension += 1

                    DirectCast(equipment, NEOExtension).FirstOutputChannelId = Me.countOutputChannels + 1

                    Select Case DirectCast(equipment, NEOExtension).ModelCode
                        ' Model codes 2 and 3 add 8 channels, 4 to 7 add 4, and any other code
                        ' adds none.
                        Case Is = 2, 3
                            countOutputChannels += 8
                        Case 4 To 7
                            countOutputChannels += 4
                    End Select

                    DirectCast(equipment, NEOExtension).FlexnetId = Me.countNEOExtension + 1

                Case Sys.DEVICE_RCP_TYPE
                    Me.countRCP += 1

                Case Sys.DEVICE_PAZC_TYPE
                    Me.countPAZC += 1
            End Select

            ' Only exact NEO and NEOExtension types register an IP; the other device types are not
            ' tracked by IP.
            If equipment.GetType Is GetType(NEO) Then
                Me._equipmentIPs.Add(DirectCast(equipment, NEO).IP, DirectCast(equipment, NEO).IP)
            ElseIf equipment.GetType Is GetType(NEOExtension) Then
                Me._equipmentIPs.Add(DirectCast(equipment, NEOExtension).IP, DirectCast(equipment, NEOExtension).IP)
            End If
            Me._equipment.Add(equipment, equipment.Key)
        End If

    End Sub

    ''' <summary>
    ''' Checks the limits and project-type rules for a device type string without changing state. A
    ''' classic master is refused in a NEO-Plus project and is limited to 1. A Master+ is allowed in
    ''' a classic project only while no master exists, which is how a plus project begins. Any type
    ''' not listed, including DEVICE_ONE_TYPE, is DEVICE_NOT_COMPATIBLE.
    ''' </summary>
    Public Function IsPossibleAddEquipment(ByVal type As String) As ADD_EQUIPMENT_RESULT

        IsPossibleAddEquipment = ADD_EQUIPMENT_RESULT.OK

        Select Case type

            Case Sys.DEVICE_NEO_MASTER_TYPE
                If Me._isNeoPlusProject = True Then
                    IsPossibleAddEquipment = ADD_EQUIPMENT_RESULT.DEVICE_NOT_COMPATIBLE
                Else
                    If Me.countNEOMaster >= Sys.MAX_NEO_MASTER Then
                        IsPossibleAddEquipment = ADD_EQUIPMENT_RESULT.MAX_DEVICES_REACHED
                    End If
                End If

            Case Sys.DEVICE_NEO_MASTER_PLUS_TYPE
                If Me._isNeoPlusProject = True Then
                    ' MAX_NEO_MASTER_PLUS is 2: one main and one backup.
                    If Me.countNEOMaster >= Sys.MAX_NEO_MASTER_PLUS Then
                        IsPossibleAddEquipment = ADD_EQUIPMENT_RESULT.MAX_DEVICES_REACHED
                    End If
                Else
                    If Me.countNEOMaster >= 1 Then
                        IsPossibleAddEquipment = ADD_EQUIPMENT_RESULT.DEVICE_NOT_COMPATIBLE
                    End If
                End If

            Case Sys.DEVICE_FPMIC_TYPE,
                 Sys.DEVICE_MPS_TYPE,
                 Sys.DEVICE_MPS_PLUS_TYPE,
                 Sys.DEVICE_FPMICDE_TYPE,
                 Sys.DEVICE_NEXO_ZALROVIO_TYPE
                ' All five microphone and bus device types share this one counter and the
                ' MAX_BUS_ZALROVIO_V2 limit of 32.
                If Me.countBusZALROVIO >= Sys.MAX_BUS_ZALROVIO_V2 Then
                    IsPossibleAddEquipment = ADD_EQUIPMENT_RESULT.MAX_DEVICES_REACHED
                End If

            ' Both extension types share countNEOExtension and the limit of 127; classic
            ' extensions only fit classic projects and plus extensions only fit plus projects.
            Case Sys.DEVICE_NEO_EXTENSION_TYPE
                If Me._isNeoPlusProject = True Then
                    IsPossibleAddEquipment = ADD_EQUIPMENT_RESULT.DEVICE_NOT_COMPATIBLE
                Else
                    If Me.countNEOExtension >= Sys.MAX_NEO_EXTENSION Then
                        IsPossibleAddEquipment = ADD_EQUIPMENT_RESULT.MAX_DEVICES_REACHED
                    End If
                End If
            Case Sys.DEVICE_NEO_EXTENSION_PLUS_TYPE
                If Me._isNeoPlusProject = True Then
                    If Me.countNEOExtension >= Sys.MAX_NEO_EXTENSION Then
                        IsPossibleAddEquipment = ADD_EQUIPMENT_RESULT.MAX_DEVICES_REACHED
                    End If
                Else
                    IsPossibleAddEquipment = ADD_EQUIPMENT_RESULT.DEVICE_NOT_COMPATIBLE
                End If

            Case Sys.DEVICE_RCP_TYPE
                If Me.countRCP >= Sys.MAX_RCP Then
                    IsPossibleAddEquipment = ADD_EQUIPMENT_RESULT.MAX_DEVICES_REACHED
                End If

            Case Sys.DEVICE_PAZC_TYPE
                If Me.countPAZC >= Sys.MAX_PAZC_DEVS Then
                    IsPossibleAddEquipment = ADD_EQUIPMENT_RESULT.MAX_DEVICES_REACHED
                End If

            Case Else
                IsPossibleAddEquipment = ADD_EQUIPMENT_RESULT.DEVICE_NOT_COMPATIBLE
        End Select

    End Function

    ''' <summary>
    ''' Removes a device by key and keeps counters, numbering and lookup collections consistent. An
    ''' unknown or Nothing key does nothing. Removing a main controller (classic master or
    ''' non-backup Master+) disposes every other device and resets all counters.
    ''' </summary>
    Public Sub removeEquipment(ByVal key As String)

        ' Marks a full project clear, so the id, IP and key collections are emptied at the end.
        Dim controller As Boolean = False

        Dim equip As IEquipment = Me.getEquipment(key)
        If equip IsNot Nothing Then
            Select Case equip.Type
                ' Everything except the master itself is removed and disposed here; the master's
                ' own entry is removed with the common steps below.
                Case Sys.DEVICE_NEO_MASTER_TYPE
                    Me.countNEOMaster = 0
                    Me.countBusZALROVIO = 0
                    Me.countNEOExtension = 0
                    Me.countPAZC = 0
                    Me.countRCP = 0
                    Me.countOutputChannels = 0
                    Me.SysStatus.SysCtrlDefined = False

                    For Each equipo As IEquipment In Me._equipment
                        If equipo.Key <> key Then
                            Me._equipment.Remove(equipo.Key)
                            equipo.Dispose()
                        End If
                    Next

                    Me._sysCtrlMainRef = Nothing
                    Me._sysCtrlBackupRef = Nothing

                    controller = True

                Case Sys.DEVICE_NEO_MASTER_PLUS_TYPE
                    ' Removing the backup only turns master-backup off and frees its slot; the
                    ' main controller and the rest of the project stay.
                    If DirectCast(equip, NEO).IsBackup Then
                        Me._masterBackupEnabled = False
                        Me.SysStatus.SysCtrlBackupDefined = False
                        Me.countNEOMaster -= 1
                        Me._sysCtrlBackupRef = Nothing
                    Else
                        ' Removing the main Master+ also returns the project to classic mode, so a
                        ' classic master can be added afterwards.
                        Me.countNEOMaster = 0
                        Me.countBusZALROVIO = 0
                        Me.countNEOExtension = 0
                        Me.countPAZC = 0
                        Me.countRCP = 0
                        Me.countOutputChannels = 0
                        Me.SysStatus.SysCtrlDefined = False
                        Me._isNeoPlusProject = False
                        Me._masterBackupEnabled = False
                        Me.SysStatus.SysCtrlBackupDefined = False

                        For Each equipo As IEquipment In Me._equipment
                            If equipo.Key <> key Then
                                Me._equipment.Remove(equipo.Key)
                                equipo.Dispose()
                            End If
                        Next

                        Me._sysCtrlMainRef = Nothing
                        Me._sysCtrlBackupRef = Nothing
                        controller = True

                    End If


                Case Sys.DEVICE_FPMIC_TYPE,
                     Sys.DEVICE_MPS_TYPE,
                     Sys.DEVICE_MPS_PLUS_TYPE,
                     Sys.DEVICE_FPMICDE_TYPE,
                     Sys.DEVICE_NEXO_ZALROVIO_TYPE
                    Me.countBusZALROVIO -= 1
                ' Later extensions shift down so FlexnetIds and channel numbers stay contiguous.
                ' Example: extensions with FlexnetIds 2, 3, 4 and first channels 9, 17, 25, each
                ' with 8 outputs. Removing id 3 makes the former id 4 become 3 with first channel
                ' 17, and the total drops by 8.
                Case Sys.DEVICE_NEO_EXTENSION_TYPE,
                     Sys.DEVICE_NEO_EXTENSION_PLUS_TYPE

                    Dim removedFlexnetId As Byte = DirectCast(equip, NEOExtension).FlexnetId
                    Dim removedOutputCount As Integer = DirectCast(equip, NEOExtension).OutputCount

                    Me.countNEOExtension -= 1
                    Me.countOutputChannels -= removedOutputCount

                    For Each equipo As Object In Me._equipment
                        If equipo.GetType Is GetType(NEOExtension) Then
                            If DirectCast(equipo, NEOExtension).FlexnetId > removedFlexnetId Then
                                DirectCast(equipo, NEOExtension).FlexnetId -= 1
                                DirectCast(equipo, NEOExtension).FirstOutputChannelId -= removedOutputCount
                            End If
                        End If
                    Next

                Case Sys.DEVICE_RCP_TYPE
                    Me.countRCP -= 1
                Case Sys.DEVICE_PAZC_TYPE
                    Me.countPAZC -= 1
            End Select

            Me._equipment.Remove(key)
            Me._keys.Remove(key)
            ' Ids are stored under their string form, as done in getNewEquipmentId.
            Me._equipmentIds.Remove(equip.Id.ToString)

            ' A cleared project empties all lookup collections. Otherwise only a backup NEO or an
            ' extension releases its IP here.
            If equip.GetType Is GetType(NEO) Then
                If controller = True Then
                    Me._equipmentIds.Clear()
                    Me._equipmentIPs.Clear()
                    Me._keys.Clear()
                End If
                If DirectCast(equip, NEO).IsBackup Then
                    Me.removeEquipmentIP(DirectCast(equip, NEO).IP)
                End If
            ElseIf equip.GetType() Is GetType(NEOExtension) Then

                Me.removeEquipmentIP(DirectCast(equip, NEOExtension).IP)

            End If


            ' Disposed last, after every collection has let go of it.
            equip.Dispose()

        End If

    End Sub

    ''' <summary>
    ''' Removes the first extension whose FlexnetId equals fId; ids below 2 are ignored because
    ''' extension numbering starts at 2. Collection indexes are 1-based.
    ''' </summary>
    Public Sub removeEquipmentByFlexnetId(ByVal fId As Byte)

        If Me._equipment Is Nothing Then Exit Sub
        If fId < 2 Then Exit Sub
        If Me._equipment.Count <= 0 Then Exit Sub

        Dim indx As Integer
        For indx = 1 To Me._equipment.Count
            If (Me._equipment.Item(indx).Type = Sys.DEVICE_NEO_EXTENSION_TYPE) OrElse (Me._equipment.Item(indx).Type = Sys.DEVICE_NEO_EXTENSION_PLUS_TYPE) Then
                If CType(Me.Equipment.Item(indx), NEOExtension).FlexnetId = fId Then
                    Me.removeEquipment(CType(Me.Equipment.Item(indx), NEOExtension).Key)
                    Exit For
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Sorts the caller's array in place, then collects all matching keys before removing any.
    ''' removeEquipment renumbers later extensions, so collecting first ensures each target is
    ''' chosen by the id it had on entry.
    ''' </summary>
    Public Sub removeEquipmentByFlexnetId(ByVal fId As Byte())

        If Me._equipment Is Nothing Then Exit Sub
        Dim removeKeys(-1) As String

        If fId Is Nothing OrElse fId.Length = 0 Then Exit Sub
        Array.Sort(fId)

        For Each item As Object In Me._equipment
            If item.GetType Is GetType(NEOExtension) Then
                If Array.IndexOf(fId, DirectCast(item, NEOExtension).FlexnetId) >= 0 Then
                    ' Grows the key array by one slot for each match.
                    ReDim Preserve removeKeys(removeKeys.Length)
                    removeKeys(removeKeys.Length - 1) = DirectCast(item, NEOExtension).Key
                End If
            End If
        Next

        For indx As Integer = 0 To removeKeys.Length - 1
            Me.removeEquipment(removeKeys(indx))
        Next

    End Sub

    ''' <summary>
    ''' Removes every extension whose FlexnetId is fId or higher, walking backward so the indexes
    ''' still to visit are not shifted by a removal. Example: extensions 2 to 5 (count 4) and fId 4.
    ''' Removing id 5 leaves count 3, and 4 &gt; 4 fails, so the walk goes on. Removing id 4 leaves
    ''' count 2, then 4 &gt; 3 ends it.
    ''' </summary>
    Public Sub removeEquipmentFromFlexnetId(ByVal fId As Byte)

        If Me._equipment Is Nothing Then Exit Sub
        If fId < 2 Then Exit Sub
        If Me._equipment.Count <= 0 Then Exit Sub

        Dim indx As Integer
        For indx = Me._equipment.Count To 1 Step -1
            ' The highest FlexnetId in use is count + 1, so once fId exceeds it nothing is left to
            ' remove.
            If fId > Me.FlexnetEquipmentCount + 1 Then Exit For
            If (Me._equipment.Item(indx).Type = Sys.DEVICE_NEO_EXTENSION_TYPE) OrElse (Me._equipment.Item(indx).Type = Sys.DEVICE_NEO_EXTENSION_PLUS_TYPE) Then
                If CType(Me.Equipment.Item(indx), NEOExtension).FlexnetId >= fId Then
                    Me.removeEquipment(CType(Me.Equipment.Item(indx), NEOExtension).Key)
                End If
            End If
        Next

    End Sub


    ''' <summary>
    ''' Collection keys cannot be changed in place, so the collection is rebuilt in the same order
    ''' with the renamed key. If newKey already belongs to another device, nCollection.Add raises an
    ''' error.
    ''' </summary>
    Public Sub replaceEquipmentKey(ByVal oldKey As String, ByVal newKey As String)

        Dim nCollection As Collection = New Collection
        For Each obj As IEquipment In Me._equipment
            If obj.Key = oldKey Then
                If Me._keys.Contains(oldKey) Then Me._keys.Remove(oldKey)
                obj.Key = newKey
                If Not Me._keys.Contains(newKey) Then Me._keys.Add(newKey, newKey)
            End If
            nCollection.Add(obj, obj.Key)
        Next

        Me._equipment = nCollection

    End Sub

    ''' <summary>
    ''' Returns Nothing for a Nothing or unknown key rather than raising an error.
    ''' </summary>
    Public Function getEquipment(ByVal key As String) As IEquipment

        If key Is Nothing Then
            getEquipment = Nothing
        ElseIf Me._equipment.Contains(key) Then
            Return DirectCast(Me._equipment.Item(key), IEquipment)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Returns a controller reference. In a classic project it is always the main one, or Nothing
    ''' for BACKUP_CONTROLLER. In a NEO-Plus project it returns Nothing until a main reference
    ''' exists. The plus and work-mode checks read General.Sistema, not this instance.
    ''' </summary>
    Public Function getEquipmentNEO(Optional ByVal whichOne As SYSCTRL_SELECTION = SYSCTRL_SELECTION.ACTIVE_CONTROLLER) As NEO

        If Not Me._equipment Is Nothing Then
            If General.Sistema.isNeoPlusProject Then
                If Me._equipment.Count > 0 Then
                    If Me._sysCtrlMainRef IsNot Nothing Then
                        Select Case whichOne
                            Case SYSCTRL_SELECTION.MAIN_CONTROLLER
                                Return Me._sysCtrlMainRef
                            Case SYSCTRL_SELECTION.BACKUP_CONTROLLER
                                Return Me._sysCtrlBackupRef
                            Case SYSCTRL_SELECTION.ACTIVE_CONTROLLER
                                ' Offline there is no live state, so the main controller is
                                ' chosen.
                                If General.Sistema.WorkMode = WorkingMode.Offline Then
                                    Return Me._sysCtrlMainRef
                                Else
                                    ' Online, the main is preferred while connected, unless
                                    ' master-backup is enabled in its configuration and it reports
                                    ' hibernation.
                                    If Me._sysCtrlMainRef.DLLReference.Connected Then
                                        If Not Me._sysCtrlMainRef.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable Then
                                            Return Me._sysCtrlMainRef
                                        Else
                                            If (Not Me._sysCtrlMainRef.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.modeHibernationActive) Then
                                                Return Me._sysCtrlMainRef
                                            End If
                                        End If
                                    End If

                                    ' Then the backup decides. If it is connected with
                                    ' master-backup disabled in its configuration, the main is
                                    ' returned. If not hibernating, the backup is returned. If
                                    ' hibernating, the main is returned when connected, else the
                                    ' backup. A missing or disconnected backup falls back to the
                                    ' main.
                                    If Me._sysCtrlBackupRef IsNot Nothing Then
                                        If Me._sysCtrlBackupRef.DLLReference.Connected Then
                                            If Not Me._sysCtrlBackupRef.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable Then
                                                Return Me._sysCtrlMainRef
                                            Else
                                                If Not Me._sysCtrlBackupRef.DLLReference.NeoConfig.deviceInfo.masterBkpConfig.modeHibernationActive Then
                                                    Return Me._sysCtrlBackupRef
                                                Else
                                                    If Me._sysCtrlMainRef.DLLReference.Connected Then
                                                        Return Me._sysCtrlMainRef
                                                    Else
                                                        Return Me._sysCtrlBackupRef
                                                    End If
                                                End If
                                            End If
                                        Else
                                            Return Me._sysCtrlMainRef
                                        End If
                                    Else
                                        Return Me._sysCtrlMainRef
                                    End If
                                End If

                        End Select
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If
            Else
                If whichOne = SYSCTRL_SELECTION.BACKUP_CONTROLLER Then Return Nothing
                Return Me._sysCtrlMainRef
            End If
        Else
            Return Nothing
        End If


    End Function

    ''' <summary>
    ''' Finds an extension by FlexnetId with a linear 1-based scan; ids below 2 or no match return
    ''' Nothing.
    ''' </summary>
    Public Function getEquipmentNEOextensionByFlexnetId(ByVal fId As Byte) As NEOExtension

        If Not Me._equipment Is Nothing Then
            If fId < 2 Then Return Nothing

            If Me._equipment.Count > 0 Then
                For indx As Integer = 1 To Me._equipment.Count
                    If (Me._equipment.Item(indx).Type = Sys.DEVICE_NEO_EXTENSION_TYPE) OrElse (Me._equipment.Item(indx).Type = Sys.DEVICE_NEO_EXTENSION_PLUS_TYPE) Then
                        If CType(Me.Equipment.Item(indx), NEOExtension).FlexnetId = fId Then
                            Return CType(Me._equipment.Item(indx), NEOExtension)
                        End If

                    End If
                Next
            End If
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns False and leaves the collection unchanged when the key is already present.
    ''' </summary>
    Public Function addKey(ByVal key As String) As Boolean
        If Me._keys.Contains(key) Then
            Return False
        Else
            Me._keys.Add(key, key)
            Return True
        End If
    End Function

    Public Sub removeKey(ByVal key As String)
        If Me._keys.Contains(key) Then Me._keys.Remove(key)
    End Sub

    ''' <summary>
    ''' Builds a display name from the id padded to four digits and the device's product name.
    ''' Example: id 7 of type "mpsmic" gives "0007 MPS8Z". Types without a case, such as "rcp", use
    ''' the raw type string: "0012 rcp".
    ''' </summary>
    Public Function getOrdinalNameEquipment(ByVal type As String, ByVal id As Integer) As String

        Static count As Integer = Me._equipment.Count

        getOrdinalNameEquipment = String.Empty
        Dim name As String

        count += 1

        Select Case type

            Case Sys.DEVICE_NEO_MASTER_TYPE
                name = Sys.DEVICE_NEO_MASTER_NAME
            Case Sys.DEVICE_NEO_MASTER_PLUS_TYPE
                name = Sys.DEVICE_NEO_MASTER_PLUS_NAME
            Case Sys.DEVICE_NEO_EXTENSION_TYPE
                name = Sys.DEVICE_NEO_EXTENSION_NAME
            Case Sys.DEVICE_NEO_EXTENSION_PLUS_TYPE
                name = Sys.DEVICE_NEO_EXTENSION_PLUS_NAME
            Case Sys.DEVICE_MPS_TYPE
                name = Sys.DEVICE_MPS8Z_NAME
            Case Sys.DEVICE_MPS_PLUS_TYPE
                name = Sys.DEVICE_MPS8Z_PLUS_NAME
            Case Sys.DEVICE_FPMIC_TYPE
                name = Sys.DEVICE_FPMIC_NAME
            Case Sys.DEVICE_FPMICDE_TYPE
                name = Sys.DEVICE_FPMICDE_NAME

            Case Sys.DEVICE_PAZC_TYPE
                name = Sys.DEVICE_PAZC_NAME

            Case Else
                name = type
        End Select

        Return id.ToString("0000") & " " & name

    End Function

    ''' <summary>
    ''' The Static counter lives per instance. It is seeded once, on the first call, from the active
    ''' controller's zone count (0 without one), then incremented on every call. Example: 5 zones
    ''' give "0006 " plus the Zona resource, then "0007 ...". Later zone changes do not reseed it.
    ''' </summary>
    Public Function getOrdinalNameZone() As String

        Static count As Integer = -1

        If count < 0 Then
            If Me.getEquipmentNEO IsNot Nothing Then
                count = Me.getEquipmentNEO.GetNumZones()
            Else
                count = 0
            End If
        End If

        count += 1

        Return count.ToString("0000") & " " & My.Resources.StringResources.Zona

    End Function

    ''' <summary>
    ''' Returns the smallest positive id not in _equipmentIds and reserves it at once, so repeated
    ''' calls give distinct ids. Example: ids 1, 2 and 4 in use give 3. With no equipment the search
    ''' is skipped and 1 is used.
    ''' </summary>
    Public Function getNewEquipmentId() As Integer
        Dim id As Integer = 1
        If Me._equipment.Count > 0 Then
            While Me._equipmentIds.Contains(id.ToString)
                id += 1
            End While
        End If
        Me._equipmentIds.Add(id, id.ToString)

        Return id

    End Function

    Public Sub removeEquipmentId(ByVal id As Object)
        If Me._equipmentIds.Contains(id) Then
            Me._equipmentIds.Remove(id.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Ignores an unknown IP or a missing collection.
    ''' </summary>
    Public Sub removeEquipmentIP(ByVal ip As String)
        If Not Me._equipmentIPs Is Nothing Then
            If Me._equipmentIPs.Contains(ip) Then
                Me._equipmentIPs.Remove(ip)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False and changes nothing when the IP is already registered.
    ''' </summary>
    Public Function addEquipmentIP(ByVal ip As String) As Boolean
        If Me._equipmentIPs.Contains(ip) Then
            Return False
        Else
            Me._equipmentIPs.Add(ip, ip)
            Return True
        End If
    End Function

    ''' <summary>
    ''' True si ningún equipo del proyecto tiene registrada esa IP.
    ''' </summary>
    Public Function fbFreeIP(ByVal ip As String) As Boolean
        ' A Nothing or empty IP always counts as free.
        Return String.IsNullOrEmpty(ip) OrElse Not Me._equipmentIPs.Contains(ip)
    End Function

    ''' <summary>
    ''' True si ningún equipo del proyecto tiene esa clave.
    ''' </summary>
    Public Function fbFreeKey(ByVal key As String) As Boolean
        ' Relies on getEquipment returning Nothing for a Nothing or unknown key.
        Return Me.getEquipment(key) Is Nothing
    End Function

    Public Sub pRaiseOnDate()
        RaiseEvent evSystemOnDate()
    End Sub

    ''' <summary>
    ''' Declared without a return type, so it returns Object. The result is True only when a backup
    ''' controller exists and its Key equals key; any exception, such as no controllers yet, gives
    ''' False.
    ''' </summary>
    Public Function fbKeyIsFromNeoPlusBackup(ByVal key As String)

        Dim backup As NEO

        Try

            backup = Me.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
            If backup Is Nothing Then Return False

            If backup.Key = key Then Return True

        Catch ex As Exception

            Return False

        End Try

        Return False

    End Function

#End Region

    Structure systemStatus
        ''' <summary>
        ''' Variável declarada se tiver um Neo-Master (ou Neo-Master+)
        ''' </summary>
        Dim SysCtrlDefined As Boolean

        ''' <summary>
        ''' Variável que indica se já foi estabelecido o enlace FIP entre o NeoConfig e o Ctrl
        ''' </summary>
        Dim SysCtrlAttached As Boolean

        ''' <summary>
        ''' Variável que indica se já está conectado com o NEO
        ''' </summary>
        Dim SysCtrlLinked As Boolean

        ''' <summary>
        ''' Variável que indica se o equipamento está online na comunicação FIP
        ''' </summary>
        Dim SysCtrlOnline As Boolean

        ''' <summary>
        ''' Variável que indica se o NeoConfig está atualizado com a Ctrl
        ''' </summary>
        Dim SysCtrlOnDate As Boolean

        Dim SysCtrlActive As Boolean

        ''' <summary>
        ''' Variável declarada se tiver um Neo-Master de Backup
        ''' </summary>
        Dim SysCtrlBackupDefined As Boolean

        ''' <summary>
        ''' Variável que indica se já foi estabelecido o enlace FIP entre o NeoConfig e o Ctrl de Backup
        ''' </summary>
        Dim SysCtrlBackupAttached As Boolean

        ''' <summary>
        ''' Variável que indica se já está conectado com o Ctrl de Backup
        ''' </summary>
        Dim SysCtrlBackupLinked As Boolean

        ''' <summary>
        ''' Variável que indica se o equipamento está online na comunicação FIP
        ''' </summary>
        Dim SysCtrlBackupOnline As Boolean

        ''' <summary>
        ''' Variável que indica se o NeoConfig está atualizado com a Ctrl de Backup
        ''' </summary>
        Dim SysCtrlBackupOnDate As Boolean

        Dim SysCtrlBackupActive As Boolean

        Dim SysEmg As Boolean
        Dim SysFlt As Boolean
        Dim SysDis As Boolean
        Dim SysUpdating As Boolean
        Dim SysAudioUpload As Boolean

        Dim SIMEcontrol As Boolean

    End Structure

End Class

#Region "Constants"

Partial Public Class Sys

    ''' <summary>
    ''' Type strings matched by the Select Case blocks in this class; IEquipment.Type must equal one
    ''' of them exactly.
    ''' </summary>
    Public Const DEVICE_NEO_MASTER_TYPE = "neomaster"
    Public Const DEVICE_NEO_MASTER_PLUS_TYPE = "neomasterplus"
    Public Const DEVICE_NEO_EXTENSION_TYPE = "neoextension"
    Public Const DEVICE_NEO_EXTENSION_PLUS_TYPE = "neoextensionplus"
    Public Const DEVICE_MPS_TYPE = "mpsmic"
    Public Const DEVICE_MPS_PLUS_TYPE = "mpsmicplus"
    Public Const DEVICE_FPMIC_TYPE = "vapmic"
    Public Const DEVICE_FPMICDE_TYPE = "vapdemic"
    Public Const DEVICE_ONE_TYPE = "one"
    Public Const DEVICE_NEXO_ZALROVIO_TYPE = "nexoacsi"
    Public Const DEVICE_RCP_TYPE = "rcp"
    Public Const DEVICE_PAZC_TYPE = "pazc"

    ''' <summary>
    ''' Product names used by getOrdinalNameEquipment.
    ''' </summary>
    Public Const DEVICE_NEO_MASTER_NAME = "NEO-Master"
    Public Const DEVICE_NEO_MASTER_PLUS_NAME = "NEO-Master+"
    Public Const DEVICE_NEO_EXTENSION_NAME = "NEO-Extension"
    Public Const DEVICE_NEO_EXTENSION_PLUS_NAME = "NEO-Extension+"
    Public Const DEVICE_MPS8Z_NAME = "MPS8Z"
    Public Const DEVICE_MPS8Z_PLUS_NAME = "MPS8Z+"
    Public Const DEVICE_FPMIC_NAME = "VAP1"
    Public Const DEVICE_FPMICDE_NAME = "VAP1DE"

    Public Const DEVICE_RCP_NAME = "RCP"
    Public Const DEVICE_PAZC_NAME = "VCC-64"

    ''' <summary>
    ''' Limits enforced by IsPossibleAddEquipment; the counters compared against them are checked
    ''' before incrementing, so they never pass these values through addEquipment.
    ''' </summary>
    Public Const MAX_NEO_MASTER = 1
    Public Const MAX_NEO_MASTER_PLUS = 2
    Public Const MAX_NEO_EXTENSION = 127
    Public Const MAX_RCP = 127

    ''' <summary>
    ''' IsPossibleAddEquipment checks MAX_BUS_ZALROVIO_V2, not this value.
    ''' </summary>
    Public Const MAX_BUS_ZALROVIO As UShort = 8
    Public Const MAX_BUS_ZALROVIO_V2 As UShort = 32
    Public Const MAX_BUS_ZALROVIO_V2_BUTTONS As UShort = 64

    ''' <summary>
    ''' Limit for the counter of DEVICE_PAZC_TYPE devices.
    ''' </summary>
    Public Const MAX_PAZC_DEVS = 8

    Public Const MIN_GAIN = -100
    Public Const MAX_GAIN = 0

    ''' <summary>
    ''' Fuente de audio asignada a una zona (zm.zones().source): 0 ninguna, 1 a 100 las entradas
    ''' locales y Cobranet/AES67 por su id, y desde 101 las fuentes de sistema. Todo valor desde
    ''' ZALROVIO_CONTACT_BY_CODE_1 es un contacto ZALROVIO.
    ''' </summary>
    Enum ZONE_SOURCE_TYPE
        NONE = 0
        EMERGENCY = 101
        INTERNAL = 102
        INTERNAL_VA = 103
        IP = 104
        ZALROVIO_CONTACT_BY_CODE_1 = 105
    End Enum

End Class

#End Region
