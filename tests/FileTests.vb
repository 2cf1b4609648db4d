Imports System.IO
Imports System.Net.Sockets
Imports CRUFLExport64
Imports Xunit

Public Class MyFileTests
    ''' <summary>
    ''' One MyFile serves all the checks of a single test run.
    ''' </summary>
    ReadOnly f As New MyFile
    ReadOnly sDir As String = NewFolder()

    <Fact>
    Public Sub WorksOnFiles()
        File.WriteAllText(sDir & "a.txt", "A")
        Assert.Equal("Copied " & sDir & "a.txt to " & sDir & "b.txt", f.Copy(sDir & "a.txt", sDir & "b.txt"))
        ' Copy keeps its source while Rename moves it, so afterwards only a.txt and c.txt remain,
        ' as the checks below confirm.
        Assert.Equal("Renamed " & sDir & "b.txt to " & sDir & "c.txt", f.Rename(sDir & "b.txt", sDir & "c.txt"))
        Assert.False(f.Exists(sDir & "b.txt"))
        Assert.Equal("A", File.ReadAllText(sDir & "c.txt"))
        Assert.Equal("Deleted " & sDir & "c.txt", f.Delete(sDir & "c.txt"))
        Assert.False(f.Exists(sDir & "c.txt"))
        Assert.True(f.Exists(sDir & "a.txt"))
    End Sub

    <Fact>
    Public Sub WorksOnFolders()
        ' FolderCreate makes the nested folder in one call, creating "one" along the way.
        Assert.Equal("Folder Created " & sDir & "one/two", f.FolderCreate(sDir & "one/two"))
        ' Renaming the parent carries its subfolder along with it.
        Assert.Equal("Folder Renamed " & sDir & "one to " & sDir & "three", f.FolderRename(sDir & "one", sDir & "three"))
        Assert.False(f.FolderExists(sDir & "one"))
        Assert.True(f.FolderExists(sDir & "three/two"))
    End Sub

    <Fact>
    Public Sub ReportsTheErrorForAMissingFile()
        ' On failure the methods return a message naming the file instead of throwing.
        Assert.Contains("none.txt", f.Delete(sDir & "none.txt"))
        Assert.Contains("none.txt", f.Copy(sDir & "none.txt", sDir & "x.txt"))
        Assert.False(File.Exists(sDir & "x.txt"))
    End Sub
End Class

''' <summary>
''' Runs Debian's pyftpdlib on 127.0.0.1 for the test, with one user.
''' </summary>
Public Class FtpTests
    Implements IDisposable
    ReadOnly sDir As String = NewFolder()
    ReadOnly Server As Process
    ReadOnly Url As String

    Public Sub New()
        ' Binding to port 0 lets the system pick a free port; the listener is stopped at once so
        ' the FTP server can take that port.
        Dim Listener As New TcpListener(Net.IPAddress.Loopback, 0)
        Listener.Start()
        Dim Port As Integer = CType(Listener.LocalEndpoint, Net.IPEndPoint).Port
        Listener.Stop()
        Directory.CreateDirectory(sDir & "server")
        ' The flags: -w allows uploads, -d makes the server folder the served root, and -u with -P
        ' set the single login the tests use.
        Server = Process.Start("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p " & Port & " -w -d " & sDir & "server -u report -P secret")
        Url = "ftp://127.0.0.1:" & Port & "/"
        ' The server starts asynchronously, so the loop tries to connect up to 100 times, 100 ms
        ' apart (about ten seconds), and stops at the first connection that succeeds.
        For i As Integer = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", Port)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Runs after each test; since each test gets its own instance, each also gets its own server.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Kill()
        Server.WaitForExit()
    End Sub

    <Fact>
    Public Sub SendsAndFetchesTheSameBytes()
        Dim ftp As New FTP
        ' The bytes include 0, 255 and the CR and LF values, so any text-mode translation of line
        ' ends would change the file.
        Dim bytes() As Byte = {0, 1, 2, 200, 255, 10, 13}
        File.WriteAllBytes(sDir & "up.bin", bytes)
        ' down.bin already holds other text, so the later check shows GetFile replaces it.
        File.WriteAllText(sDir & "down.bin", "old")
        Assert.StartsWith("Sent", ftp.SendFile(Url & "report.bin", sDir & "up.bin", "report", "secret"))
        Assert.Equal(bytes, File.ReadAllBytes(sDir & "server/report.bin"))
        Assert.StartsWith("Received", ftp.GetFile(Url & "report.bin", sDir & "down.bin", "report", "secret"))
        Assert.Equal(bytes, File.ReadAllBytes(sDir & "down.bin"))
    End Sub

    <Fact>
    Public Sub WrongPasswordReturnsTheError()
        File.WriteAllText(sDir & "up.bin", "x")
        Dim sResult As String = New FTP().SendFile(Url & "report.bin", sDir & "up.bin", "report", "wrong")
        ' 530 is the FTP reply code for a failed login, and the returned text carries it in
        ' brackets.
        Assert.Contains("(530)", sResult)
        Assert.False(File.Exists(sDir & "server/report.bin"))
    End Sub
End Class
