''' <summary>
''' Extends the standard timer with an untyped Params value carried by the instance; the constructor
''' only forwards the interval in milliseconds.
''' </summary>
Public Class TimerEx
    Inherits System.Timers.Timer

    Private _Params As Object

    Public Sub New(ByVal interval As Double)
        MyBase.New(interval)
    End Sub

    Public Property Params As Object
        Get
            Return _Params
        End Get
        Set(ByVal value As Object)
            _Params = value
        End Set
    End Property

End Class
