Public Class FrmMain

    ' Opens the keyword search window inside the main window.
    Private Sub FrmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim child As New FrmMain2
        child.MdiParent = Me
        child.WindowState = FormWindowState.Maximized
        child.Show()
    End Sub
End Class
