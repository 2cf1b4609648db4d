''' <summary>
''' Declares the COM-visible contracts that the program's classes implement, one interface for each
''' area: files, XML building, delimited grids, system and registry queries, spreadsheet export, tag
''' storage, file transfer, mail spooling and schedule commands. Each interface is marked dual, so a
''' caller can bind early through the vtable or late by name through IDispatch. Each fixed Guid is
''' the identity that registered clients look up. The implementing classes shown set
''' ClassInterfaceType.None, so COM clients reach them only through these interfaces; public members
''' outside them stay invisible to COM.
''' </summary>
Public Class AlraTroInterfaces
    ''' <summary>
    ''' A dual interface binds early callers by member position, so changing a Guid or reordering
    ''' members breaks clients that were compiled against the registered layout.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    <System.Runtime.InteropServices.Guid("4FDF42DF-4C38-48EB-92DD-4D3DBDE20508")>
    <System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)>
    Public Interface iFile
        Function Exists(FName As String) As Boolean
        Function Delete(FName As String) As String
        Function Rename(FromName As String, ToName As String) As String
        Function Copy(FromName As String, ToName As String) As String
        Function FolderExists(FolderName As String) As Boolean
        Function FolderCreate(NewFolder As String) As String
        Function FolderRename(FromName As String, ToName As String) As String
    End Interface
    <System.Runtime.InteropServices.ComVisible(True)>
    <System.Runtime.InteropServices.Guid("5C56D3F4-5B62-4BB7-BE20-96085ED993CF")>
    <System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)>
    Public Interface iXML
        Function SaveFile(FileName As String) As String
        ''' <summary>
        ''' In the xml class this must run first: it replaces the document and records the root that
        ''' SaveNode appends to, and ShortHeader=True leaves out the comment lines.
        ''' </summary>
        Function XMLCreateHeader(RootNode As String, ShortHeader As Boolean) As String
        ''' <summary>
        ''' CreateNode starts one detached element, CreateChild adds text children to it, and
        ''' SaveNode attaches it under the root; repeating the three steps adds one record each
        ''' time.
        ''' </summary>
        Function CreateNode(NodeName As String) As String
        Function CreateChild(NodeName As String, NodeValue As String) As String
        Function SaveNode() As String
    End Interface
    <System.Runtime.InteropServices.ComVisible(True)>
    <System.Runtime.InteropServices.Guid("111CC41F-13F2-4425-9C59-FDB41DFE3D64")>
    <System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)>
    Public Interface iGrid
        ''' <summary>
        ''' Rows and Cols are the highest indexes, not counts: in Grid, Clear(2, 3) gives 3 rows of
        ''' 4 cells.
        ''' </summary>
        Function Clear(Rows As Integer, Cols As Integer) As String
        Function LoadValue(Row As Integer, Col As Integer, NewValue As String, Delimiter As String) As String
        ''' <summary>
        ''' Grid passes LicenseCode to its license check, and a Trial result limits the area that is
        ''' written.
        ''' </summary>
        Function Save(Filename As String, Separator As String, LicenseCode As String) As String
    End Interface

    <System.Runtime.InteropServices.ComVisible(True)>
    <System.Runtime.InteropServices.Guid("5B8FA761-4B9D-4D2E-BF63-93942E2B6A96")>
    <System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)>
    Public Interface iSystem
        Function UserName() As String
        Function MachineName() As String
        Function IsConnected() As Boolean
        Function Ping(Networkaddress As String) As Boolean
        Function PublicDataFolder() As String
        Function SharedFolder() As String
        Function RemoteFolder() As String
        ''' <summary>
        ''' In MySystem, sKey is a path under HKEY_CURRENT_USER, and a missing key or value gives an
        ''' empty string rather than an error.
        ''' </summary>
        Function GetUserReg(sKey As String, sName As String) As String
        Sub SetUserReg(sKey As String, sName As String, sVal As String)
    End Interface
    <System.Runtime.InteropServices.ComVisible(True)>
    <System.Runtime.InteropServices.Guid("C3388F0C-3B8C-4CB5-9000-2E8F0969C9F8")>
    <System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)>
    Public Interface iExcel
        Function Clear(ByVal Rows As Integer, ByVal Cols As Integer, ByVal Sheets As Integer) As String
        Function SaveValue(ByVal Row As Integer, ByVal Col As Integer, ByVal Sheet As Integer, ByVal sValue As String) As String
        Function SaveSetting(SettingName As String, SettingValue As String) As String
        Function CopyFormat(FromRow As Integer, FromCol As Integer, FromSheet As Integer, StartRow As Integer, StartCol As Integer, EndRow As Integer, EndCol As Integer, ToSheet As Integer) As String
        Function GetValue(Row As Integer, Col As Integer, Sheet As Integer) As String
        Function SaveFile(ControlFile As String, ExcelFilename As String, ActivationCode As String) As String
        Function SetWorkSheetName(SheetNo As Integer, SheetName As String) As String
        Function LoadFile(Filename As String, Separator As String, WorkSheet As Integer) As String
    End Interface

    <System.Runtime.InteropServices.ComVisible(True)>
    <System.Runtime.InteropServices.Guid("6D67EC03-8AF8-4FBB-BEF5-F7E102C9A317")>
    <System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)>
    Public Interface iTag
        ''' <summary>
        ''' In Tag, NodeName chooses which elements of the file are read, and every element of that
        ''' name at any depth becomes one name/value pair.
        ''' </summary>
        Function Load(sFile As String, NodeName As String) As String
        Function Save(sFile As String) As String
    End Interface

    <System.Runtime.InteropServices.ComVisible(True)>
    <System.Runtime.InteropServices.Guid("49EF49D2-71F2-4CA8-B098-07BC92BA9B2C")>
    <System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)>
    Public Interface iFTP
        Function SendFile(RemoteFile As String, LocalFile As String, User As String, Password As String) As String
        Function GetFile(RemoteFile As String, LocalFile As String, User As String, Password As String) As String
    End Interface

    <System.Runtime.InteropServices.ComVisible(True)>
    <System.Runtime.InteropServices.Guid("57F554B6-5B99-4F2F-973F-D65333B2DF4C")>
    <System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)>
    Public Interface iMsg
        ''' <summary>
        ''' Msg expects Clear before any other member, because Clear creates the builders that the
        ''' others append to.
        ''' </summary>
        Function Clear() As String
        Function BodyLoad(Filename As String) As String
        Function BodyAddLine(s As String) As String
        Function HTMLAddLine(s As String) As String
        Function HTMLFile(SourceFilename As String) As String
        Function Attach(Filename As String) As String
        Function EditBody(Find As String, Replace As String) As String
        Function EditHTML(Find As String, Replace As String) As String
        ''' <summary>
        ''' When both HTML and plain body text were added, Msg writes only the HTML.
        ''' </summary>
        Function SaveMessage(RemoteFile As String, MsgTo As String, MsgSubject As String) As String
    End Interface

    <System.Runtime.InteropServices.ComVisible(True)>
    <System.Runtime.InteropServices.Guid("2049777A-C283-40D5-9F4A-C78184D8A453")>
    <System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)>
    Public Interface iSchedule
        ''' <summary>
        ''' In schedule, each of the first four members writes one XML command file at
        ''' RemoteCommandFile and replaces any file already there.
        ''' </summary>
        Function RunNow(ScheduleID As String, RemoteCommandFile As String) As String
        Function ChangeProperty(ScheduleID As String, ScheduleTag As String, NewValue As String, RemoteCommandFile As String) As String
        Function ChangeParameter(ScheduleID As String, Parameter As String, NewValue As String, RemoteCommandFile As String) As String
        Function SaveLog(ScheduleID As String, StartDate As String, FinishDate As String, LogMessage As String, PageNo As Long, RemoteCommandFile As String) As String
        ''' <summary>
        ''' The bursting members work on an in-memory list: clear or load it, set rows with
        ''' SaveBurstingEntry, then write it with SaveBurstingFile; Count reports how many rows are
        ''' in use.
        ''' </summary>
        Function BurstingClear() As String
        Function BurstingLoad(BurstFile As String) As String
        Function SaveBurstingEntry(Row As Integer, ParameterName As String, ParameterValue As String, OutputType As String, Format As String, Destination As String, OptionValue As String) As String
        Function SaveBurstingFile(BurstFileName As String) As String
        Function Count() As Integer
    End Interface
End Class
