' Holds the settings of one piece of equipment of type "vapmic" behind the IEquipment contract and
' shows them as properties decorated for a property grid. The constructor draws a key and an Id
' from the shared General helpers. SetOnline and SetOffline only change a stored working mode,
' which the IP setter reads and puts back around its update. Address and Priority accept only
' numeric text whose Integer value lies in 1 to 32, and otherwise keep their previous text without
' an error. Dispose only records that it has run.
Imports System.ComponentModel
Imports System.Net
Imports System.Net.Sockets
Imports System.Xml.Serialization

<Serializable()>
Public Class FPMic
    Implements IEquipment
    Implements IDisposable

    Private _id As Integer = 0
    Private _key As String = String.Empty
    Private _type As String = "vapmic"
    Private _name As String = String.Empty
    Private _model As String = String.Empty
    Private _description As String = String.Empty
    ''' <summary>
    ''' The initial "0" is outside the 1 to 32 range the Address setter accepts, so it can only come
    ''' from this initializer; the same holds for _priority.
    ''' </summary>
    Private _address As String = "0"
    Private _priority As String = "0"
    Private _ip As IPAddress = New IPAddress(0) ' IPAddress.Any no es serializable en Mono
    Private _mask As IPAddress = New IPAddress(0)
    Private _gateway As IPAddress = New IPAddress(0)
    Private _workingMode As Sys.WorkingMode
    Private _linked As Boolean = False
    Private _disposed As Boolean = False

#Region "Constructores y destructor"

    ''' <summary>
    ''' Both values go through the property setters, so the object has its key and Id before any
    ''' caller can read them.
    ''' </summary>
    Public Sub New()
        Me.Key = General.GenerateKey()
        Me.Id = General.Sistema.getNewEquipmentId()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only an explicit Dispose (disposing True) sets the flag. A call with False leaves it unset,
    ''' and a second Dispose finds it set and does nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then
                Me._disposed = True
            End If

        End If
    End Sub

#End Region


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

    Public Property Id As Integer Implements IEquipment.Id
        Get
            Return _id
        End Get
        Set(value As Integer)
            _id = value
        End Set
    End Property

#Region "Informacion"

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

    <JdCategory("ZALROVIO", 2)>
    <JdDescription("Direccion ZALROVIO")>
    <Browsable(True)>
    <PropertyOrder(5)>
    Public Property Address As String
        Get
            Return _address
        End Get
        Set(value As String)
            ' IsNumeric keeps non-numeric text away from CInt. CInt rounds half to even: "7" is
            ' stored, "0" and "33" are rejected, and "32.5" rounds to 32 and is stored as the text
            ' "32.5". Numeric text beyond the Integer range makes CInt throw OverflowException.
            If (IsNumeric(value) AndAlso (CInt(value) >= 1 And CInt(value) <= 32)) Then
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
            ' Uses the same 1 to 32 check as Address; rejected input leaves the previous priority.
            If (IsNumeric(value) AndAlso (CInt(value) >= 1 And CInt(value) <= 32)) Then _priority = value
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
            ' newip only takes the TryParse result, and _ip is filled by a second Parse of the
            ' same text. Unparseable text leaves the old address and raises nothing.
            Dim newip As IPAddress = IPAddress.Any
            ' When online, the mode is switched off for the update and set back to Online
            ' afterwards. Callers see the same mode before and after, even when the text is
            ' rejected.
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
    ''' <summary>
    ''' Browsable(False) keeps Key, Type and Linked out of a PropertyGrid, while callers can still
    ''' reach them through IEquipment.
    ''' </summary>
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
