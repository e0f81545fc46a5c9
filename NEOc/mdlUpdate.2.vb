' Checks whether a newer release of the application has been published, and offers to open the
' download login page if so. hGui_checkAppUpdate shows a wait dialog and runs thrCheckUpdate on a
' worker thread while the UI keeps pumping messages, then shows a dialog for the outcome. The
' worker downloads a version text, writes it to version.txt in the working directory, reads it
' back and compares it with Application.ProductVersion through fbNewVersion. The two routines
' share the module fields result and newVer: the worker writes them, and the UI reads them only
' after the thread has ended.
Option Strict Off
Option Explicit On
Option Infer Off

Imports System.Threading
Imports System.IO
Imports System.Net
Imports System.Configuration

Friend Module mdlUpdate

    Const meldarelUrl As String = "http://www.vendor.example/"
    Const neocvUrl As String = "http://www.vendor.example/descargas/neocv.txt"

    Dim meldarelLoginUrlEsp = "http://www.vendor.example/login/127/esp/vendor_es.htm"
    Dim meldarelLoginUrlEng = "http://www.vendor.example/login/127/ing/vendor_es.htm"

    Dim result As checkUpdateResult = checkUpdateResult.noHayNueva
    Dim newVer As String = String.Empty

    Friend Sub hGui_checkAppUpdate()

        clsNEOcGUI.pShowWaitDialog(My.Resources.StringResources.UpdateComprobandoNuevaVersion, STR_APP_NAME)

        ' Reset before the worker starts; every path through thrCheckUpdate then overwrites it,
        ' either from the comparison or from one of its catches.
        result = checkUpdateResult.noHayNueva

        Dim checkThread As New Thread(AddressOf thrCheckUpdate)
        checkThread.Start()

        ' Blocks this method until the worker ends, while DoEvents keeps the window and wait
        ' dialog responsive, so result and newVer are final when read below.
        Do While checkThread.IsAlive
            Application.DoEvents()
        Loop
        checkThread = Nothing

        clsNEOcGUI.pHideWaitDialog()

        Select Case result
            Case checkUpdateResult.hayNueva
                If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.UpdateNuevaVersion & newVer & vbCrLf & My.Resources.StringResources.UpdateIrSitioDescarga, STR_APP_NAME, clsFrmDialog.Image.Question) = DialogResult.Yes Then
                    ' Only the exact value "es-ES" of the Language app setting opens the Spanish
                    ' page; any other value opens the English one.
                    If System.Configuration.ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings("Language").Value = "es-ES" Then
                        Process.Start(meldarelLoginUrlEsp)
                    Else
                        Process.Start(meldarelLoginUrlEng)
                    End If
                End If
            Case checkUpdateResult.noHayNueva
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.UpdateNoHayNuevaVersión, STR_APP_NAME, clsFrmDialog.Image.Information)
            Case checkUpdateResult.noHayConexion
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.UpdateNoConexion, STR_APP_NAME, clsFrmDialog.Image.Warning)
            Case checkUpdateResult.errorDesconocido
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorDesconocido, STR_APP_NAME, clsFrmDialog.Image.Warning)

        End Select

    End Sub

    Private Sub thrCheckUpdate()
        Try
            Dim WebStr As System.IO.Stream
            Dim WebReq As HttpWebRequest
            Dim WebRes As HttpWebResponse
            WebReq = CType(WebRequest.Create(neocvUrl.ToString), HttpWebRequest)
            WebRes = CType(WebReq.GetResponse(), HttpWebResponse)
            Using WebRes
            WebStr = WebRes.GetResponseStream()
            ' The array has 100001 bytes, because VB array bounds are inclusive; reading stops at
            ' end of stream or when it is full, and any further bytes are dropped.
            Dim RecByes(100000) As Byte
            Dim BufferSize As Integer = RecByes.Length
            Dim ActuallyRead As Integer
            Dim AlreadyRead As Integer = 0

            While BufferSize > 0
                ' Each Read appends at offset AlreadyRead and asks for at most the room left; for
                ' example, reads of 12 and then 0 bytes leave AlreadyRead at 12 and end the loop.
                ActuallyRead = WebStr.Read(RecByes, AlreadyRead, BufferSize)
                If ActuallyRead = 0 Then
                    Exit While
                End If
                AlreadyRead += ActuallyRead
                BufferSize -= ActuallyRead
            End While

            Using LocalFileStream As New FileStream("version.txt", FileMode.Create, FileAccess.Write)

            LocalFileStream.Write(RecByes, 0, AlreadyRead)

            WebStr.Close()
            LocalFileStream.Close()
            End Using
            End Using

            ' The whole file content, including any line break, is what gets compared and shown as
            ' the new version.
            Dim verStream As New StreamReader("version.txt")
            Dim lineFromFile As String = verStream.ReadToEnd
            verStream.Close()


            If fbNewVersion(lineFromFile) Then
                newVer = lineFromFile
                result = checkUpdateResult.hayNueva
            Else
                result = checkUpdateResult.noHayNueva
            End If

        Catch ex As WebException
            ' A WebException from the request or response is reported as no connection; any other
            ' failure, such as writing version.txt, becomes an unknown error.
            result = checkUpdateResult.noHayConexion
        Catch ex As Exception
            result = checkUpdateResult.errorDesconocido
        End Try

    End Sub

    Private Function fbNewVersion(ByVal onlineVersion As String) As Boolean

        Dim newV As New Boolean
        newV = False

        Try

            Dim vString1() As String = onlineVersion.Split(".")
            Dim vString2() As String = Application.ProductVersion.Split(".")

            If vString1.Length = 4 Then
                For i As Integer = 0 To vString1.Length - 1
                    If CInt(vString1(i)) > CInt(vString2(i)) Then
                        newV = True
                        Exit For
                    ElseIf CInt(vString2(i)) > CInt(vString1(i)) Then
                        newV = False
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception

        End Try

        Return newV

    End Function

    ''' <summary>
    ''' Has one value for each branch of the result dialog in hGui_checkAppUpdate.
    ''' </summary>
    Private Enum checkUpdateResult
        hayNueva
        noHayNueva
        noHayConexion
        errorDesconocido
    End Enum

End Module
