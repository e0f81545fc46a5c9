' Renders the event configuration of a NEO controller into the PDF document held in pdfFile, and
' provides the low-level text and table writers that do the rendering. pWriteEventManager walks
' four collections from the controller configuration in a fixed order: events, triggers,
' conditions, then actions. For each item it builds one-row tables and passes them to pWriteTable;
' headings and "none created" notices go through pWriteText and pWriteCrLf. All writers share
' module state: pdfFile must be set and opened before any of them runs. currentFont is read and
' overwritten by pWriteText, pWriteCrLf and pWriteTable, so the font of a later line break depends
' on which writer ran last.
Imports System.Runtime.InteropServices
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports MELDAREL.Device.NEO240EN
Imports System.Drawing.Printing

Partial Module mdlPrintProject

    ''' <summary>
    ''' Indent unit for pWriteText, prepended once per tab level, so level 3 puts fifteen spaces
    ''' before the text.
    ''' </summary>
    Public Const TABULATION As String = "     "
    ''' <summary>
    ''' Destination document for every writer in this file, which adds paragraphs, phrases and
    ''' tables straight to it.
    ''' </summary>
    Private pdfFile As Document

#Region "specific for events config"

    ''' <summary>
    ''' Prints one section per collection: a bold heading at tab level 3, then for each item a
    ''' titled table followed by untitled tables that continue it. A section whose collection is
    ''' Nothing or empty gets a notice at tab level 4 instead. isVA only changes the layout of the
    ''' first event table, adding VA, evacuation and uid columns.
    ''' </summary>
    Private Sub pWriteEventManager(sysctrl As NEO, isVA As Boolean)

        ' These start empty and are replaced for every table, because each pWriteTable call needs
        ' arrays whose lengths agree with each other.
        Dim colSizes As Integer() = {}
        Dim colTitles As String() = {}
        Dim rows As String()() = New String(-1)() {}
        Dim cnt As New Generic.List(Of String)
        Dim titlePrefix As String = String.Empty
        ' Set inside the loop rather than from the null test, so a non-null but empty collection
        ' also gets the notice below.
        Dim eventExists As Boolean = False

        Dim Table As PdfPTable

        Table = New PdfPTable(1)
        Table.DefaultCell.Border = 0
        Table.DefaultCell.BorderWidthBottom = 1
        Table.DefaultCell.PaddingTop = 5
        Table.DefaultCell.PaddingBottom = 5
        Table.DefaultCell.PaddingLeft = 2.5
        Table.DefaultCell.PaddingRight = 2.5

        ' Eventos
        pWriteText(My.Resources.StringResources.Eventos.ToUpper & ": ", smallFontBoldBlack, 3)
        ' The line break uses currentFont, which pWriteText just set to smallFontBoldBlack.
        pWriteCrLf()

        '
        '   Eventos - INICIO
        '
        If sysctrl.DLLReference.NeoConfig.events.eInstalled IsNot Nothing Then

            ' Shared text buffer, used first for the condition cell and then for the joined action
            ' list.
            Dim p As String = String.Empty

            For Each e As sT_EVENT In sysctrl.DLLReference.NeoConfig.events.eInstalled

                eventExists = True

                If isVA Then
                    ' Seven columns with relative widths summing to 500. colTitles and the row
                    ' built below must also have exactly seven entries, or pWriteTable prints its
                    ' placeholder instead.
                    colSizes = {50, 50, 50, 50, 100, 100, 100}

                    colTitles = {My.Resources.StringResources.Id, My.Resources.StringResources.VA, My.Resources.StringResources.Evac, My.Resources.StringResources.Uid, My.Resources.StringResources.Nombre, My.Resources.StringResources.Descripcion, My.Resources.StringResources.Estado}

                    ' Every item table here has exactly one data row, so rows is a one-element
                    ' jagged array filled from cnt.
                    rows = New String(0)() {}

                    cnt.Clear()

                    ' The "00" format pads to at least two digits: id 5 gives "05" and id 123
                    ' gives "123".
                    cnt.Add(e.id.ToString("00"))

                    If e.vaEvent Then
                        cnt.Add(My.Resources.StringResources.Si)
                        titlePrefix = My.Resources.StringResources.VA & " - "
                    Else
                        cnt.Add(My.Resources.StringResources.No)
                        titlePrefix = String.Empty
                    End If

                    ' The uid is only printed for evacuation sequences, but an empty string is
                    ' still added so the row keeps seven cells.
                    If e.evacSequence Then
                        cnt.Add(My.Resources.StringResources.Si)
                        cnt.Add(e.uiid.ToString("000"))
                    Else
                        cnt.Add(My.Resources.StringResources.No)
                        cnt.Add(String.Empty)
                    End If

                    cnt.Add(e.name)
                    cnt.Add(e.desc)

                    If e.enabled Then
                        cnt.Add(My.Resources.StringResources.Habilitado)
                    Else
                        cnt.Add(My.Resources.StringResources.Deshabilitado)
                    End If

                    ' ToArray takes a snapshot, so clearing cnt for the next table does not alter
                    ' this row.
                    rows(0) = cnt.ToArray

                    ' VA events get "VA - " in front of the title; otherwise titlePrefix is empty.
                    pWriteTable(titlePrefix & My.Resources.StringResources.Evento & " " & e.id.ToString("0000") & " - " & e.name, 75, colSizes, colTitles, rows, 0, 0, True, False)

                Else
                    colSizes = {50, 100, 150, 150}

                    colTitles = {My.Resources.StringResources.Id, My.Resources.StringResources.Nombre, My.Resources.StringResources.Descripcion, My.Resources.StringResources.Estado}

                    rows = New String(0)() {}

                    cnt.Clear()

                    cnt.Add(e.id.ToString("00"))
                    cnt.Add(e.name)
                    cnt.Add(e.desc)

                    If e.enabled Then
                        cnt.Add(My.Resources.StringResources.Habilitado)
                    Else
                        cnt.Add(My.Resources.StringResources.Deshabilitado)
                    End If

                    rows(0) = cnt.ToArray

                    ' The title pads the id to four digits, so id 5 appears as 0005, followed by "
                    ' - " and the event name.
                    pWriteTable(My.Resources.StringResources.Evento & " " & e.id.ToString("0000") & " - " & e.name, 75, colSizes, colTitles, rows, 0, 0, True, False)
                End If

                ' The second block holds priority, stackable, override and timeout. The first
                ' table is written with borderAtBottom False and this one with borderAtTop False,
                ' so the two appear as one framed box.
                colSizes = {100, 100, 100, 100}

                colTitles = {My.Resources.StringResources.Prioridad, My.Resources.StringResources.Apilable, My.Resources.StringResources.Override, My.Resources.StringResources.Timeout}

                rows = New String(0)() {}

                cnt.Clear()

                cnt.Add(CStr(e.prio))
                cnt.Add(fsBool2YesNo(e.rememberTrig))

                If e.partialEvent Then
                    cnt.Add(My.Resources.StringResources.Parcial)
                Else
                    cnt.Add(My.Resources.StringResources.Completo)
                End If

                ' The timeout is shown as minutes:seconds, each padded to two digits, e.g. to_min
                ' 2 and to_sec 5 give "02:05".
                cnt.Add(e.to_min.ToString("00") & ":" & e.to_sec.ToString("00"))

                rows(0) = cnt.ToArray

                ' An empty title sets noTitle inside pWriteTable, so spaceBefore (0 here) is
                ' applied to the table itself.
                pWriteTable(String.Empty, 75, colSizes, colTitles, rows, 0, 0, True, False, False)

                colSizes = {100, 150, 150}

                colTitles = {My.Resources.StringResources.UltimaEjecucion, My.Resources.StringResources.Condicion, My.Resources.StringResources.Acciones}

                rows = New String(0)() {}

                cnt.Clear()

                cnt.Add(e.lastExecution.ToString)

                p = String.Empty
                ' The condition cell spans two lines: "I : " with the input condition id, then an
                ' "O : " line completed below.
                p &= ("I : " & e.cond_in.ToString("00") & vbCrLf)
                p &= ("O : ")

                ' ret values 1 and 3 replace the output condition id with fixed resource texts.
                ' Any other value prints cond_out, e.g. ret 0 with cond_out 7 gives "O : 07".
                If e.ret = 1 Then
                    p &= ("V01 " & My.Resources.StringResources.FinCondicionInicio)
                ElseIf e.ret = 3 Then
                    p &= ("V02 " & My.Resources.StringResources.FinAcciones)
                Else
                    p &= (e.cond_out.ToString("00"))
                End If

                cnt.Add(p)

                ' The action entries are joined with " , ", so two entries a and b give "a , b".
                p = String.Join(" , ", e.actions)
                cnt.Add(p)

                rows(0) = cnt.ToArray

                ' This last block closes the frame with a bottom border and leaves 10 points
                ' before the next event.
                pWriteTable(String.Empty, 75, colSizes, colTitles, rows, 0, 10, True, True, False)

            Next

        End If

        If eventExists = False Then
            pWriteText(My.Resources.StringResources.NoEventosCreados, smallFontNormalBlack, 4)
            pWriteCrLf()
            pWriteCrLf()
        End If
        '
        '   Eventos - FIN
        '


        '
        '   Disparadores - INICIO
        '
        pWriteText(My.Resources.StringResources.Disparadores.ToUpper & ": ", smallFontBoldBlack, 3)
        pWriteCrLf()

        ' Set only inside the loop, so an empty trigger collection also reaches the notice below.
        Dim triggerExists As Boolean = False

        If sysctrl.DLLReference.NeoConfig.events.tInstalled IsNot Nothing Then

            For Each t As sT_TRIGGER In sysctrl.DLLReference.NeoConfig.events.tInstalled

                ' The decoded trigger is typed Object, so trigg.info further down is a late-bound
                ' member lookup resolved at run time.
                Dim trigg As Object = fDecodeTrigger(t)

                triggerExists = True

                ' Six columns; the row below adds exactly six cells to match.
                colSizes = {50, 50, 150, 150, 50, 50}

                colTitles = {My.Resources.StringResources.Id, My.Resources.StringResources.Codigo, My.Resources.StringResources.Nombre, My.Resources.StringResources.Descripcion, My.Resources.StringResources.EnUso, My.Resources.StringResources.Activo}

                rows = New String(0)() {}

                cnt.Clear()

                cnt.Add(t.id.ToString("00"))
                cnt.Add(t.code)
                cnt.Add(t.name)
                cnt.Add(t.desc)
                cnt.Add(fsBool2YesNo(t.in_use))

                ' A Nothing tActive list counts every trigger as inactive. Membership is tested by
                ' trigger code, whereas conditions are tested by id.
                If sysctrl.DLLReference.NeoConfig.events.tActive IsNot Nothing Then
                    If sysctrl.DLLReference.NeoConfig.events.tActive.Contains(t.code) Then
                        cnt.Add(My.Resources.StringResources.Si)
                    Else
                        cnt.Add(My.Resources.StringResources.No)
                    End If
                Else
                    cnt.Add(My.Resources.StringResources.No)
                End If

                rows(0) = cnt.ToArray

                ' Trigger, condition and action tables use narrower widths (60 and 50 percent)
                ' than the 75 percent used for events.
                pWriteTable(My.Resources.StringResources.Disparador & " " & t.id.ToString("0000") & " - " & t.name, 60, colSizes, colTitles, rows, 0, 0, True, False)

                ' A single full-width column; pWriteTable gives a one-column table both side
                ' borders.
                colSizes = {650}

                colTitles = {My.Resources.StringResources.Argumento}

                rows = New String(0)() {}

                cnt.Clear()

                ' CStr turns the late-bound info value into the cell text for the argument row.
                cnt.Add(CStr(trigg.info))

                rows(0) = cnt.ToArray

                pWriteTable(String.Empty, 60, colSizes, colTitles, rows, 0, 10, True, True, False)

            Next

        End If

        If triggerExists = False Then
            pWriteText(My.Resources.StringResources.NoDisparadoresCreados, smallFontNormalBlack, 4)
            pWriteCrLf()
            pWriteCrLf()
        End If
        '
        '   Disparadores - FIN
        '


        '
        '   Condiciones - INICIO
        '
        pWriteText(My.Resources.StringResources.Condiciones.ToUpper & ": ", smallFontBoldBlack, 3)
        pWriteCrLf()

        ' Same pattern as the event and trigger sections: the flag is set only when an item is
        ' actually iterated.
        Dim conditExists As Boolean = False

        If sysctrl.DLLReference.NeoConfig.events.cInstalled IsNot Nothing Then

            For Each c As sT_CONDITION In sysctrl.DLLReference.NeoConfig.events.cInstalled

                conditExists = True

                colSizes = {50, 150, 150, 50, 50}

                colTitles = {My.Resources.StringResources.Id, My.Resources.StringResources.Nombre, My.Resources.StringResources.Descripcion, My.Resources.StringResources.EnUso, My.Resources.StringResources.Activo}

                rows = New String(0)() {}

                cnt.Clear()

                cnt.Add(c.id.ToString("00"))
                cnt.Add(c.name)
                cnt.Add(c.desc)
                cnt.Add(fsBool2YesNo(c.in_use))

                ' With no cActive list, every condition is reported as not active.
                If sysctrl.DLLReference.NeoConfig.events.cActive IsNot Nothing Then
                    ' Active conditions are matched by their numeric id, not by a code.
                    If sysctrl.DLLReference.NeoConfig.events.cActive.Contains(c.id) Then
                        cnt.Add(My.Resources.StringResources.Si)
                    Else
                        cnt.Add(My.Resources.StringResources.No)
                    End If
                Else
                    cnt.Add(My.Resources.StringResources.No)
                End If

                rows(0) = cnt.ToArray

                pWriteTable(My.Resources.StringResources.Condicion & " " & c.id.ToString("0000") & " - " & c.name, 60, colSizes, colTitles, rows, 0, 0, True, False)

                colSizes = {650}

                colTitles = {My.Resources.StringResources.Argumento}

                rows = New String(0)() {}

                cnt.Clear()

                ' The condition expression is turned into readable text by
                ' mdlEvents.ConvertCond2Text before being placed in the single argument cell.
                cnt.Add(mdlEvents.ConvertCond2Text(c.expr))

                rows(0) = cnt.ToArray

                pWriteTable(String.Empty, 60, colSizes, colTitles, rows, 0, 10, True, True, False)

            Next

        End If

        If conditExists = False Then
            pWriteText(My.Resources.StringResources.NoCondicionesCreadas, smallFontNormalBlack, 4)
            pWriteCrLf()
            pWriteCrLf()
        End If
        '
        '   Condiciones - FIN
        '


        '
        '   Acciones - INICIO
        '
        pWriteText(My.Resources.StringResources.Acciones.ToUpper & ": ", smallFontBoldBlack, 3)
        pWriteCrLf()

        ' Actions have no active flag, so their first table has four columns instead of five.
        Dim actionsExist As Boolean = False

        If sysctrl.DLLReference.NeoConfig.events.aInstalled IsNot Nothing Then

            ' The loop variable reuses the name c from the conditions loop, but here it holds an
            ' action.
            For Each c As sT_ACTION In sysctrl.DLLReference.NeoConfig.events.aInstalled

                actionsExist = True

                colSizes = {50, 150, 150, 50}

                colTitles = {My.Resources.StringResources.Id, My.Resources.StringResources.Nombre, My.Resources.StringResources.Descripcion, My.Resources.StringResources.EnUso}

                rows = New String(0)() {}

                cnt.Clear()

                cnt.Add(c.id.ToString("00"))
                cnt.Add(c.name)
                cnt.Add(c.desc)
                cnt.Add(fsBool2YesNo(c.in_use))

                rows(0) = cnt.ToArray

                pWriteTable(My.Resources.StringResources.Accion & " " & c.id.ToString("0000") & " - " & c.name, 50, colSizes, colTitles, rows, 0, 0, True, False)

                colSizes = {650}

                colTitles = {My.Resources.StringResources.Argumento}

                rows = New String(0)() {}

                cnt.Clear()

                ' Like triggers, the decoded action is typed Object, and its info member is read
                ' late-bound on the next line.
                Dim actn As Object = fDecodeAction(c)

                cnt.Add(CStr(actn.info))

                rows(0) = cnt.ToArray

                pWriteTable(String.Empty, 50, colSizes, colTitles, rows, 0, 10, True, True, False)

            Next

        End If

        If actionsExist = False Then
            pWriteText(My.Resources.StringResources.NoAccionesCreadas, smallFontNormalBlack, 4)
            pWriteCrLf()
            pWriteCrLf()
        End If
        '
        '   Acciones - FIN
        '

    End Sub

