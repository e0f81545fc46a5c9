' Custom painting for DataGridView cells, meant to be attached to a grid's CellPainting event,
' plus a helper that builds a rounded-rectangle path. The handler first settles the cell's
' background colour from the shared colour constants in clsNEOcGUI: editable cells get the add
' colour, selected cells get the selection colour, and even rows are darkened. It then takes one
' of two paths. Column headers and cells of non-button columns are drawn here, with text, an edit
' icon, sort arrows and check marks. Button-style columns get an icon picked from their text.
' Every call ends with e.Handled set, so the grid's default painting never runs after this
' handler.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Module mdlDatagridUtils

    Private Const MaxTagWidth As Integer = 100
    Private Const SingleRowHeight As Integer = 28
    Private Const HGap As Integer = 6
    Private Const VGap As Integer = 6
    Private Const TagPad As Integer = 2
    Private Const TagMarginTop As Integer = 4
    Private Const TagMarginLeft As Integer = 4
    Private Const TagRoundCorner As Integer = 3
    ''' <summary>
    ''' Flat style of the check-box cells. Mono's DataGridViewCheckBoxCell refuses Popup, so Flat is used there.
    ''' </summary>
    Friend ReadOnly CHECKBOX_CELL_FLATSTYLE As FlatStyle = If(Environment.OSVersion.Platform = PlatformID.Win32NT, FlatStyle.Popup, FlatStyle.Flat)


    ''' <summary>
    ''' CellPainting handler; sender must be the DataGridView, because it is cast with DirectCast
    ''' and also used late-bound (sender.Columns, sender(col, row)). The handler runs in stages:
    ''' background fill, then header or body drawing, then the current-cell frame. Brushes and pens
    ''' made before the Try are disposed in the Finally, so the early Return statements inside it
    ''' still release them.
    ''' </summary>
    Friend Sub dataGridView1_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs)

        ' A Nothing Rectangle compares equal to the empty default rectangle, so such a cell is
        ' marked handled and nothing is drawn.
        If (e.CellBounds = Nothing) Then
            e.Handled = True
            Return
        End If

        e.Graphics.CompositingQuality = CompositingQuality.HighQuality
        e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic

        Dim dataGridView As DataGridView = DirectCast(sender, DataGridView)
        ' Inset by 2 px on the left and top; used only later to place the editable check box
        ' foreground.
        Dim rect As New Rectangle(e.CellBounds.X + 2, e.CellBounds.Y + 2, e.CellBounds.Width - 3, e.CellBounds.Height - 2)

        ' Agregado
        If (e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0) Then
            ' Editable body cells get the add colour unless the style already carries the
            ' selection colour, and the colour logic below starts from this value.
            If (dataGridView.Item(e.ColumnIndex, e.RowIndex).ReadOnly = False) Then
                If e.CellStyle.BackColor <> clsNEOcGUI.cBACKCOLOR_DGV_ROW_SELECTED Then
                    e.CellStyle.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_ADD
                End If
            End If
        End If
        ' Agregado


        Dim cellBackColorScheme As Color = e.CellStyle.BackColor
        Dim cellBackColorAlternatingScheme As New Color
        Dim cellSelectedBackColorScheme As Color
        Try
            ' Byte minus 15 gives an Integer, so a channel below 15 turns negative and
            ' Color.FromArgb throws; e.g. R=10 gives -5, and the catch keeps the colour unchanged.
            cellBackColorAlternatingScheme = Color.FromArgb(e.CellStyle.BackColor.A, e.CellStyle.BackColor.R - 15, e.CellStyle.BackColor.G - 15, e.CellStyle.BackColor.B - 15)
        Catch ex As Exception
            ' this happens if the color is too dark
            cellBackColorAlternatingScheme = Color.FromArgb(e.CellStyle.BackColor.A, e.CellStyle.BackColor.R, e.CellStyle.BackColor.G, e.CellStyle.BackColor.B)
        End Try

        ' The selection colour comes from the shared constant, not from the cell style, so every
        ' grid using this handler selects in the same colour.
        cellSelectedBackColorScheme = clsNEOcGUI.cBACKCOLOR_DGV_ROW_SELECTED

        ' computes selected color
        Dim cellSelectedBackColorSchemeDark As Color
        Try
            ' Same darkening by 15 per channel as above, with the same fallback when any channel
            ' of the selection colour is under 15.
            cellSelectedBackColorSchemeDark = Color.FromArgb(cellSelectedBackColorScheme.A, cellSelectedBackColorScheme.R - 15, cellSelectedBackColorScheme.G - 15, cellSelectedBackColorScheme.B - 15)
        Catch ex As Exception
            cellSelectedBackColorSchemeDark = Color.FromArgb(cellSelectedBackColorScheme.A, cellSelectedBackColorScheme.R, cellSelectedBackColorScheme.G, cellSelectedBackColorScheme.B)
        End Try


        ' Set only for headers of editable columns in an editable grid; it makes room for, and
        ' triggers drawing of, the 12x12 edit icon.
        Dim IsEditIcon As Boolean = False

        '----------------------------  ROWS  -------------------------------------
        ' Cell
        Dim gridBrush As New SolidBrush(dataGridView.GridColor)
        ' Pen in the grid's line colour, used for the separator lines drawn under and over header
        ' cells.
        Dim strokePen As New Pen(gridBrush)
        '----------------------------  ROWS  -------------------------------------
        '------------------------------------------------------------------
        ' Selected Rows
        If (e.State And DataGridViewElementStates.Selected) <> 0 Then
            ' For a selected cell, both the plain and the darkened choices switch to the selection
            ' palette, so the alternating rule below still applies within the selection.
            cellBackColorScheme = cellSelectedBackColorScheme
            cellBackColorAlternatingScheme = cellSelectedBackColorSchemeDark
        End If
        ' REPAINT rows
        ' ALTERNATING ROWS
        If (e.RowIndex Mod 2 = 0) Then
            ' Even rows take the darkened colour; the header row has index -1 and -1 Mod 2 is -1
            ' in VB, so headers keep the plain colour.
            cellBackColorScheme = cellBackColorAlternatingScheme
        End If
        ' ALTERNATING ROWS
        ' Selected Rows
        '------------------------------------------------------------------
        '----------------------------  ROWS  -------------------------------------


        Dim cellBackColorBrush As New SolidBrush(cellBackColorScheme)
        ' Used later to repaint whole button-column cells when their row is selected.
        Dim cellSelectionBackColorBrush As New SolidBrush(cellSelectedBackColorScheme)



        ' Cell repaint
        e.Graphics.FillRectangle(cellBackColorBrush, e.CellBounds)
        ' Written back so that later e.Paint calls for content draw over the same colour that was
        ' just filled.
        e.CellStyle.BackColor = cellBackColorScheme


        ' Cell repaint - Selected
        If (e.State And DataGridViewElementStates.Selected) <> 0 Then
            ' Selection colours are made equal to the normal ones so a default content paint of a
            ' selected cell does not overdraw the custom fill.
            e.CellStyle.SelectionBackColor = cellBackColorScheme
            e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor
        End If
        ' Cell repaint - Selected

        Try

            ' Row header cells (ColumnIndex -1) skip this block and go to the shared drawing
            ' below.
            If (e.ColumnIndex >= 0) Then
                ' Non-button columns are drawn entirely in this block and return from it; button
                ' columns and DataGridViewDisableButtonColumn columns fall through to the icon
                ' drawing further down. The check uses exact types, so subclasses of these columns
                ' count as non-button.
                If (sender.Columns(e.ColumnIndex).GetType <> GetType(DataGridViewButtonColumn) And sender.Columns(e.ColumnIndex).GetType <> GetType(DataGridViewDisableButtonColumn)) Then
                    Dim paddingHeader As Integer = 0
                    Const paddingLeftHdr As Integer = 3
                    Dim paddingTopHdr As Integer = 0
                    Dim isCenterCheckBoxHeader As Boolean = False
                    Dim cellValue As String = String.Empty
                    ' RowIndex -1 is the column header row.
                    If e.RowIndex = -1 Then
                        '--------------------------  HEADER  -------------------------------------
                        If Not dataGridView.ReadOnly And Not dataGridView.Columns(e.ColumnIndex).ReadOnly Then
                            ' 14 px reserves space for the 12 px edit icon plus a 2 px gap before
                            ' the header text.
                            IsEditIcon = True
                            paddingHeader = 14
                        End If
                        ' Forces a single bottom border on header cells.
                        e.AdvancedBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.Single
                        ' Check box columns and headers aligned MiddleCenter both get centred
                        ' text; the same flag later centres the check mark in body cells.
                        If sender.Columns(e.ColumnIndex).GetType = GetType(DataGridViewCheckBoxColumn) _
                            Or sender.Columns(e.ColumnIndex).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter Then
                            isCenterCheckBoxHeader = True
                        End If
                        ' Text box inside the header. For example, cell bounds (100,0,120,30) with
                        ' the edit icon give x=117, y=3, width=120-6-14=100, height=30-7=23.
                        Dim rectBk As New System.Drawing.RectangleF(CSng(e.CellBounds.X + paddingHeader + paddingLeftHdr), _
                                                                                          CSng(e.CellBounds.Y + paddingLeftHdr + paddingTopHdr), _
                                                                                          CSng(e.CellBounds.Width - (paddingLeftHdr * 2) - paddingHeader), _
                                                                                          CSng(e.CellBounds.Height - (paddingLeftHdr * 2 + 1) - paddingTopHdr))
                        ' Disposed before the header branch returns.
                        Dim stringFormat As New StringFormat()
                        If isCenterCheckBoxHeader Then
                            stringFormat.Alignment = StringAlignment.Center
                            stringFormat.LineAlignment = StringAlignment.Center
                        Else
                            ' Only the horizontal part of the column's body alignment is carried
                            ' over to the header; vertical centring is always applied.
                            Dim colStyle As DataGridViewCellStyle = dataGridView.Columns(e.ColumnIndex).DefaultCellStyle
                            If colStyle.Alignment = DataGridViewContentAlignment.BottomCenter _
                                Or colStyle.Alignment = DataGridViewContentAlignment.MiddleCenter _
                                Or colStyle.Alignment = DataGridViewContentAlignment.TopCenter Then
                                stringFormat.Alignment = StringAlignment.Center
                            ElseIf colStyle.Alignment = DataGridViewContentAlignment.BottomLeft _
                                Or colStyle.Alignment = DataGridViewContentAlignment.MiddleLeft _
                                Or colStyle.Alignment = DataGridViewContentAlignment.TopLeft Then
                                stringFormat.Alignment = StringAlignment.Near
                            ElseIf colStyle.Alignment = DataGridViewContentAlignment.BottomRight _
                                Or colStyle.Alignment = DataGridViewContentAlignment.MiddleRight _
                                Or colStyle.Alignment = DataGridViewContentAlignment.TopRight Then
                                stringFormat.Alignment = StringAlignment.Far
                            Else
                                stringFormat.Alignment = StringAlignment.Near
                            End If
                            colStyle = Nothing
                            stringFormat.LineAlignment = StringAlignment.Center
                        End If
                        If e.Value IsNot Nothing AndAlso CStr(e.Value).Length > 0 Then
                            ' One range per character, so MeasureCharacterRanges returns one
                            ' region per character, in order. GDI+ takes at most 32 ranges, so a
                            ' longer header is measured on its first 32 characters.
                            Dim ranges(Math.Min(CStr(e.Value).Length, 32) - 1) As CharacterRange
                            For i As Integer = 0 To ranges.Length - 1
                                ranges(i) = New CharacterRange(i, 1)
                            Next
                            stringFormat.SetMeasurableCharacterRanges(ranges)
                        End If
                        If e.Value IsNot Nothing Then
                            cellValue = CStr(e.Value)
                        Else
                            cellValue = String.Empty
                        End If
                        If e.RowIndex >= 0 Then
                            e.Graphics.DrawString(cellValue, dataGridView.Rows(e.RowIndex).DefaultCellStyle.Font, Brushes.Black, rectBk, stringFormat)
                        Else
                            e.Graphics.DrawString(cellValue, dataGridView.ColumnHeadersDefaultCellStyle.Font, Brushes.Black, rectBk, stringFormat)
                        End If
                        ' lines
                        e.Graphics.DrawLine(strokePen, New Point(e.CellBounds.Left, e.CellBounds.Bottom - 1), New Point(e.CellBounds.Right, e.CellBounds.Bottom - 1))
                        ' Start values make the loop below find the leftmost and rightmost edges
                        ' of the measured characters.
                        Dim xRange1 As Single = Single.MaxValue
                        Dim xRange2 As Single = 0
                        If e.Value IsNot Nothing AndAlso CStr(e.Value).Length > 0 Then
                            ' Measurement uses a 9 pt CustomFont and the ranges set above, giving
                            ' one region per character of the first 32 characters at the positions
                            ' the text gets inside rectBk.
                            Dim regions() As Region = e.Graphics.MeasureCharacterRanges(CStr(e.Value), CustomFont.GetInstance(9, FontStyle.Regular), rectBk, stringFormat)
                            For i As Integer = 0 To regions.Length - 1
                                ' Zero-width regions, such as those of spaces or characters
                                ' clipped out of the box, are ignored for the left edge so the
                                ' icon sits next to visible text.
                                If regions(i).GetBounds(e.Graphics).Left < xRange1 And regions(i).GetBounds(e.Graphics).Width > 0 Then
                                    xRange1 = regions(i).GetBounds(e.Graphics).Left
                                End If
                                If regions(i).GetBounds(e.Graphics).Right > xRange2 Then
                                    xRange2 = regions(i).GetBounds(e.Graphics).Right
                                End If
                            Next
                            ' Each Region holds an unmanaged handle, so all are disposed once
                            ' their bounds have been read.
                            For Each rgn As Region In regions
                                rgn.Dispose()
                            Next
                            ' The Single result is converted to Integer; if no region had width,
                            ' xRange1 is still Single.MaxValue, the conversion overflows, and the
                            ' catch leaves paddingHeader at its earlier value.
                            Try
                                ' Puts the 12 px icon 2 px left of the first character: cell left
                                ' 100 and text starting at 150 give paddingHeader 36, so the icon
                                ' spans 136-148.
                                paddingHeader = xRange1 - 14 - e.CellBounds.Left
                            Catch ex As Exception
                            End Try
                        Else
                            ' With no text, the sort arrow is centred on the whole cell width.
                            xRange1 = e.CellBounds.Left
                            xRange2 = e.CellBounds.Right
                        End If
                        If IsEditIcon Then
                            ' The resource image is scaled to 12x12 and drawn vertically centred
                            ' (half height minus 6); the copy is disposed at once.
                            Dim editIcon As New Bitmap(My.Resources.editIcon, 12, 12)
                            e.Graphics.DrawImage(editIcon, New Point(e.CellBounds.Left + paddingHeader, e.CellBounds.Top + CInt(e.CellBounds.Height / 2) - 6))
                            editIcon.Dispose()
                        End If
                        ' Only the column the grid reports as sorted gets an arrow, chosen by the
                        ' current sort direction.
                        If dataGridView.SortedColumn IsNot Nothing Then
                            If dataGridView.SortedColumn.Index = e.ColumnIndex Then
                                If dataGridView.SortOrder = SortOrder.Ascending Then
                                    Dim icon As New Bitmap(My.Resources.scrollUp, 8, 4)
                                    ' The 8x4 arrow is centred over the text span near the top
                                    ' edge; text from 150 to 210 gives x = 180 - 4 = 176.
                                    e.Graphics.DrawImage(icon, New Point(CInt((xRange1 + xRange2) / 2) - 4, e.CellBounds.Top + 2))
                                    icon.Dispose()
                                ElseIf dataGridView.SortOrder = SortOrder.Descending Then
                                    Dim icon As New Bitmap(My.Resources.scrollDown, 8, 4)
                                    e.Graphics.DrawImage(icon, New Point(CInt((xRange1 + xRange2) / 2) - 4, e.CellBounds.Top + 2))
                                    icon.Dispose()
                                End If
                            End If
                        End If


                        ' Disposed before the Return; the Finally block then disposes the shared
                        ' brushes and pen.
                        stringFormat.Dispose()
                        ' Handle the painting of the cell so the default cell painting is not done
                        e.Handled = True
                        Return
                        '--------------------------  HEADER  -------------------------------------
                    End If

                    '------------------------------------------------------------------
                    ' BUTTON COLUMN
                    ' Colores
                    Dim cellBackColorHighSchemeCalculated As Color = cellSelectedBackColorScheme
                    ' Computed in the same guarded way as the other shades: 5 less per channel, or
                    ' the colour unchanged when a channel is under 5.
                    Try
                        cellBackColorHighSchemeCalculated = Color.FromArgb(cellBackColorScheme.A, cellBackColorScheme.R - 5, cellBackColorScheme.G - 5, cellBackColorScheme.B - 5)
                    Catch ex As Exception
                        cellBackColorHighSchemeCalculated = Color.FromArgb(cellBackColorScheme.A, cellBackColorScheme.R, cellBackColorScheme.G, cellBackColorScheme.B)
                    End Try
                    Dim cellBackColorAlternateHighSchemeCalculated As Color
                    Try
                        ' Darkened 15 per channel from the final row colour; it fills editable
                        ' cells, so they stand out from read-only ones.
                        cellBackColorAlternateHighSchemeCalculated = Color.FromArgb(cellBackColorScheme.A, cellBackColorScheme.R - 15, cellBackColorScheme.G - 15, cellBackColorScheme.B - 15)
                    Catch ex As Exception
                        cellBackColorAlternateHighSchemeCalculated = Color.FromArgb(cellBackColorScheme.A, cellBackColorScheme.R, cellBackColorScheme.G, cellBackColorScheme.B)
                    End Try
                    Dim rectBKHigh As New Rectangle(e.CellBounds.Left + 2, e.CellBounds.Top + 2, e.CellBounds.Width - 3, e.CellBounds.Height - 4)
                    Dim textBrush As New SolidBrush(e.CellStyle.ForeColor)
                    Dim gradientBrush As New SolidBrush(cellBackColorAlternateHighSchemeCalculated)
                    Dim gradientFlashBrush As New SolidBrush(Color.Black)
                    Dim gradientFlashStroke As New Pen(gradientBrush, 1)
                    Dim strokeFocus As New Pen(gradientFlashBrush, 1)
                    ' Colores
                    If sender.Columns(e.ColumnIndex).GetType = GetType(DataGridViewCheckBoxColumn) _
                        Or sender.Columns(e.ColumnIndex).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter Then
                        isCenterCheckBoxHeader = True
                    End If
                    ' RowIndex is at least 0 here because the header path has already returned.
                    If dataGridView.Item(e.ColumnIndex, e.RowIndex).ReadOnly = False Then
                        e.Graphics.FillRectangle(gradientBrush, e.CellBounds.Left + 2, e.CellBounds.Top + 2, e.CellBounds.Width - 3, e.CellBounds.Height - 4)
                    End If
                    ' The current cell gets a 1 px black frame inside the same inset used for the
                    ' fill.
                    If dataGridView.CurrentCell IsNot Nothing Then
                        If dataGridView.CurrentCell.RowIndex = e.RowIndex And dataGridView.CurrentCell.ColumnIndex = e.ColumnIndex Then
                            e.Graphics.DrawRectangle(strokeFocus, e.CellBounds.Left + 2, e.CellBounds.Top + 2, e.CellBounds.Width - 3, e.CellBounds.Height - 4)
                        End If
                    End If
                    ' Text and other non-check-box values are drawn by the grid's own content
                    ' painter over the custom background; check box cells are excluded because
                    ' they are handled below. sender(col, row) is the grid's late-bound default
                    ' indexer.
                    If (e.Value IsNot Nothing AndAlso sender.Columns(e.ColumnIndex).GetType <> GetType(DataGridViewCheckBoxColumn)) And sender(e.ColumnIndex, e.RowIndex).GetType <> GetType(DataGridViewCheckBoxCell) Then
                        ' repaint
                        Try
                            ' Errors from the default content painter are swallowed so one bad
                            ' cell does not stop painting.
                            e.Paint(e.ClipBounds, DataGridViewPaintParts.ContentForeground)
                        Catch ex As Exception
                        End Try
                    End If

                    ' dispose elements
                    textBrush.Dispose()
                    gradientBrush.Dispose()
                    gradientFlashStroke.Dispose()
                    gradientFlashBrush.Dispose()
                    strokeFocus.Dispose()
                    ' A check box cell's Tag acts as a visibility switch: Nothing or True shows
                    ' the box, and a False Tag leaves only the background.
                    If sender(e.ColumnIndex, e.RowIndex).GetType Is GetType(DataGridViewCheckBoxCell) Then
                        If dataGridView.Item(e.ColumnIndex, e.RowIndex).Tag Is Nothing OrElse CBool(dataGridView.Item(e.ColumnIndex, e.RowIndex).Tag) = True Then
                            ' Read-only check boxes draw no box. A True value shows the ico_check
                            ' image at 12x12, centred or 3 px from the left edge; a False value
                            ' draws nothing.
                            If dataGridView.Item(e.ColumnIndex, e.RowIndex).ReadOnly Then
                                e.CellStyle.BackColor = Color.White
                                e.CellStyle.ForeColor = Color.Black
                                If CBool(dataGridView.Item(e.ColumnIndex, e.RowIndex).Value) = True Then
                                    ' icono
                                    If isCenterCheckBoxHeader Then
                                        e.Graphics.DrawImage(My.Resources.ico_check, New Rectangle(e.CellBounds.X + CInt(e.CellBounds.Width / 2) - 6, e.CellBounds.Y + CInt(e.CellBounds.Height / 2) - 6, 12, 12))
                                    Else
                                        e.Graphics.DrawImage(My.Resources.ico_check, New Rectangle(e.CellBounds.X + 3, e.CellBounds.Y + CInt(e.CellBounds.Height / 2) - 6, 12, 12))
                                    End If
                                End If
                            Else
                                e.CellStyle.SelectionForeColor = Color.Black ' esto es para la celda cuando esta en "modo edicion"
                                e.CellStyle.ForeColor = Color.Black
                                Dim auxRect As New Rectangle(0, 0, 0, 0)
                                ' An editable box uses the grid's own check box painter, shifted 4
                                ' px right when not centred.
                                If Not isCenterCheckBoxHeader Then
                                    auxRect = rect
                                    auxRect.Offset(4, 0)
                                    e.Paint(auxRect, DataGridViewPaintParts.ContentForeground)
                                Else
                                    e.Paint(rect, DataGridViewPaintParts.ContentForeground)
                                End If
                            End If
                        End If
                    End If
                    ' Non-button cells stop here; the shared current-cell frame below is not drawn
                    ' for them.
                    e.Handled = True
                    Return
                End If
            End If

            ' Reached only by button columns and row header cells. A header cell here gets
            ' grid-colour lines at its top and bottom.
            If e.RowIndex = -1 Then
                '--------------------------  HEADER  -------------------------------------
                e.Graphics.DrawLine(strokePen, New Point(e.CellBounds.Left, e.CellBounds.Top), New Point(e.CellBounds.Right, e.CellBounds.Top))
                e.Graphics.DrawLine(strokePen, New Point(e.CellBounds.Left, e.CellBounds.Bottom - 1), New Point(e.CellBounds.Right, e.CellBounds.Bottom - 1))
                '--------------------------  HEADER  -------------------------------------
                '------------------------------------------------------------------
            ElseIf e.ColumnIndex >= 0 And e.RowIndex >= 0 And e.RowIndex < dataGridView.Rows.Count Then
                ' COLUMN TEXT
                If Not IsNothing(e.Value) Then
                    Dim iconColumnText As Image = Nothing
                    ' Upper-cased containment test against localized resource words; the first
                    ' match in this order picks the icon, so a value containing more than one word
                    ' gets the icon of the earliest test.
                    If e.Value.ToString.ToUpper().Contains(My.Resources.StringResources.Descargar.ToUpper) Then
                        iconColumnText = New Bitmap(My.Resources.downIcon, 16, 16)
                    ElseIf e.Value.ToString.ToUpper().Contains(My.Resources.StringResources.Cargar.ToUpper) Then
                        iconColumnText = New Bitmap(My.Resources.loadPresetIcon, 16, 16)
                    ElseIf e.Value.ToString.ToUpper().Contains(My.Resources.StringResources.Eliminar.ToUpper) Then
                        iconColumnText = New Bitmap(My.Resources.closeIcon, 16, 16)
                    ElseIf e.Value.ToString.ToUpper().Contains(My.Resources.StringResources.Guardar.ToUpper) Then
                        iconColumnText = New Bitmap(My.Resources.addIcon, 16, 16)
                    ElseIf e.Value.ToString.ToUpper().Contains(My.Resources.StringResources.Ver.ToUpper) Then
                        iconColumnText = New Bitmap(My.Resources.viewIcon, 16, 16)
                    ElseIf e.Value.ToString.ToUpper().Contains(My.Resources.StringResources.Editar.ToUpper) Then
                        iconColumnText = New Bitmap(My.Resources.editIcon, 16, 16)
                    ElseIf e.Value.ToString.ToUpper().Contains(My.Resources.StringResources.Reemplazar.ToUpper) Then
                        iconColumnText = New Bitmap(My.Resources.editIcon, 16, 16)
                    ElseIf e.Value.ToString.ToUpper().Contains(My.Resources.StringResources.Condiciones.ToUpper) Then
                        iconColumnText = New Bitmap(My.Resources.editIcon, 16, 16)
                    ElseIf e.Value.ToString.ToUpper().Contains(My.Resources.StringResources.Acciones.ToUpper) Then
                        iconColumnText = New Bitmap(My.Resources.editIcon, 16, 16)
                    ElseIf e.Value.ToString.ToUpper().Contains(My.Resources.StringResources.Añadir.ToUpper) Then
                        iconColumnText = New Bitmap(My.Resources.addIcon, 16, 16)
                    ElseIf e.Value.ToString.ToUpper().Contains(My.Resources.StringResources.Duplicar.ToUpper) Then
                        iconColumnText = New Bitmap(My.Resources.duplicateIcon, 16, 16)
                    ElseIf e.Value.ToString.ToUpper().Contains(My.Resources.StringResources.Deshabilitar.ToUpper) Then
                        iconColumnText = New Bitmap(My.Resources.CancelIcon, 16, 16)
                    ElseIf e.Value.ToString.ToUpper().Contains(My.Resources.StringResources.Habilitar.ToUpper) Then
                        iconColumnText = New Bitmap(My.Resources.applyIcon, 16, 16)
                    ElseIf e.Value.ToString.ToUpper().Contains(My.Resources.StringResources.Ejecucion.ToUpper) Then
                        iconColumnText = New Bitmap(My.Resources.loadPresetIcon, 16, 16)
                    ElseIf e.Value.ToString.ToUpper().Contains(My.Resources.StringResources.Ejecutar.ToUpper) Then
                        iconColumnText = New Bitmap(My.Resources.loadPresetIcon, 16, 16)
                    Else
                        iconColumnText = Nothing
                    End If
                    ' Cells with a recognized word get a white-to-gray vertical gradient, the
                    ' 16x16 icon at (3,3), and the text 20 px from the left.
                    If Not IsNothing(iconColumnText) Then
                        ' repaint 
                        Dim rectFillBk As Rectangle = e.CellBounds
                        ' The gradient covers the full cell bounds, while the fill rectangle is
                        ' built from a point and the cell's width and height less 2.
                        Dim gradientBackBrush2 As LinearGradientBrush = New LinearGradientBrush(e.CellBounds, Color.White, Color.FromArgb(128, 128, 128), LinearGradientMode.Vertical)
                        e.Graphics.FillRectangle(gradientBackBrush2, New Rectangle(New Point(e.CellBounds.Left + 1, e.CellBounds.Top + 1), New Point(e.CellBounds.Width - 2, e.CellBounds.Height - 2)))
                        gradientBackBrush2.Dispose()
                        e.Graphics.DrawImage(iconColumnText, New Point(e.CellBounds.Left + 3, e.CellBounds.Top + 3))
                        iconColumnText.Dispose()
                        ' A disabled DataGridViewDisableButtonColumn cell gets gray text; every
                        ' other cell in this path gets black text.
                        If sender.Columns(e.ColumnIndex).GetType = GetType(DataGridViewDisableButtonColumn) Then
                            If sender(e.ColumnIndex, e.RowIndex).Enabled Then
                                e.Graphics.DrawString(e.Value, CustomFont.GetInstance(9, FontStyle.Regular), Brushes.Black, CSng(e.CellBounds.X + 20), CSng(e.CellBounds.Y + 3), StringFormat.GenericDefault)
                            Else
                                e.Graphics.DrawString(e.Value, CustomFont.GetInstance(9, FontStyle.Regular), Brushes.Gray, CSng(e.CellBounds.X + 20), CSng(e.CellBounds.Y + 3), StringFormat.GenericDefault)
                            End If
                        Else
                            e.Graphics.DrawString(e.Value, CustomFont.GetInstance(9, FontStyle.Regular), Brushes.Black, CSng(e.CellBounds.X + 20), CSng(e.CellBounds.Y + 3), StringFormat.GenericDefault)
                        End If

                        ' The 1 px outline in the row colour separates neighbouring button cells.
                        Dim strokeBackBorder2 As New Pen(cellBackColorScheme)
                        e.Graphics.DrawRectangle(strokeBackBorder2, e.CellBounds.Left, e.CellBounds.Top, e.CellBounds.Width - 1, e.CellBounds.Height - 1)
                        strokeBackBorder2.Dispose()
                    Else
                        ' A value with no recognized word only gets a solid fill in the selection
                        ' or row colour; no text is drawn over it.
                        If dataGridView.Rows(e.RowIndex).Selected Then
                            e.Graphics.FillRectangle(cellSelectionBackColorBrush, e.CellBounds.Left, e.CellBounds.Top, e.CellBounds.Width, e.CellBounds.Height)
                        Else
                            e.Graphics.FillRectangle(cellBackColorBrush, e.CellBounds.Left, e.CellBounds.Top, e.CellBounds.Width, e.CellBounds.Height)
                        End If
                    End If
                Else
                    ' Cells with no value are filled the same way, so empty button cells show only
                    ' the row colour.
                    If dataGridView.Rows(e.RowIndex).Selected Then
                        e.Graphics.FillRectangle(cellSelectionBackColorBrush, e.CellBounds.Left, e.CellBounds.Top, e.CellBounds.Width, e.CellBounds.Height)
                    Else
                        e.Graphics.FillRectangle(cellBackColorBrush, e.CellBounds.Left, e.CellBounds.Top, e.CellBounds.Width, e.CellBounds.Height)
                    End If
                End If
            End If

            ' A gray frame marks the current cell in this path, matching the inset of the black
            ' frame used for non-button cells.
            If (dataGridView.CurrentCell IsNot Nothing) Then
                If dataGridView.CurrentCell.RowIndex = e.RowIndex And dataGridView.CurrentCell.ColumnIndex = e.ColumnIndex Then
                    Dim bgBrush As SolidBrush = New SolidBrush(Color.Gray)
                    Dim bgPen As Pen = New Pen(bgBrush, 1.0)
                    e.Graphics.DrawRectangle(bgPen, e.CellBounds.Left + 2, e.CellBounds.Top + 2, e.CellBounds.Width - 3, e.CellBounds.Height - 4)
                    bgBrush.Dispose()
                    bgPen.Dispose()
                End If
            End If
            ' Set here for the normal end of the Try; the Finally block sets it again on every
            ' exit path.
            e.Handled = True

        Finally


            ' The Finally block runs after every Return inside the Try, so these four objects are
            ' released on every path.
            If Not strokePen Is Nothing Then strokePen.Dispose()
            If Not gridBrush Is Nothing Then gridBrush.Dispose()
            If Not cellBackColorBrush Is Nothing Then cellBackColorBrush.Dispose()
            If Not cellSelectionBackColorBrush Is Nothing Then cellSelectionBackColorBrush.Dispose()

            ' Setting Handled even when an exception escapes keeps the grid from also running its
            ' default painting for the cell.
            e.Handled = True
        End Try

    End Sub


    ''' <summary>
    ''' Builds a closed path with quarter-circle corners of the given radius; the caller owns the
    ''' returned GraphicsPath and must dispose it.
    ''' </summary>
    Private Function RoundedRect(ByVal bounds As Rectangle, ByVal radius As Integer) As GraphicsPath
        Dim diameter As Integer = radius * 2
        Dim gp As New GraphicsPath

        gp.StartFigure()
        ' Arcs run clockwise from the top-left corner, and CloseFigure joins them with straight
        ' edges; bounds (0,0,20,10) with radius 3 give 6x6 arc boxes at (0,0), (14,0), (14,4) and
        ' (0,4).
        gp.AddArc(bounds.X, bounds.Y, diameter, diameter, 180, 90)
        gp.AddArc(bounds.X + bounds.Width - diameter, bounds.Y, diameter, diameter, 270, 90)
        gp.AddArc(bounds.X + bounds.Width - diameter, bounds.Y + bounds.Height - diameter, diameter, diameter, 0, 90)
        gp.AddArc(bounds.X, bounds.Y + bounds.Height - diameter, diameter, diameter, 90, 90)
        gp.CloseFigure()
        Return gp
    End Function

    ' ------------------------------------------------------------------------------------------------------
End Module
