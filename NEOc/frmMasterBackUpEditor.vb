''' <summary>
''' Sets up a dialog where the user switches master/backup operation on or off and types a master
''' and a backup IP address; the constructor applies the shared font, loads localized captions and
''' starts with everything disabled, after which the checkbox alone controls whether the two IP
''' boxes can be edited.
''' </summary>
Public Class frmMasterBackUpEditor

    Private _enabled As Boolean = False
    Private _masterIP As String
    Private _backupIP As String

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        ' Establecer la fuente del formulario
        Dim control As Object
        ' Only the form's direct child controls are iterated here.
        For Each control In Controls
            control.font = CustomFont.GetInstance(9, System.Drawing.FontStyle.Regular)
        Next
        '6) Cargo los valores
        lblMasterBackupConfig.Text = My.Resources.StringResources.NeoPlusMasterBackupConfiguracion

        chkEnableMasterBackup.Text = My.Resources.StringResources.NeoPlusMasterBackupHabilitado
        lblMasterIP.Text = My.Resources.StringResources.NeoPlusMasterBackupMasterIp
        lblBackupIP.Text = My.Resources.StringResources.NeoPlusMasterBackupBackupIp

        ' Unchecking does not raise CheckedChanged when the box is already unchecked, so the two
        ' IP boxes are disabled explicitly below.
        chkEnableMasterBackup.Checked = False
        tbxMasterIP.Enabled = False
        tbxBackupIP.Enabled = False

    End Sub

    Private Sub chkEnableMasterBackup_CheckedChanged(sender As Object, e As EventArgs) Handles chkEnableMasterBackup.CheckedChanged
        tbxMasterIP.Enabled = chkEnableMasterBackup.Checked
        tbxBackupIP.Enabled = chkEnableMasterBackup.Checked
    End Sub
End Class
