Imports System.ComponentModel

''' <summary>
''' ZALROVIO equipment with no connection of its own. Going online or offline only changes the recorded
''' working mode, and Address and Priority carry its ZALROVIO settings.
''' </summary>
<Serializable>
Public Class VAP1DE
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
    Private _type As String = "vapdemic"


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
    ''' Prioridad ZALROVIO del equipo 
    ''' </summary>
    Private _priority As String = "0"
    
    ''' <summary>
    ''' Dirección IP del equipo 
    ''' </summary>
    Private _ip As System.Net.IPAddress = New System.Net.IPAddress(0) ' IPAddress.Any no es serializable en Mono
    
    ''' <summary>
    ''' Máscara Ip del equipo 
    ''' </summary>
    Private _mask As System.Net.IPAddress = New System.Net.IPAddress(0)
    
    ''' <summary>
    ''' Dirección IP de la puerta de enlace del equipo
    ''' </summary>
    Private _gateway As System.Net.IPAddress = New System.Net.IPAddress(0)
    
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
    ''' Crea un nuevo VAPDemic1
    ''' </summary>
    Public Sub New()
        ' Key and Id are assigned per new instance. A binary-deserialized one skips this
        ' constructor and keeps its stored values.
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
        ' Only records the mode. No network activity takes place here.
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
    ''' Comprueba si se trata de un equipo ZALROVIO o no ZALROVIO. Los equipos ZALROVIO son todos aquellso que tienen un nº de puesto, establecido en la propiedad ZALROVIO.Address (VAPDemic1, NEXOACSI)
    ''' </summary>
    Public Function IsZALROVIO() As Boolean Implements IEquipment.IsZALROVIO
        ' Always ZALROVIO, since it carries an ZALROVIO Address and Priority.
        Return True
    End Function

  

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


#Region "ZALROVIO"

    <JdCategory("ZALROVIO", 2)>
    <JdDescription("Direccion ZALROVIO")>
    <Browsable(True)>
    <PropertyOrder(5)>
    Public Property Address As String
        Get
            Return Me._address
        End Get
        Set(ByVal value As String)
            ' Only 1 to 32 is accepted. Non-numeric or out-of-range text is ignored without error,
            ' so the initial "0" cannot be set again once changed. CInt rounds before the check,
            ' so "32.5" becomes 32, passes, and is stored as typed. A number beyond the Integer
            ' range makes CInt throw OverflowException.
            If IsNumeric(value) Then
                If CInt(value) >= 1 And CInt(value) <= 32 Then Me._address = value
            End If
        End Set
    End Property

    <JdCategory("ZALROVIO", 2)>
    <JdDescription("Prioridad ZALROVIO")>
    <Browsable(True)>
    <PropertyOrder(5)>
    Public Property Priority As String
        Get
            Return Me._priority
        End Get
        Set(ByVal value As String)
            ' Same 1 to 32 rule and silent rejection as Address. A priority of "0" exists only as
            ' the initial value.
            If IsNumeric(value) Then
                If CInt(value) >= 1 And CInt(value) <= 32 Then Me._priority = value
            End If
        End Set
    End Property

#End Region

#Region "Red"

    <JdCategory("Red", 3)>
    <JdDescription("DireccionIP")>
    <Browsable(True)>
    <PropertyOrder(1)>
    Public Property IP As String
        Get
            Return Me._ip.ToString
        End Get

        Set(ByVal value As String)
            Dim newIp As System.Net.IPAddress = System.Net.IPAddress.Any
            ' SetOffline and SetOnline here only flip the mode, so an online device simply stays
            ' online. No connection is touched.
            If Me._workingMode = Sys.WorkingMode.Online Then
                Me.SetOffline()
                ' Text that does not parse leaves the previous address in place.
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
        ' There is nothing to release. The flag only records that Dispose ran.
        If disposing Then
            If Not Me._disposed Then
                Me._disposed = True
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
