''' <summary>
''' Uses CRUFLExport64 as a report does: the same sales figures saved as a .csv by Grid, and as an
''' ExcelMacro control file by Excel. The output folder is the first argument.
''' </summary>
Module Example
    Sub Main(ByVal Args() As String)
        Dim sDir As String = Args(0)
        Dim Sales(,) As String = {{"Region", "Total"}, {"North", "1250.5"}, {"South", "980"}}
        Dim g As New CRUFLExport64.Grid
        Dim x As New CRUFLExport64.Excel
        Console.WriteLine(g.Clear(2, 1))
        Console.WriteLine(x.Clear(3, 2, 1))
        Console.WriteLine(x.SetWorkSheetName(1, "Sales"))
        For r As Integer = 0 To 2
            For c As Integer = 0 To 1
                g.LoadValue(r, c, Sales(r, c), "")
                x.SaveValue(r + 1, c + 1, 1, Sales(r, c))
            Next
        Next
        ' SaveValue makes a cell the current one, which SaveSetting formats.
        x.SaveValue(1, 1, 1, "Region")
        x.SaveSetting("bold", "")
        x.SaveSetting("backcolor", "lightgray")
        Console.WriteLine(x.CopyFormat(1, 1, 1, 1, 2, 1, 2, 1))
        x.SaveValue(2, 2, 1, "1250.5")
        x.SaveSetting("numberformat", "#,##0.00")
        Console.WriteLine(x.CopyFormat(2, 2, 1, 3, 2, 3, 2, 1))
        Console.WriteLine(g.Save(sDir & "sales.csv", ",", ""))
        Console.WriteLine(x.SaveFile(sDir & "sales.xma", sDir & "sales.xlsx", ""))
    End Sub
End Module
