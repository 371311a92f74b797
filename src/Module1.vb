Module Module1
    ' The main window, which FrmMain2 shows its progress on.
    Public MainWindow As FrmMain
    ' Cleared by Stop: the engine that is paging stops after the page in hand.
    Public RunFlg As Boolean
    Public SysDb As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=searchTOP.mdb"

    Public Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New FrmMain)
    End Sub

    ' Waits the given seconds while clicks and timers go on running.
    Public Sub Delay(ByVal seconds As Double)
        Dim till As Date = Now.AddSeconds(seconds)
        Do While Now < till
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ' Runs a command line hidden and waits for it to end.
    Public Sub DoCmd(ByVal command As String)
        Shell(command, AppWinStyle.Hide, True)
    End Sub

    ' Dials the connection.
    Public Sub Dial(ByVal name As String, ByVal id As String, ByVal pwd As String)
        DoCmd("rasdial " & name & " " & id & " " & pwd)
    End Sub

    ' Hangs the connection up.
    Public Sub HangUp(ByVal name As String, ByVal id As String, ByVal pwd As String)
        DoCmd("rasdial " & name & " /disconnect")
    End Sub

    ' The text between the first startTag and the endTag after it, with the tags when keepTags is
    ' True; "" when either is missing. compare is InStr's compare mode, -1 for the default.
    Public Function strSplitStartEnd(ByVal text As String, ByVal startTag As String, ByVal endTag As String, ByVal keepTags As Boolean, ByVal compare As Integer) As String
        Dim mode As CompareMethod = If(compare = -1, CompareMethod.Binary, CType(compare, CompareMethod))
        Dim first As Integer = InStr(1, text, startTag, mode)
        If first = 0 Then Return ""
        Dim last As Integer = InStr(first + Len(startTag), text, endTag, mode)
        If last = 0 Then Return ""
        If keepTags Then Return Mid(text, first, last + Len(endTag) - first)
        Return Mid(text, first + Len(startTag), last - first - Len(startTag))
    End Function
End Module
