Imports System.Security.Permissions
Imports System.Windows.Forms.Design

''' <summary>
''' Grid column whose cells edit through NumericUpDownCell; the CellTemplate override keeps the
''' template to that cell type or Nothing.
''' </summary>
Public Class NumericUpDownColumn
    Inherits DataGridViewColumn

    Public Sub New()
        ' Cells added to the column are cloned from this template, so the column starts with a
        ' NumericUpDownCell.
        MyBase.New(New NumericUpDownCell())
    End Sub

    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)
            ' Only Nothing, NumericUpDownCell, or a type derived from NumericUpDownCell is
            ' accepted. Other cells raise InvalidCastException.
            If value IsNot Nothing AndAlso Not GetType(NumericUpDownCell).IsAssignableFrom(value.GetType()) Then
                Throw New InvalidCastException("Must be a NumericUpDownCell")
            End If
            MyBase.CellTemplate = value
        End Set
    End Property
End Class
