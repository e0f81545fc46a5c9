Imports System.ComponentModel

''' <summary>
''' Representa un Videocomunicador pulsador conectado al sistema
''' </summary>
<Serializable>
Public Class VCC
    Implements IEquipment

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
    Private _type As String = "pazc"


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
    ''' Dirección ZALROVIO del equipo 
    ''' </summary>
    Private _address As String = "0"
    
    ''' <summary>
    ''' Dirección IP del equipo 
    ''' </summary>
    Private _ip As System.Net.IPAddress = New System.Net.IPAddress(0) ' IPAddress.Any no es serializable en Mono
    
    ''' <summary>
    ''' Zona del equipo 
    ''' </summary>
    Private _zone As String = "0"

    ''' <summary>
    ''' Modo de trabajo. El equipo puede estar Online(Conectado al sistema) u Offline (No conectado)
    ''' </summary>
    Private _workingMode As Sys.WorkingMode

    ''' <summary>
    ''' Si el equipo está añadido o no a cualquier 
    ''' Visita
    ''' </summary>
    Private _linked As Boolean = False


    ''' <summary>
    ''' Crea un nuevo VCC
    ''' </summary>
    Public Sub New()
        ' Key and Id are assigned per new instance. A binary-deserialized VCC keeps its stored
        ' values because this constructor is not run.
        Me.Key = General.GenerateKey
        Me.Id = General.Sistema.getNewEquipmentId
    End Sub

    ''' <summary>
    ''' Desecha los objetos de la clase
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private _disposed As Boolean = False

    ''' <summary>
    ''' Desecha los objetos de la clase
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' No resources are held. The flag only records that Dispose ran.
        If disposing Then
            If Not Me._disposed Then
                Me._disposed = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pone el Equipo online
    ''' </summary>
    Public Sub SetOnline() Implements IEquipment.SetOnline
        ' Only records the mode. No connection is opened.
        Me._workingMode = Sys.WorkingMode.Online
    End Sub

    ''' <summary>
    ''' Pone el Equipo offline
    ''' </summary>
    Public Sub SetOffline() Implements IEquipment.SetOffline
        Me._workingMode = Sys.WorkingMode.Offline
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
    ''' Comprueba si se trata de un equipo ZALROVIO o no ZALROVIO. Los equipos ZALROVIO son todos aquellos que tienen un nº de puesto, establecido en la propiedad ZALROVIO.Address (VAPDemic1, NEXOACSI)
    ''' </summary>
    Public Function IsZALROVIO() As Boolean Implements IEquipment.IsZALROVIO
        ' Reports non-ZALROVIO even though it has an Address. That Address sits under the VCC category
        ' with its own 0 to 7 range.
        Return False
    End Function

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

    ''' <summary>
    ''' Obtiene o establece IDentificador único del equipo 
    ''' </summary>
    <Browsable(False)>
    Public Property Id As Integer Implements IEquipment.Id
        Get
            Return Me._id
        End Get
        Set(ByVal value As Integer)
            Me._id = value
        End Set
    End Property

#Region "Datos Tecnico"

    <JdCategory("VCC", 2)>
    <JdDescription("Dirección VCC")>
    <Browsable(True)>
    <PropertyOrder(1)>
    Public Property Address As String
        Get
            Return Me._address
        End Get
        Set(ByVal value As String)
            If IsNumeric(value) Then
                ' Accepts 0 to 7, so the initial "0" is a valid address here. "8" or non-numeric
                ' text is ignored and the old value kept. CInt rounds first, so "7.4" passes and
                ' is stored as typed. A number beyond the Integer range makes CInt throw
                ' OverflowException.
                If CInt(value) >= 0 And CInt(value) < 8 Then Me._address = value
            End If
        End Set
    End Property

    <JdCategory("VCC", 2)>
    <JdDescription("Zona")>
    <Browsable(True)>
    <PropertyOrder(2)>
    Public Property Zone As String
        Get
            Return Me._zone
        End Get
        Set(ByVal value As String)
            ' Any numeric text is stored as typed with no range check, e.g. "-3", "2.5" or "1e3".
            ' Non-numeric text is ignored.
            If IsNumeric(value) Then
                Me._zone = value
            End If
        End Set
    End Property

#End Region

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

#Region "Red"

  
    ''' <summary>
    ''' Hidden from the property grid, unlike the IP of the other devices. There is no mask or
    ''' gateway for this device.
    ''' </summary>
    <Browsable(False)>
    Public Property IP As String
        Get
            ' Any exception while formatting the address yields an empty string instead of
            ' reaching the caller.
            Try
                Return Me._ip.ToString
            Catch ex As Exception
                Return String.Empty
            End Try
        End Get

        Set(ByVal value As String)
            Dim newIp As System.Net.IPAddress = System.Net.IPAddress.Any
            ' The mode toggle leaves an online VCC online and involves no connection. Invalid text
            ' keeps the previous address.
            If Me._workingMode = Sys.WorkingMode.Online Then
                Me.SetOffline()
                If (Net.IPAddress.TryParse(value, newIp)) Then
                    Me._ip = Net.IPAddress.Parse(value)
                End If
                Me.SetOnline()
            Else
                If (Net.IPAddress.TryParse(value, newIp)) Then
                    Me._ip = Net.IPAddress.Parse(value)
                End If
            End If
        End Set
    End Property

#End Region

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

    ''' <summary>
    ''' obtiene la clave del Tipo de equipo
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property Type() As String Implements IEquipment.Type
        Get
            Return Me._type
        End Get
    End Property

End Class
