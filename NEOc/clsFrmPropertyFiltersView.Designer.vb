<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class clsFrmPropertyFiltersView
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        tvFilters = New clsDoubleBufferedTreeView()
        SuspendLayout()
        ' 
        ' tvFilters
        ' 
        tvFilters.BorderStyle = BorderStyle.None
        tvFilters.Dock = DockStyle.Fill
        tvFilters.DrawMode = TreeViewDrawMode.OwnerDrawAll
        tvFilters.Location = New Point(0, 0)
        tvFilters.Name = "tvFilters"
        tvFilters.ShowPlusMinus = False
        tvFilters.Size = New Size(546, 540)
        tvFilters.TabIndex = 0
        ' 
        ' clsFrmPropertyFiltersView
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.White
        ClientSize = New Size(546, 540)
        Controls.Add(tvFilters)
        DoubleBuffered = True
        FormBorderStyle = FormBorderStyle.None
        Name = "clsFrmPropertyFiltersView"
        Text = "frmPropertyFilter"
        ResumeLayout(False)
    End Sub

    Friend WithEvents tvFilters As clsDoubleBufferedTreeView
End Class
