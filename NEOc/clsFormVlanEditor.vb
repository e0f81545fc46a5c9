' Builds a fixed-size modal dialog that places a VLAN editor form inside a generic window
' template, filled with the data and audio VLAN values and a choice of where to apply them. The
' Apply button on the window's menu strip sends the current values through
' clsNEOcGUI.raiseVLANEditValue and leaves the window open. pShow blocks in ShowDialog until the
' window closes. pWindowClose, or Dispose, closes and disposes it, so pShow is of no use after
' either one.
Imports NEOc.mdlOEM

Public Class clsFormVlanEditor
    Implements IDisposable

#Region "Propiedades"

    Private _disposed As Boolean = False

    ''' <summary>
    ''' Contendra el formulario modal de configuracion de VLANs
    ''' </summary>
    Private _frmWindow As frmWindowTemplate = Nothing

    ''' <summary>
    ''' Contiene el formulario de configuracion de VLANs
    ''' </summary>
    Private WithEvents _frmFlexnetVlanEditor As frmFlexnetVlanEditor = Nothing
    ''' <summary>
    ''' Kept in a field so that Dispose can release it; the field is not WithEvents, so its Click is
    ''' wired with AddHandler instead.
    ''' </summary>
    Private _btnApply As ToolStripButton = Nothing

#End Region

#Region "Constructor"


    ''' <summary>
    ''' Constructor de la clase
    ''' Puede generar la ventana de dialogo para mostrar el editor VLAN
    ''' </summary>
    Public Sub New(ByVal onlyOnDevice As Boolean, ByVal dataVlan As String, ByVal audioVlan As String)
        'Crea la ventana base
        _frmWindow = New frmWindowTemplate

        'Configura el aspecto de la ventana de dialogo
        _frmWindow.pnlTopBarRightMin.Hide()
        _frmWindow.pnlTopBarRightMax.Hide()
        ' Window size is the editor size plus the top bar and menu heights, so the docked editor
        ' fills the content area exactly; for example, a 400x300 editor with a 30 top bar and a 26
        ' menu gives 400x356, and equal minimum and maximum sizes lock it.
        _frmWindow.Size = New Size(New Point(frmFlexnetVlanEditor.Width, frmFlexnetVlanEditor.Height + _frmWindow.pnlTopBar.Height + _frmWindow.mnuPrincipalWindow.Height))
        _frmWindow.MinimumSize = _frmWindow.Size
        _frmWindow.MaximumSize = _frmWindow.Size
        _frmWindow.pnlBottomBar.Hide()
        _frmWindow.lblWindowTitle.Text = STR_APP_NAME

        _btnApply = New ToolStripButton
        With _btnApply
            .Image = My.Resources.applyIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = False
            .Width = 100
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Alignment = ToolStripItemAlignment.Right
            .Text = My.Resources.StringResources.Aplicar
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With

        AddHandler _btnApply.Click, AddressOf pRaiseFlexnetVlanConfig

        _frmWindow.mnuPrincipalWindow.Items.Add(_btnApply)

        'Crea el editor
        _frmFlexnetVlanEditor = New frmFlexnetVlanEditor

        ' Offline work allows only the system target; online with onlyOnDevice locks both options
        ' on device; otherwise both can be chosen and system is the default.
        If General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
            _frmFlexnetVlanEditor.rbtAplicarSistema.Enabled = True
            _frmFlexnetVlanEditor.rbtAplicarDispositivo.Enabled = False
            _frmFlexnetVlanEditor.rbtAplicarSistema.Checked = True
        Else
            If (onlyOnDevice) Then
                _frmFlexnetVlanEditor.rbtAplicarSistema.Enabled = False
                _frmFlexnetVlanEditor.rbtAplicarDispositivo.Enabled = False
                _frmFlexnetVlanEditor.rbtAplicarDispositivo.Checked = True
            Else
                _frmFlexnetVlanEditor.rbtAplicarSistema.Enabled = True
                _frmFlexnetVlanEditor.rbtAplicarDispositivo.Enabled = True
                _frmFlexnetVlanEditor.rbtAplicarSistema.Checked = True
            End If
        End If

        ' The string is converted implicitly to Decimal, so text that is not numeric, or a number
        ' outside the control's Minimum and Maximum, makes the constructor throw.
        _frmFlexnetVlanEditor.nudVlanDatos.Value = dataVlan
        _frmFlexnetVlanEditor.nudVlanAudio.Value = audioVlan

        'Ajustes posteriores
        _frmFlexnetVlanEditor.TopLevel = False

        'Inserta el editor en la ventana base
        _frmWindow.pnlContent.Margin = New Padding(0)
        _frmWindow.pnlContent.Padding = New Padding(0)
        ' This works only because TopLevel was set False just before, since a top-level form can't
        ' be added as a child control.
        _frmWindow.pnlContent.Controls.Add(_frmFlexnetVlanEditor)

        With _frmFlexnetVlanEditor
            .Dock = DockStyle.Fill
            .Enabled = True
            .Visible = True
        End With

    End Sub


#End Region

#Region "Dispose"


    ''' <summary>
    ''' Finalization is suppressed because Dispose(True) has already released the window and the
    ''' button.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Chequea si ya fue ''disposed''
        If Not Me._disposed Then
            ' Si el disposing es true,dispose all los recursos managed.
            If disposing Then
                If _btnApply IsNot Nothing Then
                    _btnApply.Dispose()
                End If
                If _frmWindow IsNot Nothing Then
                    ' Close comes before Dispose, so a window still showing is closed first.
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If
            End If
        End If
        ' Set even when disposing is False, so a later call does nothing.
        Me._disposed = True
    End Sub

#End Region


#Region "Metodos Publicos"


    ''' <summary>
    ''' No As clause, so the Boolean comes back as Object.
    ''' </summary>
    Public Function fbEditorIsVisible()
        Return _frmWindow.Visible
    End Function


    ''' <summary>
    ''' Muestra la ventana con el editor
    ''' </summary>
    Public Sub pShow()
        ' Blocks until the window closes, with the main form as owner.
        _frmWindow.ShowDialog(clsNEOcGUI.frmMain)
    End Sub

    Public Sub pWindowClose()
        Me.Dispose()
    End Sub

#End Region

#Region "Eventos"

    ''' <summary>
    ''' The values go out as strings, and the third argument is True only when the device option is
    ''' selected.
    ''' </summary>
    Private Sub pRaiseFlexnetVlanConfig()
        clsNEOcGUI.raiseVLANEditValue(_frmFlexnetVlanEditor.nudVlanDatos.Value.ToString(), _frmFlexnetVlanEditor.nudVlanAudio.Value.ToString(), _frmFlexnetVlanEditor.rbtAplicarDispositivo.Checked)
    End Sub


#End Region

End Class
