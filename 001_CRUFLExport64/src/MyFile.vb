Imports System.IO
''' <summary>
''' File and folder calls for COM clients. Each action goes through Attempt, so success returns a
''' fixed message and a failure returns the exception's message instead of raising an error.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.Guid("CDB9C4F2-33A0-4F63-A389-E339EDEEBA35"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
Public Class MyFile
    Implements AlraTroInterfaces.iFile
    ''' <summary>
    ''' Returns False, not a message, for a folder or for a path that cannot be checked.
    ''' </summary>
    Public Function Exists(FName As String) As Boolean Implements AlraTroInterfaces.iFile.Exists
        Return File.Exists(FName)
    End Function
    Public Function Delete(FName As String) As String Implements AlraTroInterfaces.iFile.Delete
        ' Unlike File.Delete, this throws for a missing file, so the caller is told.
        Return Attempt(Sub() My.Computer.FileSystem.DeleteFile(FName), "Deleted " & FName)
    End Function
    Public Function Rename(FromName As String, ToName As String) As String Implements AlraTroInterfaces.iFile.Rename
        Return Attempt(Sub() File.Move(FromName, ToName), "Renamed " & FromName & " to " & ToName)
    End Function
    ''' <summary>
    ''' File.Copy without overwrite throws when ToName exists, so an existing file is reported
    ''' rather than replaced. Rename likewise fails onto an existing name.
    ''' </summary>
    Public Function Copy(FromName As String, ToName As String) As String Implements AlraTroInterfaces.iFile.Copy
        Return Attempt(Sub() File.Copy(FromName, ToName), "Copied " & FromName & " to " & ToName)
    End Function
    Public Function FolderExists(FolderName As String) As Boolean Implements AlraTroInterfaces.iFile.FolderExists
        Return Directory.Exists(FolderName)
    End Function
    ''' <summary>
    ''' CreateDirectory also makes missing parent folders and does not fail when the folder already
    ''' exists, so "Folder Created" comes back in that case too.
    ''' </summary>
    Public Function FolderCreate(NewFolder As String) As String Implements AlraTroInterfaces.iFile.FolderCreate
        Return Attempt(Sub() Directory.CreateDirectory(NewFolder), "Folder Created " & NewFolder)
    End Function
    Public Function FolderRename(FromName As String, ToName As String) As String Implements AlraTroInterfaces.iFile.FolderRename
        Return Attempt(Sub() Directory.Move(FromName, ToName), "Folder Renamed " & FromName & " to " & ToName)
    End Function
End Class
