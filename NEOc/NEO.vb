' Represents one system controller as a piece of equipment the application manages. It wraps a
' NEO240EN library object that is created in the constructor, recreated by SetOnline or SetOffline
' when missing, and closed on a background thread by Dispose. Besides identity and network
' settings edited through the property grid, it keeps two address tables: 32 ZALROVIO bus slots
' addressed 1 to 32, and 8 PAZC channel slots addressed 0 to 7, each holding the key of the device
' attached there. Setting IP while offline makes the library connect, either to the eCloud
' endpoint or to the device on port 60000. Library data events are forwarded to
' General.Sistema.pRaiseOnDate.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Xml.Serialization
Imports MELDAREL.Device

<Serializable()> _
Public Class NEO
    Implements IEquipment
    Implements IeCloudEquipment

    ' *************************************************************************************************
#Region "CONSTANTES"
    ' *************************************************************************************************

    Public Const NUM_MAX_GPIO As Integer = 14
    ''' <summary>
    ''' Sizes _pazcDevs and bounds every PAZC address check, so PAZC addresses run from 0 to 7.
    ''' </summary>
    Public Const NUM_MAX_CHANNELS As Integer = 8
    Public Const NUM_MAX_ZONES As Integer = 1024
    Public Const NUM_MAX_SOURCES As Integer = 5

#End Region

    ' *************************************************************************************************
#Region "Declarations"
    ' *************************************************************************************************

    Public Const NEO_PORT As Integer = 60000

    ''' <summary>
    ''' Sort keys for the property-grid categories; each JdCategory attribute below passes one with
    ''' the category name, so Informacion (1) is placed before Red (2).
    ''' </summary>
    Private Const CATEGORY_ORDER_INFORMACION As Integer = 1
    Private Const CATEGORY_ORDER_RED As Integer = 2
    Private Const CATEGORY_ORDER_CANALES As Integer = 3
    Private Const CATEGORY_ORDER_FUENTES As Integer = 4
    Private Const CATEGORY_ORDER_GPIO As Integer = 5

    Private _id As Integer = 0
    Private _key As String = String.Empty
    ''' <summary>
    ''' Type string reported through IEquipment; the constructor switches it to the plus variant
    ''' when isNeoPlus is set.
    ''' </summary>
    Private _type As String = "neomaster"
    Private _name As String = String.Empty
    ''' <summary>
    ''' Default model name and code, replaced in the constructor by the model it settles on.
    ''' </summary>
    Private _model As String = NEO240EN.NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060.ToString
    Private _modelCode As NEO240EN.NEO_DEVICE_MODELS = NEO240EN.NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060
    Private _description As String = String.Empty
    Private _ip As Net.IPAddress = New Net.IPAddress(0) ' IPAddress.Any no es serializable en Mono
    Private _mask As Net.IPAddress = New Net.IPAddress(0)
    Private _gateway As Net.IPAddress = New Net.IPAddress(0)
    ''' <summary>
    ''' Holds the enum's default value until SetOnline or SetOffline runs; the IP, Mask and Gateway
    ''' setters branch on it.
    ''' </summary>
    Private _workingMode As Sys.WorkingMode
    Private _numOutputChannels As Integer
    Private _linked As Boolean = False
    ''' <summary>
    ''' One slot per ZALROVIO bus address: slot i holds the key of the device at address i + 1, or
    ''' Nothing when that address is free, so 32 slots give addresses 1 to 32.
    ''' </summary>
    Private _zalrovioBus As String() = New String(31) {}
    ''' <summary>
    ''' One slot per output channel, indexed directly by the PAZC address 0 to 7; Nothing marks a
    ''' free channel.
    ''' </summary>
    Private _pazcDevs As String() = New String(NEO.NUM_MAX_CHANNELS - 1) {}
    ''' <summary>
    ''' Library object that talks to the device; although declared WithEvents, its data_On_Date
    ''' event is wired with AddHandler wherever the object is created or restored.
    ''' </summary>
    Private WithEvents _neo As NEO240EN
    ''' <summary>
    ''' Guards Dispose so the library object is closed at most once.
    ''' </summary>
    Private _disposed As Boolean = False
    <NonSerialized()> Private _connectionTag As String = Nothing

    ''' <summary>
    ''' These eCloud settings are not serialized either, so a restored object comes back with eCloud
    ''' off, port 0 and address Nothing rather than these initial values; the offline IP setter
    ''' reads all three to choose where to connect.
    ''' </summary>
    <NonSerialized()> Private _eCloudEnabled As Boolean = False
    <NonSerialized()> Private _eCloudPort As Integer = 0
    <NonSerialized()> Private _eCloudAddress As String = "127.0.0.1"
    Private _isNeoPlus As Boolean = False
    Private _isBackup As Boolean = False
    Private _meldarelModelCode As NEO240EN.MELDAREL_DEVICE_MODELS = CType(3, NEO240EN.MELDAREL_DEVICE_MODELS)

