Imports MELDAREL.Device
Imports System.ComponentModel
Imports System.Net


''' <summary>
''' Representa un RCP conectado al sistema
''' </summary>
<Serializable>
Public Class RCP
    Implements IEquipment

    ''' <summary>
    ''' Puerto a través del cual se conectan los equipos a NEO
    ''' </summary>
    Public Const NEO_PORT As Integer = 60000

    ''' <summary>
    ''' Identificador único del equipo en el sistema
    ''' </summary>
    Private _id As Integer = 0
    
    ''' <summary>
    ''' Clave de entrada del panel al diccionario de equipos de la clase Sys
    ''' </summary>
    Private _key As String = String.Empty
    
    ''' <summary>
    ''' Tipo de equipo
    ''' </summary>
    Private _type As String = "rcp"


    ''' <summary>
    ''' Nombre del equipo 
    ''' </summary>
    Private _name As String = String.Empty

    ''' <summary>
    ''' Modelo del equipo 
    ''' </summary>
    Private _model As String = String.Empty

    ''' <summary>
    '''  Descripción del equipo
    ''' </summary>
    Private _description As String = String.Empty


    ''' <summary>
    ''' Dirección IP del equipo 
    ''' </summary>
    Private _ip As IPAddress = New IPAddress(0) ' IPAddress.Any no es serializable en Mono

    ''' <summary>
    ''' Máscara Ip del equipo 
    ''' </summary>
    Private _mask As IPAddress = New IPAddress(0)

    ''' <summary>
    ''' Dirección IP de la puerta de enlace del equipo
    ''' </summary>
    Private _gateway As IPAddress = New IPAddress(0)

    ''' <summary>
    ''' Modo de trabajo. El RCP puede estar Online(Conectado al sistema) u Offline (No conectado)
    ''' </summary>
    Private _workingMode As Sys.WorkingMode


    ''' <summary>
    ''' Si el equipo está añadido o no a cualquier 
    ''' Visita
    ''' </summary>
    Private _linked As Boolean = False

    ''' <summary>
    ''' Acceso al dispositivo de neo
    ''' </summary>
    <NonSerialized>
    Private WithEvents _neo As NEO240EN

    ''' <summary>
    ''' Crea un nuevo RCP
    ''' </summary>
    Public Sub New()
        ' Key and Id are assigned here, so each new RCP gets its own. A binary-deserialized
        ' instance does not run this constructor and keeps its stored Key and Id.
        Me.Key = General.GenerateKey
        Me.Id = General.Sistema.getNewEquipmentId
    End Sub

    ''' <summary>
    ''' Obtiene o establece la clave unívoca del equipo
    ''' </summary>
    <Browsable(False)>
    Public Property Key As String Implements IEquipment.Key
        Get
            Return Me._key
        End Get

        Set(ByVal value As String)
            Me._key = value
        End Set
    End Property

    ''' <summary>
    ''' obtiene la clave del Tipo de equipo
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property Type() As String Implements IEquipment.Type
        Get
            Return Me._type
        End Get

    End Property


    ''' <summary>
    ''' Pone el Equipo online
    ''' </summary>
    Public Sub SetOnline() Implements IEquipment.SetOnline

        ' _neo is NonSerialized, so it is Nothing after deserialization and a new connection
        ' object is built here. If one already exists, nothing happens, so a second call never
        ' opens a second connection.
        If Me._neo Is Nothing Then
            Me._workingMode = Sys.WorkingMode.Online
            Me._neo = New NEO240EN
            'Deshabilitar la petición automática de fecha de equipo

            Me._neo.foSetTimeAutoUpdateEnable(False)

            Me._neo.foConnect(Me._ip.ToString, NEO_PORT, False, Nothing)

        End If

    End Sub

    ''' <summary>
    ''' Pone el Equipo offline
    ''' </summary>
    Public Sub SetOffline() Implements IEquipment.SetOffline
        ' Can be called repeatedly, because the Nothing check skips the dispose when no connection
        ' exists. Clearing _neo is what lets the next SetOnline build a fresh connection.
        Me._workingMode = Sys.WorkingMode.Offline
        If Not Me._neo Is Nothing Then
            Me._neo.Dispose()
            Me._neo = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Obtiene el modo de trabajo del equipo, online ó offline.
    ''' Modo Online: El equipo se está conectando al sistema.
    ''' Modo Offline: El equipo no está conectado al sistema, no realiza ninguna acción hasta que se reinicie el sistema o se pase a modo online
    ''' </summary>
    Public Function GetWorkingMode() As Sys.WorkingMode Implements IEquipment.GetWorkingMode
        Return Me._workingMode
    End Function

    ''' <summary>
    ''' Comprueba si se trata de un equipo ZALROVIO o no ZALROVIO. Los equipos ZALROVIO son todos aquellso que tienen un nº de puesto, establecido en la propiedad ZALROVIO.Address (VAPDemic1, NEXOACSI)
    ''' </summary>
    Public Function IsZALROVIO() As Boolean Implements IEquipment.IsZALROVIO
        ' An RCP has no ZALROVIO address or priority, so it always reports non-ZALROVIO.
        Return False
    End Function


    ''' <summary>
    ''' Obtiene o establece IDentificador único del equipo 
    ''' </summary>
    <JdCategory("Informacion", 1)>
    <JdDescription("Identificador")>
    <Browsable(True)>
    <PropertyOrder(1)>
    Public Property Id As Integer Implements IEquipment.Id
        Get
            Return Me._id
        End Get

        Set(ByVal value As Integer)
            Me._id = value
        End Set
    End Property

    <JdCategory("Informacion", 1)>
    <JdDescription("Nombre")>
    <Browsable(True)>
    <PropertyOrder(2)>
    Public Property Name As String Implements IEquipment.Name
        Get
            Return Me._name
        End Get
        Set(ByVal value As String)
            Me._name = value
        End Set
    End Property

    <JdCategory("Informacion", 1)>
    <JdDescription("Modelo")>
    <Browsable(True)>
    <PropertyOrder(3)>
    Public Property Model As String Implements IEquipment.Model
        Get
            Return Me._model
        End Get
        Set(ByVal value As String)
            Me._model = value
        End Set
    End Property


    <JdCategory("Informacion", 1)>
    <JdDescription("Descripcion")>
    <Browsable(True)>
    <PropertyOrder(4)>
    Public Property Description As String Implements IEquipment.Description
        Get
            Return Me._description
        End Get
        Set(ByVal value As String)
            Me._description = value
        End Set
    End Property

