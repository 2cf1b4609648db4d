' Writes schedule commands as small XML files and keeps a list of bursting lines that can be
' loaded from a text file, edited and saved back. RunNow, ChangeProperty, ChangeParameter and
' SaveLog each build one document from RemoteHeader and NewElement and save it at
' RemoteCommandFile. The bursting members share BurstingRun and BurstingCount: the array holds the
' lines, and SaveBurstingFile writes only the first BurstingCount of them.
Imports System.IO
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.Guid("8CD1AB00-B879-4A57-89CE-88CA42B66785"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
Public Class schedule
    Implements AlraTroInterfaces.iSchedule
    Dim BurstingCount As Integer
    ''' <summary>
    ''' An upper bound of 12000 means 12001 slots; BurstingCount, not the array length, says how
    ''' many are in use.
    ''' </summary>
    Dim BurstingRun(12000) As String

    Public Function RunNow(ScheduleID As String, RemoteCommandFile As String) As String Implements AlraTroInterfaces.iSchedule.RunNow
        Dim xD As New System.Xml.XmlDocument
        xD.LoadXml(RemoteHeader("RunNowID", ScheduleID))
        xD.Save(RemoteCommandFile)
        Return "Run Now " & ScheduleID
    End Function
    Public Function ChangeProperty(ScheduleID As String, ScheduleTag As String, NewValue As String, RemoteCommandFile As String) As String Implements AlraTroInterfaces.iSchedule.ChangeProperty
        Dim xD As New System.Xml.XmlDocument
        xD.LoadXml(RemoteHeader("", ""))
        ' Elements appear in the order they are added, so the file reads: fetch this schedule, set
        ' ScheduleTag to NewValue, then save the schedule.
        xD = NewElement(xD, "Remote", "GetRpt", ScheduleID)
        xD = NewElement(xD, "Remote", ScheduleTag, NewValue)
        xD = NewElement(xD, "Remote", "SaveRpt", ScheduleID)
        xD.Save(RemoteCommandFile)

        Return "Request to Change Property for ScheduleID=" & ScheduleID & " with command file=" & RemoteCommandFile
    End Function
    Public Function ChangeParameter(ScheduleID As String, Parameter As String, NewValue As String, RemoteCommandFile As String) As String Implements AlraTroInterfaces.iSchedule.ChangeParameter
        Dim xD As New System.Xml.XmlDocument
        xD.LoadXml(RemoteHeader("", ""))
        ' A parameter change takes four elements in this order: the schedule to fetch, the
        ' parameter name, its new value and the schedule to save.
        xD = NewElement(xD, "Remote", "GetParmRptID", ScheduleID)
        xD = NewElement(xD, "Remote", "GetParm", Parameter)
        xD = NewElement(xD, "Remote", "ParmValue", NewValue)
        xD = NewElement(xD, "Remote", "SaveRpt", ScheduleID)
        xD.Save(RemoteCommandFile)
        Return "Request to Change Parameter for ScheduleID=" & ScheduleID & " with command file=" & RemoteCommandFile
    End Function
    Public Function SaveLog(ScheduleID As String, StartDate As String, FinishDate As String, LogMessage As String, PageNo As Long, RemoteCommandFile As String) As String Implements AlraTroInterfaces.iSchedule.SaveLog
        Dim xD As New System.Xml.XmlDocument
        xD.LoadXml(RemoteHeader("", ""))
        xD = NewElement(xD, "Remote", "LogReportID", ScheduleID)
        xD = NewElement(xD, "Remote", "LogDate", StartDate)
        xD = NewElement(xD, "Remote", "LogFinish", FinishDate)
        xD = NewElement(xD, "Remote", "LogText", LogMessage)
        ' A page number of 0 leaves the LogPages element out.
        If PageNo <> 0L Then xD = NewElement(xD, "Remote", "LogPages", PageNo.ToString)
        xD.Save(RemoteCommandFile)
        Return "Log Entry Saved"
    End Function
    Public Function BurstingClear() As String Implements AlraTroInterfaces.iSchedule.BurstingClear
        ' Only the count resets. Old lines stay in the array but are not written, since
        ' SaveBurstingFile takes the first BurstingCount lines.
        BurstingCount = 0
        Return "Bursting File Reset"
    End Function
    Public Function BurstingLoad(BurstFile As String) As String Implements AlraTroInterfaces.iSchedule.BurstingLoad
        Try
            ' The array is replaced by the file's lines, and the count is set to the number of
            ' lines. A shorter file is then grown back to 12001 slots so SaveBurstingEntry can
            ' still index up to 12000; a longer file keeps its own size.
            BurstingRun = File.ReadAllLines(BurstFile)
            BurstingCount = BurstingRun.Count
            If BurstingRun.Length < 12001 Then ReDim Preserve BurstingRun(12000)
            Return "Bursting File Loaded from " & BurstFile & " Count=" & BurstingCount.ToString
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    Public Function SaveBurstingEntry(Row As Integer, ParameterName As String, ParameterValue As String, OutputType As String, Format As String, Destination As String, OptionValue As String) As String Implements AlraTroInterfaces.iSchedule.SaveBurstingEntry
        If ParameterName = "" Then Return "ERROR: ParameterName cannot be blank"
        ' Row may lie past the end. With 3 lines and Row 5, the count becomes 6, and rows 3 and 4
        ' are written with whatever they hold, or as empty lines if never set.
        If BurstingCount <= Row Then BurstingCount = Row + 1
        BurstingRun(Row) = BuildBurstingLine(ParameterName, ParameterValue, OutputType, Format, Destination, OptionValue)
        ' The line is stored before this test, so a count that reaches 12000 both keeps the entry
        ' and reports the limit.
        If BurstingCount >= 12000 Then
            Return "ERROR: No More items may be added"
        Else
            Return "Save " & ParameterName & "=" & ParameterValue
        End If
    End Function
    Public Function Count() As Integer Implements AlraTroInterfaces.iSchedule.Count
        Return BurstingCount
    End Function
    Public Function SaveBurstingFile(BurstFileName As String) As String Implements AlraTroInterfaces.iSchedule.SaveBurstingFile
        Try
            ' Take yields only the first BurstingCount lines, in order, and WriteAllLines replaces
            ' any existing file.
            File.WriteAllLines(BurstFileName, BurstingRun.Take(BurstingCount))
            Return "BurstFile saved to " & BurstFileName
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
End Class