#End Region

    ' *************************************************************************************************
#Region "Constructors"
    ' *************************************************************************************************

    Public Sub New(Optional ByVal model As NEO240EN.NEO_DEVICE_MODELS = NEO240EN.NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060, Optional tag As String = Nothing, Optional isNeoPlus As Boolean = False)
        _connectionTag = tag

        ' Only SYSTEM_CONTROLLER_8060 and its stand-alone model are kept. Any other model is replaced by SYSTEM_CONTROLLER_8060
        ' before the name, the code and the library object are built from it. Both give 8
        ' output channels.
        Select Case model
            Case NEO240EN.NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060, NEO240EN.NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060_STAND_ALONE
                _numOutputChannels = 8
            Case Else
                model = NEO240EN.NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060
                _numOutputChannels = 8
        End Select

        _model = model.ToString
        _modelCode = model

        _isNeoPlus = isNeoPlus

        ' A plus device gets "+" on its model name and a separate type string; e.g.
        ' SYSTEM_CONTROLLER_8060 with isNeoPlus gives Model "SYSTEM_CONTROLLER_8060+" and Type
        ' "neomasterplus".
        If _isNeoPlus Then
            _model &= "+"
            _type = "neomasterplus"
        End If

        ' A fresh key and a new equipment id come from the shared system state, so each
        ' construction gets its own identity; the Name setter's duplicate check skips this object
        ' by that key.
        Me.Key = General.GenerateKey()
        Me.Id = General.Sistema.getNewEquipmentId()

        ' Every bus slot and channel starts as Nothing, which the free-address queries treat as
        ' unused.
        For i As Int32 = 0 To 31
            _zalrovioBus(i) = Nothing
        Next

        For i As Int32 = 0 To NUM_MAX_CHANNELS - 1
            _pazcDevs(i) = Nothing
        Next

        ' The library object is built with the settled model, not the argument as passed, and its
        ' data event is forwarded to the system.
        If _neo Is Nothing Then
            _neo = New MELDAREL.Device.NEO240EN(model, isNeoPlus)
            AddHandler _neo.data_On_Date, AddressOf _neo_data_On_Date
        End If

        ' Automatic time update in the library starts disabled; the offline IP setter disables it
        ' again before each connect.
        _neo.foSetTimeAutoUpdateEnable(False)

    End Sub

#End Region

    ' *************************************************************************************************
#Region "Dispose"
    ' *************************************************************************************************

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Does the work in Dispose(True), then tells the GC that no finalizer call is needed.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ' *************************************************************************************************
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        ' Repeat calls do nothing because of _disposed, and a call with disposing False does
        ' nothing at all.
        If Not Me._disposed Then
            If disposing Then
                ' release unmanaged resources
                Me._disposed = True

                ' After this the bus table is Nothing, so the ZALROVIO address methods must not be
                ' called on a disposed object.
                If _zalrovioBus IsNot Nothing Then
                    For i As Int32 = 0 To 31
                        _zalrovioBus(i) = Nothing
                    Next
                    _zalrovioBus = Nothing
                End If

                If Me._neo IsNot Nothing Then
                    ' pClose runs on a new thread that is not joined, so Dispose returns without
                    ' waiting for the library to close.
                    Dim thread As New System.Threading.Thread(AddressOf thrCloseNeo)
                    thread.Start()
                End If
            End If
        End If

    End Sub
    ' *************************************************************************************************
    Private Sub thrCloseNeo()
        ' Runs on the thread started by Dispose and reads _neo there, after Dispose has returned.
        _neo.pClose()
    End Sub

