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

    ''' <summary>
    ''' Lists the recent projects by file name, in the order of RECENT_PRJS, so a row index is also
    ''' the index of its full path there. Empty slots come last and are left out.
    ''' </summary>
    Private Sub frmWelcome_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        lbxRecentProjects.Items.Clear()
        For Each prj As String In mdlMain.RECENT_PRJS
            If String.IsNullOrEmpty(prj) Then Exit For
            lbxRecentProjects.Items.Add(IO.Path.GetFileNameWithoutExtension(prj))
        Next
        btnOpenSelected.Enabled = False
    End Sub

    Private Sub lbxRecentProjects_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbxRecentProjects.SelectedIndexChanged
        If Me.lbxRecentProjects.SelectedIndices.Count = 1 Then
            Me.btnOpenSelected.Enabled = True
        Else
            Me.btnOpenSelected.Enabled = False

        End If
        ' List items must stay in the same order as RECENT_PRJS, because the selected index picks
        ' the full path shown in the tooltip.
        If Me.lbxRecentProjects.SelectedIndex >= 0 Then
            ToolTipWelcome.SetToolTip(Me.lbxRecentProjects, mdlMain.RECENT_PRJS(Me.lbxRecentProjects.SelectedIndex))
        End If
    End Sub

End Class
