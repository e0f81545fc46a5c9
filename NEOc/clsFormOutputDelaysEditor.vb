' Builds a fixed-size modal window that edits four output delays for one device and sends them
' when asked. The constructor embeds a frmOutputDelaysEditor in a frmWindowTemplate, adds an Apply
' button to the window's menu strip, and fills four labels and spinners from the ids and delays
' arrays. pShow opens the window modally over the main form. Apply passes the device key and the
' four current spinner values to clsNEOcGUI.raiseSetOutputDelays. pWindowClose disposes the
' window.
Imports System.Windows.Forms

Public Class clsFormOutputDelaysEditor
   Implements IDisposable

   Private _disposed As Boolean = False
   Private _frmWindow As frmWindowTemplate = Nothing
   Private WithEvents _frmOutputDelaysEditor As frmOutputDelaysEditor = Nothing

   Private _btnApply As ToolStripButton = Nothing

   ''' <summary>
   ''' Device key given to the constructor; each Apply sends it with the delays.
   ''' </summary>
   Private _devKey As String = String.Empty

   Public Sub New(ByVal devKey As String, ByVal ids() As String, ByVal names() As String, ByVal delays() As Byte,
                  ByVal devModel As String, ByVal devIP As String)
      _devKey = devKey
      '----------------------------------------
      'ventana principal
      '----------------------------------------
      _frmWindow = New frmWindowTemplate
      With _frmWindow
         .pnlTopBarRightMin.Hide()
         .pnlTopBarRightMax.Hide()
         ' The height adds the template's top bar and menu strip to the editor form's height so
         ' the embedded editor fits exactly; equal minimum and maximum sizes then keep the window
         ' from being resized.
         .Size = New Size(New Point(frmOutputDelaysEditor.Width, frmOutputDelaysEditor.Height + .pnlTopBar.Height + .mnuPrincipalWindow.Height))
         .MinimumSize = .Size
         .MaximumSize = .Size
         .pnlBottomBar.Hide()
         .lblWindowTitle.Text = STR_APP_NAME
      End With
      '------------------------
      'formulario para mostrar
      '------------------------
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
      ' Each click reads the spinners at that moment, so Apply can be pressed repeatedly without
      ' reopening the window.
      AddHandler _btnApply.Click, Sub() pRaiseOutputDelaysApply()
      _frmWindow.mnuPrincipalWindow.Items.Add(_btnApply)

      _frmOutputDelaysEditor = New frmOutputDelaysEditor
      _frmOutputDelaysEditor.lblOutputDelays.Text = My.Resources.StringResources.SalidaRetardosEditar
      ' ids and delays need at least four entries. Any failure here is swallowed and leaves the
      ' labels or values that follow unset, fCheckValues is then skipped and apply is disabled.
      Try
         Dim deviceN As String = String.Empty
         Try
            ' If the device lookup or the cast to NEOExtension fails, deviceN stays empty and the
            ' label reads as the model, empty parentheses, then the IP.
            deviceN = CType(General.Sistema.getEquipment(devKey), NEOExtension).FlexnetId.ToString
         Catch ex As Exception
            deviceN = String.Empty
         End Try
         _frmOutputDelaysEditor.lblDevice.Text = devModel & " (" & deviceN & ") - " & devIP
         _frmOutputDelaysEditor.lblOutputDelay1.Text = My.Resources.StringResources.Salida & " #" & ids(0)
         _frmOutputDelaysEditor.lblOutputDelay2.Text = My.Resources.StringResources.Salida & " #" & ids(1)
         _frmOutputDelaysEditor.lblOutputDelay3.Text = My.Resources.StringResources.Salida & " #" & ids(2)
         _frmOutputDelaysEditor.lblOutputDelay4.Text = My.Resources.StringResources.Salida & " #" & ids(3)
         ' The spinners take the Byte delays in order, so nudDelay1 pairs with ids(0) and
         ' delays(0), and nudDelay4 with ids(3) and delays(3).
         _frmOutputDelaysEditor.nudDelay1.Value = delays(0)
         _frmOutputDelaysEditor.nudDelay2.Value = delays(1)
         _frmOutputDelaysEditor.nudDelay3.Value = delays(2)
         _frmOutputDelaysEditor.nudDelay4.Value = delays(3)
         _frmOutputDelaysEditor.fCheckValues()

      Catch ex As Exception
         _btnApply.Enabled = False

      End Try

      ' A Form must stop being top-level before it can be added to another control's Controls
      ' collection; WinForms throws otherwise.
      _frmOutputDelaysEditor.TopLevel = False
      _frmWindow.pnlContent.Margin = New Padding(0)
      _frmWindow.pnlContent.Padding = New Padding(0)
      _frmWindow.pnlContent.Controls.Add(_frmOutputDelaysEditor)
      With _frmOutputDelaysEditor
         .Dock = DockStyle.Fill
         .Enabled = True
         .Visible = True
      End With
   End Sub

   Public Overloads Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)
      GC.SuppressFinalize(Me)
   End Sub

   Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
      If Not _disposed Then
         If disposing Then
            ' Liberar recursos aquí. Por ejemplo:
            If _btnApply IsNot Nothing Then
               _btnApply.Dispose()
            End If
            If _frmWindow IsNot Nothing Then
               ' Disposing the window also disposes the embedded editor form, because it is a
               ' child control of pnlContent.
               _frmWindow.Close()
               _frmWindow.Dispose()
            End If

         End If

         ' Liberar recursos no administrados aquí.

      End If
      _disposed = True
   End Sub

   Public Function fbEditorIsVisible()
      Return _frmWindow.Visible
   End Function

   Public Sub pShow()
      _frmWindow.ShowDialog(clsNEOcGUI.frmMain)
   End Sub

   Public Sub pWindowClose()
      ' After this the window is disposed, so a later pShow on this instance acts on a disposed
      ' form.
      Me.Dispose()
   End Sub

   '------------------
   'PRIVATE
   '------------------

   Private Sub pRaiseOutputDelaysApply()
      ' CStr turns each Decimal spinner value into text, e.g. 25 becomes "25"; the array order
      ' matches the spinner and id order set up in the constructor.
      clsNEOcGUI.raiseSetOutputDelays(_devKey, New String() {CStr(_frmOutputDelaysEditor.nudDelay1.Value),
                                                            CStr(_frmOutputDelaysEditor.nudDelay2.Value),
                                                            CStr(_frmOutputDelaysEditor.nudDelay3.Value),
                                                            CStr(_frmOutputDelaysEditor.nudDelay4.Value)})
   End Sub

End Class
