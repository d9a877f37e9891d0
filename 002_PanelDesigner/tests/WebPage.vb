' Test helper: serves a designer page with the repository's serve.sh and drives it over HTTP as a
' browser does (GET, then postbacks carrying the form fields and __VIEWSTATE of the page before).
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports Xunit

''' <summary>
''' Starts serve.sh for one app folder on a free port, takes the page URL from the script's first
''' output line, and waits until that URL answers; Dispose stops the script again.
''' </summary>
Public Class PageHost
    Implements IDisposable

    Private ReadOnly host As Process
    Public ReadOnly Url As String

    ''' <summary>
    ''' CallerFilePath fills in the path of the calling source file at compile time, so a call
    ''' without an argument from this file resolves two folders above the tests folder.
    ''' </summary>
    Public Shared Function RepositoryFolder(<CallerFilePath> Optional file As String = "") As String
        Return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(file), "..", ".."))
    End Function

    Public Sub New(ByVal appFolder As String, ByVal page As String)
        Dim port As Integer = FreePort()
        Dim info As New ProcessStartInfo("bash", String.Format("serve.sh {0} {1}", appFolder, port))
        info.WorkingDirectory = RepositoryFolder()
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        host = Process.Start(info)
        ' Blocks until serve.sh writes its first line. If the script ends without writing one,
        ' this gives Nothing and the assertion below fails.
        Url = host.StandardOutput.ReadLine()
        Assert.EndsWith("/" & page, Url)
        ' Polls up to 120 times at 500 ms, about a minute. If every try fails, the constructor
        ' still returns, and the test's first request is the one that fails.
        For i As Integer = 1 To 120
            Try
                Using client As New WebClient()
                    client.DownloadString(Url)
                End Using
                Return
            Catch ex As WebException
                Threading.Thread.Sleep(500)
            End Try
        Next
    End Sub

    ' A free port whose successor (FastCGI) is free too.
    Private Shared Function FreePort() As Integer
        ' Binding port 0 lets the system pick a free port. The port above it is then bound and
        ' released as a check; if that fails with SocketException, the loop asks for another port.
        Do
            Dim listener As New TcpListener(IPAddress.Loopback, 0)
            listener.Start()
            Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
            listener.Stop()
            Try
                Dim nextPort As New TcpListener(IPAddress.Loopback, port + 1)
                nextPort.Start()
                nextPort.Stop()
                Return port
            Catch ex As SocketException
            End Try
        Loop
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Sends TERM to the bash process by its id, then waits up to ten seconds for it to exit
        ' without checking whether it did.
        Process.Start("kill", "-TERM " & host.Id).WaitForExit()
        host.WaitForExit(10000)
    End Sub
End Class

