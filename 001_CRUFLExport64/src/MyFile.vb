Imports System.IO
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.Guid("CDB9C4F2-33A0-4F63-A389-E339EDEEBA35"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
Public Class MyFile
    Implements AlraTroInterfaces.iFile
    Public Function Exists(FName As String) As Boolean Implements AlraTroInterfaces.iFile.Exists
        Return File.Exists(FName)
    End Function
    Public Function Delete(FName As String) As String Implements AlraTroInterfaces.iFile.Delete
        Try
            ' Unlike File.Delete, this throws for a missing file, so the caller is told.
            My.Computer.FileSystem.DeleteFile(FName)
            Return "Deleted " & FName
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    Public Function Rename(FromName As String, ToName As String) As String Implements AlraTroInterfaces.iFile.Rename
        Try
            File.Move(FromName, ToName)
            Return "Renamed " & FromName & " to " & ToName
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    Public Function Copy(FromName As String, ToName As String) As String Implements AlraTroInterfaces.iFile.Copy
        Try
            File.Copy(FromName, ToName)
            Return "Copied " & FromName & " to " & ToName
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    Public Function FolderExists(FolderName As String) As Boolean Implements AlraTroInterfaces.iFile.FolderExists
        Return Directory.Exists(FolderName)
    End Function
    Public Function FolderCreate(NewFolder As String) As String Implements AlraTroInterfaces.iFile.FolderCreate
        Try
            Directory.CreateDirectory(NewFolder)
            Return "Folder Created " & NewFolder
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    Public Function FolderRename(FromName As String, ToName As String) As String Implements AlraTroInterfaces.iFile.FolderRename
        Try
            Directory.Move(FromName, ToName)
            Return "Folder Renamed " & FromName & " to " & ToName
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
End Class
