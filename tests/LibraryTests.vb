Imports System.IO
Imports System.Xml
Imports CRUFLExport64
Imports Xunit

Public Module Scratch
    ''' <summary>
    ''' A new empty folder under the temp folder, ending in a slash.
    ''' </summary>
    Public Function NewFolder() As String
        ' The "N" format gives 32 hex digits without hyphens, so each call yields a distinct
        ' folder name.
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "alratro-" & Guid.NewGuid.ToString("N")) & "/"
        Directory.CreateDirectory(sDir)
        Return sDir
    End Function
    ''' <summary>
    ''' XmlDocument.Load throws on a missing or malformed file, which fails the calling test.
    ''' </summary>
    Public Function ReadXml(FileName As String) As XmlDocument
        Dim xD As New XmlDocument
        xD.Load(FileName)
        Return xD
    End Function
End Module

Public Class MySystemTests
    ReadOnly Sys As New MySystem

    <Fact>
    Public Sub NamesTheUserAndMachine()
        ' Contains rather than Equal, so the returned name may carry more than the bare user name.
        Assert.Contains(Environment.UserName, Sys.UserName)
        Assert.Equal(Environment.MachineName, Sys.MachineName)
    End Sub

    <Fact>
    Public Sub SharedFolderFollowsTheVariable()
        ' The variable is set for this process only and removed in the Finally block, so later
        ' checks see the default.
        Environment.SetEnvironmentVariable("AlraTro_SharedFolder", "/srv/alratro/")
        Try
            Assert.Equal("/srv/alratro/", Sys.SharedFolder)
            ' RemoteFolder appends "Remote\" to the shared folder; when the folder lacks a
            ' trailing slash a backslash is put between, so "/srv/alratro" gives
            ' "/srv/alratro\Remote\".
            Assert.Equal("/srv/alratro/Remote\", Sys.RemoteFolder)
            Environment.SetEnvironmentVariable("AlraTro_SharedFolder", "/srv/alratro")
            Assert.Equal("/srv/alratro\Remote\", Sys.RemoteFolder)
        Finally
            Environment.SetEnvironmentVariable("AlraTro_SharedFolder", Nothing)
        End Try
        ' With the variable removed, the shared folder falls back to this path under the common
        ' application data folder.
        Dim sPublic As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\AlraTro\Shared\"
        Assert.Equal(sPublic, Sys.SharedFolder)
        Assert.Equal(sPublic & "Remote\", Sys.RemoteFolder)
    End Sub

    <Fact>
    Public Sub ReachesTheNetwork()
        ' Needs a live network and a resolvable localhost on the machine running the tests.
        Assert.True(Sys.IsConnected)
        Assert.True(Sys.Ping("localhost"))
    End Sub

    <Fact>
    Public Sub UserRegistryKeepsValues()
        ' A fresh GUID key per run keeps values left by earlier runs from answering the reads.
        Dim sKey As String = "Software\AlraTroTests\" & Guid.NewGuid.ToString("N")
        Sys.SetUserReg(sKey, "Colour", "Blue")
        Assert.Equal("Blue", Sys.GetUserReg(sKey, "Colour"))
        ' A missing value and a missing key both come back as an empty string.
        Assert.Equal("", Sys.GetUserReg(sKey, "Missing"))
        Assert.Equal("", Sys.GetUserReg(sKey & "\Missing", "Colour"))
    End Sub
End Class

Public Class GridTests
    <Fact>
    Public Sub SavesSeparatedLines()
        Dim g As New Grid
        Dim sFile As String = NewFolder() & "grid.csv"
        ' Clear(1, 2) accepts row indexes 0 to 1 and column indexes 0 to 2, so the file below has
        ' two lines of three fields each.
        Assert.Equal("Grid Created (1 x 2)", g.Clear(1, 2))
        ' LoadValue returns the value it stored.
        Assert.Equal("a", g.LoadValue(0, 0, "a", ""))
        ' The last argument wraps the value, so Chr(34) saves b as "b" while the other cells stay
        ' bare.
        g.LoadValue(0, 2, "b", Chr(34))
        g.LoadValue(1, 1, "c", "")
        Assert.Equal("Saved to " & sFile, g.Save(sFile, ",", ""))
        Assert.Equal({"a,,""b""", ",c,"}, File.ReadAllLines(sFile))
    End Sub

    <Fact>
    Public Sub TrialCapsAtElevenByEleven()
        Dim g As New Grid
        Dim sFile As String = NewFolder() & "grid.txt"
        ' Clear(20, 20) allows indexes 0 to 20, yet Save with a blank code writes only 11 lines of
        ' 11 fields each.
        g.Clear(20, 20)
        g.LoadValue(20, 20, "z", "")
        g.Save(sFile, ";", "")
        Dim sLines() As String = File.ReadAllLines(sFile)
        Assert.Equal(11, sLines.Length)
        Assert.Equal(11, sLines(10).Split(";"c).Length)
    End Sub

    <Fact>
    Public Sub RefusesACodeAndARowOutOfRange()
        Dim g As New Grid
        g.Clear(2, 2)
        ' A refused non-blank code makes Save return the error.
        Assert.Equal("ERROR: Invalid License", g.Save(NewFolder() & "grid.csv", ",", "ABC-123"))
        ' Clear(2, 2) allows rows 0 to 2, so row 3 is the first one outside; negative columns are
        ' refused the same way.
        Assert.StartsWith("Row number (3)", g.LoadValue(3, 0, "x", ""))
        Assert.StartsWith("Column number (-1)", g.LoadValue(0, -1, "x", ""))
    End Sub
End Class

Public Class XmlTests
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub SavesNodesUnderTheRoot(ShortHeader As Boolean)
        Dim x As New xml
        Dim sFile As String = NewFolder() & "out.xml"
        ' ShortHeader decides whether the header carries an XML comment; the last assert expects
        ' "<!--" only when it is False.
        Assert.Equal("Header Created: Orders", x.XMLCreateHeader("Orders", ShortHeader))
        x.CreateNode("Order")
        x.CreateChild("Id", "7")
        x.CreateChild("Item", "Tea & cake")
        ' SaveNode appends the node built by CreateNode and CreateChild under the root, and
        ' SaveFile then writes the whole document.
        Assert.Equal("Order saved", x.SaveNode())
        Assert.Equal(sFile & " saved", x.SaveFile(sFile))
        Dim xD As XmlDocument = ReadXml(sFile)
        Assert.Equal("7", xD.SelectSingleNode("/Orders/Order/Id").InnerText)
        ' The ampersand must survive the round trip, which needs it escaped in the saved file.
        Assert.Equal("Tea & cake", xD.SelectSingleNode("/Orders/Order/Item").InnerText)
        Assert.Equal(Not ShortHeader, File.ReadAllText(sFile).Contains("<!--"))
    End Sub
End Class

Public Class MsgTests
    Dim sDir As String = NewFolder()

    <Fact>
    Public Sub SpoolsTheBodyAndAttachments()
        Dim m As New Msg
        File.WriteAllText(sDir & "body.txt", "From a file")
        File.WriteAllText(sDir & "report.pdf", "%PDF")
        File.WriteAllText(sDir & "mail.xml", "old")
        m.Clear()
        m.BodyAddLine("Dear NAME,")
        ' BodyLoad appends the file's lines after those already added, giving the two-line body
        ' checked below.
        m.BodyLoad(sDir & "body.txt")
        Assert.StartsWith("Replacing", m.EditBody("NAME", "Ann"))
        Assert.Equal("Attach " & sDir & "report.pdf", m.Attach(sDir & "report.pdf"))
        ' A missing attachment is reported, with no space before the path, and is left out of the
        ' list, which then holds only report.pdf followed by a semicolon.
        Assert.Equal("Cannot find" & sDir & "none.pdf", m.Attach(sDir & "none.pdf"))
        ' mail.xml already holds other text, so reading it back as XML shows SaveMessage overwrote
        ' it.
        Assert.Equal("Message spooled to " & sDir & "mail.xml", m.SaveMessage(sDir & "mail.xml", "ann@example.com", "Report"))
        Dim xD As XmlDocument = ReadXml(sDir & "mail.xml")
        Assert.Equal("ann@example.com", xD.SelectSingleNode("/MailMessage/To").InnerText)
        Assert.Equal("Report", xD.SelectSingleNode("/MailMessage/Subject").InnerText)
        Assert.Equal({"Dear Ann,", "From a file"}, xD.SelectSingleNode("/MailMessage/Body").InnerText.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries))
        Assert.Equal(sDir & "report.pdf;", xD.SelectSingleNode("/MailMessage/Attachments").InnerText)
        ' With no HTML lines the message has no HTMLMessage element.
        Assert.Null(xD.SelectSingleNode("/MailMessage/HTMLMessage"))
    End Sub

    <Fact>
    Public Sub HtmlWinsOverTheBody()
        Dim m As New Msg
        m.Clear()
        m.BodyAddLine("plain")
        m.HTMLAddLine("<p>OLD</p>")
        m.EditHTML("OLD", "new")
        ' Once HTML lines exist, the saved message carries HTMLMessage and drops the plain Body;
        ' with nothing attached, no Attachments element is written either.
        m.SaveMessage(sDir & "html.xml", "bob@example.com", "Html")
        Dim xD As XmlDocument = ReadXml(sDir & "html.xml")
        Assert.Equal("<p>new</p>", xD.SelectSingleNode("/MailMessage/HTMLMessage").InnerText)
        Assert.Null(xD.SelectSingleNode("/MailMessage/Body"))
        Assert.Null(xD.SelectSingleNode("/MailMessage/Attachments"))
    End Sub

    <Fact>
    Public Sub RefusesABlankName()
        Dim m As New Msg
        m.Clear()
        ' A blank file name is refused before anything is written.
        Assert.Equal("No remote control file specified", m.SaveMessage("", "ann@example.com", "Report"))
        Assert.Equal("Cannot Replace Empty String", m.EditBody("", "x"))
    End Sub
End Class

Public Class ScheduleTests
    Dim sDir As String = NewFolder()

    Private Function Children(FileName As String) As String
        Dim sOut As String = ""
        ' Flattens each child of the Remote root to name=text; so the asserts check both the order
        ' and the content of the written elements.
        For Each xN As XmlNode In ReadXml(FileName).SelectSingleNode("/Remote").ChildNodes
            sOut &= xN.Name & "=" & xN.InnerText & ";"
        Next
        Return sOut
    End Function

    <Fact>
    Public Sub WritesRemoteCommands()
        Dim s As New schedule
        Dim sFile As String = sDir & "cmd.xml"
        ' Each command rewrites the file, so the next check sees only that command's elements.
        Assert.Equal("Run Now 7", s.RunNow("7", sFile))
        Assert.Equal("RunNowID=7;", Children(sFile))
        s.ChangeProperty("7", "Printer", "Office", sFile)
        ' ChangeProperty writes the property name as its own element, between the GetRpt and
        ' SaveRpt elements that carry the report id.
        Assert.Equal("GetRpt=7;Printer=Office;SaveRpt=7;", Children(sFile))
        s.ChangeParameter("7", "Region", "North", sFile)
        Assert.Equal("GetParmRptID=7;GetParm=Region;ParmValue=North;SaveRpt=7;", Children(sFile))
        Assert.Equal("Log Entry Saved", s.SaveLog("7", "2026-01-01", "2026-01-02", "done", 12, sFile))
        Assert.Equal("LogReportID=7;LogDate=2026-01-01;LogFinish=2026-01-02;LogText=done;LogPages=12;", Children(sFile))
        s.SaveLog("7", "a", "b", "c", 0, sFile)
        ' A page count of 0 leaves LogPages out.
        Assert.DoesNotContain("LogPages", Children(sFile))
    End Sub

    <Fact>
    Public Sub BurstingFileRoundTrips()
        Dim s As New schedule
        Assert.Equal("Save Region=North", s.SaveBurstingEntry(0, "Region", "North", "PDF", "A4", "/out/n.pdf", "x"))
        ' Index 1 is skipped, so Count becomes 3 and the file gets an empty line in that slot.
        s.SaveBurstingEntry(2, "Region", "South", "XLS", "", "/out/s.xls", "")
        Assert.Equal(3, s.Count)
        ' A blank parameter name is refused and nothing is stored, so the saved file still has
        ' three lines.
        Assert.Equal("ERROR: ParameterName cannot be blank", s.SaveBurstingEntry(3, "", "East", "", "", "", ""))
        s.SaveBurstingFile(sDir & "burst.txt")
        ' Each entry is saved as six pipe-separated fields in the order given to
        ' SaveBurstingEntry, with empty fields kept.
        Assert.Equal({"Region|North|PDF|A4|/out/n.pdf|x", "", "Region|South|XLS||/out/s.xls|"}, File.ReadAllLines(sDir & "burst.txt"))
        ' BurstingClear empties only the list in memory; burst.txt stays on disk and is read again
        ' below.
        s.BurstingClear()
        Assert.Equal(0, s.Count)
        Dim t As New schedule
        ' The empty line is loaded too, so the count is 3 and index 3 is the next free slot.
        Assert.EndsWith("Count=3", t.BurstingLoad(sDir & "burst.txt"))
        t.SaveBurstingEntry(3, "Region", "East", "", "", "", "")
        t.SaveBurstingFile(sDir & "again.txt")
        ' Fields left unset after the name and value come out empty, giving four trailing pipes.
        Assert.Equal("Region|East||||", File.ReadAllLines(sDir & "again.txt")(3))
    End Sub
End Class

Public Class TagTests
    <Fact>
    Public Sub LoadsStoresAndSaves()
        Dim sDir As String = NewFolder()
        File.WriteAllText(sDir & "in.xml", "<Doc><Name>Ann</Name><Other>x</Other><Name>Bob</Name></Doc>")
        Dim t As New Tag
        ' Only elements with the given name are loaded, so two of the three children count.
        Assert.Equal("Load 2 tags into memory", t.Load(sDir & "in.xml", "Name"))
        Assert.Equal("Ann", t.FetchValueByTag("Name"))
        ' Positions start at 0, so position 1 is the second loaded tag.
        Assert.Equal("Bob", t.FetchValueByPos(1))
        Assert.False(t.Exists("Other"))
        Assert.Equal("City added", t.Store("City", "Leeds"))
        ' Storing an existing name updates it in place instead of adding another tag.
        Assert.Equal("City updated", t.Store("City", "York"))
        ' A name containing a space is refused.
        Assert.StartsWith("ERROR", t.Store("Two words", "x"))
        Assert.True(t.Exists("City"))
        Assert.Equal(3, t.Count)
        t.Save(sDir & "out.xml")
        ' Save writes every tag, loaded or stored, under a TagDocument root in the order they were
        ' kept.
        Assert.Equal("<TagDocument><Name>Ann</Name><Name>Bob</Name><City>York</City></TagDocument>", ReadXml(sDir & "out.xml").DocumentElement.OuterXml)
    End Sub

    <Fact>
    Public Sub MissingFileIsReported()
        Dim t As New Tag
        ' A missing file returns this message instead of throwing.
        Assert.Equal("UFL Error: Cannot find file=/no/such.xml", t.Load("/no/such.xml", "Name"))
    End Sub
End Class
