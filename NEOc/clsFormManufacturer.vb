''' <summary>
''' Empty class whose constructor does nothing and keeps no state.
''' </summary>
Public Class clsFormManufacturer

    Public Sub New()

    End Sub
End Class
