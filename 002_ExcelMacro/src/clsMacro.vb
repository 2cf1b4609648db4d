' Reads an XML control file whose root element holds a sequence of instruction nodes, and uses
' them to drive Excel through COM interop: it opens or creates a workbook, selects, creates or
' renames sheets, writes cell values and applies cell formatting. LoadControlFile is the public
' entry point: it resets a log file beside the control file, makes sure the work folder exists,
' runs ProcessControlFile and then closes Excel. ProcessControlFile handles the root's children
' strictly in document order, so an excelfile node must come before any sheet or cell node that
' uses the workbook. The helper methods share class fields for the Excel application, workbook,
' current worksheet and last selected sheet number. At the end the workbook is saved to a fixed
' work file, which is then copied back over the source path, and each step appends a timestamped
' line to the log.
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports excel = Microsoft.Office.Interop.Excel

Class clsMacro
    Dim MacroFile As String
    ''' <summary>
    ''' The application, workbook and worksheet fields are shared by every method; CloseExcel sets
    ''' them back to Nothing.
    ''' </summary>
    Dim oExcelApp As Microsoft.Office.Interop.Excel.Application
    Dim oExcelWB As Microsoft.Office.Interop.Excel.Workbook
    Dim oExcelWS As Microsoft.Office.Interop.Excel.Worksheet
    Dim oCell As Microsoft.Office.Interop.Excel.Range
    ''' <summary>
    ''' Sheet number last selected by a cell node; 0 means none, which makes the next cell node
    ''' fetch its sheet again.
    ''' </summary>
    Dim CurrentSheet As Integer = 0

    ''' <summary>
    ''' Returns a status string rather than throwing. Failures start with "ERROR", and a normal run
    ''' returns ProcessControlFile's "Completed..." text. The log sits beside the control file: for
    ''' C:\jobs\a.xml it is C:\jobs\a.log.
    ''' </summary>
    Public Function LoadControlFile(ByVal FileName As String) As String
        Dim sLog As String = ""
        Dim sResult As String = ""
        Try
            sLog = IO.Path.ChangeExtension(FileName, "log")
            If IO.File.Exists(sLog) Then
                ' LogEntry only appends, so the previous run's log is deleted here and each run
                ' starts a fresh file.
                Kill(sLog)
            End If
        Catch ex As Exception
            ' The log file cannot be used at this point, so the failure goes to the Windows event
            ' log instead.
            WriteEventError("ExcelMacro", "Cannot Create Log File=" & sLog)
            Return "ERROR: Cannot Create Log File=" & sLog
        End Try

        ' This folder holds the work file that ProcessControlFile saves to. It is created before
        ' processing so that SaveAs has a directory to write into.
        If IO.Directory.Exists(PublicDataFolder() & "\ExcelMacro\") = False Then IO.Directory.CreateDirectory(PublicDataFolder() & "\ExcelMacro\")

        Try
            Call LogEntry(sLog, "Processing Control File=" & FileName)
            Call LogEntry(sLog, "Log File=" & sLog)

            ' ProcessControlFile reports missing files or bad content by returning an ERROR
            ' string, which passes straight through. Only thrown exceptions, such as malformed XML
            ' or a failed Excel call, reach the Catch below.
            sResult = ProcessControlFile(FileName, sLog)
        Catch ex As Exception
            Call LogEntry(sLog, "ERROR in Processsing: " & ex.Message)
            Return "ERROR in Processsing: " & ex.Message
        Finally
            ' An error or early return leaves Excel open; a completed run has already closed it.
            Call CloseExcel()
        End Try

        Return sResult
    End Function

    ''' <summary>
    ''' Returns early with an ERROR string when the file or root node is missing, or when the
    ''' application node has the wrong text; otherwise it returns the "Completed" message.
    ''' </summary>
    Private Function ProcessControlFile(ByVal myFile As String, ByVal LogFile As String) As String
        Dim xmlDoc As XmlDocument = New XmlDocument()
        Dim SourceFile As String = ""

        Call LogEntry(LogFile, "Processing File: " & myFile)
        If IO.File.Exists(myFile) Then
            ' XmlDocument.Load throws on malformed XML, and the exception is caught in
            ' LoadControlFile.
            xmlDoc.Load(myFile)
        Else
            Call LogEntry(LogFile, "ERROR: Cannot Find File")
            Return "ERROR: Cannot Find File=" & myFile
        End If

        ' The XPath name match is case-sensitive, so the root must be spelled exactly
        ' "WorksheetDoc". Child node names, by contrast, are lowercased before matching.
        Dim xNode As XmlNode = xmlDoc.SelectSingleNode("WorksheetDoc")

        If xNode Is Nothing Then
            Call LogEntry(LogFile, "ERROR: Cannot Find Root Node=WorkSheetDoc")
            Return "ERROR: Cannot Find Root Node=WorkSheetDoc"
        Else
            ' Iterating an XmlNode walks its child nodes. An XML comment inside the root shows up
            ' here named "#comment" and is logged as an invalid node.
            For Each ItemNode As XmlNode In xNode
                ' Node names are matched case-insensitively. Unknown names are only logged, and
                ' processing carries on.
                ' Any node but a cell may change the current sheet, so the next cell fetches its sheet again.
                If ItemNode.Name.ToLower <> "cell" Then CurrentSheet = 0
                Select Case ItemNode.Name.ToLower
                    Case "application"
                        ' The text must match exactly, case included. The application node is
                        ' optional: if it is absent, no check is made.
                        If ItemNode.InnerText <> "ExcelMacro" Then
                            Call LogEntry(LogFile, "ERROR:  Invalid Application=" & ItemNode.InnerText)
                            Return "ERROR:  Invalid Application=" & ItemNode.InnerText
                        Else
                            Call LogEntry(LogFile, "Application Confirmed: " & ItemNode.InnerText)
                        End If
                    Case "excelfile"
                        ' Open the workbook, or add a new one. The workbook of an earlier excelfile node
                        ' is closed unsaved.
                        Call CloseExcel()
                        ' Each excelfile node starts a separate Excel instance.
                        oExcelApp = New Microsoft.Office.Interop.Excel.Application
                        Dim sFile As String = ItemNode.InnerText
                        ' Only the last excelfile node's path is remembered, so only that workbook
                        ' is saved at the end.
                        SourceFile = sFile
                        If System.IO.File.Exists(sFile) Then
                            ' The third argument opens the workbook read-only. That is why the
                            ' result is written with SaveAs to a work file and then copied over
                            ' the source, rather than saved in place.
                            oExcelWB = oExcelApp.Workbooks.Open(sFile, True, True)
                            Call LogEntry(LogFile, "Open Workbook=" & sFile)
                        Else
                            ' A missing file is not an error: a blank workbook is used instead,
                            ' and it is still saved to the given path at the end, which creates
                            ' the file.
                            oExcelWB = oExcelApp.Workbooks.Add()
                            Call LogEntry(LogFile, "Workbook not found=" & sFile)
                        End If

                    Case "worksheetsetting"
                        Call ProcessWorkSheetSetting(ItemNode, LogFile)

                    Case "excelworksheet"
                        Dim wsFound As Boolean = False
                        Dim sSheet As String = ItemNode.InnerText
                        ' Text of the form "number=name" renames by position: "2=Totals" renames
                        ' sheet 2 to Totals, first adding sheets if there are fewer than 2. If the
                        ' part before "=" is not numeric, as in "Q=1", the whole text is treated
                        ' as a sheet name.
                        Dim n As Integer = sSheet.IndexOf("=")
                        If n >= 0 Then
                            If IsNumeric(sSheet.Substring(0, n)) = True Then
                                Call RenameWorkSheet(CInt(sSheet.Substring(0, n)), sSheet.Substring(n + 1))
                                ' The log reads the name back from the sheet, so it shows the name
                                ' the sheet actually has.
                                Call LogEntry(LogFile, "WorkSheet " & sSheet.Substring(0, n) & " renamed to " & oExcelWS.Name)
                                ' Leaves the Select Case, so the name search below is skipped for
                                ' a positional rename.
                                Exit Select
                            End If
                        End If
                        ' The search compares each worksheet name with the whole node text. When
                        ' nothing matches, oExcelWS is left on the last sheet, but the Add below
                        ' replaces it.
                        For iSheet As Integer = 1 To oExcelWB.Worksheets.Count
                            oExcelWS = oExcelWB.Worksheets(iSheet)
                            If oExcelWS.Name = sSheet Then
                                Call LogEntry(LogFile, "Worksheet Found=" & sSheet)
                                wsFound = True
                                Exit For
                            End If
                        Next
                        If wsFound = False Then
                            ' Add puts the new sheet before the active one and returns it.
                            oExcelWS = oExcelWB.Sheets.Add()
                            oExcelWS.Name = sSheet
                            Call LogEntry(LogFile, "Worksheet Created=" & sSheet)
                        End If

                    Case "cell"
                        Call LogEntry(LogFile, "Processing Cell Entry")
                        Call ProcessCell(ItemNode, LogFile)
                    Case Else
                        Call LogEntry(LogFile, "Invalid Node=" & ItemNode.Name)
                End Select
            Next

            ' SourceFile stays empty when there is no excelfile node. In that case nothing is
            ' saved, and the "Completed" message still comes back, with an empty path.
            If SourceFile <> "" Then
                ' The extension is lowercased and reused so the work file keeps the source format:
                ' Book.XLSM gives ...\ExcelMacro\Work.xlsm.
                Dim sExt As String = IO.Path.GetExtension(SourceFile).ToLower
                ' The old work file is removed so that SaveAs finds no existing file at that path.
                If IO.File.Exists(WorkFile(sExt)) Then Kill(WorkFile(sExt))
                ' After SaveAs the open workbook refers to the work file, not the source. The workbook
                ' is closed and Excel quits before the files are touched on disk.
                oExcelWB.SaveAs(WorkFile(sExt))
                Call CloseExcel()
                ' File.Copy without the overwrite flag throws if the target exists, so the source
                ' is deleted first. If the copy then fails, the source is already gone and only
                ' the work file holds the result.
                If IO.File.Exists(SourceFile) Then Kill(SourceFile)
                System.IO.File.Copy(WorkFile(sExt), SourceFile)
            End If
        End If

        ' This point is also reached when no excelfile node was given, so the logged path can be
        ' empty.
        Call LogEntry(LogFile, "File Saved to " & SourceFile)
        Return "Completed. File Saved to " & SourceFile
    End Function

    ''' <summary>
    ''' Sheets are appended after the last one until the workbook has at least iSheet worksheets,
    ''' and then sheet iSheet is renamed. With 3 worksheets and iSheet 5, two sheets are added and
    ''' the fifth is renamed. An iSheet of 0 or less adds nothing and is passed straight to
    ''' Worksheets. The renamed sheet is left as oExcelWS.
    ''' </summary>
    Private Sub RenameWorkSheet(ByVal iSheet As Integer, ByVal NewName As String)
        Do Until iSheet <= oExcelWB.Worksheets.Count
            oExcelWB.Worksheets.Add(After:=oExcelWB.Sheets(oExcelWB.Sheets.Count))
        Loop
        oExcelWS = oExcelWB.Worksheets(iSheet)
        oExcelWS.Name = NewName
    End Sub

    ''' <summary>
    ''' Children are read in order, so a worksheetnumber must come before the worksheetname it
    ''' applies to. One setting node can hold several number and name pairs. The last number stays
    ''' in effect: a second name with no new number renames the same sheet again, and a non-numeric
    ''' number keeps the previous one.
    ''' </summary>
    Private Sub ProcessWorkSheetSetting(ByVal xNode As XmlNode, ByVal LogFile As String)
        Dim iSheet As Integer = 0
        For Each ItemNode As XmlNode In xNode
            Select Case ItemNode.Name.ToLower
                Case "worksheetnumber"
                    If IsNumeric(ItemNode.InnerText) Then
                        iSheet = CInt(ItemNode.InnerText)
                    End If
                Case "worksheetname"
                    ' A worksheetname that arrives before any valid number is skipped without
                    ' being logged.
                    If iSheet <> 0 Then
                        Call RenameWorkSheet(iSheet, ItemNode.InnerText)
                        Call LogEntry(LogFile, "WorkSheet " & iSheet.ToString & " renamed to " & ItemNode.InnerText)
                    End If
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Children are read in order, so worksheet, row and col must appear before the value or format
    ''' that uses them. All three start at 0 for every cell node, so each cell must give its own
    ''' sheet number even when it is the same as the last one; CurrentSheet only avoids fetching
    ''' that sheet again. Row and col may change partway through a node, and later value or format
    ''' children then apply to the new position.
    ''' </summary>
    Private Sub ProcessCell(ByVal xNode As XmlNode, ByVal LogFile As String)
        Dim row As Integer = 0
        Dim col As Integer = 0
        Dim iSheet As Integer = 0
        For Each ItemNode As XmlNode In xNode
            Select Case ItemNode.Name.ToLower
                Case "worksheet"
                    If IsNumeric(ItemNode.InnerText) Then
                        iSheet = CInt(ItemNode.InnerText)
                        ' CurrentSheet is a class field and persists across cell nodes. The sheet
                        ' is fetched again only when the number differs from the one last selected
                        ' here, or when another kind of node came in between.
                        If iSheet <> CurrentSheet Then
                            CurrentSheet = iSheet
                            ' This index is not extended the way RenameWorkSheet does, so the
                            ' sheet must already exist in the workbook.
                            oExcelWS = oExcelWB.Worksheets(iSheet)
                            Call LogEntry(LogFile, "Switching to Worksheet " & iSheet)
                        End If
                    End If
                Case "row"
                    If IsNumeric(ItemNode.InnerText) Then
                        row = CInt(ItemNode.InnerText)
                    End If
                Case "col"
                    If IsNumeric(ItemNode.InnerText) Then
                        col = CInt(ItemNode.InnerText)
                    End If
                Case "value"
                    ' If any of the three is still 0, the whole rest of the cell node is
                    ' abandoned, not just this child.
                    If row = 0 Or col = 0 Or iSheet = 0 Then Exit Sub
                    oExcelWS.Cells(row, col) = ItemNode.InnerText
                    Call LogEntry(LogFile, "Row=" & row.ToString & " Col=" & col.ToString & " Value=" & ItemNode.InnerText)
                Case "format"
                    If row = 0 Or col = 0 Or iSheet = 0 Then Exit Sub
                    Call LogEntry(LogFile, "Row=" & row.ToString & " Col=" & col.ToString & " Format=" & ItemNode.InnerText)
                    Call ProcessCellFormat(row, col, ItemNode.InnerText, LogFile)
            End Select
        Next

    End Sub

    ''' <summary>
    ''' The format string holds entries of the form name:value, separated by ";", for example
    ''' "bold;fontsize:12;backcolor:#FF0000". Each entry is split at its first colon only, so
    ''' "numberformat:hh:mm" gives the value "hh:mm". Because ";" separates entries, a number format
    ''' with several ";" sections cannot be passed through. Unknown names and empty entries are
    ''' ignored, and all entries act on the single cell at myrow, mycol.
    ''' </summary>
    Private Sub ProcessCellFormat(ByVal myrow As Integer, ByVal mycol As Integer, ByVal myFormatString As String, ByVal LogFile As String)
        Dim n As Integer
        Dim sName, sValue As String
        Dim myCell As Microsoft.Office.Interop.Excel.Range = oExcelWS.Cells(myrow, mycol)
        Dim Lst As String() = Split(myFormatString, ";")
        For Each sLine As String In Lst
            n = sLine.IndexOf(":")
            ' An entry with no colon is a bare name with an empty value, which is the form the
            ' on-only flags such as bold use.
            If n < 0 Then
                sName = sLine
                sValue = ""
            Else
                sName = sLine.Substring(0, n)
                sValue = sLine.Substring(n + 1)
            End If

            Select Case sName.ToLower
                Case "numberformat"
                    myCell.NumberFormat = sValue
                Case "fontname"
                    Call LogEntry(LogFile, "Changing Font Name from " & myCell.Font.Name.ToString & " to " & sValue)
                    myCell.Font.Name = sValue
                Case "fontstyle"
                    Call LogEntry(LogFile, "Changing Font Style from " & myCell.Font.FontStyle.ToString & " to " & sValue)
                    ' The style text is handed to Excel as it is, without checking.
                    myCell.Font.FontStyle = sValue
                Case "fontsize"
                    Call LogEntry(LogFile, "Changing Font Size from " & myCell.Font.Size.ToString & " to " & sValue)
                    myCell.Font.Size = sValue
                Case "fontcolor", "fontcolour"
                    Call LogEntry(LogFile, "Changing Font Color from " & myCell.Font.Color.ToString & " to " & sValue)
                    myCell.Font.Color = ColorWheel(sValue)
                Case "backcolor", "backcolour"
                    Call LogEntry(LogFile, "Changing Font Background Color from " & myCell.Interior.Color.ToString & " to " & sValue)
                    myCell.Interior.Color = ColorWheel(sValue)
                ' These flags ignore any value and only switch the style on: "bold:false" still
                ' makes the cell bold.
                Case "bold"
                    Call LogEntry(LogFile, "Setting Cell to BOLD")
                    myCell.Font.Bold = True
                Case "italic"
                    Call LogEntry(LogFile, "Setting Cell to ITALIC")
                    myCell.Font.Italic = True
                Case "underline"
                    Call LogEntry(LogFile, "Setting Cell to UNDERLINE")
                    myCell.Font.Underline = Microsoft.Office.Interop.Excel.XlUnderlineStyle.xlUnderlineStyleSingle
                Case "superscript"
                    Call LogEntry(LogFile, "Setting Cell to SUPERSCRIPT")
                    myCell.Font.Superscript = True
                Case "subscript"
                    Call LogEntry(LogFile, "Setting Cell to SUBSCRIPT")
                    myCell.Font.Subscript = True
                Case "strikethrough"
                    Call LogEntry(LogFile, "Setting Cell to STRIKETHROUGH")
                    myCell.Font.Strikethrough = True
                Case "columnwidth"
                    Call LogEntry(LogFile, "Changing Column Width from " & myCell.EntireColumn.ColumnWidth.ToString & " to " & sValue)
                    ' Column width and row height change the whole column or row, not just this
                    ' cell.
                    myCell.EntireColumn.ColumnWidth = sValue
                Case "rowheight"
                    Call LogEntry(LogFile, "Changing Row Height from " & myCell.EntireRow.RowHeight.ToString & " to " & sValue)
                    myCell.EntireRow.RowHeight = sValue
                Case "horizontalalignment"
                    Call LogEntry(LogFile, "Changing Vorizontal Alignment from " & myCell.HorizontalAlignment.ToString & " to " & sValue)
                    ' Alignment words go through ExcelConstant, which is case-sensitive. An
                    ' unrecognized word becomes -1.
                    myCell.HorizontalAlignment = ExcelConstant(sValue)
                Case "verticalalignment"
                    Call LogEntry(LogFile, "Changing Vertical Alignment from " & myCell.VerticalAlignment.ToString & " to " & sValue)
                    myCell.VerticalAlignment = ExcelConstant(sValue)
                Case "borderlinestyle"
                    ' The line style uses the same word mapping as alignment, and border colour
                    ' uses ColorWheel.
                    myCell.Borders.LineStyle = ExcelConstant(sValue)
                Case "borderlinecolor"
                    myCell.Borders.Color = ColorWheel(sValue)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Turns a 1-based row and column into an A1-style reference, and returns an empty string when
    ''' either is 0. Example: (5, 3) gives "C5". For (1, 28), col1 = 27 \ 26 = 1 and col2 = 28 - 26
    ''' = 2, which gives "AB1". For (1, 52), col1 = 51 \ 26 = 1 and col2 = 26, which gives "AZ1". At
    ''' most two letters are produced.
    ''' </summary>
    Private Function CellRef(ByVal Row As Integer, ByVal Col As Integer) As String
        If Row = 0 Or Col = 0 Then Return ""
        If Col <= 26 Then
            Return Chr(Col + 64) & Row.ToString
        End If

        Dim col1, col2 As Integer
        col1 = (Col - 1) \ 26
        col2 = Col - (col1 * 26)

        Return Chr(col1 + 64) & Chr(col2 + 64) & Row.ToString

    End Function


    ''' <summary>
    ''' Accepts three forms. A numeric string is returned as its integer value. A "#" prefix is read
    ''' as hexadecimal, so "#FF0000" gives 16711680. Any other text is matched in lowercase against
    ''' the System.Drawing named colours and converted with ColorTranslator.ToOle. The numeric and
    ''' hex forms are passed to Excel unchanged, with no conversion.
    ''' </summary>
    Private Function ColorWheel(ByVal ColorValue As String) As Long
        If IsNumeric(ColorValue) Then Return CInt(ColorValue)
        If ColorValue.StartsWith("#") Then Return Int64.Parse(ColorValue.Substring(1), System.Globalization.NumberStyles.HexNumber)

        Select Case ColorValue.ToLower
            Case "aliceblue" : Return ColorTranslator.ToOle(Color.AliceBlue)
            Case "antiquewhite" : Return ColorTranslator.ToOle(Color.AntiqueWhite)
            Case "aqua" : Return ColorTranslator.ToOle(Color.Aqua)
            Case "aquamarine" : Return ColorTranslator.ToOle(Color.Aquamarine)
            Case "azure" : Return ColorTranslator.ToOle(Color.Azure)
            Case "beige" : Return ColorTranslator.ToOle(Color.Beige)
            Case "bisque" : Return ColorTranslator.ToOle(Color.Bisque)
            Case "black" : Return ColorTranslator.ToOle(Color.Black)
            Case "blanchedalmond" : Return ColorTranslator.ToOle(Color.BlanchedAlmond)
            Case "blue" : Return ColorTranslator.ToOle(Color.Blue)
            Case "blueviolet" : Return ColorTranslator.ToOle(Color.BlueViolet)
            Case "cadetblue" : Return ColorTranslator.ToOle(Color.CadetBlue)
            Case "chartreuse" : Return ColorTranslator.ToOle(Color.Chartreuse)
            Case "chocolate" : Return ColorTranslator.ToOle(Color.Chocolate)
            Case "coral" : Return ColorTranslator.ToOle(Color.Coral)
            Case "cornflowerblue" : Return ColorTranslator.ToOle(Color.CornflowerBlue)
            Case "cornsilk" : Return ColorTranslator.ToOle(Color.Cornsilk)
            Case "crimson" : Return ColorTranslator.ToOle(Color.Crimson)
            Case "cyan" : Return ColorTranslator.ToOle(Color.Cyan)
            Case "darkblue" : Return ColorTranslator.ToOle(Color.DarkBlue)
            Case "darkcyan" : Return ColorTranslator.ToOle(Color.DarkCyan)
            Case "darkgoldenrod" : Return ColorTranslator.ToOle(Color.DarkGoldenrod)
            Case "darkgray" : Return ColorTranslator.ToOle(Color.DarkGray)
            Case "darkgreen" : Return ColorTranslator.ToOle(Color.DarkGreen)
            Case "darkkhaki" : Return ColorTranslator.ToOle(Color.DarkKhaki)
            ' Some cases accept two spellings, and each pair maps to the same colour.
            Case "darkmegenta", "darkmagenta" : Return ColorTranslator.ToOle(Color.DarkMagenta)
            Case "darkolivegreen" : Return ColorTranslator.ToOle(Color.DarkOliveGreen)
            Case "darkorange" : Return ColorTranslator.ToOle(Color.DarkOrange)
            Case "darkorchid" : Return ColorTranslator.ToOle(Color.DarkOrchid)
            Case "darkred" : Return ColorTranslator.ToOle(Color.DarkRed)
            Case "darksalmon" : Return ColorTranslator.ToOle(Color.DarkSalmon)
            Case "darkseagreen" : Return ColorTranslator.ToOle(Color.DarkSeaGreen)
            Case "darkslateblue" : Return ColorTranslator.ToOle(Color.DarkSlateBlue)
            Case "darkslategray" : Return ColorTranslator.ToOle(Color.DarkSlateGray)
            Case "darkturquoise" : Return ColorTranslator.ToOle(Color.DarkTurquoise)
            Case "darkviolet" : Return ColorTranslator.ToOle(Color.DarkViolet)
            Case "deeppink" : Return ColorTranslator.ToOle(Color.DeepPink)
            Case "deepskyblue" : Return ColorTranslator.ToOle(Color.DeepSkyBlue)
            Case "dimgray" : Return ColorTranslator.ToOle(Color.DimGray)
            Case "dodgerblue" : Return ColorTranslator.ToOle(Color.DodgerBlue)
            Case "firebrick" : Return ColorTranslator.ToOle(Color.Firebrick)
            Case "floralwhite" : Return ColorTranslator.ToOle(Color.FloralWhite)
            Case "forestgreen" : Return ColorTranslator.ToOle(Color.ForestGreen)
            Case "fuchsia" : Return ColorTranslator.ToOle(Color.Fuchsia)
            Case "gainsboro" : Return ColorTranslator.ToOle(Color.Gainsboro)
            Case "ghostwhite" : Return ColorTranslator.ToOle(Color.GhostWhite)
            Case "gold" : Return ColorTranslator.ToOle(Color.Gold)
            Case "goldenrod" : Return ColorTranslator.ToOle(Color.Goldenrod)
            Case "gray" : Return ColorTranslator.ToOle(Color.Gray)
            Case "green" : Return ColorTranslator.ToOle(Color.Green)
            Case "greenyellow" : Return ColorTranslator.ToOle(Color.GreenYellow)
            Case "honeydew" : Return ColorTranslator.ToOle(Color.Honeydew)
            Case "hotpink" : Return ColorTranslator.ToOle(Color.HotPink)
            Case "indianred" : Return ColorTranslator.ToOle(Color.IndianRed)
            Case "indigo" : Return ColorTranslator.ToOle(Color.Indigo)
            Case "ivory" : Return ColorTranslator.ToOle(Color.Ivory)
            Case "khaki" : Return ColorTranslator.ToOle(Color.Khaki)
            Case "lavender" : Return ColorTranslator.ToOle(Color.Lavender)
            Case "lavenderblush" : Return ColorTranslator.ToOle(Color.LavenderBlush)
            Case "lawngreen" : Return ColorTranslator.ToOle(Color.LawnGreen)
            Case "lemocshiffon", "lemonchiffon" : Return ColorTranslator.ToOle(Color.LemonChiffon)
            Case "lightblue" : Return ColorTranslator.ToOle(Color.LightBlue)
            Case "lightcoral" : Return ColorTranslator.ToOle(Color.LightCoral)
            Case "lightcyan" : Return ColorTranslator.ToOle(Color.LightCyan)
            Case "lightgoldenrodyellow" : Return ColorTranslator.ToOle(Color.LightGoldenrodYellow)
            Case "lightgray" : Return ColorTranslator.ToOle(Color.LightGray)
            Case "lightgreen" : Return ColorTranslator.ToOle(Color.LightGreen)
            Case "lightpink" : Return ColorTranslator.ToOle(Color.LightPink)
            Case "lightsalmon" : Return ColorTranslator.ToOle(Color.LightSalmon)
            Case "lightseagreen" : Return ColorTranslator.ToOle(Color.LightSeaGreen)
            Case "lightskyblue" : Return ColorTranslator.ToOle(Color.LightSkyBlue)
            Case "lightslategray" : Return ColorTranslator.ToOle(Color.LightSlateGray)
            Case "lightsteelblue" : Return ColorTranslator.ToOle(Color.LightSteelBlue)
            Case "lightyellow" : Return ColorTranslator.ToOle(Color.LightYellow)
            Case "lime" : Return ColorTranslator.ToOle(Color.Lime)
            Case "limegreen" : Return ColorTranslator.ToOle(Color.LimeGreen)
            Case "linen" : Return ColorTranslator.ToOle(Color.Linen)
            Case "magenta" : Return ColorTranslator.ToOle(Color.Magenta)
            Case "maroon" : Return ColorTranslator.ToOle(Color.Maroon)
            Case "mediumaquamarine" : Return ColorTranslator.ToOle(Color.MediumAquamarine)
            Case "mediumblue" : Return ColorTranslator.ToOle(Color.MediumBlue)
            Case "mediumorchid" : Return ColorTranslator.ToOle(Color.MediumOrchid)
            Case "mediumpurple" : Return ColorTranslator.ToOle(Color.MediumPurple)
            Case "mediumseagreen" : Return ColorTranslator.ToOle(Color.MediumSeaGreen)
            Case "mediumslateblue" : Return ColorTranslator.ToOle(Color.MediumSlateBlue)
            Case "mediumspringgreen" : Return ColorTranslator.ToOle(Color.MediumSpringGreen)
            Case "mediumturqoise", "mediumturquoise" : Return ColorTranslator.ToOle(Color.MediumTurquoise)
            Case "mediumvioletred" : Return ColorTranslator.ToOle(Color.MediumVioletRed)
            Case "midnightblue" : Return ColorTranslator.ToOle(Color.MidnightBlue)
            Case "mintcream" : Return ColorTranslator.ToOle(Color.MintCream)
            Case "mistyrose" : Return ColorTranslator.ToOle(Color.MistyRose)
            Case "moccasin" : Return ColorTranslator.ToOle(Color.Moccasin)
            Case "navajowhite" : Return ColorTranslator.ToOle(Color.NavajoWhite)
            Case "navy" : Return ColorTranslator.ToOle(Color.Navy)
            Case "oldlace" : Return ColorTranslator.ToOle(Color.OldLace)
            Case "olive" : Return ColorTranslator.ToOle(Color.Olive)
            Case "olivedrab" : Return ColorTranslator.ToOle(Color.OliveDrab)
            Case "orange" : Return ColorTranslator.ToOle(Color.Orange)
            Case "orangered" : Return ColorTranslator.ToOle(Color.OrangeRed)
            Case "orchid" : Return ColorTranslator.ToOle(Color.Orchid)
            Case "palegoldenrod" : Return ColorTranslator.ToOle(Color.PaleGoldenrod)
            Case "palegreen" : Return ColorTranslator.ToOle(Color.PaleGreen)
            Case "paleturquoise" : Return ColorTranslator.ToOle(Color.PaleTurquoise)
            Case "palevioletred" : Return ColorTranslator.ToOle(Color.PaleVioletRed)
            Case "papayawhip" : Return ColorTranslator.ToOle(Color.PapayaWhip)
            Case "peachpuff" : Return ColorTranslator.ToOle(Color.PeachPuff)
            Case "peru" : Return ColorTranslator.ToOle(Color.Peru)
            Case "pink" : Return ColorTranslator.ToOle(Color.Pink)
            Case "plum" : Return ColorTranslator.ToOle(Color.Plum)
            Case "powderblue" : Return ColorTranslator.ToOle(Color.PowderBlue)
            Case "purple" : Return ColorTranslator.ToOle(Color.Purple)
            Case "red" : Return ColorTranslator.ToOle(Color.Red)
            Case "rosybrown" : Return ColorTranslator.ToOle(Color.RosyBrown)
            Case "royalblue" : Return ColorTranslator.ToOle(Color.RoyalBlue)
            Case "saddlebrown" : Return ColorTranslator.ToOle(Color.SaddleBrown)
            Case "salmon" : Return ColorTranslator.ToOle(Color.Salmon)
            Case "sandybrown" : Return ColorTranslator.ToOle(Color.SandyBrown)
            Case "seagreen" : Return ColorTranslator.ToOle(Color.SeaGreen)
            Case "seashell" : Return ColorTranslator.ToOle(Color.SeaShell)
            Case "sienna" : Return ColorTranslator.ToOle(Color.Sienna)
            Case "silver" : Return ColorTranslator.ToOle(Color.Silver)
            Case "skyblue" : Return ColorTranslator.ToOle(Color.SkyBlue)
            Case "slateblue" : Return ColorTranslator.ToOle(Color.SlateBlue)
            Case "slategray" : Return ColorTranslator.ToOle(Color.SlateGray)
            Case "snow" : Return ColorTranslator.ToOle(Color.Snow)
            Case "springgreen" : Return ColorTranslator.ToOle(Color.SpringGreen)
            Case "steelblue" : Return ColorTranslator.ToOle(Color.SteelBlue)
            Case "tan" : Return ColorTranslator.ToOle(Color.Tan)
            Case "teal" : Return ColorTranslator.ToOle(Color.Teal)
            Case "thistle" : Return ColorTranslator.ToOle(Color.Thistle)
            Case "tomato" : Return ColorTranslator.ToOle(Color.Tomato)
            Case "transparent" : Return ColorTranslator.ToOle(Color.Transparent)
            Case "turquiose", "turquoise" : Return ColorTranslator.ToOle(Color.Turquoise)
            Case "violet" : Return ColorTranslator.ToOle(Color.Violet)
            Case "wheat" : Return ColorTranslator.ToOle(Color.Wheat)
            Case "white" : Return ColorTranslator.ToOle(Color.White)
            Case "whitesmoke" : Return ColorTranslator.ToOle(Color.WhiteSmoke)
            Case "yellow" : Return ColorTranslator.ToOle(Color.Yellow)
            Case "yellowgreen" : Return ColorTranslator.ToOle(Color.YellowGreen)
            ' An unknown colour name gives black rather than an error, so a bad name in the
            ' control file shows up only as black text or fill.
            Case Else : Return ColorTranslator.ToOle(Color.Black)
        End Select
    End Function


    ''' <summary>
    ''' Maps alignment and line-style words to the numeric values Excel expects. Matching is
    ''' case-sensitive: only "left" also accepts a capital, so "Center" falls through to -1.
    ''' </summary>
    Private Function ExcelConstant(ByVal FormValue As String) As Integer
        Select Case FormValue
            Case "Left", "left" : Return -4131
            Case "right" : Return -4152
            Case "bottom" : Return -4107
            Case "center" : Return -4108
            Case "distributed" : Return -4117
            Case "justify" : Return -4130
            Case "top" : Return -4160
            Case "single" : Return 2
            Case Else : Return -1
        End Select
    End Function

    ''' <summary>
    ''' Closes the workbook without saving it again, and quits Excel.
    ''' </summary>
    Private Sub CloseExcel()
        ' Close(False) discards unsaved changes; a completed run has already saved through SaveAs.
        ' The Nothing checks let this run safely before any excelfile node. Clearing the fields
        ' lets the second call, made from LoadControlFile's Finally after ProcessControlFile has
        ' already closed Excel, do nothing.
        If oExcelWB IsNot Nothing Then oExcelWB.Close(False)
        If oExcelApp IsNot Nothing Then oExcelApp.Quit()
        oExcelWS = Nothing
        oExcelWB = Nothing
        oExcelApp = Nothing
    End Sub

    ''' <summary>
    ''' AppendAllText creates the file if it does not exist. Each line starts with a timestamp of
    ''' day, short month name, year and 24-hour time to the minute, with no seconds.
    ''' </summary>
    Public Sub LogEntry(ByVal LogFile As String, ByVal NewText As String)
        File.AppendAllText(LogFile, Now.ToString("dd-MMM-yyyy HH:mm ") & NewText & vbCrLf)
    End Sub
    ''' <summary>
    ''' Used when the log file cannot be prepared. If the event log write throws, the message goes
    ''' instead to EventError.log, a relative path resolved against the current working directory.
    ''' </summary>
    Public Sub WriteEventError(ByVal sApp As String, ByVal sMessage As String)
        ' Create an EventLog instance and assign its source.
        Dim myLog As EventLog = New EventLog("Application")
        myLog.Source = sApp
        ' Write an error entry to the event log.
        Try
            myLog.WriteEntry(sMessage, EventLogEntryType.Error)
        Catch ex As Exception
            File.AppendAllText("EventError.log", "Error writing to Windows Event log. " & ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' The all-users application data folder; the work folder and work file are built under it.
    ''' </summary>
    Public Function PublicDataFolder() As String
        Return System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
    End Function

    ''' <summary>
    ''' One fixed file name is used for each extension, so every run overwrites the same Work file:
    ''' WorkFile(".xls") gives &lt;common data&gt;\ExcelMacro\Work.xls.
    ''' </summary>
    Public Function WorkFile(Optional ByVal sExt As String = "") As String
        ' The work file takes the source's extension (.xlsx if it has none), so the workbook keeps its format.
        Return PublicDataFolder() & "\ExcelMacro\Work" & If(sExt = "", ".xlsx", sExt)
    End Function

End Class
