' Builds the project report as a landscape A4 PDF with iTextSharp, then either saves it where the
' user chooses or writes it to a temp file and passes it to the main form for printing.
' hGui_PrintProject first settles events edit mode, checks that the master controller is available
' and activates subscriptions before calling pGenerateReportFile. That function opens the
' document, attaches clsPDFevents as page event handler and runs the section writers in order, one
' page break apart. It returns a Collection whose "state" key holds an API_RESULT. All fonts share
' one embedded base font, and printTime and currentPrintSection are module state set while a
' report is written.
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Partial Module mdlPrintProject

#Region "Constants"

#End Region

#Region "Variables"

    ''' <summary>
    ''' Path.Combine joins the application base directory, the Resources folder and the font file
    ''' name, so the font is looked up next to the executable and not in the working directory.
    ''' </summary>
    Private bfPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Resources" & System.IO.Path.DirectorySeparatorChar, "OpenSans-Regular.ttf")

    ''' <summary>
    ''' IDENTITY_H with EMBEDDED lets any glyph of the font be written and carries the font inside
    ''' the PDF. If the file cannot be read, CreateFont throws while the module's fields are being
    ''' initialized, so no member of the module can be used.
    ''' </summary>
    Private bf As BaseFont = BaseFont.CreateFont(bfPath, BaseFont.IDENTITY_H, BaseFont.EMBEDDED)

    ''' <summary>
    ''' Sizes are in points: 16 for big, 12 for base, 10 for small and 6 for very small. Bold and
    ''' underline styles are combined with Or, as in baseFontBoldUnderlineBlack.
    ''' </summary>
    Private bigFontNormalBlack As Font = New Font(bf, 16, Font.NORMAL, BaseColor.BLACK)

    Private bigFontBoldBlack As Font = New Font(bf, 16, Font.BOLD, BaseColor.BLACK)

    Private baseFontNormalBlack As Font = New Font(bf, 12, Font.NORMAL, BaseColor.BLACK)

    Private baseFontBoldBlack As Font = New Font(bf, 12, Font.BOLD, BaseColor.BLACK)

    Private baseFontBoldUnderlineBlack As Font = New Font(bf, 12, Font.BOLD Or Font.UNDERLINE, BaseColor.BLACK)

    Private smallFontNormalBlack As Font = New Font(bf, 10, Font.NORMAL, BaseColor.BLACK)

    Private smallFontBoldBlack As Font = New Font(bf, 10, Font.BOLD, BaseColor.BLACK)

    Private smallFontBoldUnderlineBlack As Font = New Font(bf, 10, Font.BOLD Or Font.UNDERLINE, BaseColor.BLACK)

    Private verySmallFontNormalBlack As Font = New Font(bf, 6, Font.NORMAL, BaseColor.BLACK)

    Private verySmallFontBoldBlack As Font = New Font(bf, 6, Font.BOLD, BaseColor.BLACK)

    Private verySmallFontNormalWhite As Font = New Font(bf, 6, Font.NORMAL, BaseColor.WHITE)

    Private verySmallFontBoldWhite As Font = New Font(bf, 6, Font.BOLD, BaseColor.WHITE)

    Private currentFont As Font = baseFontNormalBlack

    ' Document variables

    Private pdfFileWriter As PdfWriter


    ''' <summary>
    ''' Stays at Date.MinValue until a report is generated. It is set once per report, so the date
    ''' and time lines in the general section come from the same instant.
    ''' </summary>
    Public printTime As Date = Date.MinValue
    ''' <summary>
    ''' Each section writer sets this before writing. It is public, so code outside the module can
    ''' read which section is current.
    ''' </summary>
    Public currentPrintSection As String = String.Empty

#End Region

#Region "Functions"


    ''' <summary>
    ''' Create the Project report
    ''' </summary>
    Friend Sub hGui_PrintProject(ByVal toFile As Boolean)

        Dim saveDialog As SaveFileDialog
        Dim filePath As String
        Dim result As Microsoft.VisualBasic.Collection
        Dim dlgResult As DialogResult
        Dim neoEquipment As NEO

        ' The default of No means that when edit mode is inactive, the No branch still runs and
        ' hGui_ExitEventsEditMode(False) is called. Only Cancel, or any other dialog result,
        ' aborts the whole print.
        dlgResult = DialogResult.No
        ' Check if events edit mode active
        If General.Sistema.EventEditActive Then
            dlgResult = clsNEOcGUI.foShowYesNoCancelDialog(My.Resources.StringResources.AvisoModoEdicionEventosActivo, STR_APP_NAME, clsFrmDialog.Image.Warning, "")
        End If

        Select Case dlgResult
            Case Windows.Forms.DialogResult.Yes
                hGui_ExitEventsEditMode(True)
            Case Windows.Forms.DialogResult.No
                hGui_ExitEventsEditMode(False)
            Case Else
                Exit Sub
        End Select

        clsNEOcGUI.pHideWaitDialog()

        ' Prepare temp directory, NOT checking result...
        Directory.CreateDirectory(mdlProjectManagement.DEFAULT_TEMP_FILES_FULLPATH)
        ' The temp path is used only for printing. Saving to a file uses the path picked in the
        ' dialog.
        filePath = Path.Combine(DEFAULT_TEMP_FILES_FULLPATH, DEFAULT_PRINT_FILE_NAME & DEFAULT_PRINT_FILE_EXTENSION)

        ' The dialog is created only after the early exit, so the Dispose at the end of the method
        ' is reached on every remaining path.
        saveDialog = New SaveFileDialog

        Dim available As Microsoft.VisualBasic.Collection = fcCheckNeoMasterAvailable()

        ' The Collection is read by its "state" key. Any result other than OK shows that same
        ' collection as an error, and no report is built.
        If available("state") = API_RESULT.OK Then

            neoEquipment = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
            ' Both subscriptions are activated before the save dialog opens, so they stay active
            ' even if the user then cancels the dialog.
            neoEquipment.DLLReference.AudioRecordsActivateSubscription(60)
            neoEquipment.DLLReference.EventManagerActivateSubscription(60)
            If toFile Then
                saveDialog.InitialDirectory = DEFAULT_PROJECT_FILES_FULLPATH
                saveDialog.FileName = appModel.fsGetProjectName
                saveDialog.AddExtension = True
                saveDialog.DefaultExt = "pdf"
                saveDialog.OverwritePrompt = True
                ' Cancelling the dialog writes nothing and shows no message.
                If saveDialog.ShowDialog = DialogResult.OK Then
                    result = pGenerateReportFile(saveDialog.FileName)
                    ' pShowErrorDialog receives the result on both success and failure.
                    pShowErrorDialog(result, "")
                End If
            Else
                result = pGenerateReportFile(filePath)

                ' Printing is attempted only when generation returned OK. Otherwise the generation
                ' result is shown instead.
                If result("state") = API_RESULT.OK Then
                    result = clsNEOcGUI.frmMain.pPrintProjectReport(filePath)
                    pShowErrorDialog(result, "")
                Else
                    pShowErrorDialog(result, "")

                End If

            End If
        Else

            pShowErrorDialog(available, "")

        End If

        saveDialog.Dispose()

    End Sub

    '''<summary>
    ''' Generate project values report file
    ''' </summary>
    Private Function pGenerateReportFile(ByVal filePath As String) As Microsoft.VisualBasic.Collection

        Dim returnCollection As New Microsoft.VisualBasic.Collection
        Dim pdfStream As FileStream = Nothing

        Try

            ' Each call builds a new Document. The A4 size is rotated below to landscape, and
            ' SetMargins takes left, right, top and bottom in points.
            pdfFile = New Document(PageSize.A4)

            printTime = Date.Now

            ' Landscape!
            pdfFile.SetPageSize(pdfFile.PageSize.Rotate())

            ' Document settings...
            pdfFile.AddAuthor(STR_COMPANY_NAME)
            pdfFile.AddTitle(STR_APP_NAME + " Report")

            ' Document margins
            pdfFile.SetMargins(40.0F, 40.0F, 105.0F, 55.0F)

            ' Overwrite file, if exists...
            If File.Exists(filePath) Then
                ' If the existing file is locked, Delete throws, and the catch reports
                ' REPORT_FILE_ERROR.
                File.Delete(filePath)
            End If

            ' Write to disk...
            pdfStream = New FileStream(filePath, FileMode.Create)
            ' The writer is bound to the document before Open, and the page event is assigned
            ' before Open so its handlers also see the first page.
            pdfFileWriter = PdfWriter.GetInstance(pdfFile, pdfStream)

            '###########################################################################################################################
            ' PdfPageEvent helps to determine when a page starts and ends,
            ' when a chapter, paragraph or section starts and ends,
            ' when an Image was added,...
            '###########################################################################################################################

            Dim pdfFileEvent As New clsPDFevents

            ' Adding the PdfPageEvent object to our PdfWriter instance
            ' ensures that we are informed of several events during
            ' the creation of the PDF document
            pdfFileWriter.PageEvent = pdfFileEvent
            '---------------------------------------------------------------------------------------------------------------------------

            pdfFile.Open()

            ' Add report!
            pWriteGeneralReport()
            ' Each section begins on a new page, in this order: general, equipment, then PA.
            pdfFile.NewPage()
            pWriteEquipmentReport()
            pdfFile.NewPage()
            pWritePAReport()

            pdfFile.Close()

            ' OK is added only after Close has returned, because Close writes the remaining
            ' content to the stream.
            returnCollection.Add(API_RESULT.OK, "state")

            Return returnCollection

        Catch ex As Exception

            ' Every exception is reported as REPORT_FILE_ERROR with no detail. An opened document is
            ' closed; Finally releases the output file.
            If pdfFile.IsOpen Then
                pdfFile.Close()
            End If

            ' Report file error
            returnCollection.Add(API_RESULT.REPORT_FILE_ERROR, "state")
            Return returnCollection

        Finally
            ' Closing the document leaves the stream given to PdfWriter open.
            If pdfStream IsNot Nothing Then pdfStream.Close()
        End Try

    End Function

#Region "Paragraph Writing"


    ''' <summary>
    ''' Writes the first page as centred pairs of an underlined caption and a value, with blank
    ''' lines between pairs. It reads printTime, so it relies on pGenerateReportFile having set that
    ''' field first.
    ''' </summary>
    Private Sub pWriteGeneralReport()

        currentPrintSection = My.Resources.StringResources.General

        ' Leave some extra space to new content writing...
        pWriteCrLf(5)

        ' Write the header: Project name
        pWriteCenteredText("    " & My.Resources.StringResources.NombreDelProyecto.ToUpper & "    ", smallFontBoldUnderlineBlack, 0, 5)
        pWriteCenteredText(appModel.fsGetProjectName, baseFontNormalBlack, 0, 0)
        pWriteCrLf(2)

        ' Write the header: Date
        pWriteCenteredText("    " & My.Resources.StringResources.Fecha.ToUpper & "    ", smallFontBoldUnderlineBlack, 0, 5)
        ' ToShortDateString and the "T" format use the current culture. For example, under a
        ' 24-hour culture the time line reads like 14:05:09.
        pWriteCenteredText(printTime.ToShortDateString, baseFontNormalBlack, 0, 0)
        pWriteCrLf(2)

        ' Write the header: Time
        pWriteCenteredText("    " & My.Resources.StringResources.Hora.ToUpper & "    ", smallFontBoldUnderlineBlack, 0, 5)
        pWriteCenteredText(String.Format("{0:T}", printTime), baseFontNormalBlack, 0, 0)
        pWriteCrLf(2)

        ' Write the header: User Name / Profile
        pWriteCenteredText("    " & My.Resources.StringResources.Usuario.ToUpper & " / " & My.Resources.StringResources.Perfil.ToUpper & "    ", smallFontBoldUnderlineBlack, 0, 5)
        ' My.User.Name is the current user identity, joined to the active profile name with " / ".
        pWriteCenteredText(My.User.Name & " / " & clsNEOcGUI.currentProfile.fsGetProfileName, baseFontNormalBlack, 0, 0)
        pWriteCrLf(2)

        ' Write the header: App company Name
        pWriteCenteredText("    " & My.Resources.StringResources.InformaciónDeContacto.ToUpper & "    ", smallFontBoldUnderlineBlack, 0, 5)
        ' The "Contacts" section is read from the executable's configuration file. TryCast yields
        ' Nothing when the section is absent or is of another type, and both cases lead to the
        ' placeholder below.
        Dim contactInfo As clsContactConfig = TryCast(System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.None).GetSection("Contacts"), clsContactConfig)

        If contactInfo IsNot Nothing AndAlso contactInfo.Contacts.Count > 0 Then
            ' Each contact prints five centred lines (name, company, address, e-mail, telephone)
            ' followed by two blank lines.
            For i = 0 To contactInfo.Contacts.Count - 1
                pWriteCenteredText(contactInfo.Contacts.Item(i).Name, baseFontNormalBlack, 0, 5)
                pWriteCenteredText(contactInfo.Contacts.Item(i).Company, baseFontNormalBlack, 0, 5)
                pWriteCenteredText(contactInfo.Contacts.Item(i).Address, baseFontNormalBlack, 0, 5)
                pWriteCenteredText(contactInfo.Contacts.Item(i).eMail, baseFontNormalBlack, 0, 5)
                pWriteCenteredText(contactInfo.Contacts.Item(i).Telephone, baseFontNormalBlack, 0, 5)
                pWriteCrLf(2)
            Next

        Else
            ' The placeholder is shown in square brackets when no contact is configured.
            pWriteCenteredText("[" & My.Resources.StringResources.NoEspecificado & "]", baseFontNormalBlack, 0, 5)
            pWriteCrLf(2)
        End If


    End Sub


#End Region


#End Region

End Module