#End Region
    ' *************************************************************************************************
#Region "Deserialization"
    ' *************************************************************************************************

    <OnDeserialized()> Friend Sub OnDeserializedMethod(ByVal context As StreamingContext)
        ' Brings the bus table back to 32 slots after deserialization: a Nothing array becomes 32
        ' empty slots, a shorter one is padded with Nothing and a longer one is cut to 32, keeping
        ' the keys already stored.
        ReDim Preserve _zalrovioBus(31)

        ' Re-wires the library's data event to the forwarder, as the constructor does for a new
        ' object.
        If Me._neo IsNot Nothing Then
            AddHandler Me._neo.data_On_Date, AddressOf _neo_data_On_Date
        End If

    End Sub

#End Region

    ' *************************************************************************************************
#Region "Public Functions"
    ' *************************************************************************************************
    Public Sub SetOnline() Implements IEquipment.SetOnline

        ' Creates the library object only when it is missing, from the stored code and plus flag.
        ' Neither this nor SetOffline connects or disconnects; they only set the mode flag that
        ' the network setters check.
        If _neo Is Nothing Then
            _neo = New MELDAREL.Device.NEO240EN(_modelCode, _isNeoPlus)
            AddHandler _neo.data_On_Date, AddressOf _neo_data_On_Date
        End If

        _workingMode = Sys.WorkingMode.Online

    End Sub
    ' *************************************************************************************************
    Public Sub SetOffline() Implements IEquipment.SetOffline

        If _neo Is Nothing Then
            _neo = New MELDAREL.Device.NEO240EN(_modelCode, _isNeoPlus)
            AddHandler _neo.data_On_Date, AddressOf _neo_data_On_Date
        End If

        _workingMode = Sys.WorkingMode.Offline

    End Sub

    Public Function GetWorkingMode() As Sys.WorkingMode Implements IEquipment.GetWorkingMode

        Return _workingMode

    End Function
    ' *************************************************************************************************
    Public Function GetNumZones() As Integer

        ' Counts the zones in the library's stored configuration, giving 0 when that zone list is
        ' Nothing; _neo must already exist.
        If _neo.NeoConfig.zm.zones IsNot Nothing Then
            Return _neo.NeoConfig.zm.zones.Count
        Else
            Return 0
        End If

    End Function
    ' *************************************************************************************************
    Public Function AddACSIdevice(ByVal key As String, ByVal dir As Byte) As Boolean

        AddACSIdevice = False

        ' Bus addresses are 1-based: address 5 is stored in slot 4. An address of 0 or above 32
        ' returns False, and an occupied slot is overwritten without a check.
        If dir > 0 And dir <= 32 Then
            _zalrovioBus(dir - 1) = key
            AddACSIdevice = True
        End If

    End Function
    ' *************************************************************************************************
    Public Function RemoveACSIdeviceByDir(ByVal dir As Byte) As Boolean

        RemoveACSIdeviceByDir = False

        ' Same 1 to 32 range as AddACSIdevice; clearing a slot that is already free still returns
        ' True.
        If dir > 0 And dir <= 32 Then
            _zalrovioBus(dir - 1) = Nothing
            RemoveACSIdeviceByDir = True
        End If

    End Function
    ' *************************************************************************************************
    Public Function RemoveACSIdeviceByKey(ByVal key As String) As Boolean

        RemoveACSIdeviceByKey = False

        ' Clears only the first slot holding the key and returns True; False when no slot matches.
        For i As Int32 = 0 To 31
            If _zalrovioBus(i) = key Then
                _zalrovioBus(i) = Nothing
                RemoveACSIdeviceByKey = True
                Exit For
            End If
        Next

    End Function
    ' *************************************************************************************************
    Public Function ReplaceACSIdeviceKey(ByVal oldkey As String, ByVal newkey As String) As Boolean

        ReplaceACSIdeviceKey = False

        ' Only the first slot holding oldkey changes, so the device keeps its address under the
        ' new key.
        For i As Int32 = 0 To 31
            If _zalrovioBus(i) = oldkey Then
                _zalrovioBus(i) = newkey
                ReplaceACSIdeviceKey = True
                Exit For
            End If
        Next

    End Function
    ' *************************************************************************************************
    Public Function fbACSIdirIsFree(ByVal dir As Byte) As Boolean

        fbACSIdirIsFree = False

        ' True only for an address from 1 to 32 whose slot is Nothing; out-of-range addresses
        ' count as not free.
        If dir > 0 And dir <= 32 Then
            If _zalrovioBus(dir - 1) Is Nothing Then
                fbACSIdirIsFree = True
            End If
        End If

    End Function
    ' *************************************************************************************************
    Public Function GetFreeACSIadrresses() As Byte()

        Dim addresses As Byte() = {}
        Dim counter As Byte = 0

        ' Grows the result by one element per free slot and stores the 1-based address; e.g. with
        ' slots 0 and 2 free the result is {1, 3}. With every slot used it stays an empty array.
        For i As Int32 = 0 To 31
            If _zalrovioBus(i) Is Nothing Then
                ReDim Preserve addresses(counter)
                addresses(counter) = i + 1
                counter += 1
            End If
        Next

        Return addresses

    End Function
    ' *************************************************************************************************
    Public Function GetZALROVIOKeyByAddress(ByVal dir As Byte) As String

        ' Returns the key at a 1-based address, or Nothing both for a free address and for one
        ' outside 1 to 32.
        If dir > 0 And dir <= 32 Then
            Return _zalrovioBus(dir - 1)
        Else
            Return Nothing
        End If

    End Function
    ' *************************************************************************************************
    Public Function GetZALROVIOAddressByKey(ByVal key As String) As Byte

        ' Returns the 1-based address of the first slot holding the key; 0 means not found, since
        ' 0 is never a valid bus address.
        For i As Int32 = 0 To 31
            If _zalrovioBus(i) = key Then
                Return i + 1
            End If
        Next

        Return 0

    End Function
    ' *************************************************************************************************
    Public Function IsZALROVIO() As Boolean Implements IEquipment.IsZALROVIO

        ' Answers False for every instance of this class.
        Return False

    End Function
    ' *************************************************************************************************
    Public Function AddPAZCdevice(ByVal key As String, ByVal dir As Byte) As Boolean

        AddPAZCdevice = False

        ' PAZC addresses are 0-based channel numbers; a Byte cannot be negative, so values 0 to 7
        ' are accepted and 8 or more return False. An occupied channel is overwritten.
        If dir >= 0 And dir < NUM_MAX_CHANNELS Then
            _pazcDevs(dir) = key
            AddPAZCdevice = True
        End If

    End Function
    ' *************************************************************************************************
    Public Function RemovePAZCdeviceByAddress(ByVal dir As Byte) As Boolean

        RemovePAZCdeviceByAddress = False

        ' Accepts the same 0 to 7 range; clearing a channel that is already free still returns
        ' True.
        If dir >= 0 And dir < NUM_MAX_CHANNELS Then
            _pazcDevs(dir) = Nothing
            RemovePAZCdeviceByAddress = True
        End If

    End Function
    ' *************************************************************************************************
    Public Function RemovePAZCdeviceByKey(ByVal key As String) As Boolean

        RemovePAZCdeviceByKey = False

        ' Frees only the first channel holding the key.
        For i As Int32 = 0 To NEO.NUM_MAX_CHANNELS - 1
            If _pazcDevs(i) = key Then
                _pazcDevs(i) = Nothing
                RemovePAZCdeviceByKey = True
                Exit For
            End If
        Next

    End Function
    ' *************************************************************************************************
    Public Function ReplacePAZCdeviceKey(ByVal oldkey As String, ByVal newkey As String) As Boolean

        ReplacePAZCdeviceKey = False

        ' Renames only the first matching channel; False when oldkey is on no channel.
        For i As Int32 = 0 To NEO.NUM_MAX_CHANNELS - 1
            If _pazcDevs(i) = oldkey Then
                _pazcDevs(i) = newkey
                ReplacePAZCdeviceKey = True
                Exit For
            End If
        Next

    End Function
    ' *************************************************************************************************
    Public Function PAZCdirIsFree(ByVal dir As Byte) As Boolean

        PAZCdirIsFree = False

        ' True for a channel from 0 to 7 that holds Nothing; False otherwise, including out of
        ' range.
        If dir >= 0 And dir < NEO.NUM_MAX_CHANNELS Then
            If _pazcDevs(dir) Is Nothing Then
                PAZCdirIsFree = True
            End If
        End If
    End Function
    ' *************************************************************************************************
    Public Function GetPAZCKeyByAddress(ByVal dir As Byte) As String
        ' Nothing both for a free channel and for an out-of-range address.
        If dir >= 0 And dir < NEO.NUM_MAX_CHANNELS Then
            Return _pazcDevs(dir)
        Else
            Return Nothing
        End If
    End Function
    ' *************************************************************************************************
    Public Function GetPAZCAddressByKey(ByVal key As String) As SByte

        ' Returns the 0-based channel of the first match; -1 means not found, which the signed
        ' byte result allows.
        For i As Int32 = 0 To NEO.NUM_MAX_CHANNELS - 1
            If _pazcDevs(i) = key Then
                Return i
            End If
        Next

        Return -1
    End Function
    ' *************************************************************************************************
    Private Function NEOConnected() As Boolean

        ' Reflects the library's Connected flag; False while no library object exists.
        If Not _neo Is Nothing Then
            Return _neo.Connected
        Else
            Return False
        End If

    End Function

