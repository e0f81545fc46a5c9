Imports System.ComponentModel
Imports System.Reflection
Imports filteredComboBox
Public Class clsFrmPropertyDataGridView

    Public Sub New()
        'prácticamente es lo que hace el framework cuando se crea un formulario nuevo, hay que llamarlo la primera línea de código del código constructor
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Builds one row per public property of a new emicTest instance. GetProperties returns
    ''' properties in no guaranteed order, so row order must not be relied on.
    ''' </summary>
    Private Sub frmPropertyDataGridView_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim emicSource As New emicTest
        Dim properties() As PropertyInfo
        Dim propertyInstance = emicSource
        Dim propertiesTypeBase = propertyInstance.GetType()
        properties = propertiesTypeBase.GetProperties()

        'Configuraremoos el grid con las propiedades que necesitemos
        dgvProperties.Font = CustomFont.GetInstance()
        dgvProperties.ColumnHeadersVisible = False
        dgvProperties.RowHeadersVisible = False

        'Añadimos columnas al datagridview
        'Property, que contiene el nombre de la propiedad
        'Value, que contiene su valor para el elemento de la matriz
        dgvProperties.Columns.Add("Property", "Property")
        ' Only the Value column stays editable.
        dgvProperties.Columns("Property").ReadOnly = True 'get the property read-only
        dgvProperties.Columns.Add("Value", "Value")


        'Por cada propiedad que tenga el dispositivo, obtenemos el nombre de la propiedad y su valor
        For Each propertyInfo In properties
            'nos recorremos los atributos asociados a la propiedad
            Dim atrib = Attribute.GetCustomAttributes(propertyInfo, GetType(TypeConverterAttribute))
            ' The row is added before its cell is replaced, so that cell must target the last row.
            dgvProperties.Rows.Add(propertyInfo.Name, propertyInfo.GetValue(propertyInstance, Nothing).ToString())

            ' Only properties that carry a TypeConverterAttribute get a list cell in place of a
            ' text cell.
            If atrib.Length > 0 Then
                'aqui debemos definir el combobox filtrado que necesitamos para mostrar las opciones 
                Dim comboboxDGV As New clsCustomComboBoxDGVCell({"Antonio", "Alberto", "Anastasio", "Bartolomé", "Bernardo", "Carlos", "Ceferino", "David", "Ernesto", "Fernando", "Felipe", "Gustavo", "Gonzalo"}, 0)
                ' AllowUserToAddRows is False, so there is no placeholder row and RowCount - 1 is
                ' the row added above.
                dgvProperties(1, dgvProperties.RowCount - 1) = comboboxDGV
            End If



        Next
    End Sub

    ''' <summary>
    ''' Permite adecuar el dataGridView
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub dataGridView1_CellPainting(
        sender As Object,
        e As DataGridViewCellPaintingEventArgs) Handles dgvProperties.CellPainting
        'seleccionamos la celda que nos interesa para poder cambiar las propiedades
        Dim cellRect = New Rectangle(e.CellBounds.X + 2, e.CellBounds.Y + 2, e.CellBounds.Width - 3, e.CellBounds.Height - 2)
        Dim textRect = New Rectangle(e.CellBounds.X + 2, e.CellBounds.Y + 2, e.CellBounds.Width - 3, e.CellBounds.Height - 3)

        'brushes que vamos a utilizar para activar o desactivar
        Dim whiteBrush = New SolidBrush(Color.White)
        Dim columnBrush = New SolidBrush(Color.FromArgb(224, 224, 224))
        Dim splitBrush = New SolidBrush(dgvProperties.GridColor)
        Dim gridPen = New Pen(splitBrush)
        Try
            e.Graphics.FillRectangle(whiteBrush, e.CellBounds)

            'rectangulo gris, que vamos a marcar de manera general para la columna de Categoria
            If dgvProperties.Columns("Property").Index = e.ColumnIndex AndAlso
            e.RowIndex >= 0 Then
                ' The gray area is inset 2px on the left and 1px on the right. For example, a
                ' 100px wide cell gets a 97px fill starting at X + 2, which leaves the grid line
                ' visible.
                e.Graphics.FillRectangle(columnBrush, cellRect)
                If e.Value IsNot Nothing Then
                    e.Graphics.DrawString(CStr(e.Value), e.CellStyle.Font,
                                      Brushes.Black,
                                      CType(e.CellBounds.X + 3, Single),
                                      CType(e.CellBounds.Y + 3, Single),
                                      StringFormat.GenericDefault)
                End If
                ' Handled stops the default painting of Property cells. Value cells fall through
                ' and are painted by default over the white fill.
                e.Handled = True
            ElseIf dgvProperties.Columns("Value").Index = e.ColumnIndex AndAlso e.RowIndex >= 0 Then

            End If
        Finally
            ' Finally frees the GDI objects on every paint, even when drawing throws.
            gridPen.Dispose()
            splitBrush.Dispose()
            whiteBrush.Dispose()
            columnBrush.Dispose()
        End Try

    End Sub

End Class
