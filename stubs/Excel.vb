' A stand-in for Excel's interop assembly (Microsoft.Office.Interop.Excel), which needs Excel itself.
' It holds only the members that ExcelMacro's clsMacro calls and hands the workbook work to ClosedXML,
' keeping Excel's ways where clsMacro relies on them. On Windows the real interop assembly takes its place.
Imports ClosedXML.Excel

Public Class Application
    Public ReadOnly Property Workbooks As New Workbooks
    Public Sub Quit()
        ' Nothing runs outside this process, so there is nothing to stop.
    End Sub
End Class

Public Class Workbooks
    ''' <summary>
    ''' The file is read into memory and never written in place, so UpdateLinks and ReadOnly change nothing here.
    ''' </summary>
    Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing) As Workbook
        Return New Workbook(New XLWorkbook(Filename))
    End Function
    ''' <summary>
    ''' A new workbook holds one sheet, Sheet1, as Excel's does.
    ''' </summary>
    Public Function Add() As Workbook
        Dim Book As New XLWorkbook
        Book.Worksheets.Add("Sheet1")
        Return New Workbook(Book)
    End Function
End Class

Public Class Workbook
    Private ReadOnly Book As XLWorkbook
    Friend Sub New(Book As XLWorkbook)
        Me.Book = Book
    End Sub
    Public ReadOnly Property Worksheets As Sheets
        Get
            Return New Sheets(Book)
        End Get
    End Property
    Public ReadOnly Property Sheets As Sheets
        Get
            Return New Sheets(Book)
        End Get
    End Property
    Public Sub SaveAs(Filename As String)
        Book.SaveAs(Filename)
    End Sub
    Public Sub Close(Optional SaveChanges As Object = Nothing)
        Book.Dispose()
    End Sub
End Class

