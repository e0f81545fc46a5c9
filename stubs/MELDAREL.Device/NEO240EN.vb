' Stand-in for the maker's device library MELDAREL.Device.NEO240EN (NEO controllers and
' extensions), which can't be had. Only the members the program calls; see README.
Namespace MELDAREL.Device
    Public Class NEO240EN
        Implements IDisposable

        Public Structure stNEO_LOG_ENTRY
            Public fecha As Date
            Public active As Boolean
            Public code As UShort
            Public index As UShort
            Public text As String
        End Structure

        Public Class sFILE_TRANSFER_STATUS
            Public sending As Boolean
            Public recieving As Boolean
            Public progress As Integer
            Public elapsedTime As TimeSpan
        End Class

        Public Event udp_file_transfer_ok()
        Public Event udp_file_transfer_error()
        Public Event udp_file_transfer_aborted()
        Public Event udp_file_transfer_denied()

        Public Property Connected As Boolean
        Public Property NEOLDAWorkingPath As String = IO.Path.GetTempPath()
        Public ReadOnly Property FileTransferStatus As New sFILE_TRANSFER_STATUS

        Public Function foUdpFileReadFromETXSD(remoteFile As String, localPath As String, localFile As String) As Collection
            Throw New NotImplementedException()
        End Function

        Public Function foLogDecode(file As String) As Collection
            Throw New NotImplementedException()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
