Imports searchTOP_AUTO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Each test runs the program as it is joined: the main window opens FrmMain2, and the Run button
' does a pass against the stand-in server, with the stand-in programs of stubs/ on PATH.
Public Class PassTests
    Private Const Port As Integer = 8078
    Private Const Software As String = "HKEY_CURRENT_USER\Software"
    Private ReadOnly Stubs As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs"))
    Private ReadOnly Log As String = IO.Path.GetTempFileName()

    Public Sub New()
        Environment.SetEnvironmentVariable("PATH", Stubs & ":" & Environment.GetEnvironmentVariable("PATH"))
        Environment.SetEnvironmentVariable("STUBS_LOG", Log)
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:" & Port)
    End Sub

    ' A keyword record as the admin server lists it, the client's URL standing 13th for 台北 花店;
    ' its page fields are empty, so each engine pages up to 10 pages.
    Private Shared Function Record(ByVal fields As String, Optional ByVal key As String = "台北 花店", Optional ByVal key2 As String = "") As String
        Return "<id>7</id><key>" & key & "</key><key2>" & key2 & "</key2><urlname>芙蘿拉花藝</urlname><url>http://www.flora-taipei.example/</url>" & fields
    End Function

    ' Clicks Run on a new main window's FrmMain2 over the records given, with the registry values
    ' given, and returns the lines of Lst. The registry values are put back afterwards.
    Private Function Pass(ByVal records As String, Optional ByVal advertisement As String = "0", Optional ByVal autolink As String = "0", Optional ByVal setup As Action(Of FrmMain2) = Nothing) As String()
        Dim file As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(file, records)
        StubServer.Start(Port, file, IO.Path.Combine(Stubs, "corpus.txt"))
        Dim names() As String = {"Advertisement", "autolink"}
        Dim old() As Object = names.Select(Function(n) Registry.GetValue(Software, n, Nothing)).ToArray
        Registry.SetValue(Software, "Advertisement", advertisement)
        Registry.SetValue(Software, "autolink", autolink)
        Using main As New FrmMain
            Try
                main.Show()
                Dim form As FrmMain2 = main.MdiChildren(0)
                If setup IsNot Nothing Then setup(form)
                form.cmdRun.PerformClick()
                Return form.Lst.Items.Cast(Of String).ToArray
            Finally
                For i As Integer = 0 To names.Length - 1
                    If old(i) Is Nothing Then Registry.CurrentUser.OpenSubKey("Software", True).DeleteValue(names(i)) Else Registry.SetValue(Software, names(i), old(i))
                Next
            End Try
        End Using
    End Function

    Private Function Asked() As String()
        Return IO.File.ReadAllLines(Log)
    End Function

    <Fact>
    Public Sub Start_OpensFrmMain2InsideTheMainWindow()
        Using main As New FrmMain
            main.Show()
            Assert.IsType(Of FrmMain2)(main.MdiChildren.Single)
            Assert.Same(main, main.MdiChildren.Single.ParentForm)
        End Using
    End Sub

    ' 51 records: more steps than the progress bar's default range holds.
    <Fact>
    Public Sub Pass_WithNoEngineFlagged_ListsEachRecordThenFinishesAndHangsUp()
        Dim lines() As String = Pass(Record("") & String.Concat(Enumerable.Repeat(vbLf & Record("", "婚禮"), 50)))
        Assert.Equal({"台北 花店 芙蘿拉花藝 http://www.flora-taipei.example/"}.Concat(Enumerable.Repeat("婚禮 芙蘿拉花藝 http://www.flora-taipei.example/", 50)).Concat({"有關鍵字已經全部搜尋完成!!"}), lines)
        Assert.Equal(12, Asked.Count(Function(l) l = "taskkill /IM iexplore.exe"))
        Assert.Equal({"rasdial /disconnect"}, Asked.Where(Function(l) l.StartsWith("rasdial")))
    End Sub

    ' With autolink "1" the pass dials first; a runtime error (a TextBox1 that CInt cannot read)
    ' ends it at ErrorHandler, which still hangs up.
    <Fact>
    Public Sub Pass_WithAutolink_DialsFirstAndHangsUpAfterAnError()
        Dim lines() As String = Pass(Record("<searchyahoo>yes</searchyahoo>"), autolink:="1", setup:=Sub(f)
            f.LinkName.Text = "LINK"
            f.ID.Text = "user"
            f.PWD.Text = "secret "
            f.TextBox1.Text = "x"
        End Sub)
        Assert.Empty(lines)
        Assert.Equal("rasdial LINK user secret", Asked.First)
        Assert.Equal("rasdial LINK /disconnect", Asked.Last)
    End Sub

    ' Each engine finds the client's URL 3rd on page 2 and posts page 2, rank 13; Google's query
    ' is key and key2 together (花店 alone would put it 14th).
    <Theory>
    <InlineData("searchyahoo", "Y_", "台北 花店", "")>
    <InlineData("searchgoogle", "G_", "花店", "台北")>
    <InlineData("searchmsn", "M_", "台北 花店", "")>
    <InlineData("searchbaidu", "B_", "台北 花店", "")>
    <InlineData("searchhkyahoo", "HKY_", "台北 花店", "")>
    Public Sub Pass_EachEngine_PostsPageAndRank(ByVal flag As String, ByVal prefix As String, ByVal key As String, ByVal key2 As String)
        Dim lines() As String = Pass(Record("<" & flag & ">yes</" & flag & ">", key, key2))
        Assert.Contains(lines, Function(l) l.EndsWith("最新頁次:2  排名:13"))
        Assert.Contains("<" & prefix & "NPage>2</" & prefix & "NPage><" & prefix & "NSort>13</" & prefix & "NSort>", StubServer.Records.Single)
    End Sub

    <Fact>
    Public Sub Pass_YahooDivLayout_ShowsRankAndPostsNothing()
        Dim lines() As String = Pass(Record("<searchyahoo>yes</searchyahoo>"), advertisement:="1")
        Assert.Contains("台灣Yahoo 最新頁次:2  排名:13", lines)
        Assert.DoesNotContain("Y_NPage", StubServer.Records.Single)
    End Sub

    <Fact>
    Public Sub Pass_PageCapReachedWithoutMatch_PostsZeros()
        Dim lines() As String = Pass(Record("<searchyahoo>yes</searchyahoo><ypage>1</ypage>"))
        Assert.Contains("台灣Yahoo 頁數範圍內找不到資料!! ", lines)
        Assert.Contains("<Y_NPage>0</Y_NPage><Y_NSort>0</Y_NSort>", StubServer.Records.Single)
    End Sub

    <Fact>
    Public Sub Pass_BlankKeyword_SkipsTheEngine()
        Dim lines() As String = Pass(Record("<searchyahoo>yes</searchyahoo>", " "))
        Assert.Equal("有關鍵字已經全部搜尋完成!!", lines.Last)
        Assert.DoesNotContain("Y_NPage", StubServer.Records.Single)
    End Sub

    ' Stop, clicked once Taiwan Yahoo has begun, ends its paging before page 2: zeros are posted.
    <Fact>
    Public Sub Stop_DuringAPass_StopsTheEnginePaging()
        Dim lines() As String = Pass(Record("<searchyahoo>yes</searchyahoo>"), setup:=Sub(f)
            Dim clicker As New Timer With {.Interval = 100, .Enabled = True}
            AddHandler clicker.Tick, Sub()
                If f.Lst.Items.Cast(Of String).Any(Function(l) l.StartsWith("搜尋台灣Yahoo")) Then
                    clicker.Stop()
                    f.cmdStop.PerformClick()
                End If
            End Sub
        End Sub)
        Assert.DoesNotContain(lines, Function(l) l.Contains("最新頁次"))
        Assert.Contains("<Y_NPage>0</Y_NPage><Y_NSort>0</Y_NSort>", StubServer.Records.Single)
    End Sub
End Class
