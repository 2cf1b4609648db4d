Imports System.IO
''' <summary>
''' Collects the cells of a workbook and saves them as the control file that ExcelMacro applies to
''' it. Rows, columns and sheets count from 1, as in Excel. Clear must be called first, as for Grid.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.Guid("68503FDD-E275-4085-8BC3-F850F48EBA71"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
Public Class Excel
    Implements AlraTroInterfaces.iExcel
    ''' <summary>
    ''' Cell text by row, column and sheet. Until Clear runs, the counts are 0, so RangeError
    ''' refuses every cell.
    ''' </summary>
    Dim sValues(0, 0, 0) As String
    ''' <summary>
    ''' Format entries of each cell, joined by ";", as clsMacro.ProcessCellFormat splits them.
    ''' </summary>
    Dim sFormats(0, 0, 0) As String
    ''' <summary>
    ''' Names by sheet number. A sheet left blank gets no WorksheetSetting element in SaveFile.
    ''' </summary>
    Dim sSheetNames(0) As String
    Dim ExcelRows As Integer
    Dim ExcelCols As Integer
    Dim ExcelSheets As Integer
    ''' <summary>
    ''' The cell of the last SaveValue, which SaveSetting formats.
    ''' </summary>
    Dim CurrentRow As Integer
    Dim CurrentCol As Integer
    Dim CurrentSheet As Integer

    ''' <summary>
    ''' Each ReDim drops earlier contents, so Clear starts an empty workbook. For example, Clear(3,
    ''' 2, 1) makes 4 x 3 x 2 arrays with rows 1–3, columns 1–2 and sheet 1 in use.
    ''' </summary>
    Public Function Clear(Rows As Integer, Cols As Integer, Sheets As Integer) As String Implements AlraTroInterfaces.iExcel.Clear
        ' Rows, Cols and Sheets are the highest indices; index 0 is not used.
        ReDim sValues(Rows, Cols, Sheets)
        ReDim sFormats(Rows, Cols, Sheets)
        ReDim sSheetNames(Sheets)
        ExcelRows = Rows
        ExcelCols = Cols
        ExcelSheets = Sheets
        ' Reset to 0, so a SaveSetting before any SaveValue writes to index 0, which SaveFile
        ' never reads because its loops start at 1.
        CurrentRow = 0
        CurrentCol = 0
        CurrentSheet = 0
        Return "Workbook Created (" & Rows.ToString & " x " & Cols.ToString & " x " & Sheets.ToString & ")"
    End Function
    ''' <summary>
    ''' Returns the first failing check as a message, or "" when the cell lies inside the grid;
    ''' callers treat any non-empty result as failure. With 3 rows, Row 4 gives "Row number (4) must
    ''' be from 1 to 3".
    ''' </summary>
    Private Function RangeError(Row As Integer, Col As Integer, Sheet As Integer) As String
        If Row > ExcelRows Or Row < 1 Then Return "Row number (" & Row & ") must be from 1 to " & ExcelRows
        If Col > ExcelCols Or Col < 1 Then Return "Column number (" & Col & ") must be from 1 to " & ExcelCols
        If Sheet > ExcelSheets Or Sheet < 1 Then Return "Sheet number (" & Sheet & ") must be from 1 to " & ExcelSheets
        Return ""
    End Function
    ''' <summary>
    ''' On success, returns the stored value and makes the cell current for SaveSetting. Out of
    ''' range, nothing changes, including the current cell.
    ''' </summary>
    Public Function SaveValue(Row As Integer, Col As Integer, Sheet As Integer, sValue As String) As String Implements AlraTroInterfaces.iExcel.SaveValue
        Dim sError As String = RangeError(Row, Col, Sheet)
        If sError <> "" Then Return sError
        sValues(Row, Col, Sheet) = sValue
        CurrentRow = Row
        CurrentCol = Col
        CurrentSheet = Sheet
        Return sValue
    End Function
    Public Function SaveSetting(SettingName As String, SettingValue As String) As String Implements AlraTroInterfaces.iExcel.SaveSetting
        ' A flag such as bold has no value, and is written without the ":".
        Dim sEntry As String = SettingName
        If SettingValue <> "" Then sEntry = SettingName & ":" & SettingValue
        ' Appends to the cell's earlier entries: bold and then backcolor:lightgray give
        ' "bold;backcolor:lightgray". The same setting given twice is kept twice.
        If sFormats(CurrentRow, CurrentCol, CurrentSheet) <> "" Then sEntry = sFormats(CurrentRow, CurrentCol, CurrentSheet) & ";" & sEntry
        sFormats(CurrentRow, CurrentCol, CurrentSheet) = sEntry
        Return sEntry
    End Function
    Public Function CopyFormat(FromRow As Integer, FromCol As Integer, FromSheet As Integer, StartRow As Integer, StartCol As Integer, EndRow As Integer, EndCol As Integer, ToSheet As Integer) As String Implements AlraTroInterfaces.iExcel.CopyFormat
        ' All three cells are checked and their messages run together, so one bad corner stops the
        ' copy. Start and end both use ToSheet.
        Dim sError As String = RangeError(FromRow, FromCol, FromSheet) & RangeError(StartRow, StartCol, ToSheet) & RangeError(EndRow, EndCol, ToSheet)
        If sError <> "" Then Return sError
        ' Fills the rectangle from Start to End. An End below Start runs no loop and copies
        ' nothing. In the example, copying (1,1,1) to rows 1–1 and columns 2–2 fills only B1.
        For r As Integer = StartRow To EndRow
            For c As Integer = StartCol To EndCol
                ' Copies the whole format string and replaces any the target had; values are left
                ' as they are.
                sFormats(r, c, ToSheet) = sFormats(FromRow, FromCol, FromSheet)
            Next
        Next
        Return "Format Copied to Sheet " & ToSheet & " Rows " & StartRow & "-" & EndRow & " Columns " & StartCol & "-" & EndCol
    End Function
    Public Function GetValue(Row As Integer, Col As Integer, Sheet As Integer) As String Implements AlraTroInterfaces.iExcel.GetValue
        ' Out of range reads as "" rather than as a message, and & "" turns a never-set Nothing
        ' into "" as well.
        If RangeError(Row, Col, Sheet) <> "" Then Return ""
        Return sValues(Row, Col, Sheet) & ""
    End Function
    Public Function SetWorkSheetName(SheetNo As Integer, SheetName As String) As String Implements AlraTroInterfaces.iExcel.SetWorkSheetName
        Dim sError As String = RangeError(1, 1, SheetNo)
        If sError <> "" Then Return sError
        sSheetNames(SheetNo) = SheetName
        Return "Worksheet " & SheetNo & " Named " & SheetName
    End Function
    Public Function LoadFile(Filename As String, Separator As String, WorkSheet As Integer) As String Implements AlraTroInterfaces.iExcel.LoadFile
        Dim sError As String = RangeError(1, 1, WorkSheet)
        If sError <> "" Then Return sError
        If Not File.Exists(Filename) Then Return "Cannot find " & Filename
        ' Lines and columns past the grid are left out.
        Dim sLines() As String = File.ReadAllLines(Filename)
        For r As Integer = 1 To Math.Min(sLines.Length, ExcelRows)
            Dim sCols() As String = Split(sLines(r - 1), Separator)
            For c As Integer = 1 To Math.Min(sCols.Length, ExcelCols)
                sValues(r, c, WorkSheet) = sCols(c - 1)
            Next
        Next
        Return Filename & " Loaded into Sheet " & WorkSheet
    End Function
    Public Function SaveFile(ControlFile As String, ExcelFilename As String, ActivationCode As String) As String Implements AlraTroInterfaces.iExcel.SaveFile
        Dim LastRow As Integer = ExcelRows
        Dim LastCol As Integer = ExcelCols
        ' Only a blank code goes on, as Trial, since LicenseType refuses any other code.
        Dim LicenseStatus As String = LicenseType(ActivationCode)
        If LicenseStatus = "Invalid" Then Return "ERROR: Invalid License"
        ' A trial writes rows and columns 1 to 10 only.
        If LicenseStatus = "Trial" Then
            ' A 25 x 12 grid, for example, writes rows 1–10 and columns 1–10. Sheets are not
            ' limited.
            LastRow = Math.Min(LastRow, 10)
            LastCol = Math.Min(LastCol, 10)
        End If
        Try
            Dim xD As New System.Xml.XmlDocument
            xD.LoadXml(XMLHeader("WorksheetDoc"))
            xD = NewElement(xD, "WorksheetDoc", "Application", "ExcelMacro")
            xD = NewElement(xD, "WorksheetDoc", "ExcelFile", ExcelFilename)
            For s As Integer = 1 To ExcelSheets
                ' All setting elements come before any Cell. NewElement nests WorksheetNumber and
                ' WorksheetName under the WorksheetSetting just appended, because it follows last
                ' children down from the root.
                If sSheetNames(s) = "" Then Continue For
                xD = NewElement(xD, "WorksheetDoc", "WorksheetSetting", "")
                xD = NewElement(xD, "WorksheetSetting", "WorksheetNumber", s.ToString)
                xD = NewElement(xD, "WorksheetSetting", "WorksheetName", sSheetNames(s))
            Next
            ' clsMacro.ProcessCell needs Worksheet, Row and Col before Value and Format.
            For s As Integer = 1 To ExcelSheets
                For r As Integer = 1 To LastRow
                    For c As Integer = 1 To LastCol
                        ' Cells with neither text nor format are left out. Nothing compares equal
                        ' to "" in VB, so cells never set count as empty.
                        If sValues(r, c, s) = "" And sFormats(r, c, s) = "" Then Continue For
                        xD = NewElement(xD, "WorksheetDoc", "Cell", "")
                        xD = NewElement(xD, "Cell", "Worksheet", s.ToString)
                        xD = NewElement(xD, "Cell", "Row", r.ToString)
                        xD = NewElement(xD, "Cell", "Col", c.ToString)
                        If sValues(r, c, s) <> "" Then xD = NewElement(xD, "Cell", "Value", sValues(r, c, s))
                        If sFormats(r, c, s) <> "" Then xD = NewElement(xD, "Cell", "Format", sFormats(r, c, s))
                    Next
                Next
            Next
            ' Any failure, in building or in saving, comes back as "ERROR:" plus the message
            ' instead of an exception.
            xD.Save(ControlFile)
            Return "Control File Saved to " & ControlFile
        Catch ex As Exception
            Return "ERROR:" & ex.Message
        End Try
    End Function
End Class
