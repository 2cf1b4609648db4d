''' <summary>
''' A Windows form that runs ProcessMacro on a control file chosen by the user, and remembers that
''' file's path and the window's position in the current user's registry. On load, it reads the
''' stored path into the text box and then restores the Top and Left position. The path is written
''' as soon as Browse confirms a file. Position is written only when the form closes.
''' </summary>
Public Class frmExcelMacro
    Dim oSystem As New CRUFLExport64.MySystem

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Application.Exit()
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim OpenDlg As New OpenFileDialog

        ' An empty box leaves the dialog in its own default folder.
        If txtFileName.Text <> "" Then
            OpenDlg.InitialDirectory = IO.Path.GetDirectoryName(txtFileName.Text)
        End If
        OpenDlg.Filter = "Excel Macro Files|*.xma|All Files|*.*"

        If OpenDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtFileName.Text = OpenDlg.FileName
            ' Closing the form saves nothing but the position, so storing here is what lets the
            ' Load handler show this path next run.
            Call oSystem.SetUserReg("HKEY_CURRENT_USER\Software\AlraTro\ExcelMacro\System", "ControlFile", txtFileName.Text)
        End If
    End Sub

    Private Sub frmExcelMacro_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Call SaveFormSettings()
    End Sub

    Private Sub frmExcelMacro_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        txtFileName.Text = oSystem.GetUserReg("HKEY_CURRENT_USER\Software\AlraTro\ExcelMacro\System", "ControlFile")
        Call LoadFormSettings()
    End Sub

    Private Sub btnProcessNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProcessNow.Click
        ' Whatever is in the box, typed or browsed, is passed unchanged.
        Call ProcessMacro(txtFileName.Text, False)
    End Sub

    Private Sub LoadFormSettings()
        Dim s As String

        s = oSystem.GetUserReg("Software\AlraTro\ExcelMaco\Forms\MainForm", "Top")
        ' Empty means no value is stored yet, as on a first run, so the designer position stays.
        If s <> "" Then
            Me.Top = CInt(s)
        End If

        s = oSystem.GetUserReg("Software\AlraTro\ExcelMaco\Forms\MainForm", "Left")
        If s <> "" Then
            Me.Left = CInt(s)
        End If

    End Sub

    Private Sub SaveFormSettings()
        ' Must use the same key as LoadFormSettings, or the saved position is never read back. A
        ' minimized or maximized window keeps the position it is restored to.
        Dim Place As Rectangle = If(Me.WindowState = FormWindowState.Normal, Me.Bounds, Me.RestoreBounds)
        ' For example, a Top of 120 is stored as "120" and turned back into 120 by CInt on the
        ' next load.
        oSystem.SetUserReg("Software\AlraTro\ExcelMaco\Forms\MainForm", "Top", Place.Top.ToString)
        oSystem.SetUserReg("Software\AlraTro\ExcelMaco\Forms\MainForm", "Left", Place.Left.ToString)
    End Sub
End Class
