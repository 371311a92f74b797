' Stand-in for the IE browser control, compiled into the program only off Windows, where
' System.Windows.Forms.WebBrowser has no engine. It loads a page through WebClient (so http_proxy
' applies), parses it with HtmlAgilityPack, and lets the program read and click its elements. It
' runs no script and draws no page.
Imports HtmlAgilityPack

Public Class WebBrowser
    Inherits Control

    Public ScriptErrorsSuppressed As Boolean
    Public ReadyState As WebBrowserReadyState = WebBrowserReadyState.Uninitialized
    Public Document As HtmlElement
    Friend Url As Uri

    Public Sub Navigate(ByVal urlString As String)
        Url = New Uri(urlString)
        Dim page As String
        Try
            Using client As New Net.WebClient
                client.Encoding = System.Text.Encoding.UTF8
                page = client.DownloadString(Url)
            End Using
        Catch ex As Net.WebException
            page = "<html><body>無法顯示網頁: " & ex.Message & "</body></html>"
        End Try
        Dim doc As New HtmlAgilityPack.HtmlDocument
        doc.LoadHtml(page)
        Document = New HtmlElement(Me, doc.DocumentNode)
        ReadyState = WebBrowserReadyState.Complete
    End Sub
End Class

' A loaded page, or one element of it.
Public Class HtmlElement
    Private ReadOnly Browser As WebBrowser
    Private ReadOnly Node As HtmlNode

    Public Sub New(ByVal browser As WebBrowser, ByVal node As HtmlNode)
        Me.Browser = browser
        Me.Node = node
    End Sub

    Public ReadOnly Property Id As String
        Get
            Return Node.Id
        End Get
    End Property

    ' The text as a browser shows it, entities decoded.
    Public ReadOnly Property InnerText As String
        Get
            Return HtmlEntity.DeEntitize(Node.InnerText)
        End Get
    End Property

    Public ReadOnly Property OuterText As String
        Get
            Return InnerText
        End Get
    End Property

    ' The attribute's value; a link's href is made absolute, as IE gives it.
    Public Function GetAttribute(ByVal name As String) As String
        Dim value As String = HtmlEntity.DeEntitize(Node.GetAttributeValue(name, ""))
        If name.ToLower = "href" AndAlso value <> "" Then value = New Uri(Browser.Url, value).AbsoluteUri
        Return value
    End Function

    Public Function GetElementsByTagName(ByVal tagName As String) As List(Of HtmlElement)
        Dim found As New List(Of HtmlElement)
        For Each child As HtmlNode In Node.Descendants(tagName.ToLower)
            found.Add(New HtmlElement(Browser, child))
        Next
        Return found
    End Function

    ' "click" on a link sends the browser to its href.
    Public Function InvokeMember(ByVal methodName As String) As Object
        Dim href As String = GetAttribute("href")
        If methodName = "click" AndAlso href <> "" Then Browser.Navigate(href)
        Return Nothing
    End Function
End Class