#End Region

#Region "3: User text output"

    ''' <summary>
    ''' Write a simple text string
    ''' </summary>
    ''' <param name="txt"></param>
    ''' <param name="fnt"></param>
    ''' <param name="tabLevel"></param>
    ''' <remarks></remarks>
    Private Sub pWriteText(ByVal txt As String, ByVal fnt As Font, Optional tabLevel As Integer = 0)

        ' A Phrase carries no line break of its own, so consecutive calls run on in the same line
        ' until pWriteCrLf or a Paragraph ends it.
        Dim pp_add As New Phrase

        ' A Nothing font reuses the current one. Any other font becomes currentFont and so also
        ' sets the font of later pWriteCrLf calls.
        If fnt Is Nothing Then
            fnt = currentFont
        Else
            currentFont = fnt
        End If

        ' A tabLevel of 0 or less leaves the text unindented, because the loop body never runs.
        For ii As Integer = 1 To tabLevel
            txt = TABULATION & txt
        Next

        pp_add.Font = fnt
        pp_add.Add(New Chunk(txt, fnt))
        pdfFile.Add(pp_add)
        pp_add.Clear()

    End Sub

    ''' <summary>
    ''' write centered text
    ''' </summary>
    ''' <param name="txt"></param>
    ''' <param name="fnt"></param>
    ''' <param name="spaceBefore"></param>
    ''' <param name="spaceAfter"></param>
    ''' <remarks></remarks>
    Private Sub pWriteCenteredText(ByVal txt As String, ByVal fnt As Font, Optional ByVal spaceBefore As Single = 0, Optional ByVal spaceAfter As Single = 0)

        ' A Paragraph, unlike the Phrase in pWriteText, is laid out as its own centered block with
        ' the given spacing above and below.
        Dim pp_add As New Paragraph

        pp_add.Font = fnt
        pp_add.Alignment = Element.ALIGN_CENTER
        pp_add.SpacingAfter = spaceAfter
        pp_add.SpacingBefore = spaceBefore
        pp_add.Add(New Chunk(txt, fnt))
        pdfFile.Add(pp_add)
        pp_add.Clear()

    End Sub

    ''' <summary>
    ''' End of line (one or more)
    ''' </summary>
    ''' <param name="n"></param>
    ''' <remarks></remarks>
    Private Sub pWriteCrLf(Optional ByVal n As Integer = 1)

        ' One phrase containing vbCrLf in the current font is built and added n times, so n of 0
        ' or less writes nothing.
        Dim pp_add As New Phrase

        pp_add.Font = currentFont
        pp_add.Add(New Chunk(vbCrLf, currentFont))

        For ii As Integer = 1 To n
            pdfFile.Add(pp_add)
        Next

    End Sub