#End Region

    ' *************************************************************************************************
#Region "Properties"
    ' *************************************************************************************************

    Public Property Id As Integer Implements IEquipment.Id
        Get
            Return _id
        End Get
        Set(ByVal value As Integer)
            _id = value
        End Set
    End Property

    <JdCategory("Informacion", NEO.CATEGORY_ORDER_INFORMACION)> _
    <JdDisplayName("Nombre")> _
    <JdDescription("EquipoNombre")> _
    <Browsable(True)> _
    <PropertyOrder(2)> _
    Public Property Name As String Implements IEquipment.Name
        Get
            Return _name
        End Get
        Set(ByVal value As String)

            Dim eq As IEquipment

            ' The new name is dropped when any other equipment (different Key) has the same name,
            ' ignoring case and surrounding spaces; e.g. with " Sala " present, "sala" is ignored
            ' and the old name stays, with no error raised.
            For Each eq In General.Sistema.Equipment
                If LCase(Trim(eq.Name)) = LCase(Trim(value)) And eq.Key <> _key Then
                    Exit Property
                End If
            Next

            ' Stored trimmed, so the stored value has the same form the comparison above uses.
            _name = Trim(value)

        End Set
    End Property

    <JdCategory("Informacion", NEO.CATEGORY_ORDER_INFORMACION)> _
    <JdDisplayName("Modelo")> _
    <JdDescription("EquipoModelo")> _
    <Browsable(True)> _
    <PropertyOrder(3)> _
    Public Property Model As String Implements IEquipment.Model
        Get
            Return _model
        End Get
        Set(ByVal value As String)
            ' Changing Model only renames; _modelCode and the library object keep the model chosen
            ' at construction.
            _model = value
        End Set
    End Property

    <JdCategory("Informacion", CATEGORY_ORDER_INFORMACION)> _
    <JdDisplayName("CodigoModelo")> _
    <JdDescription("CodigoModeloEquipo")> _
    <Browsable(True)> _
    <PropertyOrder(4)> _
    Public Property ModelCode As NEO240EN.NEO_DEVICE_MODELS
        Get
            Return _modelCode
        End Get
        Set(ByVal value As NEO240EN.NEO_DEVICE_MODELS)
            ' Only the code changes: OutputCount follows it at once, but the existing library
            ' object keeps its old model, and only one created later by SetOnline or SetOffline
            ' would use this value.
            _modelCode = value
        End Set
    End Property

    <JdCategory("Informacion", CATEGORY_ORDER_INFORMACION)> _
    <JdDisplayName("EsNeoPlus")> _
    <JdDescription("EsNeoPlus")> _
    <Browsable(True)> _
    <PropertyOrder(5)> _
    Public Property IsNeoPlus As Boolean
        Get
            Return _isNeoPlus
        End Get
        Set(ByVal value As Boolean)
            ' Changing the flag later does not update Model or Type; it only affects library
            ' objects created afterwards by SetOnline or SetOffline.
            _isNeoPlus = value
        End Set
    End Property

    <JdCategory("Informacion", CATEGORY_ORDER_INFORMACION)> _
    <JdDisplayName("EsNeoPlusBackup")> _
    <JdDescription("EsNeoPlusBackup")> _
    <Browsable(True)> _
    <PropertyOrder(6)> _
    Public Property IsBackup As Boolean
        Get
            Return _isBackup
        End Get
        Set(ByVal value As Boolean)
            _isBackup = value
        End Set
    End Property

    <JdCategory("Informacion", NEO.CATEGORY_ORDER_INFORMACION)> _
    <JdDisplayName("Descripcion")> _
    <JdDescription("EquipoDescripcion")> _
    <Browsable(True)> _
    <PropertyOrder(7)> _
     Public Property Description As String Implements IEquipment.Description
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property
    ' -----------------------------------------------------------------------------------------------
    <JdCategory("Red", NEO.CATEGORY_ORDER_RED)> _
    <JdDescription("DireccionIP")> _
    <Browsable(True)> _
    <PropertyOrder(1)> _
    Public Property IP As String
        Get
            Return _ip.ToString
        End Get
        Set(ByVal value As String)

            Dim aux As System.Net.IPAddress = Net.IPAddress.Any

            ' Online: the mode is briefly set to Offline and back, and only the stored address
            ' changes; no connect is made on this path.
            If _workingMode = Sys.WorkingMode.Online Then

                Me.SetOffline()

                ' An unparsable value leaves the previous address in place.
                If Net.IPAddress.TryParse(value, aux) Then
                    _ip = Net.IPAddress.Parse(value)
                End If

                Me.SetOnline()
            Else

                ' Offline with a valid address: the address is stored, then the library connects
                ' to ECloudAddress and ECloudPort when eCloud is enabled, otherwise to the new IP
                ' on NEO_PORT (60000). An invalid value stores nothing and does not connect.
                If Net.IPAddress.TryParse(value, aux) Then
                    _ip = Net.IPAddress.Parse(value)
                    _neo.foSetTimeAutoUpdateEnable(False)
                    If _eCloudEnabled Then
                        _neo.foConnect(_eCloudAddress, _eCloudPort, False, _connectionTag)
                    Else
                        _neo.foConnect(_ip.ToString, NEO_PORT, False, _connectionTag)
                    End If
                End If

            End If

        End Set
    End Property
    ' -----------------------------------------------------------------------------------------------
    <JdCategory("Red", NEO.CATEGORY_ORDER_RED)> _
    <JdDisplayName("Mascara")> _
    <JdDescription("Mascara")> _
    <Browsable(True)> _
    <PropertyOrder(2)> _
    Public Property Mask As String
        Get
            Return _mask.ToString
        End Get
        Set(ByVal value As String)

            Dim aux As System.Net.IPAddress = Net.IPAddress.Any

            ' The mask is only stored here; both branches keep the old mask for an unparsable
            ' value, and the online branch just toggles the mode around the update.
            If _workingMode = Sys.WorkingMode.Online Then

                Me.SetOffline()

                If Net.IPAddress.TryParse(value, aux) Then
                    _mask = Net.IPAddress.Parse(value)
                End If

                Me.SetOnline()
            Else

                If Net.IPAddress.TryParse(value, aux) Then
                    _mask = Net.IPAddress.Parse(value)
                End If

            End If

        End Set
    End Property
    ' -----------------------------------------------------------------------------------------------
    <JdCategory("Red", NEO.CATEGORY_ORDER_RED)> _
    <JdDisplayName("PuertaEnlace")> _
    <JdDescription("PuertaEnlace")> _
    <Browsable(True)> _
    <PropertyOrder(3)> _
    Public Property Gateway As String
        Get
            Return _gateway.ToString
        End Get
        Set(ByVal value As String)

            Dim aux As System.Net.IPAddress = Net.IPAddress.Any

            ' Same pattern as Mask: the gateway is only stored, and an unparsable value is
            ' ignored.
            If _workingMode = Sys.WorkingMode.Online Then

                Me.SetOffline()

                If Net.IPAddress.TryParse(value, aux) Then
                    _gateway = Net.IPAddress.Parse(value)
                End If

                Me.SetOnline()
            Else

                If Net.IPAddress.TryParse(value, aux) Then
                    _gateway = Net.IPAddress.Parse(value)
                End If

            End If

        End Set
    End Property
    ' -----------------------------------------------------------------------------------------------
    <JdCategory("Red", NEO.CATEGORY_ORDER_RED)> _
    <JdDescription("eCloud Habilitada")> _
    <Browsable(True)> _
    <PropertyOrder(4)> _
    Public Property ECloudEnabled As Boolean Implements IeCloudEquipment.ECloudEnabled
        Get
            Return _eCloudEnabled
        End Get
        Set(ByVal value As Boolean)
            ' Read by the offline IP setter to choose between the eCloud endpoint and the device's
            ' own address.
            _eCloudEnabled = value
        End Set
    End Property
    ' -----------------------------------------------------------------------------------------------
    <JdCategory("Red", NEO.CATEGORY_ORDER_RED)> _
    <JdDescription("Direccion eCloud")> _
    <Browsable(True)> _
    <PropertyOrder(5)> _
    Public Property ECloudPort As Integer Implements IeCloudEquipment.ECloudPort
        Get
            Return _eCloudPort
        End Get
        Set(ByVal value As Integer)
            ' Used as the connect port when eCloud is enabled.
            _eCloudPort = value
        End Set
    End Property
    ' -----------------------------------------------------------------------------------------------
    <JdCategory("Red", NEO.CATEGORY_ORDER_RED)> _
    <JdDescription("Puerto eCloud")> _
    <Browsable(True)> _
    <PropertyOrder(6)> _
    Public Property ECloudAddress As String Implements IeCloudEquipment.ECloudAddress
        Get
            Return _eCloudAddress
        End Get
        Set(ByVal value As String)
            ' Used as the connect host when eCloud is enabled.
            _eCloudAddress = value
        End Set
    End Property
    ' -----------------------------------------------------------------------------------------------
    <Browsable(False)> _
    Public Property Key As String Implements IEquipment.Key
        Get
            Return _key
        End Get
        Set(ByVal value As String)
            ' Assigned from General.GenerateKey in the constructor; the Name setter uses it to
            ' skip this object in its duplicate check.
            _key = value
        End Set
    End Property
    ' -----------------------------------------------------------------------------------------------
    <Browsable(False)> _
    Public ReadOnly Property DLLReference As NEO240EN
        Get
            ' Gives callers the library object itself, the same one this class connects and
            ' closes.
            Return _neo
        End Get
    End Property
    ' -----------------------------------------------------------------------------------------------
    <Browsable(False)> _
    Public ReadOnly Property Type As String Implements IEquipment.Type
        Get
            Return _type
        End Get
    End Property
    ' -----------------------------------------------------------------------------------------------
    <Browsable(False)> _
    Public Property Linked As Boolean Implements IEquipment.Linked
        Get
            Return _linked
        End Get
        Set(ByVal value As Boolean)
            _linked = value
        End Set
    End Property
    ' -----------------------------------------------------------------------------------------------
    <Browsable(False)> _
    Public ReadOnly Property OutputCount As Integer
        Get
            ' Derived from _modelCode rather than from the constructor's channel count: 8 for the
            ' four listed models, 0 for any other code set later through ModelCode.
            Select Case _modelCode
                Case NEO240EN.NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060,
                    NEO240EN.NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060_STAND_ALONE,
                    NEO240EN.NEO_DEVICE_MODELS.NEO_8_INTERNAL_NETWORK,
                    NEO240EN.NEO_DEVICE_MODELS.NEO_8_STANDARD
                    Return 8
                Case Else
                    Return 0
            End Select
        End Get
    End Property

#End Region

    Private Sub _neo_data_On_Date()
        ' Forwards every data event from the library to the system-wide on-date notification.
        General.Sistema.pRaiseOnDate()
    End Sub
End Class
