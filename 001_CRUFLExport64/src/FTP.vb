<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.Guid("C5F6DD78-455F-427F-A630-A002BF774C0F"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
Public Class FTP
    Implements AlraTroInterfaces.iFTP
    ''' <summary>
    ''' RemoteFile is the full ftp:// address of the file on the server.
    ''' </summary>
    Public Function SendFile(RemoteFile As String, LocalFile As String, User As String, Password As String) As String Implements AlraTroInterfaces.iFTP.SendFile
        Try
            My.Computer.Network.UploadFile(LocalFile, RemoteFile, User, Password)
            Return "Sent " & LocalFile & " to " & RemoteFile
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    Public Function GetFile(RemoteFile As String, LocalFile As String, User As String, Password As String) As String Implements AlraTroInterfaces.iFTP.GetFile
        Try
            ' No UI, a 100 second timeout, and an existing LocalFile is replaced.
            My.Computer.Network.DownloadFile(RemoteFile, LocalFile, User, Password, False, 100000, True)
            Return "Received " & RemoteFile & " to " & LocalFile
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
End Class