''' <summary>
''' The sheets of a workbook, counted from 1.
''' </summary>
Public Class Sheets
    Private ReadOnly Book As XLWorkbook
    Friend Sub New(Book As XLWorkbook)
        Me.Book = Book
    End Sub
    Public ReadOnly Property Count As Integer
        Get
            Return Book.Worksheets.Count
        End Get
    End Property
    Default Public ReadOnly Property Item(Index As Integer) As Worksheet
        Get
            Return New Worksheet(Book.Worksheet(Index))
        End Get
    End Property
    ''' <summary>
    ''' As in Excel, the new sheet goes before Before, after After, or else before the active sheet,
    ''' and becomes the active sheet.
    ''' </summary>
    Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing) As Worksheet
        Dim Position As Integer
        If Before IsNot Nothing Then
            Position = CType(Before, Worksheet).Sheet.Position
        ElseIf After IsNot Nothing Then
            Position = CType(After, Worksheet).Sheet.Position + 1
        Else
            Position = Book.Worksheets.Where(Function(w) w.TabActive).DefaultIfEmpty(Book.Worksheet(1)).First.Position
        End If
        Dim No As Integer = 1
        Do While Book.Worksheets.Contains("Sheet" & No)
            No += 1
        Loop
        Dim NewSheet As IXLWorksheet = Book.Worksheets.Add("Sheet" & No, Position)
        For Each w As IXLWorksheet In Book.Worksheets
            w.TabActive = w Is NewSheet
        Next
        Return New Worksheet(NewSheet)
    End Function
End Class

Public Class Worksheet
    Friend ReadOnly Sheet As IXLWorksheet
    Friend Sub New(Sheet As IXLWorksheet)
        Me.Sheet = Sheet
    End Sub
    Public Property Name As String
        Get
            Return Sheet.Name
        End Get
        Set(value As String)
            Sheet.Name = value
        End Set
    End Property
    Public ReadOnly Property Cells As Range
        Get
            Return New Range(Sheet, 0, 0)
        End Get
    End Property
End Class

''' <summary>
''' One cell, or with Row 0 a whole column, or with Col 0 a whole row; Cells is the whole sheet.
''' Colours are Excel's BGR numbers, and alignments Excel's constants.
''' </summary>
Public Class Range
    Private ReadOnly Sheet As IXLWorksheet
    Private ReadOnly Row As Integer
    Private ReadOnly Col As Integer
    Private Shared ReadOnly Horizontal As New Dictionary(Of Integer, XLAlignmentHorizontalValues) From {
        {1, XLAlignmentHorizontalValues.General}, {-4131, XLAlignmentHorizontalValues.Left}, {-4108, XLAlignmentHorizontalValues.Center},
        {-4152, XLAlignmentHorizontalValues.Right}, {-4130, XLAlignmentHorizontalValues.Justify}, {-4117, XLAlignmentHorizontalValues.Distributed},
        {5, XLAlignmentHorizontalValues.Fill}, {7, XLAlignmentHorizontalValues.CenterContinuous}}
    Private Shared ReadOnly Vertical As New Dictionary(Of Integer, XLAlignmentVerticalValues) From {
        {-4160, XLAlignmentVerticalValues.Top}, {-4108, XLAlignmentVerticalValues.Center}, {-4107, XLAlignmentVerticalValues.Bottom},
        {-4130, XLAlignmentVerticalValues.Justify}, {-4117, XLAlignmentVerticalValues.Distributed}}

    Friend Sub New(Sheet As IXLWorksheet, Row As Integer, Col As Integer)
        Me.Sheet = Sheet
        Me.Row = Row
        Me.Col = Col
    End Sub
    Private ReadOnly Property Cell As IXLCell
        Get
            Return Sheet.Cell(Row, Col)
        End Get
    End Property
    ''' <summary>
    ''' The cell at RowIndex, ColumnIndex of the sheet. Setting it sets the cell's value; text that
    ''' reads as a number is stored as one, as in Excel.
    ''' </summary>
    Default Public Property Item(RowIndex As Integer, ColumnIndex As Integer) As Object
        Get
            Return New Range(Sheet, RowIndex, ColumnIndex)
        End Get
        Set(value As Object)
            Sheet.Cell(RowIndex, ColumnIndex).Value = value
        End Set
    End Property
    Public WriteOnly Property NumberFormat As String
        Set(value As String)
            Cell.Style.NumberFormat.Format = value
        End Set
    End Property
    Public ReadOnly Property Font As Font
        Get
            Return New Font(Cell)
        End Get
    End Property
    Public ReadOnly Property Interior As Interior
        Get
            Return New Interior(Cell)
        End Get
    End Property
    Public ReadOnly Property Borders As Borders
        Get
            Return New Borders(Cell)
        End Get
    End Property
    Public ReadOnly Property EntireColumn As Range
        Get
            Return New Range(Sheet, 0, Col)
        End Get
    End Property
    Public ReadOnly Property EntireRow As Range
        Get
            Return New Range(Sheet, Row, 0)
        End Get
    End Property
    Public Property ColumnWidth As Double
        Get
            Return Sheet.Column(Col).Width
        End Get
        Set(value As Double)
            Sheet.Column(Col).Width = value
        End Set
    End Property
    Public Property RowHeight As Double
        Get
            Return Sheet.Row(Row).Height
        End Get
        Set(value As Double)
            Sheet.Row(Row).Height = value
        End Set
    End Property
    ''' <summary>
    ''' A number that is not one of Excel's alignment constants is refused, as Excel refuses it.
    ''' </summary>
    Public Property HorizontalAlignment As Integer
        Get
            Return Horizontal.First(Function(p) p.Value = Cell.Style.Alignment.Horizontal).Key
        End Get
        Set(value As Integer)
            Cell.Style.Alignment.Horizontal = Horizontal(value)
        End Set
    End Property
    Public Property VerticalAlignment As Integer
        Get
            Return Vertical.First(Function(p) p.Value = Cell.Style.Alignment.Vertical).Key
        End Get
        Set(value As Integer)
            Cell.Style.Alignment.Vertical = Vertical(value)
        End Set
    End Property
End Class

