<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMain2
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.LinkName = New System.Windows.Forms.TextBox
        Me.ID = New System.Windows.Forms.TextBox
        Me.PWD = New System.Windows.Forms.TextBox
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Furl = New System.Windows.Forms.TextBox
        Me.cmdRun = New System.Windows.Forms.Button
        Me.cmdStop = New System.Windows.Forms.Button
        Me.PBar = New System.Windows.Forms.ProgressBar
        Me.Lst = New System.Windows.Forms.ListBox
        Me.TabControl2 = New System.Windows.Forms.TabControl
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.web = New WebBrowser
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.html = New System.Windows.Forms.TextBox
        '
        'LinkName, ID, PWD: the dial-up connection's name, account and password
        '
        Me.LinkName.Location = New System.Drawing.Point(8, 8)
        Me.LinkName.Size = New System.Drawing.Size(120, 22)
        Me.ID.Location = New System.Drawing.Point(136, 8)
        Me.ID.Size = New System.Drawing.Size(120, 22)
        Me.PWD.Location = New System.Drawing.Point(264, 8)
        Me.PWD.Size = New System.Drawing.Size(120, 22)
        Me.PWD.PasswordChar = "*"c
        '
        'TextBox1: the count of extra browser tabs
        '
        Me.TextBox1.Location = New System.Drawing.Point(392, 8)
        Me.TextBox1.Size = New System.Drawing.Size(40, 22)
        Me.TextBox1.Text = "0"
        Me.Furl.Location = New System.Drawing.Point(440, 8)
        Me.Furl.Size = New System.Drawing.Size(200, 22)
        Me.cmdRun.Location = New System.Drawing.Point(648, 6)
        Me.cmdRun.Size = New System.Drawing.Size(80, 26)
        Me.cmdRun.Text = "執行"
        Me.cmdStop.Location = New System.Drawing.Point(736, 6)
        Me.cmdStop.Size = New System.Drawing.Size(80, 26)
        Me.cmdStop.Text = "停止"
        Me.cmdStop.Enabled = False
        Me.PBar.Location = New System.Drawing.Point(8, 38)
        Me.PBar.Size = New System.Drawing.Size(808, 16)
        Me.Lst.Location = New System.Drawing.Point(8, 62)
        Me.Lst.Size = New System.Drawing.Size(300, 500)
        Me.Lst.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
        '
        'TabControl2: the browser that every engine drives, and the fetched keyword list
        '
        Me.TabControl2.Controls.Add(Me.TabPage3)
        Me.TabControl2.Controls.Add(Me.TabPage4)
        Me.TabControl2.Location = New System.Drawing.Point(316, 62)
        Me.TabControl2.Size = New System.Drawing.Size(500, 500)
        Me.TabControl2.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Me.TabPage3.Controls.Add(Me.web)
        Me.TabPage3.Text = "瀏覽器"
        Me.web.Dock = DockStyle.Fill
        Me.TabPage4.Controls.Add(Me.html)
        Me.TabPage4.Text = "關鍵字資料"
        Me.html.Dock = DockStyle.Fill
        Me.html.Multiline = True
        Me.html.ReadOnly = True
        Me.html.ScrollBars = ScrollBars.Both
        '
        'FrmMain2
        '
        Me.ClientSize = New System.Drawing.Size(824, 570)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.LinkName, Me.ID, Me.PWD, Me.TextBox1, Me.Furl, Me.cmdRun, Me.cmdStop, Me.PBar, Me.Lst, Me.TabControl2})
        Me.Text = "關鍵字排名搜尋"
    End Sub
    Friend WithEvents LinkName As System.Windows.Forms.TextBox
    Friend WithEvents ID As System.Windows.Forms.TextBox
    Friend WithEvents PWD As System.Windows.Forms.TextBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Furl As System.Windows.Forms.TextBox
    Friend WithEvents cmdRun As System.Windows.Forms.Button
    Friend WithEvents cmdStop As System.Windows.Forms.Button
    Friend WithEvents PBar As System.Windows.Forms.ProgressBar
    Friend WithEvents Lst As System.Windows.Forms.ListBox
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents web As WebBrowser
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents html As System.Windows.Forms.TextBox
End Class
