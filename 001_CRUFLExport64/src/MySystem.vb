' Answers system questions for COM callers: the Windows user and machine names, network
' reachability, well-known folder paths, and string values in the current user's registry hive.
' Network checks turn any exception into False, and registry reads turn a missing key or value
' into an empty string, so callers get an answer rather than a COM error. RemoteFolder builds on
' SharedFolder, which can in turn fall back to PublicDataFolder.
Imports Microsoft.Win32
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.Guid("B2556908-CC87-4199-95E6-34D7160F9DB5"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
Public Class MySystem
    Implements AlraTroInterfaces.iSystem
    Public Function UserName() As String Implements AlraTroInterfaces.iSystem.UserName
        My.User.InitializeWithWindowsUser()
        Return My.User.Name
    End Function
    Public Function MachineName() As String Implements AlraTroInterfaces.iSystem.MachineName
        Return My.Computer.Name
    End Function
    Public Function IsConnected() As Boolean Implements AlraTroInterfaces.iSystem.IsConnected
        Try
            Return My.Computer.Network.IsAvailable
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function Ping(Networkaddress As String) As Boolean Implements AlraTroInterfaces.iSystem.Ping
        Try
            ' An address that cannot be resolved raises an exception, and that case is reported as
            ' False, the same as a ping that gets no answer.
            Return My.Computer.Network.Ping(Networkaddress)
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function PublicDataFolder() As String Implements AlraTroInterfaces.iSystem.PublicDataFolder
        ' CommonApplicationData is the all-users data folder, and the trailing backslash lets
        ' callers append a name directly.
        Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\"
    End Function
    Public Function SharedFolder() As String Implements AlraTroInterfaces.iSystem.SharedFolder
        Dim SharedFolderName As String
        ' This is the drive root of the DLL's own folder. A DLL in C:\Apps\X gives
        ' C:\AlraTro\Shared\.
        SharedFolderName = System.IO.Path.GetPathRoot(My.Application.Info.DirectoryPath) & "AlraTro\Shared\"
        If IO.Directory.Exists(SharedFolderName) Then Return SharedFolderName
        Dim sDir As String = Environment.GetEnvironmentVariable("AlraTro_SharedFolder")
        ' In VB, Nothing = "" is True, so an unset variable falls through. A value that is set is
        ' returned with a trailing backslash added when it ends in no separator.
        If sDir <> "" Then Return If(sDir.EndsWith("\") Or sDir.EndsWith("/"), sDir, sDir & "\")
        Return PublicDataFolder() & "AlraTro\Shared\"
    End Function
    Public Function RemoteFolder() As String Implements AlraTroInterfaces.iSystem.RemoteFolder
        ' SharedFolder always ends in a separator.
        Return SharedFolder() & "Remote\"
    End Function
    Public Function GetUserReg(sKey As String, sName As String) As String Implements AlraTroInterfaces.iSystem.GetUserReg
        Dim RegistryKey As RegistryKey
        Dim sResult As String
        RegistryKey = Registry.CurrentUser.OpenSubKey(sKey, False)
        Try
            ' A missing key leaves RegistryKey as Nothing, and a missing value makes GetValue
            ' return Nothing; in both cases the call throws and the Catch returns an empty string.
            ' Non-string values, such as a DWORD, come back as their ToString text.
            sResult = RegistryKey.GetValue(sName).ToString
        Catch ex As Exception
            sResult = ""
        End Try
        If RegistryKey IsNot Nothing Then RegistryKey.Close()
        Return sResult
    End Function
    Public Sub SetUserReg(sKey As String, sName As String, sVal As String) Implements AlraTroInterfaces.iSystem.SetUserReg
        Dim RegistryKey As RegistryKey
        RegistryKey = Registry.CurrentUser.OpenSubKey(sKey, True)
        ' The key is opened for writing first and created only when it is absent, so an existing
        ' key keeps its other values. SetValue stores sVal as a string and replaces any value of
        ' the same name.
        If RegistryKey Is Nothing Then RegistryKey = Registry.CurrentUser.CreateSubKey(sKey)
        RegistryKey.SetValue(sName, sVal)
        RegistryKey.Close()
    End Sub

End Class
