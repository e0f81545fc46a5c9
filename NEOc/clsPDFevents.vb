' Draws the same header and footer on every page of a PDF report through iTextSharp page events.
' OnOpenDocument loads the embedded font and creates two empty templates. OnEndPage writes "page N
' of" text at the top right and bottom right, with a template placed after each; it also draws a
' three-row table (app name and version, project name, then date, print section and time) and two
' horizontal rules. OnCloseDocument fills both templates with the total page count, so every page
' shows the final total. OnOpenDocument must run before the other handlers, because the font and
' templates they use are created there.
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Public Class clsPDFevents
    Inherits PdfPageEventHelper

    Private cb As PdfContentByte
    Private headerTemplate As PdfTemplate, footerTemplate As PdfTemplate
    Private bfPath As String = String.Empty
    Private bf As BaseFont = Nothing
    ''' <summary>
    ''' The report's print time, stamped once by mdlPrintProject before this object is made.
    ''' </summary>
    Private PrintTime As Date = mdlPrintProject.printTime
    Private _header As String


    Public Property Header As String
        Get
            Return _header
        End Get
        Set(ByVal value As String)
            _header = value
        End Set
    End Property


    Public Overrides Sub OnOpenDocument(writer As PdfWriter, document As Document)
        Try
            ' The font is loaded from the Resources folder under the application's base directory.
            ' IDENTITY_H with EMBEDDED puts the glyphs in the PDF, so accented labels such as
            ' "Página" render correctly.
            bfPath = Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "Resources" & Path.DirectorySeparatorChar, "OpenSans-Regular.ttf")
            bf = BaseFont.CreateFont(bfPath, BaseFont.IDENTITY_H, BaseFont.EMBEDDED)
            cb = writer.DirectContent
            ' Both templates stay empty until OnCloseDocument, when the page total is known.
            headerTemplate = cb.CreateTemplate(100, 100)
            footerTemplate = cb.CreateTemplate(50, 50)
        Catch de As DocumentException
            Throw
        Catch ioe As IOException
            Throw
        End Try
    End Sub


    Public Overrides Sub OnEndPage(writer As PdfWriter, document As Document)
        MyBase.OnEndPage(writer, document)

        Dim baseFontFooter As New Font(bf, 12, Font.NORMAL, BaseColor.BLACK)
        Dim baseFontHead As New Font(bf, 12, Font.BOLD, BaseColor.BLACK)

        Dim footerLeft As New Phrase(STR_APP_NAME + " v" + Application.ProductVersion, baseFontHead)
        ' There are three columns. Row one is empty, app name, empty; row two is the project name
        ' spanning all three columns; row three is date, section, time.
        Dim footerCenter As PdfPTable = New PdfPTable(3)
        Dim cellFooterLeft As New PdfPCell()
        Dim cellFooterCenter As New PdfPCell(footerLeft)
        Dim cellFooterRight As New PdfPCell()


        ' The text reads like "Página 3 de "; the total is supplied by a template drawn right
        ' after it.
        Dim str As String = My.Resources.StringResources.Página & " " & writer.PageNumber.ToString & " " + My.Resources.StringResources.de & " "

        '--------------------------------------------------------
        ' footer
        '--------------------------------------------------------
        cb.BeginText()
        cb.SetFontAndSize(bf, 12)
        ' The text starts 150 points left of the right edge and 45 points below the top.
        cb.SetTextMatrix(document.PageSize.GetRight(150), document.PageSize.GetTop(45))
        cb.ShowText(str)
        cb.EndText()


        ' The template is placed at the measured end of the text. For example, if str measures 70
        ' points at size 12, the template's x is right edge − 150 + 70.
        Dim len As Double = bf.GetWidthPoint(str, 12)
        cb.AddTemplate(headerTemplate, document.PageSize.GetRight(150) + len, document.PageSize.GetTop(45))

        cb.BeginText()
        cb.SetFontAndSize(bf, 12)
        cb.SetTextMatrix(document.PageSize.GetRight(150), document.PageSize.GetBottom(30))
        cb.ShowText(str)
        cb.EndText()
        ' This gives the same width as before, since str and the font size are unchanged; the
        ' bottom copy lines up the same way 30 points above the bottom.
        len = bf.GetWidthPoint(str, 12)

        cb.AddTemplate(footerTemplate, document.PageSize.GetRight(150) + len, document.PageSize.GetBottom(30))

        '--------------------------------------------------------

        Dim Encabezado As PdfPCell = New PdfPCell(New Phrase(mdlMain.appModel.fsGetProjectName(), baseFontFooter))

        Dim footerFecha As PdfPCell = New PdfPCell(New Phrase(My.Resources.StringResources.Fecha & ": " & PrintTime.ToShortDateString(), baseFontHead))
        Dim footerTipoDoc As PdfPCell = New PdfPCell(New Phrase(mdlPrintProject.currentPrintSection, baseFontHead))
        ' The time, like the date, is the one stamped in PrintTime.
        Dim footerHora As PdfPCell = New PdfPCell(New Phrase(My.Resources.StringResources.Hora & ": " & String.Format("{0:T}", PrintTime), baseFontHead))

        cellFooterLeft.HorizontalAlignment = Element.ALIGN_CENTER
        cellFooterCenter.HorizontalAlignment = Element.ALIGN_CENTER
        cellFooterRight.HorizontalAlignment = Element.ALIGN_CENTER
        Encabezado.HorizontalAlignment = Element.ALIGN_CENTER
        footerFecha.HorizontalAlignment = Element.ALIGN_CENTER
        footerTipoDoc.HorizontalAlignment = Element.ALIGN_CENTER
        footerHora.HorizontalAlignment = Element.ALIGN_CENTER

        cellFooterCenter.VerticalAlignment = Element.ALIGN_BOTTOM
        cellFooterRight.VerticalAlignment = Element.ALIGN_MIDDLE
        Encabezado.VerticalAlignment = Element.ALIGN_TOP
        footerFecha.VerticalAlignment = Element.ALIGN_MIDDLE
        footerTipoDoc.VerticalAlignment = Element.ALIGN_MIDDLE
        footerHora.VerticalAlignment = Element.ALIGN_MIDDLE

        Encabezado.Colspan = 3




        '_____________________________________________
        cellFooterLeft.Border = 0
        cellFooterCenter.Border = 0
        cellFooterRight.Border = 0

        Encabezado.Border = 0
        footerFecha.Border = 0
        footerTipoDoc.Border = 0
        footerHora.Border = 0

        footerCenter.AddCell(cellFooterLeft)
        footerCenter.AddCell(cellFooterCenter)
        footerCenter.AddCell(cellFooterRight)

        footerCenter.AddCell(Encabezado)
        footerCenter.AddCell(footerFecha)
        footerCenter.AddCell(footerTipoDoc)
        footerCenter.AddCell(footerHora)

        ' WriteSelectedRows places the table at an absolute position, so TotalWidth (page width
        ' minus 40-point margins on each side) sets its width.
        footerCenter.TotalWidth = document.PageSize.Width - 80
        footerCenter.WidthPercentage = 70

        ' Rows 0 to -1 means all rows. The table's top edge is 30 points below the page top,
        ' starting at x = 40.
        footerCenter.WriteSelectedRows(0, -1, 40, (document.PageSize.Height - 30), writer.DirectContent)

        ' ************************* Usar esto para hacer la linea. *******************
        cb.MoveTo(40, document.PageSize.Height - 85)
        cb.LineTo(document.PageSize.Width - 40, document.PageSize.Height - 85)
        '--------------------------------------------------------
        cb.Stroke()

        ' This second rule sits 50 points above the bottom, just above the bottom page-number text
        ' at 30.
        cb.MoveTo(40, document.PageSize.GetBottom(50))
        cb.LineTo(document.PageSize.Width - 40, document.PageSize.GetBottom(50))

        '--------------------------------------------------------
        cb.Stroke()

    End Sub

    Public Overrides Sub OnCloseDocument(writer As PdfWriter, document As Document)
        MyBase.OnCloseDocument(writer, document)
        headerTemplate.BeginText()
        headerTemplate.SetFontAndSize(bf, 12)
        headerTemplate.SetTextMatrix(0, 0)
        ' At close, PageNumber is one past the last page, so subtracting 1 gives the total. For
        ' example, after 5 pages PageNumber is 6, which prints "5" on every page.
        headerTemplate.ShowText((writer.PageNumber - 1).ToString())
        headerTemplate.EndText()

        footerTemplate.BeginText()
        footerTemplate.SetFontAndSize(bf, 12)
        footerTemplate.SetTextMatrix(0, 0)
        footerTemplate.ShowText((writer.PageNumber - 1).ToString())
        footerTemplate.EndText()
    End Sub


End Class