#End Region

#Region "4: Bars, tables"

    ''' <summary>
    ''' Set current font in session line
    ''' </summary>
    ''' <param name="fnt"></param>
    ''' <remarks></remarks>
    Private Sub pSetCurrentFont(ByVal fnt As Font)
        ' Changing currentFont here affects the next pWriteCrLf and any pWriteText called with a
        ' Nothing font.
        currentFont = fnt
    End Sub

    ''' <summary>
    ''' Write a GUI table, with content and title
    ''' </summary>
    ''' <param name="title"></param>
    ''' <param name="widthPercentage"></param>
    ''' <param name="colSizes"></param>
    ''' <param name="colTitles"></param>
    ''' <param name="rows"></param>
    ''' <param name="spaceBefore"></param>
    ''' <param name="spaceAfter"></param>
    ''' <remarks></remarks>
    Private Sub pWriteTable(ByVal title As String, ByVal widthPercentage As Single,
                            ByVal colSizes() As Integer, ByVal colTitles() As String, ByVal rows()() As String,
                            ByVal spaceBefore As Single, ByVal spaceAfter As Single,
                            Optional ByVal alternateCols As Boolean = False,
                            Optional ByVal borderAtBottom As Boolean = True,
                            Optional borderAtTop As Boolean = True)

        ' Writes an optional centered title, then a table with a header row and one row per
        ' element of rows. Column widths are relative values from colSizes. If the arrays do not
        ' agree, the title is still printed, but the table is replaced by the NA text. The method
        ' leaves currentFont set to verySmallFontNormalBlack.
        Dim Table As PdfPTable
        Dim columnCount As Integer = 0
        Dim invalidTable As Boolean = False
        Dim noTitle As Boolean = False
        Dim titlePara As New Paragraph

        '
        '   Check params
        '
        If colSizes Is Nothing Then
            invalidTable = True
        End If

        If colTitles Is Nothing Then
            invalidTable = True
        End If

        If rows Is Nothing Then
            invalidTable = True
        End If

        If colSizes.Length = 0 Then
            invalidTable = True
        End If

        If colTitles.Length = 0 Then
            invalidTable = True
        End If

        If rows.Length = 0 Then
            invalidTable = True
        End If

        ' The column count comes from colSizes; colTitles and every row must match it.
        columnCount = colSizes.Length

        If colTitles.Length <> columnCount Then
            invalidTable = True
        End If

        ' Each row is checked against the column count, e.g. four colSizes with a three-cell row
        ' marks the table invalid.
        For ii As Integer = 0 To rows.Length - 1
            If rows(ii) Is Nothing Then
                invalidTable = True
            End If
            If rows(ii).Length <> columnCount Then
                invalidTable = True
            End If
        Next

        '
        '   Title (starts here)
        '
        If title IsNot Nothing Then
            '  Output the title, with own font
            If Not title = String.Empty Then
                ' The title is printed before the validity result is used, so an invalid table
                ' still gets its heading above the NA text.
                titlePara.Font = smallFontBoldBlack
                titlePara.Alignment = Element.ALIGN_CENTER
                titlePara.SpacingAfter = 5
                titlePara.Add(New Chunk(title, titlePara.Font))
                pdfFile.Add(titlePara)
                titlePara.Clear()
            Else
                ' noTitle decides below whether spaceBefore is applied to the table; titled tables
                ' rely on the title's SpacingAfter of 5.
                noTitle = True
            End If
        Else
            noTitle = True
        End If

        ' For invalid input the NA text is written with the requested spacing plus a line break,
        ' and the method returns without building a table.
        If invalidTable Then
            titlePara.SpacingBefore = spaceBefore
            titlePara.SpacingAfter = spaceAfter
            titlePara.Font = smallFontNormalBlack
            titlePara.Add(New Chunk(My.Resources.StringResources.NA, titlePara.Font))
            pdfFile.Add(titlePara)
            titlePara.Clear()
            pWriteCrLf()
            Exit Sub
        End If

        ' SetWidths treats colSizes as proportions: {50, 100, 150, 150} sums to 450, giving 1/9,
        ' 2/9, 1/3 and 1/3 of a table that spans widthPercentage of the page width.
        Table = New PdfPTable(columnCount)
        Table.WidthPercentage = widthPercentage
        Table.DefaultCell.PaddingBottom = 5
        Table.DefaultCell.PaddingBottom = 5
        Table.DefaultCell.PaddingLeft = 5
        Table.DefaultCell.PaddingRight = 5
        Table.DefaultCell.BorderWidth = 0
        Table.DefaultCell.HorizontalAlignment = Element.ALIGN_LEFT
        ' Black is the header background unless alternateCols changes it per column; header text
        ' uses a white bold font.
        Table.DefaultCell.BackgroundColor = BaseColor.BLACK
        Table.DefaultCell.VerticalAlignment = Element.ALIGN_MIDDLE
        Table.SetWidths(colSizes)

        '
        '   Then do the header
        '
        currentFont = verySmallFontBoldWhite

        Table.DefaultCell.PaddingLeft = 5
        Table.DefaultCell.PaddingRight = 5

        ' A top border is drawn only when requested; follow-up tables pass False so they join the
        ' table above.
        If borderAtTop Then Table.DefaultCell.BorderWidthTop = 1

        For ii As Integer = 0 To columnCount - 1

            ' With alternateCols, header cells alternate black on even columns and dark gray on
            ' odd ones.
            If alternateCols Then
                If ii Mod 2 = 0 Then
                    Table.DefaultCell.BackgroundColor = BaseColor.BLACK
                Else
                    Table.DefaultCell.BackgroundColor = BaseColor.DarkGray
                End If
            End If

            ' Only the outer frame gets side borders: the left edge of the first column, the right
            ' edge of the last, or both edges when there is a single column.
            If columnCount = 1 Then
                Table.DefaultCell.BorderWidthRight = 1
                Table.DefaultCell.BorderWidthLeft = 1
            Else
                If ii = columnCount - 1 Then
                    Table.DefaultCell.BorderWidthRight = 1
                    Table.DefaultCell.BorderWidthLeft = 0
                ElseIf ii = 0 Then
                    Table.DefaultCell.BorderWidthRight = 0
                    Table.DefaultCell.BorderWidthLeft = 1
                Else
                    Table.DefaultCell.BorderWidthRight = 0
                    Table.DefaultCell.BorderWidthLeft = 0
                End If
            End If

            ' AddCell with a Phrase copies the DefaultCell settings as they stand now, which is
            ' why borders and colours are changed before each cell.
            Table.AddCell(New Phrase(colTitles(ii), currentFont))

        Next

        ' Marking the first row as a header makes iTextSharp repeat it if the table breaks across
        ' pages.
        Table.HeaderRows = 1

        '
        '   Now do the rest
        '
        Table.DefaultCell.PaddingBottom = 5
        ' Header borders are cleared so data rows start with no top or bottom border.
        Table.DefaultCell.BorderWidthTop = 0
        Table.DefaultCell.BorderWidthBottom = 0

        ' This font stays current after the method returns, so the next pWriteCrLf uses it.
        currentFont = verySmallFontNormalBlack

        For jj = 0 To rows.Length - 1

            ' Only the last row gets a bottom border, and only when borderAtBottom is set; every
            ' other row has none.
            If jj = rows.Length - 1 Then
                If borderAtBottom Then Table.DefaultCell.BorderWidthBottom = 1
            Else
                Table.DefaultCell.BorderWidthBottom = 0
            End If

            ' Rows alternate white and light gray, but with alternateCols the per-column colour
            ' below overrides this. With three columns, columns 0 and 2 are light gray and column
            ' 1 is white in every row; a single column is always white.
            If jj Mod 2 = 0 Then
                Table.DefaultCell.BackgroundColor = BaseColor.WHITE
            Else
                Table.DefaultCell.BackgroundColor = BaseColor.LightGray
            End If

            For ii = 0 To columnCount - 1

                If alternateCols Then

                    If columnCount = 1 Then
                        Table.DefaultCell.BackgroundColor = BaseColor.WHITE
                    Else
                        If ii Mod 2 = 0 Then
                            Table.DefaultCell.BackgroundColor = BaseColor.LightGray
                        Else
                            Table.DefaultCell.BackgroundColor = BaseColor.WHITE
                        End If
                    End If

                End If

                If columnCount = 1 Then
                    Table.DefaultCell.BorderWidthRight = 1
                    Table.DefaultCell.BorderWidthLeft = 1
                Else
                    If ii = columnCount - 1 Then
                        Table.DefaultCell.BorderWidthRight = 1
                        Table.DefaultCell.BorderWidthLeft = 0
                    ElseIf ii = 0 Then
                        Table.DefaultCell.BorderWidthRight = 0
                        Table.DefaultCell.BorderWidthLeft = 1
                    Else
                        Table.DefaultCell.BorderWidthRight = 0
                        Table.DefaultCell.BorderWidthLeft = 0
                    End If
                End If

                Table.AddCell(New Phrase(rows(jj)(ii), currentFont))

            Next

        Next

        ' spaceBefore is applied only to untitled tables; spaceAfter always applies, e.g. 10 at
        ' the end of each item block.
        If noTitle Then Table.SpacingBefore = spaceBefore
        Table.SpacingAfter = spaceAfter

        pdfFile.Add(Table)

    End Sub

#End Region

End Module
