Imports System.IO
Imports ClosedXML.Excel
Imports CRUFLExport64
Imports ExcelMacro
Imports Xunit

' clsMacro saves workbooks through shared work files, and the window keeps its place in the registry.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ExcelMacroTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets its own folder from NewFolder.
    ''' </summary>
    ReadOnly sDir As String = NewFolder()

    Private Function ControlFile(ParamArray Nodes() As String) As String
        ' Each call rewrites the same control.xma, so the log read afterwards is control.log. The
        ' Application element must read ExcelMacro, as RefusesABadControlFile shows.
        File.WriteAllText(sDir & "control.xma", "<WorksheetDoc><Application>ExcelMacro</Application>" & String.Join("", Nodes) & "</WorksheetDoc>")
        Return sDir & "control.xma"
    End Function

    <Fact>
    Public Sub CommandLineBuildsANewWorkbook()
        ' Main with an argument runs silently. The workbook does not exist yet, so it is built
        ' new. Sheet 2 is renamed Costs, and Notes, created later, lands before it, which is why
        ' Worksheet 3 in the last Cell is Costs.
        modMain.Main({ControlFile("<ExcelFile>" & sDir & "new.xlsx</ExcelFile>",
            "<WorksheetSetting><WorksheetNumber>1</WorksheetNumber><WorksheetName>Sales</WorksheetName></WorksheetSetting>",
            "<ExcelWorksheet>2=Costs</ExcelWorksheet>", "<ExcelWorksheet>Sales</ExcelWorksheet>", "<ExcelWorksheet>Notes</ExcelWorksheet>",
            "<Cell><Worksheet>1</Worksheet><Row>1</Row><Col>1</Col><Value>12.5</Value><Format>bold;fontcolor:red;numberformat:0.00;columnwidth:20</Format></Cell>",
            "<Cell><Worksheet>3</Worksheet><Row>2</Row><Col>3</Col><Value>Rent</Value></Cell>")})
        Using Book As New XLWorkbook(sDir & "new.xlsx")
            Assert.Equal({"Sales", "Notes", "Costs"}, Book.Worksheets.Select(Function(w) w.Name))
            Dim c As IXLCell = Book.Worksheet("Sales").Cell(1, 1)
            Assert.Equal(12.5, c.GetDouble)
            Assert.True(c.Style.Font.Bold)
            Assert.Equal(Color.Red.ToArgb, c.Style.Font.FontColor.Color.ToArgb)
            Assert.Equal("0.00", c.Style.NumberFormat.Format)
            Assert.Equal(20, Book.Worksheet("Sales").Column(1).Width)
            Assert.Equal("Rent", Book.Worksheet("Costs").Cell(2, 3).GetString)
        End Using
        ' The log sits beside the control file, with the same name and the extension .log.
        Dim sLog As String = File.ReadAllText(sDir & "control.log")
        Assert.Contains("Workbook not found=" & sDir & "new.xlsx", sLog)
        Assert.Contains("WorkSheet 2 renamed to Costs", sLog)
        Assert.Contains("Worksheet Found=Sales", sLog)
        Assert.Contains("Worksheet Created=Notes", sLog)
        ' The value starts at 0 because Font.Color in the stub reads an unset or theme colour as 0
        ' through ToBgr.
        Assert.Contains("Changing Font Color from 0 to red", sLog)
        Assert.Contains("File Saved to " & sDir & "new.xlsx", sLog)
    End Sub

    <Fact>
    Public Sub ChangesAnExistingWorkbook()
        ' Data comes first and More second, so Worksheet 2 in the control file means More.
        Using Book As New XLWorkbook
            Book.Worksheets.Add("Data").Cell(1, 1).Value = "kept"
            Book.Worksheets.Add("More")
            Book.SaveAs(sDir & "old.xlsx")
        End Using
        Dim sResult As String = ProcessMacro(ControlFile("<ExcelFile>" & sDir & "old.xlsx</ExcelFile>",
            "<Cell><Worksheet>2</Worksheet><Row>3</Row><Col>2</Col><Value>added</Value><Format>italic;backcolor:#00FFFF</Format></Cell>"), True)
        ' Silent mode returns the result instead of showing it, and a success puts "Completed."
        ' before the save message.
        Assert.Equal("Completed. File Saved to " & sDir & "old.xlsx", sResult)
        Using Book As New XLWorkbook(sDir & "old.xlsx")
            Assert.Equal("kept", Book.Worksheet("Data").Cell(1, 1).GetString)
            Assert.Equal("added", Book.Worksheet("More").Cell(3, 2).GetString)
            Assert.True(Book.Worksheet("More").Cell(3, 2).Style.Font.Italic)
            ' #00FFFF is taken as Excel's BGR number. FromBgr reads red from the low byte, so red
            ' and green at full with blue at zero give yellow.
            Assert.Equal(Color.Yellow.ToArgb, Book.Worksheet("More").Cell(3, 2).Style.Fill.BackgroundColor.Color.ToArgb)
        End Using
        Assert.Contains("Open Workbook=" & sDir & "old.xlsx", File.ReadAllText(sDir & "control.log"))
    End Sub

    <Fact>
    Public Sub KeepsAMacroWorkbookAndItsSheets()
        Using Book As New XLWorkbook
            For Each sName As String In {"Sheet1", "Sheet2", "Sheet3"}
                Book.Worksheets.Add(sName)
            Next
            Book.SaveAs(sDir & "macro.xlsm")
        End Using
        ' The Cell after ExcelWorksheet Sheet3 still writes to sheet 1, since each Cell names its
        ' own Worksheet. Summary is created and ends up first.
        ProcessMacro(ControlFile("<ExcelFile>" & sDir & "macro.xlsm</ExcelFile>",
            "<Cell><Worksheet>1</Worksheet><Row>1</Row><Col>1</Col><Value>one</Value></Cell>", "<ExcelWorksheet>Sheet3</ExcelWorksheet>",
            "<Cell><Worksheet>1</Worksheet><Row>2</Row><Col>1</Col><Value>two</Value></Cell>", "<ExcelWorksheet>Summary</ExcelWorksheet>"), True)
        Using Book As New XLWorkbook(sDir & "macro.xlsm")
            Assert.Equal({"Summary", "Sheet1", "Sheet2", "Sheet3"}, Book.Worksheets.Select(Function(w) w.Name))
            Assert.Equal("two", Book.Worksheet("Sheet1").Cell(2, 1).GetString)
        End Using
        ' Saving must keep the .xlsm file's macro-enabled type and not turn it into a plain
        ' workbook.
        Using Doc As DocumentFormat.OpenXml.Packaging.SpreadsheetDocument = DocumentFormat.OpenXml.Packaging.SpreadsheetDocument.Open(sDir & "macro.xlsm", False)
            Assert.Equal(DocumentFormat.OpenXml.SpreadsheetDocumentType.MacroEnabledWorkbook, Doc.DocumentType)
        End Using
    End Sub

    <Fact>
    Public Sub RefusesABadControlFile()
        ' The texts are matched exactly, spaces included.
        Assert.Equal("ERROR: Cannot Find File=" & sDir & "none.xma", ProcessMacro(sDir & "none.xma", True))
        File.WriteAllText(sDir & "root.xma", "<Workbook><Application>ExcelMacro</Application></Workbook>")
        Assert.Equal("ERROR: Cannot Find Root Node=WorkSheetDoc", ProcessMacro(sDir & "root.xma", True))
        File.WriteAllText(sDir & "app.xma", "<WorksheetDoc><Application>Other</Application></WorksheetDoc>")
        Assert.Equal("ERROR:  Invalid Application=Other", ProcessMacro(sDir & "app.xma", True))
        ' Even a refused file leaves a log beside it, named after it.
        Assert.Contains("Invalid Application=Other", File.ReadAllText(sDir & "app.log"))
    End Sub
End Class

Public Class WindowTests
    <Fact>
    Public Sub ComesBackWhereItWasClosed()
        Dim Sys As New MySystem
        ' A random place shows that the location was really restored, not matched by chance. The
        ' upper bound of Next is exclusive, so values run from 50 to 399.
        Dim Place As New Point(New Random().Next(50, 400), New Random().Next(50, 400))
        ' The registry value set here is what the new form shows in txtFileName.
        Sys.SetUserReg("HKEY_CURRENT_USER\Software\AlraTro\ExcelMacro\System", "ControlFile", "/data/report.xma")
        Using f As New frmExcelMacro
            f.Show()
            f.Location = Place
            ' Closing stores the location, which the second form's Show restores.
            f.Close()
        End Using
        Using f As New frmExcelMacro
            f.Show()
            Assert.Equal(Place, f.Location)
            Assert.Equal("/data/report.xma", f.txtFileName.Text)
            f.Close()
        End Using
    End Sub
End Class