#Region "Red"

    <JdCategory("Red", 2)>
    <JdDescription("DireccionIP")>
    <Browsable(True)>
    <PropertyOrder(1)>
    Public Property IP As String
        Get
            Return Me._ip.ToString
        End Get

        Set(ByVal value As String)
            Dim newIp As IPAddress = IPAddress.Any
            ' While online, the connection is closed and reopened around the change so that it
            ' reconnects to the new address. The reconnect happens even when the text does not
            ' parse.
            If Me._workingMode = Sys.WorkingMode.Online Then
                Me.SetOffline()
                If (IPAddress.TryParse(value, newIp)) Then
                    Me._ip = IPAddress.Parse(value)
                End If
                Me.SetOnline()
            Else
                ' Offline, the value is only stored. It is used the next time SetOnline creates a
                ' connection.
                If (IPAddress.TryParse(value, newIp)) Then
                    Me._ip = IPAddress.Parse(value)
                End If
            End If
        End Set
    End Property

    <JdCategory("Red", 2)>
    <JdDescription("Mascara")>
    <Browsable(True)>
    <PropertyOrder(2)>
    Public Property Mask As String
        Get
            Return Me._mask.ToString
        End Get
        Set(ByVal value As String)
            Dim newIp As IPAddress = IPAddress.Any
            ' Same offline/online cycle as IP, although the connection is opened with the IP and
            ' port only, not the mask.
            If Me._workingMode = Sys.WorkingMode.Online Then
                Me.SetOffline()
                If (IPAddress.TryParse(value, newIp)) Then
                    Me._mask = IPAddress.Parse(value)
                End If
                Me.SetOnline()
            Else
                If (IPAddress.TryParse(value, newIp)) Then
                    Me._mask = IPAddress.Parse(value)
                End If
            End If
        End Set
    End Property

    <JdCategory("Red", 2)>
    <JdDescription("PuertaEnlace")>
    <Browsable(True)>
    <PropertyOrder(3)>
    Public Property Gateway As String
        Get
            Return Me._gateway.ToString
        End Get

        Set(ByVal value As String)
            Dim newIp As IPAddress = IPAddress.Any
            ' Same offline/online cycle as IP, although the gateway is not passed when connecting.
            If Me._workingMode = Sys.WorkingMode.Online Then
                Me.SetOffline()
                If (IPAddress.TryParse(value, newIp)) Then
                    Me._gateway = IPAddress.Parse(value)
                End If
                Me.SetOnline()
            Else
                If (IPAddress.TryParse(value, newIp)) Then
                    Me._gateway = IPAddress.Parse(value)
                End If
            End If
        End Set
    End Property

#End Region

    Private _disposed As Boolean = False
    ''' <summary>
    ''' Desecha los objetos de la clase
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Desecha los objetos de la clase
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The connection is released only on an explicit Dispose. _disposed is set before
        ' releasing, so later Dispose calls do nothing.
        If disposing Then
            If Not Me._disposed Then
                Me._disposed = True
                If Not Me._neo Is Nothing Then
                    Me._neo.Dispose()
                    Me._neo = Nothing
                End If
            End If

        End If
    End Sub


    ''' <summary>
    ''' Obtiene o establece si el equipo forma parte triunvirato del sistema
    ''' </summary>
    <Browsable(False)>
    Public Property Linked As Boolean Implements IEquipment.Linked
        Get
            Return Me._linked
        End Get
        Set(ByVal value As Boolean)
            Me._linked = value
        End Set
    End Property


End Class
