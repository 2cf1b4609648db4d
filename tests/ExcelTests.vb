Imports System.IO
Imports System.Xml
Imports ClosedXML.Excel
Imports Xunit

Public Class ExcelTests
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test writes into its own
    ''' fresh temp folder.
    ''' </summary>
    ReadOnly sDir As String = NewFolder()

    <Fact>
    Public Sub ExcelMacroAppliesTheControlFile()
        Dim x As New CRUFLExport64.Excel
        ' Clear takes rows, columns and sheets, as the "2 x 2 x 1" message in the last test shows;
        ' here that is three rows, three columns and two sheets.
        x.Clear(3, 3, 2)
        x.SetWorkSheetName(1, "Sales")
        x.SetWorkSheetName(2, "Costs")
        x.SaveValue(1, 1, 1, "Region")
        ' SaveSetting styles the cell last given a value, here row 1 column 1 of Sales; the loop
        ' below finds the bold blue font on that cell and on the two cells the next copy reaches.
        x.SaveSetting("bold", "")
        x.SaveSetting("fontcolor", "blue")
        x.CopyFormat(1, 1, 1, 1, 2, 1, 3, 1)
        x.SaveValue(2, 2, 1, "1250.5")
        x.SaveValue(3, 1, 2, "Rent")
        ' SaveFile writes only the control file; ProcessMacro then reads it and builds the
        ' workbook at the path recorded inside it.
        Assert.Equal("Control File Saved to " & sDir & "book.xma", x.SaveFile(sDir & "book.xma", sDir & "book.xlsx", ""))
        Assert.Equal("Completed. File Saved to " & sDir & "book.xlsx", ExcelMacro.ProcessMacro(sDir & "book.xma", True))
        Using Book As New XLWorkbook(sDir & "book.xlsx")
            Assert.Equal({"Sales", "Costs"}, Book.Worksheets.Select(Function(w) w.Name))
            Dim Sales As IXLWorksheet = Book.Worksheet("Sales")
            Assert.Equal("Region", Sales.Cell(1, 1).GetString)
            Assert.Equal(1250.5, Sales.Cell(2, 2).GetDouble)
            Assert.Equal("Rent", Book.Worksheet("Costs").Cell(3, 1).GetString)
            For c As Integer = 1 To 3
                Assert.True(Sales.Cell(1, c).Style.Font.Bold)
                Assert.Equal(Color.Blue.ToArgb, Sales.Cell(1, c).Style.Font.FontColor.Color.ToArgb)
            Next
            ' Row 2 got no setting, so the header style must not carry over to later values.
            Assert.False(Sales.Cell(2, 2).Style.Font.Bold)
        End Using
    End Sub

    <Fact>
    Public Sub ControlFileNodesStandInOrder()
        Dim x As New CRUFLExport64.Excel
        x.Clear(12, 12, 1)
        x.SetWorkSheetName(1, "Data")
        x.SaveValue(1, 1, 1, "a")
        x.SaveSetting("numberformat", "0.00")
        ' Neither this row-11 value nor the copy down to row 12 produces a Cell node in the
        ' expected list below; only the row-1 cell is written under a blank code.
        x.SaveValue(11, 1, 1, "past the trial")
        x.CopyFormat(1, 1, 1, 2, 12, 2, 12, 1)
        ' The output path is only recorded in the ExcelFile node; nothing is written there by
        ' SaveFile.
        x.SaveFile(sDir & "c.xma", "/out/book.xlsx", "")
        Dim sNodes As New List(Of String)
        For Each xN As XmlNode In ReadXml(sDir & "c.xma").SelectNodes("/WorksheetDoc/*")
            sNodes.Add(xN.Name & "(" & String.Join(",", xN.ChildNodes.Cast(Of XmlNode).Select(Function(n) If(n.NodeType = XmlNodeType.Element, n.Name & "=" & n.InnerText, n.Value))) & ")")
        Next
        Assert.Equal({"Application(ExcelMacro)", "ExcelFile(/out/book.xlsx)", "WorksheetSetting(WorksheetNumber=1,WorksheetName=Data)",
                      "Cell(Worksheet=1,Row=1,Col=1,Value=a,Format=numberformat:0.00)"}, sNodes)
        ' A refused non-blank code returns the error and leaves no control file behind.
        Assert.Equal("ERROR: Invalid License", x.SaveFile(sDir & "d.xma", "/out/book.xlsx", "KEY-1234"))
        Assert.False(File.Exists(sDir & "d.xma"))
    End Sub

    <Fact>
    Public Sub LoadsASeparatedFile()
        Dim x As New CRUFLExport64.Excel
        x.Clear(2, 2, 2)
        File.WriteAllLines(sDir & "in.txt", {"a;b;c", "d", "e;f"})
        ' Each line becomes a row and each separated field a column; the grid has two of each, so
        ' "c" and the whole third line fall outside it.
        Assert.Equal(sDir & "in.txt Loaded into Sheet 2", x.LoadFile(sDir & "in.txt", ";", 2))
        Assert.Equal("b", x.GetValue(1, 2, 2))
        Assert.Equal("d", x.GetValue(2, 1, 2))
        ' Row 2 had a single field, so its column 2 stays empty; sheet 1 was never loaded at all.
        Assert.Equal("", x.GetValue(2, 2, 2))
        Assert.Equal("", x.GetValue(1, 1, 1))
        ' Reading column 3 of a two-column grid gives an empty string rather than the range
        ' message that SaveValue returns.
        Assert.Equal("", x.GetValue(1, 3, 2))
        Assert.Equal("Cannot find " & sDir & "none.txt", x.LoadFile(sDir & "none.txt", ";", 1))
    End Sub

    <Fact>
    Public Sub RefusesAnIndexOutOfRange()
        Dim x As New CRUFLExport64.Excel
        Assert.Equal("Workbook Created (2 x 2 x 1)", x.Clear(2, 2, 1))
        Assert.Equal("Row number (0) must be from 1 to 2", x.SaveValue(0, 1, 1, "x"))
        Assert.Equal("Column number (3) must be from 1 to 2", x.SaveValue(1, 3, 1, "x"))
        Assert.Equal("Sheet number (2) must be from 1 to 1", x.SetWorkSheetName(2, "x"))
        ' CopyFormat checks its indexes against the grid too, and here reports the row that lies
        ' outside the two-row grid.
        Assert.Equal("Row number (3) must be from 1 to 2", x.CopyFormat(1, 1, 1, 1, 1, 3, 1, 1))
    End Sub
End Class
