Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web
Imports System.Security.Cryptography.SHA1
Imports Microsoft.Win32

Partial Public Class FrmMain2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the whole ranking pass on the UI thread. It prepares the browser, optionally dials, and
    ''' fetches the keyword records. For each record it runs every engine whose flag is "yes", in a
    ''' fixed order: Taiwan Yahoo, Google, MSN, Baidu, Hong Kong Yahoo. Each engine pages through
    ''' results counting rank and posts page and rank back. Waits go through Delay and
    ''' Application.DoEvents, so clicks and timers can run in the middle of a search.
    ''' </summary>
    Private Sub cmdRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRun.Click
        ' Loads a starting page in the shared web control before anything else. MainWindow holds
        ' the parent form and is reassigned to it throughout so its status label can show progress.
        web.Navigate("http://tw.yahoo.com/")
        MainWindow = Me.ParentForm
        MainWindow.Timer9.Enabled = True
        ' Hides the WebBrowser's script error dialogs, which would otherwise halt the run until
        ' someone clicks them.
        web.ScriptErrorsSuppressed = True

        ' Auto-dial happens only when this registry value reads exactly "1". A missing value gives
        ' Nothing, which never equals "1", so the dial is skipped.
        Dim autolink As String = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software", "autolink", Nothing))
        If autolink = "1" Then
            '先自動連線!!
            Call Dial(LinkName.Text, ID.Text, PWD.Text.Trim)
            Delay(3)
        End If

        ' Ends running iexplore.exe processes through DoCmd before the run starts; the same
        ' command is sent twelve times in a row.
        DoCmd("taskkill /IM iexplore.exe")
        DoCmd("taskkill /IM iexplore.exe")
        DoCmd("taskkill /IM iexplore.exe")
        DoCmd("taskkill /IM iexplore.exe")
        DoCmd("taskkill /IM iexplore.exe")
        DoCmd("taskkill /IM iexplore.exe")
        DoCmd("taskkill /IM iexplore.exe")
        DoCmd("taskkill /IM iexplore.exe")
        DoCmd("taskkill /IM iexplore.exe")
        DoCmd("taskkill /IM iexplore.exe")
        DoCmd("taskkill /IM iexplore.exe")
        DoCmd("taskkill /IM iexplore.exe")

        ' Swaps the buttons so Run cannot be pressed again during the pass while Stop is
        ' available.
        cmdStop.Enabled = True
        cmdRun.Enabled = False
        Dim dialerIp As String
        ' The admin parameter read from the registry is appended as is to every request to the
        ' admin server: the list fetch here and every result post below.
        Dim webadminpar As String = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software", "bribeRelSearchTOPweburl", Nothing))
        GetHTML("http://rankadmin.example/webadmin/listkeydata3.php?admin=" & webadminpar)
        Delay(3)
        ' The list is read from the html control's text after the Delay(3) pause. The text is cut
        ' at every "@" into one record per keyword, each carrying its fields as tags such as
        ' <id>...</id> and <key>...</key>.
        Dim targetString1 As String = html.Text
        Dim records() As String
        records = targetString1.Split("@")
        PBar.Maximum = records.Length * 2

        Dim found As Boolean
        Dim nextClicked As Boolean

        Dim cnt As Integer
        Dim recordId As String
        Dim keyword As String
        Dim keyword2 As String
        Dim urlname As String
        Dim url As String
        Dim searchyahoo As String
        Dim searchgoogle As String
        Dim searchmsn As String
        Dim searchbaidu As String
        Dim searchhkyahoo As String
        Dim ypage As String
        Dim waitStart As String
        Dim gpage As String
        Dim mpage As String
        Dim bpage As String
        Dim hkypage As String
        Dim extraTabs As Integer

        ' Every paging loop below also requires RunFlg to be True. If it is cleared elsewhere, the
        ' current engine stops paging once the page in progress has been handled.
        RunFlg = True
        Dim cn As New OleDbConnection(SysDb)
        Dim page As Integer
        ' page is the result page being viewed, starting at 1, and rank is the running rank. Both
        ' are reset at the start of each engine, so they never carry over between engines or
        ' keywords.
        page = 1
        Dim rank As Integer
        rank = 1
        ' The log list is cleared once per run. Each step below appends a line and reselects the
        ' last item so the newest entry stays in view.
        Lst.Items.Clear()
        For Each record In records
            '----取出各欄位資料值存入變數 start----
            recordId = strSplitStartEnd(record, "<id>", "</id>", False, -1)
            keyword = strSplitStartEnd(record, "<key>", "</key>", False, -1)
            keyword2 = strSplitStartEnd(record, "<key2>", "</key2>", False, -1)
            urlname = strSplitStartEnd(record, "<urlname>", "</urlname>", False, -1)
            url = strSplitStartEnd(record, "<url>", "</url>", False, -1)
            searchyahoo = strSplitStartEnd(record, "<searchyahoo>", "</searchyahoo>", False, -1)
            searchgoogle = strSplitStartEnd(record, "<searchgoogle>", "</searchgoogle>", False, -1)
            searchmsn = strSplitStartEnd(record, "<searchmsn>", "</searchmsn>", False, -1)
            searchbaidu = strSplitStartEnd(record, "<searchbaidu>", "</searchbaidu>", False, -1)
            searchhkyahoo = strSplitStartEnd(record, "<searchhkyahoo>", "</searchhkyahoo>", False, -1)
            ypage = strSplitStartEnd(record, "<ypage>", "</ypage>", False, -1)
            gpage = strSplitStartEnd(record, "<gpage>", "</gpage>", False, -1)
            mpage = strSplitStartEnd(record, "<mpage>", "</mpage>", False, -1)
            bpage = strSplitStartEnd(record, "<bpage>", "</bpage>", False, -1)
            hkypage = strSplitStartEnd(record, "<HKYpage>", "</HKYpage>", False, -1)

            RunFlg = True
            ' From here any runtime error jumps to ErrorHandler. That ends the whole run, skipping
            ' the remaining engines and keywords, and still hangs up.
            On Error GoTo ErrorHandler
            ' The progress bar advances twice per record, here and again just before the Google
            ' branch.
            PBar.Value = PBar.Value + 1
            Furl.Text = keyword
            ' TextBox1 holds a count of extra browser tabs; text CInt cannot convert raises an
            ' error that lands in ErrorHandler. RemoveByKey removes only the first control with
            ' that name per call, so the loop repeats it count times before resetting the count to
            ' "0".
            extraTabs = CInt(TextBox1.Text)
            If extraTabs > 1 Then
                For n = 1 To extraTabs
                    TabControl2.Controls.RemoveByKey("Internet Exploner")
                    TabControl2.Controls.RemoveByKey("Xpage")
                Next
                TextBox1.Text = "0"
            End If

            ' Detaches TabPage3 and the web control, then reinserts the page at index 0 with web
            ' inside it. This keeps the browser that every engine drives in the first tab.
            TabControl2.Controls.Remove(TabPage3)
            TabControl2.Controls.Remove(web)
            TabControl2.TabPages.Insert(0, TabPage3)
            TabPage3.Controls.Add(web)
            MainWindow = Me.ParentForm
            ' Selecting the last item both before and after adding keeps the list scrolled to the
            ' line just written.
            Lst.SelectedIndex = Lst.Items.Count - 1
            Lst.Items.Add(keyword & " " & urlname & " " & url)
            MainWindow.ToolStripStatusLabel1.Text = keyword & " " & urlname & " " & url
            Lst.SelectedIndex = Lst.Items.Count - 1

            '搜尋台灣Yahoo!!
            If searchyahoo = "yes" Then
                Lst.Items.Add("搜尋台灣Yahoo" & keyword & " " & urlname & " " & url)
                MainWindow.ToolStripStatusLabel1.Text = "搜尋台灣Yahoo" & keyword & " " & urlname & " " & url

                Dim advertisement As String
                ' The Advertisement registry value picks the Yahoo page layout. When it is 1,
                ' results are read from divs with Id "main" and "east" and a found rank is only
                ' shown. Otherwise the first OL element is read and results are posted to the
                ' admin server.
                advertisement = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software", "Advertisement", Nothing))
                '清除瀏覽器所有TabPage!!
                TabControl2.Controls.RemoveByKey("Internet Exploner")
                TabControl2.Controls.RemoveByKey("Xpage")
                Application.DoEvents()
                ' The search goes ahead only when this first call returns 0; any other value skips
                ' Taiwan Yahoo for this keyword with nothing shown or posted. When advertisement is
                ' not 1 the call is repeated. cnt keeps that return until the first SearchURL_Yahoo
                ' call overwrites it.
                If GoSearch_Yahoo(keyword.Trim) = 0 Then
                    ' Every engine branch reuses found and nextClicked, and sets both before
                    ' reading them.
                    found = False
                    If found = False Then
                        If advertisement = 1 Then
                        Else
                            cnt = GoSearch_Yahoo(keyword.Trim)
                        End If
                        page = 1
                        rank = 0
                        ' Each pass handles one result page: wait, scan for the client URL, then
                        ' stop on a match or click through to the next page. The loop ends on a
                        ' match, at the page cap, when no next link exists, or when RunFlg turns
                        ' False.
                        Do While found = False And RunFlg = True
                            Delay(2)
                            waitStart = Format(Now, "yyyy/MM/dd HH:mm:ss")
                            ' Waits up to 20 seconds for the page to finish loading, timed from a
                            ' stamp taken after the first Delay(2). The stamp is kept as formatted
                            ' text and parsed back by DateDiff. Past 20 seconds it jumps to
                            ' ErrorHandler, ending the run with nothing posted for this engine.
                            Do While web.ReadyState <> WebBrowserReadyState.Complete
                                If DateDiff(DateInterval.Second, CDate(waitStart), CDate(Format(Now, "yyyy/MM/dd HH:mm:ss"))) < 20 Then
                                    Application.DoEvents()
                                    Continue Do
                                End If
                                GoTo ErrorHandler
                            Loop
                            Delay(2)
                            nextClicked = False
                            Dim listTag As String
                            If advertisement = 1 Then
                                listTag = "div"
                            Else
                                listTag = "OL"
                            End If
                            ' In OL mode only the first OL is scanned, then Exit For. A page with
                            ' no OL element leaves rank unchanged for that page.
                            For Each elem As HtmlElement In web.Document.GetElementsByTagName(listTag)
                                If advertisement = 1 Then
                                    If elem.Id = "main" Then
                                        cnt = SearchURL_Yahoo(elem, Replace(url.Trim, "http://", ""), urlname, recordId)
                                        If cnt <= 0 Then
                                            rank = rank + 10
                                        Else
                                            found = True
                                            rank = rank + cnt
                                        End If
                                    End If
                                    If elem.Id = "east" Then
                                        cnt = SearchURL_Yahoo(elem, Replace(url.Trim, "http://", ""), urlname, recordId)
                                        If cnt > 0 Then
                                            found = True
                                            rank = rank + cnt
                                        End If
                                    End If
                                Else
                                    cnt = SearchURL_Yahoo(elem, Replace(url.Trim, "http://", ""), urlname, recordId)
                                    If cnt <= 0 Then
                                        rank = rank + 10
                                    Else
                                        found = True
                                        ' Worked example in OL mode: a miss on page 1 makes rank
                                        ' 10, and the next-page click makes page 2. A hit at
                                        ' position 3 then makes rank 13, reported as page 2, rank
                                        ' 13.
                                        rank = rank + cnt
                                    End If
                                    Exit For
                                End If
                            Next
                            ' An empty ypage field defaults to 10 pages; a non-numeric one makes
                            ' CDbl below fail into ErrorHandler.
                            If ypage = "" Then
                                ypage = 10
                            End If
                            '找第X頁數!!!!

                            If found = False Then
                                ' page is the page being viewed, so with ypage 10 a tenth page
                                ' without a match ends with the out-of-range message instead of
                                ' another click.
                                If page < CDbl(ypage) Then
                                    For Each elem As HtmlElement In web.Document.GetElementsByTagName("a")
                                        ' The next-page link is found by its text, in either the
                                        ' escaped or the literal form of the label, and only the
                                        ' first such link is used. After clicking it, the first
                                        ' anchor nested inside it, if any, is clicked too.
                                        If InStr(elem.OuterText, "下一頁 &gt;") > 0 Or InStr(elem.OuterText, "下一頁 >") > 0 Then
                                            elem.InvokeMember("click")
                                            page = page + 1
                                            nextClicked = True
                                            For Each elem1 As HtmlElement In elem.GetElementsByTagName("a")
                                                elem1.InvokeMember("click")
                                                Exit For
                                            Next
                                            Application.DoEvents()
                                            Exit For
                                        End If
                                    Next
                                    ' Without a next-page link the engine stops here with a "no
                                    ' data" line. In OL mode a zero page and zero rank are then
                                    ' posted.
                                    If nextClicked = False Then
                                        MainWindow = Me.ParentForm
                                        MainWindow.ToolStripStatusLabel1.Text = "台灣Yahoo 沒有搜尋到相關資料"
                                        Lst.Items.Add("台灣Yahoo 沒有搜尋到相關資料" & " 1")
                                        GC.Collect()
                                        Exit Do
                                    End If
                                Else
                                    MainWindow = Me.ParentForm
                                    MainWindow.ToolStripStatusLabel1.Text = "台灣Yahoo 頁數範圍內找不到資料!!"
                                    Lst.Items.Add("台灣Yahoo 頁數範圍內找不到資料!! ")
                                    GC.Collect()
                                    Exit Do
                                End If
                                Application.DoEvents()
                            End If
                        Loop
                    End If
                    ' In div mode a found rank is only shown and nothing is posted. In OL mode a
                    ' match posts page and rank for this record id, and a miss posts 0 and 0 in the
                    ' Y_ fields.
                    If advertisement = 1 Then
                        If found = True Then
                            MainWindow.ToolStripStatusLabel1.Text = "台灣Yahoo" & " 最新頁次:" & page & "  排名:" & rank
                            Lst.Items.Add("台灣Yahoo" & " 最新頁次:" & page & "  排名:" & rank)
                            GC.Collect()
                        End If
                    Else
                        If found = True Then
                            MainWindow = Me.ParentForm
                            MainWindow.ToolStripStatusLabel1.Text = "台灣Yahoo" & " 最新頁次:" & page & "  排名:" & rank
                            Lst.Items.Add("台灣Yahoo" & " 最新頁次:" & page & "  排名:" & rank)
                            GC.Collect()
                            GetHTML("http://rankadmin.example/webadmin/updatakeydata.php?admin=" & webadminpar & "&id=" & recordId & "&Y_NPage=" & page & "&Y_NSort=" & rank)
                        Else
                            GetHTML("http://rankadmin.example/webadmin/updatakeydata.php?admin=" & webadminpar & "&id=" & recordId & "&Y_NPage=0&Y_NSort=0")
                        End If
                    End If
                End If
            End If
            PBar.Value = PBar.Value + 1
            '搜尋台灣Google!!
            If searchgoogle = "yes" Then
                Lst.Items.Add("搜尋台灣Google" & keyword & " " & urlname & " " & url)
                MainWindow.ToolStripStatusLabel1.Text = "搜尋台灣Google" & keyword & " " & urlname & " " & url
                Dim advertisement As String
                ' advertisement is read again from the registry for each engine, so a change made
                ' during the run takes effect at the next engine.
                advertisement = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software", "Advertisement", Nothing))
                '清除瀏覽器所有TabPage!!
                TabControl2.Controls.RemoveByKey("Internet Exploner")
                TabControl2.Controls.RemoveByKey("Xpage")

                ' extraTabs still holds the count read at the start of the record; only TextBox1 was
                ' reset. So this cleanup loop runs again in each later engine branch that contains
                ' it for the same record.
                If extraTabs > 1 Then
                    For n = 1 To extraTabs
                        TabControl2.Controls.RemoveByKey("Internet Exploner")
                        TabControl2.Controls.RemoveByKey("Xpage")
                    Next
                    TextBox1.Text = "0"
                End If

                ' Google receives both keyword and keyword2. As with Yahoo, it runs only when this
                ' first call returns 0, and when advertisement is not 1 the call is repeated and its
                ' return ignored.
                If GoSearch_Google(keyword, keyword2) = 0 Then
                    found = False
                    If found = False Then

                        If advertisement = 1 Then
                        Else
                            GoSearch_Google(keyword, keyword2)
                        End If


                        page = 1
                        rank = 0
                        Do While found = False And RunFlg = True
                            Delay(2)
                            waitStart = Format(Now, "yyyy/MM/dd HH:mm:ss")
                            Do While web.ReadyState <> WebBrowserReadyState.Complete
                                If DateDiff(DateInterval.Second, CDate(waitStart), CDate(Format(Now, "yyyy/MM/dd HH:mm:ss"))) < 20 Then
                                    Application.DoEvents()
                                    Continue Do
                                End If
                                GoTo ErrorHandler
                            Loop
                            Delay(2)
                            ' SearchURL_Google scans every anchor on the page for the stripped
                            ' URL; a positive return is the position on this page.
                            cnt = SearchURL_Google(web.Document.GetElementsByTagName("a"), Replace(url.Trim, "http://", ""))

                            '找第X頁數!!!!
                            If gpage = "" Then
                                gpage = 10
                            End If
                            ' Example: hits nowhere on pages 1 and 2, then position 4 on page 3,
                            ' give rank = 10 + 10 + 4 = 24 with page 3.
                            If cnt > 0 Then
                                found = True
                                rank = rank + cnt
                            End If
                            nextClicked = False
                            If found = False Then
                                rank = rank + 10

                                If page < CDbl(gpage) Then
                                    For Each elem As HtmlElement In web.Document.GetElementsByTagName("a")
                                        ' The first anchor whose outer text contains the next-page
                                        ' label is used, and page is raised before the click.
                                        If InStr(elem.OuterText, "下一頁") > 0 Then
                                            page = page + 1
                                            nextClicked = True
                                            elem.InvokeMember("click")
                                            Application.DoEvents()
                                            Exit For
                                        End If
                                    Next
                                    If nextClicked = False Then
                                        MainWindow = Me.ParentForm
                                        MainWindow.ToolStripStatusLabel1.Text = "台灣Google 沒有搜尋到相關資"
                                        Lst.Items.Add("台灣Google 沒有搜尋到相關資料")
                                        GC.Collect()
                                        Exit Do
                                    End If
                                Else
                                    MainWindow = Me.ParentForm
                                    MainWindow.ToolStripStatusLabel1.Text = "台灣Google 頁數範圍內找不到資料!!"
                                    Lst.Items.Add("台灣Google 頁數範圍內找不到資料!!")
                                    GC.Collect()
                                    Exit Do
                                End If
                            End If
                        Loop
                    End If


                    ' With advertisement 1 a Google result is neither shown nor posted. Otherwise
                    ' found values or zeros are posted in the G_ fields.
                    If advertisement = 1 Then
                        If found = True Then
                            GC.Collect()
                        End If
                    Else
                        If found = True Then
                            MainWindow = Me.ParentForm
                            MainWindow.ToolStripStatusLabel1.Text = "Google 最新頁次:" & page & "  排名:" & rank
                            Lst.Items.Add("Google 最新頁次:" & page & "  排名:" & rank)
                            GC.Collect()
                            GetHTML("http://rankadmin.example/webadmin/updatakeydata.php?admin=" & webadminpar & "&id=" & recordId & "&G_NPage=" & page & "&G_NSort=" & rank)
                        Else
                            GetHTML("http://rankadmin.example/webadmin/updatakeydata.php?admin=" & webadminpar & "&id=" & recordId & "&G_NPage=0&G_NSort=0")

                        End If
                    End If
                End If
            End If
            '搜尋台灣MSN!!
            If searchmsn = "yes" Then
                Lst.Items.Add("搜尋台灣MSN" & keyword & " " & urlname & " " & url)
                Dim advertisement As String
                advertisement = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software", "Advertisement", Nothing))
                MainWindow.ToolStripStatusLabel1.Text = "搜尋台灣MSN" & keyword & " " & urlname & " " & url
                If extraTabs > 1 Then
                    For n = 1 To extraTabs
                        TabControl2.Controls.RemoveByKey("Internet Exploner")
                        TabControl2.Controls.RemoveByKey("Xpage")
                    Next
                    TextBox1.Text = "0"
                End If
                TabControl2.Controls.RemoveByKey("Internet Exploner")
                TabControl2.Controls.RemoveByKey("Xpage")
                ' MSN's first call is always repeated before paging, without the advertisement check
                ' that the Yahoo and Google branches make.
                If GoSearch_msn(keyword) = 0 Then
                    found = False
                    If found = False Then
                        GoSearch_msn(keyword)
                        page = 1
                        rank = 0
                        Do While found = False And RunFlg = True
                            Delay(2)
                            waitStart = Format(Now, "yyyy/MM/dd HH:mm:ss")
                            Do While web.ReadyState <> WebBrowserReadyState.Complete
                                If DateDiff(DateInterval.Second, CDate(waitStart), CDate(Format(Now, "yyyy/MM/dd HH:mm:ss"))) < 20 Then
                                    Application.DoEvents()
                                    Continue Do
                                End If
                                GoTo ErrorHandler
                            Loop
                            Delay(2)
                            ' SearchURL_msn scans all anchors just as Google's does, and the
                            ' position it returns is added to rank the same way.
                            cnt = SearchURL_msn(web.Document.GetElementsByTagName("a"), Replace(url.Trim, "http://", ""))
                            If cnt > 0 Then
                                found = True
                                rank = rank + cnt
                            End If
                            nextClicked = False
                            If found = False Then
                                rank = rank + 10

                                ' The page cap comes from mpage, 10 when empty, and CDbl raises an
                                ' error into ErrorHandler if it cannot convert the text.
                                If mpage = "" Then
                                    mpage = 10
                                End If
                                If page < CDbl(mpage) Then
                                    For Each elem As HtmlElement In web.Document.GetElementsByTagName("a")
                                        ' Unlike the other engines, MSN matches the next-page link
                                        ' on InnerText instead of OuterText.
                                        If InStr(elem.InnerText, "下一頁") > 0 Then
                                            page = page + 1
                                            nextClicked = True
                                            elem.InvokeMember("click")
                                            Application.DoEvents()
                                            Exit For
                                        End If
                                    Next
                                    If nextClicked = False Then
                                        Lst.Items.Add("MSN 沒有搜尋到相關資料")
                                        GC.Collect()
                                        Exit Do
                                    End If
                                Else
                                    Lst.Items.Add("MSN 頁數範圍內找不到資料!!")
                                    GC.Collect()
                                    Exit Do
                                End If
                            End If
                        Loop
                    End If
                    ' MSN results are shown and posted only when advertisement is not 1, with found
                    ' values or zeros in the M_ fields. With advertisement 1 nothing is shown or
                    ' posted.
                    If advertisement = 1 Then
                    Else
                        If found = True Then
                            Lst.Items.Add("MSN 最新頁次:" & page & "  排名:" & rank)
                            GC.Collect()
                            GetHTML("http://rankadmin.example/webadmin/updatakeydata.php?admin=" & webadminpar & "&id=" & recordId & "&M_NPage=" & page & "&M_NSort=" & rank)
                        Else
                            GetHTML("http://rankadmin.example/webadmin/updatakeydata.php?admin=" & webadminpar & "&id=" & recordId & "&M_NPage=0&M_NSort=0")
                        End If
                    End If
                End If


            End If
            '搜尋台灣百度!!
            If searchbaidu = "yes" Then
                Lst.Items.Add("搜尋台灣百度" & keyword & " " & urlname & " " & url)
                MainWindow.ToolStripStatusLabel1.Text = "搜尋台灣百度" & keyword & " " & urlname & " " & url
                '清除瀏覽器所有TabPage!!
                TabControl2.Controls.RemoveByKey("Internet Exploner")
                TabControl2.Controls.RemoveByKey("Xpage")
                If extraTabs > 1 Then
                    For n = 1 To extraTabs
                        TabControl2.Controls.RemoveByKey("Internet Exploner")
                        TabControl2.Controls.RemoveByKey("Xpage")
                    Next
                    TextBox1.Text = "0"
                End If
                ' Baidu never reads advertisement, so whenever its first call returns 0 a result is
                ' always posted. Its first call is repeated before paging, as MSN's is.
                If GoSearch_baidu(keyword) = 0 Then
                    found = False
                    If found = False Then
                        GoSearch_baidu(keyword)
                        page = 1
                        rank = 0
                        Do While found = False And RunFlg = True
                            Delay(2)
                            waitStart = Format(Now, "yyyy/MM/dd HH:mm:ss")
                            Do While web.ReadyState <> WebBrowserReadyState.Complete
                                If DateDiff(DateInterval.Second, CDate(waitStart), CDate(Format(Now, "yyyy/MM/dd HH:mm:ss"))) < 20 Then
                                    Application.DoEvents()
                                    Continue Do
                                End If
                                GoTo ErrorHandler
                            Loop
                            Delay(2)
                            ' SearchURL_baidu scans all anchors for the stripped URL; a miss adds
                            ' 10 to rank and a hit adds its position.
                            cnt = SearchURL_baidu(web.Document.GetElementsByTagName("a"), Replace(url.Trim, "http://", ""))
                            If cnt > 0 Then
                                found = True
                                rank = rank + cnt
                            End If
                            nextClicked = False
                            If found = False Then
                                rank = rank + 10

                                ' The Baidu page cap comes from bpage, 10 when empty, converted
                                ' with CDbl on every pass.
                                If bpage = "" Then
                                    bpage = 10
                                End If
                                If page < CDbl(bpage) Then
                                    For Each elem As HtmlElement In web.Document.GetElementsByTagName("a")
                                        If InStr(elem.OuterText, "下一頁") > 0 Then
                                            page = page + 1
                                            nextClicked = True
                                            elem.InvokeMember("click")
                                            Application.DoEvents()
                                            Exit For
                                        End If
                                    Next
                                    If nextClicked = False Then
                                        Lst.Items.Add("台灣百度沒有搜尋到相關資料")
                                        GC.Collect()
                                        Exit Do
                                    End If
                                Else
                                    Lst.Items.Add("台灣百度頁數範圍內找不到資料!!")
                                    GC.Collect()
                                    Exit Do
                                End If
                                Application.DoEvents()
                            End If
                        Loop
                    End If
                    ' On a match 4 is subtracted from rank before reporting, so a miss on page 1
                    ' and a hit at position 7 on page 2 give 10 + 7 - 4 = 13. A miss posts zeros
                    ' in the B_ fields.
                    If found = True Then
                        rank = rank - 4
                        Lst.Items.Add("台灣百度" & "最新頁次:" & page & "  排名:" & rank)
                        GC.Collect()
                        GetHTML("http://rankadmin.example/webadmin/updatakeydata.php?admin=" & webadminpar & "&id=" & recordId & "&B_NPage=" & page & "&B_NSort=" & rank)
                    Else
                        GetHTML("http://rankadmin.example/webadmin/updatakeydata.php?admin=" & webadminpar & "&id=" & recordId & "&B_NPage=0&B_NSort=0")
                    End If
                End If
            End If
            '搜尋香港Yahoo!!
            If searchhkyahoo = "yes" Then
                Lst.Items.Add("搜尋香港Yahoo" & keyword & " " & urlname & " " & url)
                MainWindow.ToolStripStatusLabel1.Text = "搜尋香港Yahoo" & keyword & " " & urlname & " " & url

                Dim advertisement As String
                advertisement = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software", "Advertisement", Nothing))
                '清除瀏覽器所有TabPage!!
                TabControl2.Controls.RemoveByKey("Internet Exploner")
                TabControl2.Controls.RemoveByKey("Xpage")
                Application.DoEvents()
                ' Hong Kong Yahoo follows the same steps as Taiwan Yahoo, including the
                ' advertisement layout choice, using GoSearch_HKYahoo and SearchURL_HKYahoo. Its
                ' SearchURL_HKYahoo call takes no record id.
                If GoSearch_HKYahoo(keyword.Trim) = 0 Then
                    found = False
                    If found = False Then
                        If advertisement = 1 Then
                        Else
                            cnt = GoSearch_HKYahoo(keyword.Trim)
                        End If

                        page = 1
                        rank = 0
                        Do While found = False And RunFlg = True
                            Delay(2)
                            waitStart = Format(Now, "yyyy/MM/dd HH:mm:ss")
                            Do While web.ReadyState <> WebBrowserReadyState.Complete
                                If DateDiff(DateInterval.Second, CDate(waitStart), CDate(Format(Now, "yyyy/MM/dd HH:mm:ss"))) < 20 Then
                                    Application.DoEvents()
                                    Continue Do
                                End If
                                GoTo ErrorHandler
                            Loop
                            Delay(2)
                            nextClicked = False
                            Dim listTag As String
                            If advertisement = 1 Then
                                listTag = "div"
                            Else
                                listTag = "OL"
                            End If
                            For Each elem As HtmlElement In web.Document.GetElementsByTagName(listTag)
                                If advertisement = 1 Then
                                    If elem.Id = "main" Then
                                        ' As in the Taiwan branch, main adds 10 to rank on a miss,
                                        ' and main or east adds its returned position on a hit.
                                        cnt = SearchURL_HKYahoo(elem, Replace(url.Trim, "http://", ""), urlname)
                                        If cnt <= 0 Then
                                            rank = rank + 10
                                        Else
                                            found = True
                                            rank = rank + cnt
                                        End If
                                    End If
                                    If elem.Id = "east" Then
                                        cnt = SearchURL_HKYahoo(elem, Replace(url.Trim, "http://", ""), urlname)
                                        If cnt > 0 Then
                                            found = True
                                            rank = rank + cnt
                                        End If
                                    End If
                                Else
                                    cnt = SearchURL_HKYahoo(elem, Replace(url.Trim, "http://", ""), urlname)
                                    If cnt <= 0 Then
                                        rank = rank + 10
                                    Else
                                        found = True
                                        rank = rank + cnt
                                    End If
                                    Exit For
                                End If
                            Next
                            ' The page cap in this branch is read from hkypage and defaults to 10
                            ' when empty.
                            If hkypage = "" Then
                                hkypage = 10
                            End If
                            '找第X頁數!!!!

                            If found = False Then
                                If page < CDbl(hkypage) Then
                                    For Each elem As HtmlElement In web.Document.GetElementsByTagName("a")
                                        ' The next-page link is matched on the same two label
                                        ' forms as the Taiwan branch, and any anchor nested in it
                                        ' is clicked as well.
                                        If InStr(elem.OuterText, "下一頁 &gt;") > 0 Or InStr(elem.OuterText, "下一頁 >") > 0 Then
                                            elem.InvokeMember("click")
                                            page = page + 1
                                            nextClicked = True
                                            For Each elem1 As HtmlElement In elem.GetElementsByTagName("a")
                                                elem1.InvokeMember("click")
                                                Exit For
                                            Next
                                            Application.DoEvents()
                                            Exit For
                                        End If
                                    Next
                                    If nextClicked = False Then
                                        MainWindow = Me.ParentForm
                                        MainWindow.ToolStripStatusLabel1.Text = "香港Yahoo 沒有搜尋到相關資料"
                                        Lst.Items.Add("香港Yahoo 沒有搜尋到相關資料" & " 1")
                                        GC.Collect()
                                        Exit Do
                                    End If
                                Else
                                    MainWindow = Me.ParentForm
                                    MainWindow.ToolStripStatusLabel1.Text = "香港Yahoo 頁數範圍內找不到資料!!"
                                    Lst.Items.Add("香港Yahoo 頁數範圍內找不到資料!! ")
                                    GC.Collect()
                                    Exit Do
                                End If
                                Application.DoEvents()
                            End If
                        Loop
                    End If
                    If advertisement = 1 Then
                        If found = True Then
                            MainWindow.ToolStripStatusLabel1.Text = "香港Yahoo 最新頁次:" & page & "  排名:" & rank
                            Lst.Items.Add("香港Yahoo 最新頁次:" & page & "  排名:" & rank)
                            GC.Collect()
                        End If
                    Else
                        ' In OL mode a match posts page and rank in the HKY_ fields and a miss posts
                        ' zeros. In div mode a found rank is only shown.
                        If found = True Then
                            MainWindow = Me.ParentForm
                            MainWindow.ToolStripStatusLabel1.Text = "香港Yahoo 最新頁次:" & page & "  排名:" & rank
                            Lst.Items.Add("香港Yahoo 最新頁次:" & page & "  排名:" & rank)
                            GC.Collect()
                            GetHTML("http://rankadmin.example/webadmin/updatakeydata.php?admin=" & webadminpar & "&id=" & recordId & "&HKY_NPage=" & page & "&HKY_NSort=" & rank)
                        Else
                            GetHTML("http://rankadmin.example/webadmin/updatakeydata.php?admin=" & webadminpar & "&id=" & recordId & "&HKY_NPage=0&HKY_NSort=0")
                        End If
                    End If
                End If
            End If
        Next

        ' Reached only when every record has been processed without a runtime error or page-load
        ' timeout.
        MainWindow = Me.ParentForm
        MainWindow.ToolStripStatusLabel1.Text = "有關鍵字已經全部搜尋完成!!"
        Lst.Items.Add("有關鍵字已經全部搜尋完成!!")
        GC.Collect()
        Lst.SelectedIndex = Lst.Items.Count - 1

' Reached three ways: by falling through after the completion message, by any runtime error once
' On Error is set, and by a page-load timeout. In every case the code below hangs up with the same
' connection name and credentials used for dialing and closes cn, and the method then ends.
ErrorHandler:

        dialerIp = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software", "NOIP", Nothing))
        targetString1 = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software", "CHECKS", Nothing))

        '執行結束後自動斷線!!
        Call HangUp(LinkName.Text, ID.Text, PWD.Text.Trim)
        Application.DoEvents()
        cn.Close()


    End Sub


    ' Stop: the engine that is paging stops after the page in hand.
    Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click
        RunFlg = False
    End Sub

    ' Fetches a page of the admin server as UTF-8 into html, where the keyword list is read from.
    Private Sub GetHTML(ByVal url As String)
        Using client As New System.Net.WebClient
            client.Encoding = System.Text.Encoding.UTF8
            html.Text = client.DownloadString(url)
        End Using
    End Sub

    ' Each GoSearch_ sends web to the engine's result page for the keyword and returns 0; a blank
    ' keyword returns 1, and the engine is skipped.
    Private Function GoSearch(ByVal address As String, ByVal key As String) As Integer
        If key.Trim = "" Then Return 1
        web.Navigate(address & HttpUtility.UrlEncode(key.Trim))
        Return 0
    End Function

    Private Function GoSearch_Yahoo(ByVal key As String) As Integer
        Return GoSearch("http://tw.search.yahoo.com/search?p=", key)
    End Function

    Private Function GoSearch_HKYahoo(ByVal key As String) As Integer
        Return GoSearch("http://hk.search.yahoo.com/search?p=", key)
    End Function

    Private Function GoSearch_Google(ByVal key As String, ByVal key2 As String) As Integer
        If key.Trim = "" Then Return 1
        Return GoSearch("http://www.google.com.tw/search?q=", key & " " & key2)
    End Function

    Private Function GoSearch_msn(ByVal key As String) As Integer
        Return GoSearch("http://search.msn.com.tw/results.aspx?q=", key)
    End Function

    Private Function GoSearch_baidu(ByVal key As String) As Integer
        Return GoSearch("http://www.baidu.com/s?wd=", key)
    End Function

    ' The position, from 1, of the first LI item in elem whose link holds url; 0 on a miss.
    Private Function SearchURL_Yahoo(ByVal elem As HtmlElement, ByVal url As String, ByVal urlname As String, ByVal id As String) As Integer
        Dim n As Integer = 0
        For Each item As HtmlElement In elem.GetElementsByTagName("li")
            n = n + 1
            If SearchURL_Google(item.GetElementsByTagName("a"), url) > 0 Then Return n
        Next
        Return 0
    End Function

    Private Function SearchURL_HKYahoo(ByVal elem As HtmlElement, ByVal url As String, ByVal urlname As String) As Integer
        Return SearchURL_Yahoo(elem, url, urlname, "")
    End Function

    ' The position, from 1, of the first anchor whose href holds url; 0 on a miss.
    Private Function SearchURL_Google(ByVal anchors As IEnumerable, ByVal url As String) As Integer
        Dim n As Integer = 0
        For Each a As HtmlElement In anchors
            n = n + 1
            If InStr(a.GetAttribute("href"), url) > 0 Then Return n
        Next
        Return 0
    End Function

    Private Function SearchURL_msn(ByVal anchors As IEnumerable, ByVal url As String) As Integer
        Return SearchURL_Google(anchors, url)
    End Function

    Private Function SearchURL_baidu(ByVal anchors As IEnumerable, ByVal url As String) As Integer
        Return SearchURL_Google(anchors, url)
    End Function
End Class
