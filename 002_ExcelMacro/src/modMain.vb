''' <summary>
''' The start. Given a control file path as its first argument, the program applies that file
''' silently and ends; without one it opens the window.
''' </summary>
Module modMain
    Sub Main(ByVal Args() As String)
        If Args.Length > 0 Then
            Call ProcessMacro(Args(0), True)
        Else
            Application.EnableVisualStyles()
            Application.Run(New frmExcelMacro)
        End If
    End Sub

    Public Function ProcessMacro(ByVal FileName As String, ByVal Silent As Boolean) As String
        Dim Macro As New clsMacro
        Dim sResult As String = Macro.LoadControlFile(FileName)
        If Not Silent Then MsgBox(sResult, MsgBoxStyle.Information, "ExcelMacro")
        Return sResult
    End Function
End Module
