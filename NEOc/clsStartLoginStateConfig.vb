Imports System.Configuration

''' <summary>
''' Configuration section holding a single remembered login name under the "lastUserLogged"
''' attribute.
''' </summary>
Public Class clsStartLoginStateConfig
    Inherits ConfigurationSection

    <ConfigurationPropertyAttribute("lastUserLogged",
             DefaultValue:="",
             IsRequired:=False)>
    Public Property LastUserLogged() As String
        Get
            Return CType(Me("lastUserLogged"), String)
        End Get
        Set(value As String)
            ' Nothing is stored as an empty string, so the attribute always holds a string.
            Me("lastUserLogged") = If(value Is Nothing, String.Empty, value)
        End Set
    End Property
    ''' <summary>
    ''' Returning False lets the section be changed in code and saved back.
    ''' </summary>
    Public Overrides Function IsReadOnly() As Boolean
        Return False
    End Function
End Class