Public Class Font
    Private ReadOnly Cell As IXLCell
    Friend Sub New(Cell As IXLCell)
        Me.Cell = Cell
    End Sub
    Public Property Name As String
        Get
            Return Cell.Style.Font.FontName
        End Get
        Set(value As String)
            Cell.Style.Font.FontName = value
        End Set
    End Property
    ''' <summary>
    ''' Excel's style words: Regular, Bold, Italic or Bold Italic.
    ''' </summary>
    Public Property FontStyle As String
        Get
            Dim s As String = Trim(If(Cell.Style.Font.Bold, "Bold ", "") & If(Cell.Style.Font.Italic, "Italic", ""))
            Return If(s = "", "Regular", s)
        End Get
        Set(value As String)
            Cell.Style.Font.Bold = value.ToLower.Contains("bold")
            Cell.Style.Font.Italic = value.ToLower.Contains("italic")
        End Set
    End Property
    Public Property Size As Double
        Get
            Return Cell.Style.Font.FontSize
        End Get
        Set(value As Double)
            Cell.Style.Font.FontSize = value
        End Set
    End Property
    Public Property Color As Long
        Get
            Return ToBgr(Cell.Style.Font.FontColor, 0)
        End Get
        Set(value As Long)
            Cell.Style.Font.FontColor = FromBgr(value)
        End Set
    End Property
    Public WriteOnly Property Bold As Boolean
        Set(value As Boolean)
            Cell.Style.Font.Bold = value
        End Set
    End Property
    Public WriteOnly Property Italic As Boolean
        Set(value As Boolean)
            Cell.Style.Font.Italic = value
        End Set
    End Property
    Public WriteOnly Property Underline As XlUnderlineStyle
        Set(value As XlUnderlineStyle)
            Cell.Style.Font.Underline = If(value = XlUnderlineStyle.xlUnderlineStyleSingle, XLFontUnderlineValues.Single, XLFontUnderlineValues.None)
        End Set
    End Property
    Public WriteOnly Property Superscript As Boolean
        Set(value As Boolean)
            Cell.Style.Font.VerticalAlignment = If(value, XLFontVerticalTextAlignmentValues.Superscript, XLFontVerticalTextAlignmentValues.Baseline)
        End Set
    End Property
    Public WriteOnly Property Subscript As Boolean
        Set(value As Boolean)
            Cell.Style.Font.VerticalAlignment = If(value, XLFontVerticalTextAlignmentValues.Subscript, XLFontVerticalTextAlignmentValues.Baseline)
        End Set
    End Property
    Public WriteOnly Property Strikethrough As Boolean
        Set(value As Boolean)
            Cell.Style.Font.Strikethrough = value
        End Set
    End Property
End Class

Public Class Interior
    Private ReadOnly Cell As IXLCell
    Friend Sub New(Cell As IXLCell)
        Me.Cell = Cell
    End Sub
    ''' <summary>
    ''' A cell with no fill reads as white, as in Excel.
    ''' </summary>
    Public Property Color As Long
        Get
            Return ToBgr(Cell.Style.Fill.BackgroundColor, 16777215)
        End Get
        Set(value As Long)
            Cell.Style.Fill.BackgroundColor = FromBgr(value)
        End Set
    End Property
End Class

Public Class Borders
    Private ReadOnly Cell As IXLCell
    Friend Sub New(Cell As IXLCell)
        Me.Cell = Cell
    End Sub
    ''' <summary>
    ''' Excel's line style number: -4142 (none) clears the border round the cell, any other draws a thin line.
    ''' </summary>
    Public WriteOnly Property LineStyle As Integer
        Set(value As Integer)
            Cell.Style.Border.OutsideBorder = If(value = -4142, XLBorderStyleValues.None, XLBorderStyleValues.Thin)
        End Set
    End Property
    Public WriteOnly Property Color As Long
        Set(value As Long)
            Cell.Style.Border.OutsideBorderColor = FromBgr(value)
        End Set
    End Property
End Class

Public Enum XlUnderlineStyle
    xlUnderlineStyleSingle = 2
End Enum

Friend Module Colours
    Public Function FromBgr(Bgr As Long) As XLColor
        Return XLColor.FromColor(System.Drawing.ColorTranslator.FromOle(CInt(Bgr)))
    End Function
    ''' <summary>
    ''' A theme or indexed colour has no fixed number here, so it reads as Unset.
    ''' </summary>
    Public Function ToBgr(Colour As XLColor, Unset As Long) As Long
        If Colour.ColorType <> XLColorType.Color Then Return Unset
        Return System.Drawing.ColorTranslator.ToOle(Colour.Color)
    End Function
End Module
