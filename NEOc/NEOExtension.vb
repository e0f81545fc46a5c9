' Represents one system extender as managed equipment, wrapping a NEO240EN library object built in
' the constructor, recreated by SetOnline or SetOffline when missing, and closed on a background
' thread by Dispose. The constructor fixes the output channel count, 8 or 4 depending on the
' model, and OutputCount reports that count from then on. The class also stores the extender's
' FlexnetId and FirstOutputChannelId, both starting at 0, and a Connected flag that callers set.
' Setting IP while offline makes the library connect, to the eCloud endpoint when enabled or else
' to the device on port 60000. Library data events are forwarded to General.Sistema.pRaiseOnDate.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Xml.Serialization
Imports MELDAREL.Device

<Serializable()> _
Public Class NEOExtension
    Implements IEquipment
    Implements IeCloudEquipment

    ' *************************************************************************************************
#Region "CONSTANTES"
    ' *************************************************************************************************

    Public Const NUM_MAX_GPIO As Integer = 14

#End Region

    ' *************************************************************************************************
#Region "Declaraciones"
    ' *************************************************************************************************

    Public Const NEO_PORT As Integer = 60000

    Private _id As Integer = 0
    Private _key As String = String.Empty
    ''' <summary>
    ''' Type string reported through IEquipment; the constructor switches it to the plus variant
    ''' when isNeoPlus is set.
    ''' </summary>
    Private _type As String = "neoextension"
    Private _name As String = String.Empty
    Private _model As String = NEO240EN.NEO_DEVICE_MODELS.SYSTEM_EXTENDER_8250.ToString
    Private _modelCode As NEO240EN.NEO_DEVICE_MODELS = NEO240EN.NEO_DEVICE_MODELS.SYSTEM_EXTENDER_8250
    Private _description As String = String.Empty
    Private _ip As Net.IPAddress = New Net.IPAddress(0) ' IPAddress.Any no es serializable en Mono
    Private _mask As Net.IPAddress = New Net.IPAddress(0)
    Private _gateway As Net.IPAddress = New Net.IPAddress(0)
    ''' <summary>
    ''' Holds the enum's default value until SetOnline or SetOffline runs; the IP, Mask and Gateway
    ''' setters branch on it.
    ''' </summary>
    Private _workingMode As Sys.WorkingMode
    ''' <summary>
    ''' Output channel count fixed by the constructor at 8 or 4; OutputCount returns it unchanged
    ''' even if ModelCode is set later.
    ''' </summary>
    Private _numOutputChannels As Integer
    ''' <summary>
    ''' This field and _flexnetId start at 0 in the constructor and are only stored and returned
    ''' here.
    ''' </summary>
    Private _firstOutputChannelId As Integer
    Private _flexnetId As Byte
    ''' <summary>
    ''' Not serialized, and separate from the library's own Connected flag read by NEOConnected; it
    ''' changes only through the Connected property.
    ''' </summary>
    <NonSerialized()> Private _connected As Boolean = False
    Private _linked As Boolean = False

    ''' <summary>
    ''' Library object that talks to the extender; its data_On_Date event is wired with AddHandler
    ''' wherever it is created or restored.
    ''' </summary>
    Private WithEvents _neo As NEO240EN
    Private _disposed As Boolean = False
    <NonSerialized()> Private _connectionTag As String = Nothing

    ''' <summary>
    ''' These eCloud settings are not serialized, so a restored object comes back with eCloud off,
    ''' port 0 and address Nothing rather than these initial values; the offline IP setter reads
    ''' them to choose the connect target.
    ''' </summary>
    <NonSerialized()> Private _eCloudEnabled As Boolean = False
    <NonSerialized()> Private _eCloudPort As Integer = 0
    <NonSerialized()> Private _eCloudAddress As String = "127.0.0.1"
    Private _isNeoPlus As Boolean = False
    Private _meldarelModelCode As NEO240EN.MELDAREL_DEVICE_MODELS

#End Region

    ' *************************************************************************************************
#Region "Constructors"
    ' *************************************************************************************************

    Public Sub New(Optional ByVal model As NEO240EN.NEO_DEVICE_MODELS = NEO240EN.NEO_DEVICE_MODELS.SYSTEM_EXTENDER_8250, Optional ByVal Tag As String = Nothing, Optional isNeoPlus As Boolean = False)

        _connectionTag = Tag

        Select Case model
            ' SYSTEM_EXTENDER_8250 and SYSTEM_EXTENDER_8120 give 8 output channels, and
            ' SYSTEM_EXTENDER_4250 to SYSTEM_EXTENDER_4500_L give 4. Any other
            ' model is replaced by SYSTEM_EXTENDER_8250 with 8 channels before the name, the code and
            ' the library object are built from it.
            Case NEO240EN.NEO_DEVICE_MODELS.SYSTEM_EXTENDER_8250, NEO240EN.NEO_DEVICE_MODELS.SYSTEM_EXTENDER_8120
                _numOutputChannels = 8
            ' The To range compares enum values, so any model whose value lies between
            ' SYSTEM_EXTENDER_4250 and SYSTEM_EXTENDER_4500_L inclusive gets 4 channels.
            Case NEO240EN.NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4250 To NEO240EN.NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4500_L
                _numOutputChannels = 4
            Case Else
                model = NEO240EN.NEO_DEVICE_MODELS.SYSTEM_EXTENDER_8250
                _numOutputChannels = 8
        End Select

        _model = model.ToString
        _modelCode = model
        _isNeoPlus = isNeoPlus

        ' E.g. SYSTEM_EXTENDER_8250 with isNeoPlus gives Model "SYSTEM_EXTENDER_8250+" and Type
        ' "neoextensionplus".
        If _isNeoPlus Then
            _model &= "+"
            _type = "neoextensionplus"
        End If

        _flexnetId = 0
        _firstOutputChannelId = 0

        ' A new key and equipment id come from the shared system state, so each construction gets
        ' its own identity.
        Me.Key = General.GenerateKey()
        Me.Id = General.Sistema.getNewEquipmentId()

        If _neo Is Nothing Then
            ' Built with the settled model and plus flag, with its data event forwarded to the
            ' system.
            _neo = New MELDAREL.Device.NEO240EN(model, _isNeoPlus)
            AddHandler _neo.data_On_Date, AddressOf _neo_data_On_Date
        End If

        ' Automatic time update starts disabled; the offline IP setter disables it again before
        ' connecting.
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

                If Me._neo IsNot Nothing Then
                    ' pClose runs on a new thread that is not joined, so Dispose returns before
                    ' the library has closed.
                    Dim thread As New System.Threading.Thread(AddressOf thrCloseNeo)
                    thread.Start()
                End If
            End If
        End If

    End Sub
    ' *************************************************************************************************
    Private Sub thrCloseNeo()
        ' Reads _neo on that background thread, after Dispose has returned.
        _neo.pClose()
    End Sub

#End Region

    ' *************************************************************************************************
#Region "Deserialization"
    ' *************************************************************************************************
    <OnDeserialized()> Friend Sub OnDeserializedMethod(ByVal context As StreamingContext)

        ' Re-wires the library data event after deserialization; no other state is rebuilt, so the
        ' non-serialized fields keep their type defaults.
        If Me._neo IsNot Nothing Then
            AddHandler Me._neo.data_On_Date, AddressOf _neo_data_On_Date
        End If

    End Sub

#End Region

    ' *************************************************************************************************
#Region "Automation Mode Functions"
    ' *************************************************************************************************
    Public Sub SetOnline() Implements IEquipment.SetOnline

        ' Creates the library object only when it is missing, from the stored code and plus flag.
        ' Neither this nor SetOffline connects; they only set the mode flag that the network
        ' setters branch on.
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
    ' *************************************************************************************************
    Public Function GetWorkingMode() As Sys.WorkingMode Implements IEquipment.GetWorkingMode

        Return _workingMode

    End Function
    ' *************************************************************************************************
    Public Function IsZALROVIO() As Boolean Implements IEquipment.IsZALROVIO

        ' Answers False for every instance of this class.
        Return False

    End Function
    ' *************************************************************************************************
    Private Function NEOConnected() As Boolean

        ' The library's Connected flag, or False with no library object; independent of the
        ' Connected property below.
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
    <JdCategory("Informacion", 1)> _
    <JdDescription("Identificador")> _
    <Browsable(True)> _
    <PropertyOrder(1)> _
    Public Property Id As Integer Implements IEquipment.Id
        Get
            Return _id
        End Get
        Set(ByVal value As Integer)
            _id = value
        End Set
    End Property

    <JdCategory("Informacion", 1)> _
    <JdDescription("Nombre")> _
    <Browsable(True)> _
    <PropertyOrder(2)> _
    Public Property Name As String Implements IEquipment.Name
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            ' The name is stored as given, with no trimming and no duplicate check against other
            ' equipment.
            _name = value
        End Set
    End Property

    <JdCategory("Informacion", 1)> _
    <JdDescription("Modelo")> _
    <Browsable(True)> _
    <PropertyOrder(3)> _
    Public Property Model As String Implements IEquipment.Model
        Get
            Return _model
        End Get
        Set(ByVal value As String)
            ' Renames only; the code, channel count and library object are unchanged.
            _model = value
        End Set
    End Property
    ' -----------------------------------------------------------------------------------------------
    <JdCategory("Informacion", 1)> _
    <JdDisplayName("CodigoModelo")> _
    <JdDescription("CodigoModeloEquipo")> _
    <Browsable(True)> _
    <PropertyOrder(3)> _
    Public Property ModelCode As NEO240EN.NEO_DEVICE_MODELS
        Get
            Return _modelCode
        End Get
        Set(ByVal value As NEO240EN.NEO_DEVICE_MODELS)
            ' Changes only the code: OutputCount keeps the count fixed at construction, and only a
            ' library object created later by SetOnline or SetOffline would use it.
            _modelCode = value
        End Set
    End Property

    <JdCategory("Informacion", 1)> _
    <JdDisplayName("EsNeoPlus")> _
    <JdDescription("EsNeoPlus")> _
    <Browsable(True)> _
    <PropertyOrder(4)> _
    Public Property IsNeoPlus As Boolean
        Get
            Return _isNeoPlus
        End Get
        Set(ByVal value As Boolean)
            ' Does not update Model or Type after construction; only library objects created later
            ' pick it up.
            _isNeoPlus = value
        End Set
    End Property


    <JdCategory("Informacion", 1)> _
    <JdDescription("Descripcion")> _
    <Browsable(True)> _
    <PropertyOrder(5)> _
     Public Property Description As String Implements IEquipment.Description
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property
    ' -----------------------------------------------------------------------------------------------
    <JdCategory("Red", 2)> _
    <JdDescription("DireccionIP")> _
    <Browsable(True)> _
    <PropertyOrder(1)> _
    Public Property IP As String
        Get
            Return _ip.ToString
        End Get
        Set(ByVal value As String)


            Dim aux As System.Net.IPAddress = Net.IPAddress.Any

            ' Online: the mode is toggled to Offline and back around storing the address; no
            ' connect is made on this path, and an unparsable value leaves the old address.
            If _workingMode = Sys.WorkingMode.Online Then

                Me.SetOffline()

                If Net.IPAddress.TryParse(value, aux) Then
                    _ip = Net.IPAddress.Parse(value)
                End If

                Me.SetOnline()
            Else

                ' Offline with a valid address: it is stored, then the library connects to
                ' ECloudAddress and ECloudPort when eCloud is enabled, else to the new IP on
                ' NEO_PORT (60000). Invalid input stores nothing and does not connect.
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
    <JdCategory("Red", 2)> _
    <JdDescription("Mascara")> _
    <Browsable(True)> _
    <PropertyOrder(2)> _
    Public Property Mask As String
        Get
            Return _mask.ToString
        End Get
        Set(ByVal value As String)

            Dim aux As System.Net.IPAddress = Net.IPAddress.Any

            ' The mask is only stored; an unparsable value is ignored in both branches.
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
    <JdCategory("Red", 2)> _
    <JdDescription("PuertaEnlace")> _
    <Browsable(True)> _
    <PropertyOrder(3)> _
    Public Property Gateway As String
        Get
            Return _gateway.ToString
        End Get
        Set(ByVal value As String)


            Dim aux As System.Net.IPAddress = Net.IPAddress.Any

            ' The gateway follows the Mask pattern: it is only stored, and unparsable input is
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
    <JdCategory("Red", 2)> _
    <JdDescription("eCloud Habilitada")> _
    <Browsable(True)> _
    <PropertyOrder(4)> _
    Public Property ECloudEnabled As Boolean Implements IeCloudEquipment.ECloudEnabled
        Get
            Return _eCloudEnabled
        End Get
        Set(ByVal value As Boolean)
            ' Read by the offline IP setter to pick the connect target.
            _eCloudEnabled = value
        End Set
    End Property
    ' -----------------------------------------------------------------------------------------------
    <JdCategory("Red", 2)> _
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
    <JdCategory("Red", 2)> _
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
            ' Set from General.GenerateKey in the constructor.
            _key = value
        End Set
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
    Public ReadOnly Property DLLReference As NEO240EN
        Get
            ' Exposes the library object itself, the same one this class connects and closes.
            Return _neo
        End Get
    End Property
    ' -----------------------------------------------------------------------------------------------
    <Browsable(False)> _
    Public ReadOnly Property OutputCount As Integer
        Get
            ' The constructor's count: 8 for the two 8-channel extenders and for the fallback
            ' model, 4 for the 4-channel range.
            Return _numOutputChannels
        End Get
    End Property
    ' -----------------------------------------------------------------------------------------------
    Public Property FlexnetId As Byte
        Get
            Return _flexnetId
        End Get
        Set(ByVal value As Byte)
            _flexnetId = value
        End Set
    End Property
    ' -----------------------------------------------------------------------------------------------
    Public Property FirstOutputChannelId As Integer
        Get
            Return _firstOutputChannelId
        End Get
        Set(ByVal value As Integer)
            _firstOutputChannelId = value
        End Set
    End Property
    ' -----------------------------------------------------------------------------------------------
    <Browsable(False)> _
    Public Property Connected As Boolean
        Get
            Return _connected
        End Get
        Set(ByVal value As Boolean)
            ' Only a stored flag; setting it neither connects nor disconnects the library.
            _connected = value
        End Set
    End Property
    ' -----------------------------------------------------------------------------------------------

#End Region

    Private Sub _neo_data_On_Date()
        ' Forwards every library data event to the system-wide on-date notification.
        General.Sistema.pRaiseOnDate()
    End Sub
End Class
