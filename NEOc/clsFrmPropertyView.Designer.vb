Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class clsFrmPropertyView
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
        scProperties = New System.Windows.Forms.SplitContainer()
        tvProps = New NEOc.clsDoubleBufferedTreeView()
        pnlPropView = New System.Windows.Forms.Panel()
        pgProps = New System.Windows.Forms.PropertyGrid()
        CType(scProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        scProperties.Panel1.SuspendLayout()
        scProperties.Panel2.SuspendLayout()
        scProperties.SuspendLayout()
        pnlPropView.SuspendLayout()
        SuspendLayout()
        ' 
        ' scProperties
        ' 
        scProperties.BackColor = Color.FromArgb(CByte(224), CByte(224), CByte(224))
        scProperties.Dock = System.Windows.Forms.DockStyle.Fill
        scProperties.FixedPanel = FixedPanel.Panel1
        scProperties.Location = New System.Drawing.Point(0, 0)
        scProperties.Name = "scProperties"
        ' 
        ' scProperties.Panel1
        ' 
        scProperties.Panel1.BackColor = Color.White
        scProperties.Panel1.Controls.Add(tvProps)
        scProperties.Panel1MinSize = 200
        ' 
        ' scProperties.Panel2
        ' 
        scProperties.Panel2.BackColor = Color.White
        scProperties.Panel2.Controls.Add(pnlPropView)
        scProperties.Panel2MinSize = 200
        scProperties.Size = New System.Drawing.Size(840, 646)
        scProperties.SplitterDistance = 200
        scProperties.TabIndex = 1
        ' 
        ' tvProps
        ' 
        tvProps.BorderStyle = System.Windows.Forms.BorderStyle.None
        tvProps.Dock = System.Windows.Forms.DockStyle.Fill
        tvProps.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll
        tvProps.FullRowSelect = True
        tvProps.HideSelection = False
        tvProps.Indent = 15
        tvProps.Location = New System.Drawing.Point(0, 0)
        tvProps.Name = "tvProps"
        tvProps.ShowLines = False
        tvProps.ShowPlusMinus = False
        tvProps.ShowRootLines = False
        tvProps.Size = New System.Drawing.Size(200, 646)
        tvProps.TabIndex = 1
        ' 
        ' pnlPropView
        ' 
        pnlPropView.Controls.Add(pgProps)
        pnlPropView.Dock = System.Windows.Forms.DockStyle.Fill
        pnlPropView.Location = New System.Drawing.Point(0, 0)
        pnlPropView.Name = "pnlPropView"
        pnlPropView.Size = New System.Drawing.Size(636, 646)
        pnlPropView.TabIndex = 2
        ' 
        ' pgProps
        ' 
        pgProps.Dock = System.Windows.Forms.DockStyle.Fill
        pgProps.Font = New Font("Century Gothic", 6F)
        pgProps.HelpVisible = False
        pgProps.LineColor = Color.Silver
        pgProps.Location = New System.Drawing.Point(0, 0)
        pgProps.Name = "pgProps"
        pgProps.Size = New System.Drawing.Size(636, 646)
        pgProps.TabIndex = 0
        pgProps.ToolbarVisible = False
        pgProps.UseCompatibleTextRendering = True
        ' 
        ' frmPropertyView
        ' 
        AutoScaleDimensions = New System.Drawing.SizeF(6F, 13F)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        ClientSize = New System.Drawing.Size(840, 646)
        Controls.Add(scProperties)
        DoubleBuffered = True
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Name = "frmPropertyView"
        Text = "frmPropertyView"
        scProperties.Panel1.ResumeLayout(False)
        scProperties.Panel2.ResumeLayout(False)
        CType(scProperties, System.ComponentModel.ISupportInitialize).EndInit()
        scProperties.ResumeLayout(False)
        pnlPropView.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    Friend WithEvents scProperties As SplitContainer
    Friend WithEvents pgProps As PropertyGrid
    Friend WithEvents pnlPropView As Panel
    Friend WithEvents tvProps As clsDoubleBufferedTreeView
End Class
