' Stand-in for the admin server (rankadmin.example/webadmin/...php) and for the five search
' engines, which are outside servers. The program reaches it through http_proxy, so each request
' keeps its own host. The admin part serves the keyword records of a data file and stores the
' ranks posted back, in memory; the engines search a corpus file, ten results a page, each in
' its engine's page shape.
Imports System.Collections.Specialized
Imports System.Net
Imports System.Web

Public Module StubServer
    ' The keyword records, each field as <tag>value</tag>.
    Public ReadOnly Records As New List(Of String)
    ' The documents searched: url, title, text.
    Private Corpus As New List(Of String())
    Private Listener As HttpListener

    ' Arguments: port, keyword records file (a record a line), corpus file (url, title and text
    ' a line, tab separated).
    Sub Main(ByVal args() As String)
        Start(CInt(args(0)), args(1), args(2))
        Console.WriteLine("stand-in server on port " & args(0))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ' Loads the files and, the first time, starts answering on the port.
    Public Sub Start(ByVal port As Integer, ByVal recordsFile As String, ByVal corpusFile As String)
        SyncLock Records
            Records.Clear()
            Records.AddRange(IO.File.ReadAllLines(recordsFile).Where(Function(l) l.Trim <> ""))
        End SyncLock
        Corpus = IO.File.ReadAllLines(corpusFile).Where(Function(l) l.Trim <> "").Select(Function(l) l.Split(ControlChars.Tab)).ToList
        If Listener IsNot Nothing Then Return
        Listener = New HttpListener
        Listener.Prefixes.Add("http://*:" & port & "/")
        Listener.Start()
        Dim serving As New Threading.Thread(AddressOf Serve)
        serving.IsBackground = True
        serving.Start()
    End Sub

    Private Sub Serve()
        Do
            Dim context As HttpListenerContext = Listener.GetContext()
            Dim raw As String = context.Request.RawUrl
            Dim query As NameValueCollection = HttpUtility.ParseQueryString(If(raw.Contains("?"), raw.Substring(raw.IndexOf("?") + 1), ""), Text.Encoding.UTF8)
            Dim page As Byte() = Text.Encoding.UTF8.GetBytes(Answer(context.Request.Url.Host, context.Request.Url.AbsolutePath, query))
            context.Response.ContentType = "text/html; charset=utf-8"
            context.Response.OutputStream.Write(page, 0, page.Length)
            context.Response.Close()
        Loop
    End Sub

    Private Function Answer(ByVal host As String, ByVal path As String, ByVal query As NameValueCollection) As String
        If path.EndsWith("/listkeydata3.php") Then
            SyncLock Records
                Return String.Join("@", Records)
            End SyncLock
        ElseIf path.EndsWith("/updatakeydata.php") Then
            Update(query)
            Return "OK"
        End If
        Select Case host
            Case "tw.search.yahoo.com", "hk.search.yahoo.com"
                Return Results(query, "p", True, "", "下一頁 &gt;")
            Case "www.google.com.tw", "search.msn.com.tw"
                Return Results(query, "q", False, "", "下一頁")
            Case "www.baidu.com"
                Return Results(query, "wd", False, "<a href=""/"">網頁</a> <a href=""/n"">新聞</a> <a href=""/t"">貼吧</a> <a href=""/z"">知道</a>", "下一頁")
        End Select
        Return "<html><body>" & host & "</body></html>"
    End Function

    ' Stores each posted field into the record with the posted id.
    Private Sub Update(ByVal query As NameValueCollection)
        Console.WriteLine("update " & String.Join("&", query.AllKeys.Select(Function(k) k & "=" & query(k))))
        SyncLock Records
            For i As Integer = 0 To Records.Count - 1
                If Not Records(i).Contains("<id>" & query("id") & "</id>") Then Continue For
                For Each field As String In query.AllKeys
                    If field = "admin" OrElse field = "id" Then Continue For
                    Dim tagged As String = "<" & field & ">" & query(field) & "</" & field & ">"
                    Dim old As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Records(i), "<" & field & ">[^<]*</" & field & ">")
                    Records(i) = If(old.Success, Records(i).Replace(old.Value, tagged), Records(i) & tagged)
                Next
            Next
        End SyncLock
    End Sub

    ' The documents whose title or text holds every word of the query, in file order, ten a page:
    ' in Yahoo's shape the LI items of an OL in <div id="main">, else plain links after the tabs.
    ' The next-page link stands only while more remain.
    Private Function Results(ByVal query As NameValueCollection, ByVal key As String, ByVal yahoo As Boolean, ByVal tabs As String, ByVal nextLabel As String) As String
        Dim words() As String = If(query(key), "").Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim hits As List(Of String()) = Corpus.Where(Function(d) words.All(Function(w) (d(1) & " " & d(2)).Contains(w))).ToList
        Dim page As Integer = CInt(If(query("page"), "1"))
        Dim html As New Text.StringBuilder("<html><body>" & tabs & If(yahoo, "<div id=""main""><ol>", ""))
        For Each d As String() In hits.Skip((page - 1) * 10).Take(10)
            Dim link As String = "<a href=""" & d(0) & """>" & d(1) & "</a><p>" & d(2) & "</p>"
            html.Append(If(yahoo, "<li>" & link & "</li>", link))
        Next
        html.Append(If(yahoo, "</ol></div>", ""))
        If hits.Count > page * 10 Then html.Append("<a href=""?" & key & "=" & HttpUtility.UrlEncode(query(key)) & "&amp;page=" & (page + 1) & """>" & nextLabel & "</a>")
        Return html.Append("</body></html>").ToString
    End Function
End Module
