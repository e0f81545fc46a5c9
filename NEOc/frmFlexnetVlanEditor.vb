''' <summary>
''' Sets up a form with two numeric VLAN fields, two option buttons and a defaults button; the
''' constructor applies one font, localized texts and the 1 to 4095 range, and the button resets
''' both fields to 1.
''' </summary>
Public Class frmFlexnetVlanEditor

	Public Sub New()
		InitializeComponent()

		' Only controls directly on the form get the font; children of containers are not visited.
		For Each Control In Me.Controls
			Control.font = CustomFont.GetInstance(9, FontStyle.Regular)
		Next

		Me.lblFlexnetVlanConfig.Text = My.Resources.StringResources.VlanConfiguracion
		Me.nudVlanAudio.Minimum = 1
		Me.nudVlanAudio.Maximum = 4095
		Me.nudVlanDatos.Minimum = 1
		Me.nudVlanDatos.Maximum = 4095

		Me.lblVlanAudio.Text = My.Resources.StringResources.VLANaudio
		Me.lblVlanDatos.Text = My.Resources.StringResources.VLANdatos
		Me.rbtAplicarSistema.Text = My.Resources.StringResources.VlanAplicarASistema
		Me.rbtAplicarDispositivo.Text = My.Resources.StringResources.VlanAplicarADispositivo
		Me.btnDefaultValues.Text = My.Resources.StringResources.ValoresPorDefecto

	End Sub

	Private Sub Button1_Click(sender As Object, e As EventArgs) Handles btnDefaultValues.Click
		' 1 is the minimum set in the constructor, so the value stays in range.
		nudVlanAudio.Value = 1
		nudVlanDatos.Value = 1
	End Sub
End Class
