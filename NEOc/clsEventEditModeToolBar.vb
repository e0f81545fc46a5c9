''' <summary>
''' Builds a hidden toolbar, docked at the top, that holds a label and six buttons for an event
''' editing session: start, confirm, discard, load from file, save to file and delete all. The
''' buttons start disabled. pSetEditMode and pEnableEditMode switch them between states, and
''' pEnableToolbar switches the whole strip. The class keeps no edit state of its own: each click
''' only calls a shared clsNEOcGUI raise method, so button states change only when the owner calls
''' back into these methods.
''' </summary>
Public Class clsEventEditModeToolbar
    Implements IDisposable

#Region "Controls"

    ''' <summary>
    ''' Friend so the hosting form can add the strip to its controls; it is created with Visible
    ''' False and nothing in this class shows it.
    ''' </summary>
    Friend tsEventsEditMode As ToolStrip
    ''' <summary>
    ''' WithEvents lets the Handles clauses at the end of the class wire each Click without
    ''' AddHandler.
    ''' </summary>
    Private WithEvents tsbEventEditModeStart As ToolStripButton
    Private WithEvents tsbEventEditModeConfirm As ToolStripButton
    Private WithEvents tsbEventEditModeDiscard As ToolStripButton
    ''' <summary>
    ''' Initialised at declaration, so the label already exists when the constructor adds it as the
    ''' first item of the strip.
    ''' </summary>
    Private lblEventsEditMode As New ToolStripLabel With {
        .Text = My.Resources.StringResources.EventosEditar,
        .Font = CustomFontBold.GetInstance(9, FontStyle.Bold),
        .AutoSize = True
    }

    ''' <summary>
    ''' Splits the edit-session buttons from the file and delete buttons in the item order set
    ''' below.
    ''' </summary>
    Private tsSeparatpor1 As New ToolStripSeparator
    Private WithEvents tsbEventsSaveToFile As ToolStripButton
    Private WithEvents tsbEventsLoadFromFile As ToolStripButton
    Private WithEvents tsbEventsDeleteAll As ToolStripButton


#End Region

#Region "Builder"

    ''' <summary>
    ''' Constructor for editMorde toolbar
    ''' </summary>
    Public Sub New()
        ' Each button starts disabled, and only pSetEditMode or pEnableEditMode turn them on; the
        ' three session buttons get a bold font of their own.
        tsbEventEditModeStart = New ToolStripButton
        With tsbEventEditModeStart
            .Image = My.Resources.eventsEditIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.EventosIniciarEdicionBoton
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            .Font = CustomFontBold.GetInstance(9, FontStyle.Bold)
        End With
        tsbEventEditModeConfirm = New ToolStripButton
        With tsbEventEditModeConfirm
            .Image = My.Resources.applyIcon2
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.EventosConfirmarCambiosBoton
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            .Font = CustomFontBold.GetInstance(9, FontStyle.Bold)
        End With
        tsbEventEditModeDiscard = New ToolStripButton
        With tsbEventEditModeDiscard
            .Image = My.Resources.CancelIcon2
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.EventosDescartarCambiosBoton
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
            .Font = CustomFontBold.GetInstance(9, FontStyle.Bold)
        End With
        ' No font is set on the file and delete buttons, so they take the regular font given to
        ' the strip itself.
        tsbEventsLoadFromFile = New ToolStripButton
        With tsbEventsLoadFromFile
            .Image = My.Resources.openIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.EventosCargarDesdeFichero & My.Resources.StringResources.PuntosSuspensivos
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
        End With
        tsbEventsSaveToFile = New ToolStripButton
        With tsbEventsSaveToFile
            .Image = My.Resources.saveIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.EventosGuardarEnFichero & My.Resources.StringResources.PuntosSuspensivos
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
        End With
        tsbEventsDeleteAll = New ToolStripButton
        With tsbEventsDeleteAll
            .Image = My.Resources.deleteIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = clsNEOcGUI.cDEFAULT_BUTTON_HEIGHT
            .Text = My.Resources.StringResources.EventosBorrarTodo
            .Margin = New Padding(3, 0, 3, 0)
            .BackColor = Color.Transparent
            .Enabled = False
        End With

        ' The AddRange order fixes the display order from left to right: label, start, confirm,
        ' discard, separator, load, save, delete.
        tsEventsEditMode = New ToolStrip
        With tsEventsEditMode
            .Font = CustomFont.GetInstance(9, FontStyle.Regular)
            .RenderMode = ToolStripRenderMode.Professional
            .Renderer = New CustomMenuStripRenderer(New clsDefaultColorScheme)
            .BackColor = Color.FromArgb(224, 224, 224)
            .Padding = New Padding(0, 5, 5, 4)
            .Height = 26
            .Dock = DockStyle.Top
            .Visible = False
            .Items.AddRange(New ToolStripItem() {lblEventsEditMode, tsbEventEditModeStart, tsbEventEditModeConfirm, tsbEventEditModeDiscard, tsSeparatpor1, tsbEventsLoadFromFile, tsbEventsSaveToFile, tsbEventsDeleteAll})
            .GripStyle = ToolStripGripStyle.Hidden
        End With

        ' RoundedEdges exists only on ToolStripProfessionalRenderer, so the TypeOf guard keeps
        ' DirectCast from throwing if the custom renderer is not derived from it; in that case the
        ' edges are left as the renderer draws them.
        If TypeOf (Me.tsEventsEditMode.Renderer) Is ToolStripProfessionalRenderer Then
            DirectCast(Me.tsEventsEditMode.Renderer, ToolStripProfessionalRenderer).RoundedEdges = False
        End If

    End Sub

#End Region

#Region "Dispose"

    ''' <summary>
    ''' Set after the first Dispose call so that later calls release nothing a second time.
    ''' </summary>
    Private disposedValue As Boolean

    ' Dispose(disposing Boolean) activa IDisposable.Dispose() el cual a su vez
    ' libera la memoria usada por el objeto
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Liberar otros estados administrados (objetos administrados)
                Me.tsbEventEditModeStart.Dispose()
                Me.tsbEventEditModeConfirm.Dispose()
                Me.tsbEventEditModeDiscard.Dispose()
                Me.tsSeparatpor1.Dispose()
                Me.tsbEventsLoadFromFile.Dispose()
                Me.tsbEventsSaveToFile.Dispose()
                Me.tsbEventsDeleteAll.Dispose()
                Me.tsEventsEditMode.Dispose()
            End If
        End If
        ' Marked as disposed even when disposing is False, which releases nothing.
        Me.disposedValue = True
    End Sub

    ' ¡Este código lo agrega Visual Basic para implementar correctamente el patrón descartable!
    Public Sub Dispose() Implements IDisposable.Dispose
        ' No cambie este código. Coloque el código de limpieza en el método Dispose(disposing As Boolean).
        Me.Dispose(True)
    End Sub

