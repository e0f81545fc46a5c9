''' <summary>
''' Columna de botones cuyas celdas pueden deshabilitarse (Enabled). El dibujo lo hace el
''' CellPainting de las rejillas (mdlDatagridUtils), que pinta en gris el texto de las celdas
''' deshabilitadas.
''' </summary>
Public Class DataGridViewDisableButtonColumn
    Inherits DataGridViewButtonColumn

    Public Sub New()
        Me.CellTemplate = New DataGridViewDisableButtonCell()
    End Sub

End Class

Public Class DataGridViewDisableButtonCell
    Inherits DataGridViewButtonCell

    Public Property Enabled As Boolean = True

    Public Overrides Function Clone() As Object
        Dim cell As DataGridViewDisableButtonCell = CType(MyBase.Clone(), DataGridViewDisableButtonCell)
        cell.Enabled = Me.Enabled
        Return cell
    End Function

End Class
