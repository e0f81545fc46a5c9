' Checks whether a newer application version is published online and tells the user the outcome.
' hGui_checkAppUpdate shows a wait dialog, runs thrCheckUpdate on a worker thread and pumps
' Windows messages until that thread ends. The worker downloads the version text, saves it to
' version.txt, reads it back and compares it with the running ProductVersion through fbNewVersion.
' The two threads share only the module fields result and newVer, which the worker writes and the
' UI thread reads once the worker has finished. Each outcome maps to one dialog, and a newer
' version can open a download page chosen by the configured language.
Imports System.Configuration

Module mdlUpdate
    ''' <summary>
    ''' Outcomes of one check: newer version found, nothing newer, web failure, or any other
    ''' exception.
    ''' </summary>
    Private Enum checkUpdateResult
        hayNueva
        noHayNueva
        noHayConexion
        errorDesconocido
    End Enum
    Private Const meldarelUrl = "http://www.soundvendor.example/"
    Private Const neocvUrl = "http://www.soundvendor.example/descargas/neocv.txt"
    Private meldarelLoginUrlEsp = "http://www.soundvendor.example/login/127/esp/soundvendor_es.htm"
    Private meldarelLoginUrlEng = "http://www.soundvendor.example/login/127/ing/soundvendor_es.htm"
    ''' <summary>
    ''' Written by thrCheckUpdate and read by hGui_checkAppUpdate only after the worker thread has
    ''' ended; it is reset before each check so a stale outcome is not reused.
    ''' </summary>
    Private result As checkUpdateResult = checkUpdateResult.noHayNueva
    ''' <summary>
    ''' Holds the downloaded version text, set only when that text is newer than the running
    ''' version.
    ''' </summary>
    Private newVer As String = String.Empty
    Friend Sub hGui_checkAppUpdate()
        clsNEOcGUI.pShowWaitDialog(My.Resources.StringResources.UpdateComprobandoNuevaVersion, mdlOEM.STR_APP_NAME)
        result = checkUpdateResult.noHayNueva
        Dim checkThrd As New Threading.Thread(AddressOf thrCheckUpdate)
        checkThrd.Start()
        ' Busy-waits with DoEvents so the wait dialog and main window keep repainting during the
        ' download; result and newVer are read only after this loop ends.
        While checkThrd.IsAlive
            System.Windows.Forms.Application.DoEvents()
        End While
        checkThrd = Nothing
        clsNEOcGUI.pHideWaitDialog()
        Select Case result
            Case checkUpdateResult.hayNueva
                If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.UpdateNuevaVersion + newVer + vbCrLf + My.Resources.StringResources.UpdateIrSitioDescarga, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Question, "", False) = DialogResult.Yes Then
                    ' Only an exact "es-ES" value in the exe's appSettings Language key selects
                    ' the Spanish page; any other value gets the English page.
                    If ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings("Language").Value = "es-ES" Then
                        Process.Start(meldarelLoginUrlEsp)
                    Else
                        Process.Start(meldarelLoginUrlEng)
                    End If
                End If
            Case checkUpdateResult.noHayNueva
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.UpdateNoHayNuevaVersión, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Information)
            Case checkUpdateResult.noHayConexion
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.UpdateNoConexion, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
            Case checkUpdateResult.errorDesconocido
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorDesconocido, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
        End Select
    End Sub
    Private Sub thrCheckUpdate()
        Dim response As System.Net.HttpWebResponse = Nothing
        Try
            Dim request As System.Net.HttpWebRequest
            Dim reader As System.IO.StreamReader
            Dim data As System.IO.Stream
            Dim buffer As Byte()
            Dim version As String

            ' Create a new request to the version file url (appSettings neocvUrl: here a local stand-in, see README).
            request = System.Net.HttpWebRequest.Create(ConfigurationManager.AppSettings("neocvUrl"))

            ' Get the response.
            response = request.GetResponse()

            ' Get the stream containing the content returned by the server.
            data = response.GetResponseStream()

            ' Read the content into a buffer.
            buffer = New Byte(100000) {}
            ' The buffer holds 100001 bytes (upper bound 100000); the loop reads until the stream
            ' reports 0 bytes or the buffer is full, so content beyond that size is dropped.
            Dim currentDataSize As Integer = buffer.Length
            Dim alreadyGotDataSize As Integer = 0
            While currentDataSize > 0
                Dim currentGotDataSize = data.Read(buffer, alreadyGotDataSize, currentDataSize)
                If 0 = currentGotDataSize Then Exit While
                alreadyGotDataSize += currentGotDataSize
                currentDataSize -= currentGotDataSize
            End While

            ' Save the content to the version file.
            Using version_file As New System.IO.FileStream("version.txt", System.IO.FileMode.Create, System.IO.FileAccess.Write)
                ' Only the bytes actually received are written; version.txt is created or
                ' overwritten in the current working directory.
                version_file.Write(buffer, 0, alreadyGotDataSize)
                data.Close()
                version_file.Close()
            End Using

            ' Create a new StreamReader instance
            reader = New System.IO.StreamReader("version.txt")

            ' Read the contents of the file into a string.
            version = reader.ReadToEnd()

            ' Close the reader.
            reader.Close()
            If fbNewVersion(version) Then
                newVer = version
                result = checkUpdateResult.hayNueva
            Else
                result = checkUpdateResult.noHayNueva
            End If
        Catch ex As System.Net.WebException
            ' GetResponse raises WebException for connection failures and HTTP error statuses,
            ' reported as no connection; any other failure, including file I/O, becomes
            ' errorDesconocido.
            result = checkUpdateResult.noHayConexion
        Catch ex As Exception
            result = checkUpdateResult.errorDesconocido
        Finally
            ' Closes the response on every path, including after an exception.
            If response IsNot Nothing Then response.Close()
        End Try
    End Sub

    Private Function fbNewVersion(ByVal onlineVersion As String) As Boolean
        Dim ret As Boolean = False

        ' Any CInt failure or index error falls into the empty Catch with ret still False, so
        ' unreadable version text counts as no update.
        Try
            Dim onlineVerArr() As String = onlineVersion.Split(".")
            Dim ourVerArr() As String = System.Windows.Forms.Application.ProductVersion.Split(".")

            ' Text without exactly four dot-separated parts is never treated as newer.
            If onlineVerArr.Length = 4 Then
                For i As Integer = 0 To onlineVerArr.Length - 1
                    If (CInt(onlineVerArr(i)) > CInt(ourVerArr(i))) Then
                        ret = True
                        Exit For
                    End If
                    If (CInt(ourVerArr(i)) > CInt(onlineVerArr(i))) Then
                        ret = False
                        Exit For
                    End If
                Next
            End If
        Catch ex As System.Exception

        End Try
        Return ret
    End Function

End Module
