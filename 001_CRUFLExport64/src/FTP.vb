<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.Guid("C5F6DD78-455F-427F-A630-A002BF774C0F"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
Public Class FTP
    Implements AlraTroInterfaces.iFTP
    ''' <summary>
    ''' RemoteFile is the full ftp:// address of the file on the server.
    ''' </summary>
    Public Function SendFile(RemoteFile As String, LocalFile As String, User As String, Password As String) As String Implements AlraTroInterfaces.iFTP.SendFile
        Return Attempt(Sub() My.Computer.Network.UploadFile(LocalFile, RemoteFile, User, Password), "Sent " & LocalFile & " to " & RemoteFile)
    End Function
    Public Function GetFile(RemoteFile As String, LocalFile As String, User As String, Password As String) As String Implements AlraTroInterfaces.iFTP.GetFile
        ' No UI, a 100 second timeout, and an existing LocalFile is replaced.
        Return Attempt(Sub() My.Computer.Network.DownloadFile(RemoteFile, LocalFile, User, Password, False, 100000, True), "Received " & RemoteFile & " to " & LocalFile)
    End Function
End Class
