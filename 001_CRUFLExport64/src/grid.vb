' Holds a two-dimensional table of strings in memory and writes it to a delimited text file, one
' line per row. Clear sizes and blanks the table and records its bounds, LoadValue fills cells one
' at a time, and Save checks the license and then joins each row with the separator. Both later
' methods work within the bounds that Clear recorded.
Imports System.IO
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.Guid("16C4284C-8867-4FB5-9111-1CE1D9EA2F83"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
Public Class Grid
    Implements AlraTroInterfaces.iGrid
    ''' <summary>
    ''' Upper bounds are inclusive, so this array holds 2 x 2 cells until Clear resizes it. GridRows
    ''' and GridCols are the highest indexes in use; before any Clear both are 0, so only cell (0,
    ''' 0) is written.
    ''' </summary>
    Dim sGrid(1, 1) As String
    Dim GridRows As Integer
    Dim GridCols As Integer

    Public Function Clear(Rows As Integer, Cols As Integer) As String Implements AlraTroInterfaces.iGrid.Clear
        Dim r, c As Integer
        ReDim sGrid(Rows, Cols)
        For r = 0 To Rows
            For c = 0 To Cols
                sGrid(r, c) = ""
            Next
        Next
        GridRows = Rows
        GridCols = Cols
        Return "Grid Created (" & Rows.ToString & " x " & Cols.ToString & ")"
    End Function
    Public Function LoadValue(Row As Integer, Col As Integer, NewValue As String, Delimiter As String) As String Implements AlraTroInterfaces.iGrid.LoadValue
        If Row > GridRows Or Row < 0 Then
            Return "Row number (" & Row & ") must be less than" & GridRows
        End If
        If Col > GridCols Or Col < 0 Then
            Return "Column number (" & Col & ") must be less than" & GridCols
        End If
        If Delimiter <> "" Then
            ' Wrapping lets a caller quote a field: with a double-quote delimiter, the value a,b
            ' is stored as "a,b", so a separator inside it stays part of one cell.
            sGrid(Row, Col) = Delimiter & NewValue & Delimiter
        Else
            sGrid(Row, Col) = NewValue
        End If
        Return NewValue
    End Function
    Public Function Save(Filename As String, Separator As String, LicenseCode As String) As String Implements AlraTroInterfaces.iGrid.Save
        Dim r As Integer
        Dim c As Integer
        Dim LineOut As String
        Dim LicenseStatus As String
        LicenseStatus = LicenseType(LicenseCode)

        Try
            If LicenseStatus = "Invalid" Then
                Return "ERROR: Invalid License"
            End If
            ' A Trial status caps the highest written index at 10, giving at most 11 rows and 11
            ' columns, and the cap stays in the fields until the next Clear.
            If LicenseStatus = "Trial" Then
                If GridCols > 10 Then GridCols = 10
                If GridRows > 10 Then GridRows = 10
            End If
            Dim sOut(GridRows) As String
            If Filename = "" Then
                Return "ERROR: No filename specified"
            End If
            If File.Exists(Filename) Then File.Delete(Filename)
            For r = 0 To GridRows
                LineOut = sGrid(r, 0)
                If GridCols > 0 Then
                    For c = 1 To GridCols
                        ' With three columns and a comma separator, cells a, b and c give the line
                        ' a,b,c; cells never set are Nothing and join as empty text.
                        LineOut = LineOut & Separator & sGrid(r, c)
                    Next
                End If
                sOut(r) = LineOut
            Next
            File.WriteAllLines(Filename, sOut)
            Return "Saved to " & Filename
        Catch ex As Exception
            Return "ERROR:" & ex.Message
        End Try
    End Function
End Class