#End Region

#Region "Metodos Publicos"

    ''' <summary>
    ''' Pone los controles en modo edicion de eventos
    ''' Deshabilita el boton de iniciar edicion
    ''' Habilita el boton de confirmar cambios
    ''' </summary>
    Public Sub pSetEditMode(ByVal edit As Boolean)
        ' Start is the inverse of the other five: edit True gives start off and the rest on; edit
        ' False gives start on and the rest off, so the start group and the session group are
        ' never usable together.
        tsbEventEditModeStart.Enabled = Not edit
        tsbEventEditModeConfirm.Enabled = edit
        tsbEventEditModeDiscard.Enabled = edit
        tsbEventsLoadFromFile.Enabled = edit
        tsbEventsSaveToFile.Enabled = edit
        tsbEventsDeleteAll.Enabled = edit
    End Sub

    ''' <summary>
    ''' Unlike pSetEditMode, this gives all six buttons the same value, so True leaves start and
    ''' confirm enabled together until a later pSetEditMode call restores the split.
    ''' </summary>
    Public Sub pEnableEditMode(ByVal enable As Boolean)
        tsbEventEditModeStart.Enabled = enable
        tsbEventEditModeConfirm.Enabled = enable
        tsbEventEditModeDiscard.Enabled = enable
        tsbEventsLoadFromFile.Enabled = enable
        tsbEventsSaveToFile.Enabled = enable
        tsbEventsDeleteAll.Enabled = enable
    End Sub

    ''' <summary>
    ''' Acts only on the strip as a whole; the Enabled values that the two methods above give to
    ''' each button are not touched here.
    ''' </summary>
    Public Sub pEnableToolbar(ByVal enable As Boolean)
        tsEventsEditMode.Enabled = enable
    End Sub


#End Region

#Region "Metodos y eventos privados"

    ''' <summary>
    ''' Only signals clsNEOcGUI; the buttons stay as they are until the owner responds by calling
    ''' pSetEditMode.
    ''' </summary>
    Private Sub hEnterEditMode() Handles tsbEventEditModeStart.Click

        clsNEOcGUI.raiseEnterEventsEditMode()

    End Sub

    Private Sub hConfirmChanges() Handles tsbEventEditModeConfirm.Click

        ' Confirm and discard share one exit call, and the flag tells it apart: True to keep the
        ' changes here, False in the discard handler below.
        clsNEOcGUI.raiseExitEventsEditMode(True)

    End Sub

    Private Sub hDiscardChanges() Handles tsbEventEditModeDiscard.Click

        clsNEOcGUI.raiseExitEventsEditMode(False)

    End Sub

    Private Sub hLoadFromFile() Handles tsbEventsLoadFromFile.Click

        clsNEOcGUI.raiseImportEventsFromFile()

    End Sub

    Private Sub hSavetoFile() Handles tsbEventsSaveToFile.Click

        clsNEOcGUI.raiseExportEventsToFile()

    End Sub

    Private Sub hDeleteAll() Handles tsbEventsDeleteAll.Click

        ' Delete all is passed on as a factory reset of the events.
        clsNEOcGUI.raiseEventsFactoryReset()

    End Sub


#End Region

End Class