''' <summary>
''' Holds the last page returned and the form fields parsed from it. Each post sends the current
''' fields, including __VIEWSTATE, and replaces both with the response.
''' </summary>
Public Class WebPage
    Private ReadOnly url As String
    Public Html As String
    Public Fields As New Dictionary(Of String, String)

    Public Sub New(ByVal url As String)
        Me.url = url
        Load(New WebClient().DownloadString(url))
    End Sub

    Private Sub Load(ByVal html As String)
        Me.Html = html
        ' Clears the old fields so that none from the previous page are posted again.
        Fields.Clear()
        For Each tag As Match In Regex.Matches(html, "<input\b[^>]*>")
            Dim type As String = Attribute(tag.Value, "type")
            Dim name As String = Attribute(tag.Value, "name")
            ' Image inputs are left out because a browser sends them only when clicked; Click adds
            ' them as name.x and name.y. An input with no value attribute posts "".
            If name IsNot Nothing AndAlso type <> "image" Then Fields(name) = If(Attribute(tag.Value, "value"), "")
        Next
        For Each area As Match In Regex.Matches(html, "<textarea\b([^>]*)>(.*?)</textarea>", RegexOptions.Singleline)
            ' Drops one newline right after the opening tag, as HTML parsing does, then decodes
            ' entities.
            Fields(Attribute(area.Groups(1).Value, "name")) = HttpUtility.HtmlDecode(Regex.Replace(area.Groups(2).Value, "^\r?\n", ""))
        Next
        For Each list As Match In Regex.Matches(html, "<select\b([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            Dim options As MatchCollection = Regex.Matches(list.Groups(2).Value, "<option\b[^>]*>")
            Dim value As String = ""
            For Each opt As Match In options
                ' The first option's value is the default, and a selected option replaces it and
                ' ends the search. With options A, B (selected) and C the field is B; with none
                ' selected it is A; with no options it is "".
                If value = "" OrElse opt.Value.Contains("selected=") Then value = Attribute(opt.Value, "value")
                If opt.Value.Contains("selected=") Then Exit For
            Next
            Fields(Attribute(list.Groups(1).Value, "name")) = value
        Next
    End Sub

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        ' Only finds double-quoted attributes preceded by whitespace. A missing attribute gives
        ' Nothing, so a textarea or select without a name makes a Nothing key and the dictionary
        ' throws.
        Dim m As Match = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
        If Not m.Success Then Return Nothing
        Return HttpUtility.HtmlDecode(m.Groups(1).Value)
    End Function

    ' Posts the form as a browser does after a change of the named field (AutoPostBack) or a
    ' __doPostBack call.
    Public Sub PostBack(ByVal target As String, Optional ByVal argument As String = "")
        Fields("__EVENTTARGET") = target
        Fields("__EVENTARGUMENT") = argument
        Post(Fields)
    End Sub

    Public Sub Change(ByVal name As String, ByVal value As String)
        ' Fails the test on an unknown name instead of posting a field the page never had.
        Assert.True(Fields.ContainsKey(name), name & " is not on the page")
        Fields(name) = value
        PostBack(name)
    End Sub

    Public Sub Click(ByVal imageButton As String)
        ' The coordinates go into a copy, so Fields keeps only what the page rendered.
        Dim form As New Dictionary(Of String, String)(Fields)
        form("__EVENTTARGET") = ""
        form("__EVENTARGUMENT") = ""
        form(imageButton & ".x") = "1"
        form(imageButton & ".y") = "1"
        Post(form)
    End Sub

    ' A click on a tree node posts its dotted index.
    Public Sub SelectNode(ByVal index As String)
        ' The tree's hidden field is named tv. An empty target raises no postback event, so the
        ' change is picked up as posted data.
        Fields("tv") = index
        PostBack("")
    End Sub

    ' A click on an enabled tab (0, 1, 2).
    Public Sub ShowTab(ByVal index As Integer)
        ' The tab strip is ts, and the argument is the tab's index among tabs only.
        PostBack("ts", CStr(index))
    End Sub

    Private Sub Post(ByVal form As Dictionary(Of String, String))
        Dim body As New StringBuilder
        For Each pair As KeyValuePair(Of String, String) In form
            body.Append(HttpUtility.UrlEncode(pair.Key)).Append("=").Append(HttpUtility.UrlEncode(pair.Value)).Append("&")
        Next
        Using client As New WebClient()
            client.Headers(HttpRequestHeader.ContentType) = "application/x-www-form-urlencoded"
            ' The response becomes the new page, so the next post carries its fields and view
            ' state.
            Load(client.UploadString(url, body.ToString()))
        End Using
    End Sub

    Public ReadOnly Property Status As String
        Get
            ' Gives "" when the page has no lblStatus span. Without Singleline, a status that
            ' spans lines is not matched.
            Return HttpUtility.HtmlDecode(Regex.Match(Html, "<span id=""lblStatus"">(.*?)</span>").Groups(1).Value)
        End Get
    End Property

    Public ReadOnly Property Xml As String
        Get
            ' Throws KeyNotFoundException if the page has no txtXml field.
            Return Fields("txtXml")
        End Get
    End Property

    ' The tab strip shows the selected tab in bold and enabled tabs as links.
    Public ReadOnly Property Tabs As String
        Get
            Dim strip As String = Regex.Match(Html, "<div id=""ts"">(.*?)</div>").Groups(1).Value
            ' Enabled tabs become "Name+" and the selected tab becomes "*Name". For example,
            ' "[<b>A</b>] [<a href=…>B</a>] [C] " becomes "*A B+ C " once the brackets are
            ' removed.
            strip = Regex.Replace(Regex.Replace(strip, "<a [^>]*>(.*?)</a>", "$1+"), "<b>(.*?)</b>", "*$1")
            Return strip.Replace("[", "").Replace("]", "")
        End Get
    End Property

    Public Function HasField(ByVal name As String) As Boolean
        Return Fields.ContainsKey(name)
    End Function
End Class
