' Holds the settings of one "mpsmic" equipment unit behind IEquipment. Its properties are
' decorated for a property grid and grouped into information, ZALROVIO and network categories. The
' constructor draws a key and an Id from the shared General helpers. The working mode is a stored
' flag that SetOnline and SetOffline set and that the IP setter saves and restores. Address and
' Priority round numeric text to the nearest whole number and accept it only in 1 to 32. Two
' integer tables sized by the panel constants sit beside these settings.
Imports System.ComponentModel
Imports System.Net
Imports System.Net.Sockets
Imports System.Xml.Serialization

<Serializable()>
Public Class MPS
    Implements IEquipment
    Implements IDisposable


    ''' <summary>
    ''' Both limits are counts. The arrays below declare an upper bound of limit minus one, which
    ''' gives exactly 8 slots per dimension.
    ''' </summary>
    Const MAX_PANEL_BUTTONS As Byte = 8
    Const MAX_PANEL_EXTENSIONS As Byte = 8

    Private _id As Integer = 0
    Private _key As String = String.Empty
    Private _type As String = "mpsmic"
    Private _name As String = String.Empty
    Private _model As String = String.Empty
    Private _description As String = String.Empty
    Private _address As String = "0"
    Private _priority As String = "0"

    ''' <summary>
    ''' Holds one Integer per main panel button, at indices 0 to 7.
    ''' </summary>
    Private _mainPanel(MAX_PANEL_BUTTONS - 1) As Integer
    ''' <summary>
    ''' Indexed first by button (0 to 7) and then by extension (0 to 7), for 64 entries in all.
    ''' </summary>
    Private _extensions(MAX_PANEL_BUTTONS - 1, MAX_PANEL_EXTENSIONS - 1) As Integer
    Private _ip As IPAddress = New IPAddress(0) ' IPAddress.Any no es serializable en Mono
    Private _mask As IPAddress = New IPAddress(0)
    Private _gateway As IPAddress = New IPAddress(0)
    Private _workingMode As Sys.WorkingMode
    Private _linked As Boolean = False
    Private _disposed As Boolean = False


    Public Sub New()
        Me.Key = General.GenerateKey()
        Me.Id = General.Sistema.getNewEquipmentId()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The flag is set only when disposing is True, so repeated Dispose calls after the first do
    ''' nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                Me._disposed = True
            End If

        End If
    End Sub

#Region "Modo de funcionamiento"

    Public Sub SetOnline() Implements IEquipment.SetOnline
        _workingMode = Sys.WorkingMode.Online

    End Sub

    Public Sub SetOffline() Implements IEquipment.SetOffline
        _workingMode = Sys.WorkingMode.Offline

    End Sub

    Public Function GetWorkingMode() As Sys.WorkingMode Implements IEquipment.GetWorkingMode
        Return _workingMode
    End Function

    Public Function IsZALROVIO() As Boolean Implements IEquipment.IsZALROVIO
        Return True
    End Function

#End Region


#Region "Informacion"

    <JdCategory("Informacion", 1)>
    <JdDescription("Identificador")>
    <Browsable(True)>
    <PropertyOrder(1)>
    Public Property Id As Integer Implements IEquipment.Id
        Get
            Return _id
        End Get
        Set(value As Integer)
            _id = value
        End Set
    End Property

    <JdCategory("Informacion", 1)>
    <JdDescription("Nombre")>
    <Browsable(True)>
    <PropertyOrder(2)>
    Public Property Name As String Implements IEquipment.Name
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property

    <JdCategory("Informacion", 1)>
    <JdDescription("Modelo")>
    <Browsable(True)>
    <PropertyOrder(3)>
    Public Property Model As String Implements IEquipment.Model
        Get
            Return _model
        End Get
        Set(value As String)
            _model = value
        End Set
    End Property

    <JdCategory("Informacion", 1)>
    <JdDescription("Descripcion")>
    <Browsable(True)>
    <PropertyOrder(4)>
    Public Property Description As String Implements IEquipment.Description
        Get
            Return _description
        End Get
        Set(value As String)
            _description = value
        End Set
    End Property

    ''' <summary>
    ''' Address and Priority share PropertyOrder(5) in the same category, so their order value alone
    ''' does not separate them.
    ''' </summary>
    <JdCategory("ZALROVIO", 2)>
    <JdDescription("Direccion ZALROVIO")>
    <Browsable(True)>
    <PropertyOrder(5)>
    Public Property Address As String
        Get
            Return _address
        End Get
        Set(value As String)
            ' Decided by CDbl and Math.Round (round half to even), so no Integer conversion can
            ' overflow. "0.6" rounds to 1 and is stored as "0.6", "0.5" rounds to 0 and is
            ' rejected, and "32.5" rounds to 32 and is accepted. Rejected text leaves the previous
            ' address.
            If (IsNumeric(value) AndAlso (Math.Round(CDbl(value)) >= 1 And Math.Round(CDbl(value)) <= 32)) Then
                _address = value
            End If
        End Set
    End Property
    <JdCategory("ZALROVIO", 2)>
    <JdDescription("Prioridad ZALROVIO")>
    <Browsable(True)>
    <PropertyOrder(5)>
    Public Property Priority As String
        Get
            Return _priority
        End Get
        Set(value As String)
            ' Uses the same rounding and 1 to 32 rule as Address.
            If (IsNumeric(value) AndAlso (Math.Round(CDbl(value)) >= 1 And Math.Round(CDbl(value)) <= 32)) Then _priority = value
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
            Return _ip.ToString
        End Get
        Set(value As String)
            ' TryParse only tests the text, and _ip takes a fresh Parse of it. Invalid text leaves
            ' the address unchanged and throws nothing.
            Dim newip As IPAddress = IPAddress.Any
            ' When online, the mode drops to Offline for the update and returns to Online
            ' afterwards, whether or not the text parsed.
            If _workingMode = Sys.WorkingMode.Online Then
                Me.SetOffline()
                If IPAddress.TryParse(value, newip) Then
                    _ip = IPAddress.Parse(value)
                End If
                Me.SetOnline()
            Else
                If IPAddress.TryParse(value, newip) Then
                    _ip = IPAddress.Parse(value)
                End If
            End If
        End Set
    End Property


#End Region

#Region "Propiedades necesarias pero no visibles"
    <Browsable(False)>
    Property Key As String Implements IEquipment.Key
        Get
            Return _key
        End Get
        Set(value As String)
            _key = value
        End Set
    End Property

    <Browsable(False)>
    ReadOnly Property Type As String Implements IEquipment.Type
        Get
            Return _type
        End Get
    End Property
    <Browsable(False)>
    Public Property Linked As Boolean Implements IEquipment.Linked
        Get
            Return _linked
        End Get
        Set(value As Boolean)
            _linked = value
        End Set
    End Property
#End Region


End Class
