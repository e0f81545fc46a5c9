Public Class frmWelcome

    Public Sub New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent()
        Dim ctrl

        ' Me.Controls holds only the three panels; the controls inside them inherit this font
        ' unless it is set below.
        For Each ctrl In Me.Controls
            ctrl.font = CustomFont.GetInstance(9, FontStyle.Regular)
        Next

        lbxRecentProjects.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        lblNewProject.Font = CustomFontBold.GetInstance(9, FontStyle.Bold)
        lblRecentProjects.Font = CustomFontBold.GetInstance(9, FontStyle.Bold)
        lblFirmwareUpdate.Font = CustomFontBold.GetInstance(9, FontStyle.Bold)

        AddHandler Me.Load, AddressOf frmWelcome_Load
    End Sub

    Private Sub lbxRecentProjects_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbxRecentProjects.SelectedIndexChanged
        If Me.lbxRecentProjects.SelectedIndices.Count = 1 Then
            Me.btnOpenSelected.Enabled = True
        Else
            Me.btnOpenSelected.Enabled = False

        End If
        ' List items must stay in the same order as RECENT_PRJS, because the selected index picks
        ' the full path shown in the tooltip.
        ToolTipWelcome.SetToolTip(Me.lbxRecentProjects, mdlMain.RECENT_PRJS(Me.lbxRecentProjects.SelectedIndex))
    End Sub

End Class
