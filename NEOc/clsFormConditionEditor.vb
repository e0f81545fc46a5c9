' Runs a modal editor for boolean conditions made of trigger names joined by AND, OR, NOT and
' brackets, typed into a RichTextBox above an embedded trigger list grid. Toolbar buttons, grid
' double clicks and typing all go through pEditCondition. It rebuilds the text, converts it to the
' compact form of fsConvertText2Cond, and accepts it only if that form fits in 64 characters.
' pEditConditionKeyDown snapshots the text before each key so a typed edit that overflows can be
' rolled back. pShowWindow loads a condition and blocks in ShowDialog, Apply sends the compact
' expression to clsNEOcGUI.raiseConditionExpression, and Dispose tears down every control and the
' window.
Imports System.Text.RegularExpressions

Public Class clsFormConditionEditor
    Implements IDisposable

    ''' <summary>
    ''' Trigger list whose datagrid form is hosted as a non-top-level child in the lower split
    ''' panel; the value of cell 1 in its selected row is what gets inserted into the expression.
    ''' </summary>
    Public WithEvents frmTriggerList As clsFormTriggerList = Nothing
    ''' <summary>
    ''' Keyword spellings used in the editable text; fsConvertText2Cond maps the three operators to
    ''' &amp;, | and !, and fsConvertCond2Text maps them back.
    ''' </summary>
    Public Const STR_AND As String = "AND"
    Public Const STR_OR As String = "OR"
    Public Const STR_NOT As String = "NOT"
    Public Const STR_OPEN_BRACKET As String = "("
    Public Const STR_CLOSE_BRACKET As String = ")"

    Private _disposed As Boolean = False

    Private _needDataRefresh As Boolean = False

    Private _frmWindow As frmWindowTemplate = Nothing

    ''' <summary>
    ''' Editor text captured on each KeyDown, restored when a typed change makes the compact
    ''' expression exceed 64 characters.
    ''' </summary>
    Private _preKeyPressText As String = ""
    ''' <summary>
    ''' _initialExpr is the compact form at show time; _currentExpr is the compact form of the last
    ''' accepted text, which Apply sends and the free space label counts.
    ''' </summary>
    Private _initialExpr As String = ""
    Private _currentExpr As String = ""
    ''' <summary>
    ''' "0" marks a new condition; pShowWindow maps a null or empty id to "0", and the title then
    ''' shows the new-condition caption.
    ''' </summary>
    Private _condId As String = "0"
    Private _condName As String = String.Empty
    Private _condDesc As String = String.Empty

    Private _isVa As Boolean = False

    Private scConditions As SplitContainer
    Private btnAddTrigger As ToolStripButton
    Private btnAnd As ToolStripButton
    Private btnOr As ToolStripButton
    Private btnNot As ToolStripButton
    Private btnBrackets As ToolStripButton
    Private btnApply As ToolStripButton
    Private _pnlExprLength As Panel
    Private _tbxCondEdit As RichTextBox
    Private _lblExprFreeSpace As Label

    ''' <summary>
    ''' Every word coloured by pUpdateConditionExpressionColors, brackets included.
    ''' </summary>
    Private _condition_keywords() As String = {STR_AND, STR_OR, STR_NOT, STR_OPEN_BRACKET, STR_CLOSE_BRACKET}
    Private _expr_color_default As Color = Color.Black
    Private _expr_color_operator As Color = Color.OrangeRed

    Public Sub New()
        _frmWindow = New frmWindowTemplate()
        _frmWindow.pnlTopBarRightMin.Hide()
        _frmWindow.pnlTopBarRightMax.Hide()
        _frmWindow.MinimumSize = New Size(New Point(800, 600))
        _frmWindow.lblWindowTitle.Text = mdlOEM.STR_APP_NAME + " - " + My.Resources.StringResources.EditorCondiciones
        scConditions = New SplitContainer With {
            .Dock = DockStyle.Fill,
            .Orientation = Orientation.Horizontal,
            .SplitterWidth = 5,
            .BackColor = Color.FromArgb(224, 224, 224)
        }
        _frmWindow.pnlContent.Controls.Add(scConditions)
        scConditions.SplitterDistance = CInt(scConditions.Height / 2)
        scConditions.Panel1MinSize = 100
        ' The splitter ends up at 150 pixels, with each panel kept at least 100 pixels tall.
        scConditions.SplitterDistance = 150
        scConditions.Panel2MinSize = 100
        scConditions.BorderStyle = BorderStyle.None

        _pnlExprLength = New Panel()

        _lblExprFreeSpace = New Label()
        _tbxCondEdit = New RichTextBox() With {
                        .BorderStyle = BorderStyle.None,
                        .BackColor = Color.White,
                        .Multiline = True,
                        .ReadOnly = False,
                        .Enabled = True,
                        .Text = ""
                    }

        _tbxCondEdit.Font = CustomFont.GetInstance(9.0F, FontStyle.Regular)
        _tbxCondEdit.Dock = DockStyle.Fill
        AddHandler _tbxCondEdit.TextChanged, AddressOf pEditCondition
        AddHandler _tbxCondEdit.KeyDown, AddressOf pEditConditionKeyDown

        scConditions.Panel1.Controls.Add(_tbxCondEdit)

        _lblExprFreeSpace.AutoSize = True
        ' Shows 0 of 64 until pShowWindow calls pUpdateConditionFreeSpace.
        _lblExprFreeSpace.Text = My.Resources.StringResources.EspacioLibre + ": 0/" + CUShort(64).ToString()
        _lblExprFreeSpace.Left = 3
        _lblExprFreeSpace.Top = 5
        _lblExprFreeSpace.Font = CustomFont.GetInstance(9.0F, FontStyle.Regular)

        _pnlExprLength.Height = 24
        _pnlExprLength.BackColor = Color.FromArgb(224, 224, 224)
        _pnlExprLength.Controls.Add(_lblExprFreeSpace)
        _pnlExprLength.Dock = DockStyle.Top
        scConditions.Panel1.Controls.Add(_pnlExprLength)

        frmTriggerList = New clsFormTriggerList
        frmTriggerList.frmTriggerListDatagrid.TopLevel = False
        frmTriggerList.frmTriggerListDatagrid.dgvShowInfo.ReadOnly = True
        scConditions.Panel2.Controls.Add(frmTriggerList.frmTriggerListDatagrid)
        frmTriggerList.frmTriggerListDatagrid.Dock = DockStyle.Fill

        ' Indexing these columns requires the grid to have at least eight columns, otherwise it
        ' throws.
        frmTriggerList.frmTriggerListDatagrid.dgvShowInfo.Columns(3).Width = 125
        frmTriggerList.frmTriggerListDatagrid.dgvShowInfo.Columns(5).Width = 125
        frmTriggerList.frmTriggerListDatagrid.dgvShowInfo.Columns(6).Width = 125
        frmTriggerList.frmTriggerListDatagrid.dgvShowInfo.Columns(7).Width = 125
        ' Hidden while the grid is set up; pShowWindow shows it again once btnAddTrigger has been
        ' added to it.
        frmTriggerList.frmTriggerListDatagrid.tsToolBar.Hide()
        ' Cell double clicks go straight into pEditCondition, which only inserts a trigger when
        ' the sender is btnAddTrigger or dgvShowInfo.
        AddHandler frmTriggerList.frmTriggerListDatagrid.evDgvShowInfoCellDoubleClick, AddressOf pEditCondition

        btnAddTrigger = New ToolStripButton
        With btnAddTrigger
            .Image = My.Resources.addIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = 20
            .Text = My.Resources.StringResources.BotonAñadeTrigger
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With
        AddHandler btnAddTrigger.Click, AddressOf pEditCondition
        btnAddTrigger.Visible = True

        btnAnd = New ToolStripButton
        With btnAnd
            .Image = My.Resources.operatorAndIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = 20
            .Text = My.Resources.StringResources.BotonAND
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With
        AddHandler btnAnd.Click, AddressOf pEditCondition

        btnOr = New ToolStripButton
        With btnOr
            .Image = My.Resources.operatorOrIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = 20
            .Text = My.Resources.StringResources.BotonOR
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With
        AddHandler btnOr.Click, AddressOf pEditCondition

        btnNot = New ToolStripButton
        With btnNot
            .Image = My.Resources.operatorNotIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = 20
            .Text = My.Resources.StringResources.BotonNOT
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With
        AddHandler btnNot.Click, AddressOf pEditCondition

        btnBrackets = New ToolStripButton
        With btnBrackets
            .Image = My.Resources.operatorGroupIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = 20
            .Text = My.Resources.StringResources.BotonParentesis
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With
        AddHandler btnBrackets.Click, AddressOf pEditCondition

        btnApply = New ToolStripButton()
        With btnApply
            .Image = My.Resources.applyIcon
            .ImageAlign = ContentAlignment.MiddleLeft
            .AutoSize = True
            .Height = 20
            .Alignment = ToolStripItemAlignment.Right
            .Text = My.Resources.StringResources.Aplicar
            .Margin = New Padding(0, 0, 5, 0)
            .BackColor = Color.Transparent
        End With
        ' Apply only raises the expression; it neither validates nor closes the window.
        AddHandler btnApply.Click, AddressOf pRaiseConditionEditorExpresion

        ' The add button sits in the trigger list's own toolbar, while the operator and apply
        ' buttons go in the window's menu strip.
        frmTriggerList.frmTriggerListDatagrid.tsToolBar.Items.Add(btnAddTrigger)

        _frmWindow.mnuPrincipalWindow.Items.Add(btnAnd)
        _frmWindow.mnuPrincipalWindow.Items.Add(btnOr)
        _frmWindow.mnuPrincipalWindow.Items.Add(btnNot)
        _frmWindow.mnuPrincipalWindow.Items.Add(btnBrackets)
        _frmWindow.mnuPrincipalWindow.Items.Add(btnApply)

        AddHandler frmTriggerList.frmTriggerListDatagrid.DoubleClick, AddressOf pTriggerDoubleClick

        AddHandler frmTriggerList.frmTriggerListDatagrid.evSelectionChanged, AddressOf pTriggerChangeSelection
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Controls are disposed before the window is closed and disposed; _disposed is set even when
    ''' disposing is False, so later calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                If frmTriggerList IsNot Nothing Then
                    frmTriggerList.Dispose()
                End If
                If btnAddTrigger IsNot Nothing Then
                    btnAddTrigger.Dispose()
                End If
                If btnAnd IsNot Nothing Then
                    btnAnd.Dispose()
                End If
                If btnNot IsNot Nothing Then
                    btnNot.Dispose()
                End If
                If btnOr IsNot Nothing Then
                    btnOr.Dispose()
                End If
                If btnBrackets IsNot Nothing Then
                    btnBrackets.Dispose()
                End If
                If btnApply IsNot Nothing Then
                    btnApply.Dispose()
                End If

                If _lblExprFreeSpace IsNot Nothing Then
                    _lblExprFreeSpace.Dispose()
                End If
                If _pnlExprLength IsNot Nothing Then
                    _pnlExprLength.Dispose()
                End If

                If _tbxCondEdit IsNot Nothing Then
                    _tbxCondEdit.Dispose()
                End If
                If scConditions IsNot Nothing Then
                    scConditions.Dispose()
                End If
                If _frmWindow IsNot Nothing Then
                    _frmWindow.Close()
                    _frmWindow.Dispose()
                End If
            End If
        End If
        _disposed = True
    End Sub

    ''' <summary>
    ''' Declared without a return type, so the Boolean visibility comes back as Object.
    ''' </summary>
    Public Function fbEditorIsVisible()
        Return _frmWindow.Visible
    End Function

    ''' <summary>
    ''' Stores the condition fields, turns null arguments into empty strings, keeps the compact form
    ''' of expr, and shows expr unchanged in the editor. It refreshes colours and free space,
    ''' appends the id or the new-condition caption to the title, and then blocks until the dialog
    ''' closes.
    ''' </summary>
    Public Sub pShowWindow(ByVal id As String, ByVal expr As String, ByVal name As String, desc As String, isVa As Boolean)

        _isVa = isVa

        frmTriggerList.pShowList(isVa, False)
        frmTriggerList.pNeedDataRefresh(False)

        frmTriggerList.frmTriggerListDatagrid.tsToolBar.Show()

        ' Delete and duplicate are hidden, and single selection means the one selected row is what
        ' gets inserted.
        frmTriggerList.btnDeleteSelectedTrigger.Visible = False
        frmTriggerList.btnDuplicateSelectedTrigger.Visible = False

        frmTriggerList.frmTriggerListDatagrid.dgvShowInfo.MultiSelect = False


        If id Is Nothing Then
            _condId = "0"
        Else
            If id = String.Empty Then
                _condId = "0"
            Else
                _condId = id
            End If
        End If
        If expr Is Nothing Then
            expr = String.Empty
        End If
        If name Is Nothing Then
            name = String.Empty
        End If
        If desc Is Nothing Then
            desc = String.Empty
        End If

        _condName = name
        _condDesc = desc

        ' Example: "T1 AND NOT ( T2 OR T3 )" becomes "T1&!(T2|T3)", 11 characters, so the label
        ' shows 53/64.
        _initialExpr = fsConvertText2Cond(expr)
        _currentExpr = _initialExpr

        _tbxCondEdit.Text = expr
        ' Caret goes to the end of the text, so the first insertion appends.
        _tbxCondEdit.SelectionStart = _tbxCondEdit.Text.Length

        pUpdateConditionExpressionColors()
        pUpdateConditionFreeSpace()

        If _condId = "0" Then
            _frmWindow.lblWindowTitle.Text += " - " + My.Resources.StringResources.NuevaCondicion
        Else
            _frmWindow.lblWindowTitle.Text += " - " + My.Resources.StringResources.Condicion + " " + _condId
        End If

        ' Modal with frmMain as owner; control returns here only after the window closes.
        _frmWindow.ShowDialog(clsNEOcGUI.frmMain)

    End Sub

    Public Sub pCloseWindow()
        Me.Dispose()
    End Sub

    Public Sub pClearTriggerList()
        frmTriggerList.pClearList()
    End Sub

    ''' <summary>
    ''' Trims, replaces the keywords with their one-character forms, then drops every space; returns
    ''' Nothing for Nothing. Replace is case sensitive and matches substrings, so lowercase keywords
    ''' stay as text.
    ''' </summary>
    Public Shared Function fsConvertText2Cond(ByVal txt As String) As String

        If txt IsNot Nothing Then

            ' trim text
            txt = txt.Trim()

            ' convert keywords to display chars

            txt = txt.Replace(STR_AND, "&")
            txt = txt.Replace(STR_OR, "|")
            txt = txt.Replace(STR_NOT, "!")
            txt = txt.Replace(STR_OPEN_BRACKET, "(")
            txt = txt.Replace(STR_CLOSE_BRACKET, ")")

            ' remove spaces
            txt = txt.Replace(" ", String.Empty)

        End If

        Return txt

    End Function

    ''' <summary>
    ''' Example: "T1&amp;!(T2|T3)" becomes "T1 AND  NOT  ( T2 OR T3 ) " after the replacements, and
    ''' fsTrimSpaces then yields "T1 AND NOT ( T2 OR T3 )".
    ''' </summary>
    Public Shared Function fsConvertCond2Text(ByVal txt As String) As String

        If txt IsNot Nothing Then

            ' convert display chars to keywords

            txt = txt.Replace("&", " " + STR_AND + " ")
            txt = txt.Replace("|", " " + STR_OR + " ")
            txt = txt.Replace("!", " " + STR_NOT + " ")
            txt = txt.Replace(STR_OPEN_BRACKET, " " + STR_OPEN_BRACKET + " ")
            txt = txt.Replace(STR_CLOSE_BRACKET, " " + STR_CLOSE_BRACKET + " ")

            ' remove double spaces
            txt = fsTrimSpaces(txt)

        End If

        Return txt

    End Function

    Private Sub pUpdateConditionFreeSpace()

        ' Free space is 64 minus the compact length; pShowWindow does not check the length of the
        ' initial expression, so the count can go negative.
        _lblExprFreeSpace.Text = My.Resources.StringResources.EspacioLibre + ": " + (64 - _currentExpr.Length).ToString() + "/" + CUShort(64).ToString()

    End Sub

    ''' <summary>
    ''' Resets all text to the default colour, then finds each keyword as a whole word. Find selects
    ''' the match, so setting SelectionColor recolours just that occurrence. The caller's selection
    ''' is restored at the end.
    ''' </summary>
    Private Sub pUpdateConditionExpressionColors()

        Dim iStartIndex = 0
        Dim iFoundIndex = -1

        ' store current cursor position and length
        Dim curSelectionStar = _tbxCondEdit.SelectionStart
        Dim curSelectionLength = _tbxCondEdit.SelectionLength

        ' select whole text
        _tbxCondEdit.SelectAll()

        ' color all text with default color
        _tbxCondEdit.SelectionColor = _expr_color_default

        ' color operators 
        For Each keyWord As String In _condition_keywords

            iStartIndex = 0
            iFoundIndex = -1

            Do
                ' search for keywords
                iFoundIndex = _tbxCondEdit.Find(keyWord, iStartIndex, RichTextBoxFinds.WholeWord)
                ' if found a keyword
                If iFoundIndex <> -1 Then
                    ' set color operator
                    _tbxCondEdit.SelectionColor = _expr_color_operator
                End If

                ' The next search starts one past the match; when nothing was found the loop ends
                ' on the -1 test.
                iStartIndex = iFoundIndex + 1

            Loop Until iFoundIndex = -1 Or iStartIndex >= _tbxCondEdit.TextLength

        Next

        ' restore current cursor position and length
        _tbxCondEdit.SelectionStart = curSelectionStar
        _tbxCondEdit.SelectionLength = curSelectionLength

    End Sub

    Private Sub pEditCondition(sender As Object, e As EventArgs)

        ' Static flag shared across calls; setting _tbxCondEdit.Text below raises TextChanged,
        ' which would otherwise re-enter this method.
        Static b_lock As Boolean = False

        ' if function is already executing
        If b_lock Then
            ' exit (avoid reentrance)
            Exit Sub
        End If

        ' lock function
        b_lock = True

        Dim newText As String = ""
        Dim newTextCurrentExpr As String = ""
        Dim insertTextAt As Integer
        Dim textInsertLength As Integer

        ' store current text
        Dim currentText = _tbxCondEdit.Text
        newTextCurrentExpr = _currentExpr

        ' store current cursor position and length
        Dim currentSelectionStar = _tbxCondEdit.SelectionStart
        Dim curSelectionLength = _tbxCondEdit.SelectionLength

        ' store start selection position
        insertTextAt = _tbxCondEdit.SelectionStart

        ' Needs exactly one selected row; otherwise newText stays empty and only the caret is
        ' reset.
        If sender.Equals(btnAddTrigger) Or sender.Equals(frmTriggerList.frmTriggerListDatagrid.dgvShowInfo) Then
            With (frmTriggerList.frmTriggerListDatagrid.dgvShowInfo)
                If .Rows.Count > 0 AndAlso .SelectedRows.Count = 1 Then
                    newText = " " + .SelectedRows(0).Cells(1).Value
                    currentSelectionStar = insertTextAt + newText.Length
                End If
            End With
        ElseIf sender.Equals(btnAnd) Then
            newText = " " + STR_AND
            currentSelectionStar = insertTextAt + newText.Length
        ElseIf sender.Equals(btnOr) Then
            newText = " " + STR_OR
            currentSelectionStar = insertTextAt + newText.Length
        ElseIf sender.Equals(btnNot) Then
            newText = " " + STR_NOT
            currentSelectionStar = insertTextAt + newText.Length
        ElseIf sender.Equals(btnBrackets) Then
            ' Inserts " (  )" and places the caret 3 characters past the insertion point, between
            ' the two inner spaces, ready for typing inside the brackets.
            newText = " " + STR_OPEN_BRACKET + "  " + STR_CLOSE_BRACKET
            currentSelectionStar = insertTextAt + newText.Length - 2
        ElseIf sender.Equals(_tbxCondEdit) Then
        End If

        If newText.Length > 0 Or sender.Equals(_tbxCondEdit) Then
            If newText.Length > 0 Then
                ' Any selected text is replaced by the inserted snippet.
                If curSelectionLength > 0 Then
                    currentText = currentText.Remove(insertTextAt, curSelectionLength)
                End If
                currentText = currentText.Insert(insertTextAt, newText)
            End If

            newTextCurrentExpr = fsConvertText2Cond(currentText)

            ' The limit applies to the compact form, so spaces and keyword spelling do not count;
            ' inserting " AND" costs one character.
            If newTextCurrentExpr.Length <= 64 Then

                ' new text is ok
                _currentExpr = newTextCurrentExpr
                _tbxCondEdit.Text = currentText
                pUpdateConditionExpressionColors()

            Else

                ' A typed edit that overflows is rolled back to the KeyDown snapshot. A button
                ' edit that overflows leaves both the text and _currentExpr unchanged.
                If sender.Equals(_tbxCondEdit) Then
                    ' if user is editing condition manually
                    ' if new text length is invalid
                    ' restore previous text 
                    _tbxCondEdit.Text = _preKeyPressText
                    pUpdateConditionExpressionColors()

                Else
                    ' if using a button to change the condition
                    ' do nothing
                End If

            End If

            ' Caret positions past the end of the current text are moved to its end.
            If currentSelectionStar > _tbxCondEdit.Text.Length Then
                currentSelectionStar = _tbxCondEdit.Text.Length
            End If

            pUpdateConditionFreeSpace()

        End If

        ' restore cursor position and clear selection
        _tbxCondEdit.SelectionStart = currentSelectionStar
        _tbxCondEdit.SelectionLength = 0

        ' unlock function
        b_lock = False

    End Sub

    ''' <summary>
    ''' KeyDown fires before the keystroke changes the text, so this snapshot is the last text
    ''' before the edit.
    ''' </summary>
    Private Sub pEditConditionKeyDown(sender As Object, e As KeyEventArgs)

        ' store current text
        _preKeyPressText = _tbxCondEdit.Text

    End Sub

    ''' <summary>
    ''' Trims, then collapses every run of whitespace to a single space, e.g. "A  \t B" becomes "A
    ''' B"; Nothing is returned unchanged.
    ''' </summary>
    Private Shared Function fsTrimSpaces(ByVal txt As String) As String

        If txt IsNot Nothing Then

            ' remove double spaces
            Const regEx As String = "\s+"
            Const replaceWith As String = " "

            Dim regexObj As New Regex(regEx)

            ' trim text
            txt = txt.Trim()
            ' remove spaces
            txt = regexObj.Replace(txt, replaceWith)

        End If

        Return txt

    End Function

    Private Sub pRaiseConditionEditorExpresion()
        ' Sends the compact form, not the displayed text, along with the stored id, name and
        ' description.
        clsNEOcGUI.raiseConditionExpression(_condId, _currentExpr, _condName, _condDesc)
    End Sub

    Private Sub pTriggerDoubleClick()
        ' Passing the grid as sender makes pEditCondition take its trigger-insert branch.
        pEditCondition(frmTriggerList.frmTriggerListDatagrid.dgvShowInfo, Nothing)
    End Sub

    Private Sub pTriggerChangeSelection()
        ' Adding is possible only when exactly one row is selected, matching the check in
        ' pEditCondition.
        If frmTriggerList.frmTriggerListDatagrid.dgvShowInfo.SelectedRows.Count = 1 Then
            btnAddTrigger.Enabled = True
        Else
            btnAddTrigger.Enabled = False
        End If
    End Sub

End Class
