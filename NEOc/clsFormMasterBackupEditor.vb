Imports NEOc.mdlOEM

''' <summary>
''' Same pattern as the VLAN editor: frmMasterBackUpEditor sits inside a fixed-size modal
''' frmWindowTemplate, and Apply raises raiseMasterBackupEditValues without closing the window.
''' </summary>
Public Class clsFormMasterBackupEditor
    Implements IDisposable

#Region "Propiedades"

    Private _disposed As Boolean = False

    ''' <summary>
    ''' Contendra el formulario modal de configuracion master/backup
    ''' </summary>
    Private _frmWindow As frmWindowTemplate = Nothing

    ''' <summary>
    ''' Contiene el formulario de configuracion master/backup
    ''' </summary>
    Private WithEvents _frmMasterBackupEditor As frmMasterBackUpEditor = Nothing
    Private _btnApply As ToolStripButton = Nothing

#End Region

#Region "Constructor"


    ''' <summary>
    ''' Constructor de la clase
    ''' Puede generar la ventana de dialogo para mostrar el editor master/backup
    ''' </summary>
    Public Sub New(ByVal enabled As Boolean, ByVal masterIp As String, ByVal backupIp As String)
        'Crea la ventana base
        _frmWindow = New frmWindowTemplate

        'Configura el aspecto de la ventana de dialogo
        _frmWindow.pnlTopBarRightMin.Hide()
        _frmWindow.pnlTopBarRightMax.Hide()
        ' The window gets the editor size plus the top bar and menu heights; equal minimum and
        ' maximum sizes keep the dialog from being resized.
        _frmWindow.Size = New Size(New Point(frmMasterBackUpEditor.Width, frmMasterBackUpEditor.Height + _frmWindow.pnlTopBar.Height + _frmWindow.mnuPrincipalWindow.Height))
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

        AddHandler _btnApply.Click, AddressOf pRaiseMasterBackupConfig

        _frmWindow.mnuPrincipalWindow.Items.Add(_btnApply)

        _frmMasterBackupEditor = New frmMasterBackUpEditor

        ' The addresses are put in the text boxes as given; nothing here checks their format.
        _frmMasterBackupEditor.chkEnableMasterBackup.Checked = enabled
        _frmMasterBackupEditor.tbxMasterIP.Text = masterIp
        _frmMasterBackupEditor.tbxBackupIP.Text = backupIp

        'Ajustes posteriores
        _frmMasterBackupEditor.TopLevel = False

        'Inserta el editor en la ventana base
        _frmWindow.pnlContent.Margin = New Padding(0)
        _frmWindow.pnlContent.Padding = New Padding(0)
        ' This works as a child control only because TopLevel was set to False above.
        _frmWindow.pnlContent.Controls.Add(_frmMasterBackupEditor)

        With _frmMasterBackupEditor
            .Dock = DockStyle.Fill
            .Enabled = True
            .Visible = True
        End With

    End Sub


#End Region

#Region "Dispose"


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
                    ' The window is closed before disposing, even if it was never shown.
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If
            End If
        End If
        Me._disposed = True
    End Sub

#End Region


#Region "Metodos Publicos"


    Public Function fbEditorIsVisible()
        Return _frmWindow.Visible
    End Function


    ''' <summary>
    ''' Muestra la ventana con el editor
    ''' </summary>
    Public Sub pShow()
        ' Blocks until the window closes.
        _frmWindow.ShowDialog(clsNEOcGUI.frmMain)
    End Sub

    Public Sub pWindowClose()
        ' After this the wrapper cannot be shown again.
        Me.Dispose()
    End Sub

#End Region

#Region "Eventos"

    Private Sub pRaiseMasterBackupConfig()
        ' The address text is sent as typed, with no check here.
        clsNEOcGUI.raiseMasterBackupEditValues(_frmMasterBackupEditor.chkEnableMasterBackup.Checked, _frmMasterBackupEditor.tbxMasterIP.Text, _frmMasterBackupEditor.tbxBackupIP.Text)
    End Sub


#End Region

End Class
