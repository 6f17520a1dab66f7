Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions

' Each test class starts a site of its own; they run one at a time, as every cache dependency of a
' site holds an inotify instance and the machine allows 128 a user by default.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The site started as the README's start command starts it, from a copy of the web root with a
''' fresh database, on a loopback port of its own; a browser-like client with its own cookies.
''' </summary>
Public Class SiteHost
    Implements IDisposable

    ''' <summary>
    ''' A GUID makes the temp web root unique to each fixture, and Dispose deletes it.
    ''' </summary>
    Public ReadOnly WebRoot As String = Path.Combine(Path.GetTempPath(), "melranor-site-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Port As Integer
    Private ReadOnly host As Process

    Public Sub New()
        Dim repo As String = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the test binary's folder until it reaches the folder that holds
        ' run-site.sh.
        Do Until File.Exists(Path.Combine(repo, "run-site.sh"))
            repo = Path.GetDirectoryName(repo.TrimEnd("/"c))
        Loop
        Copy(Path.Combine(repo, "003_melranornews/src"), WebRoot)
        ' Binding port 0 lets the system pick a free loopback port. The port is read, then
        ' released and handed to the site.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        ' run-site.sh runs from the repository folder and gets its web root and port through the
        ' WEBROOT and PORT environment variables.
        Dim start As New ProcessStartInfo("bash", "run-site.sh")
        start.WorkingDirectory = repo
        start.UseShellExecute = False
        start.EnvironmentVariables("WEBROOT") = WebRoot
        start.EnvironmentVariables("PORT") = CStr(Port)
        host = Process.Start(start)
        ' Polls every 300 ms for up to 120 seconds. GetResponse throws a WebException for a
        ' refused connection and for an error status alike, so the loop ends only on a success
        ' response. After the deadline, the last exception is rethrown.
        Dim deadline As Date = Date.Now.AddSeconds(120)
        Do
            Try
                Dim probe As HttpWebRequest = CType(WebRequest.Create(Url("admin/htmledit/filenotfound.aspx")), HttpWebRequest)
                probe.GetResponse().Close()
                Exit Do
            Catch ex As WebException
                If Date.Now > deadline Then Throw
                Threading.Thread.Sleep(300)
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Recursive copy that skips .db files, log.xml, event.xml and the obj and uploadfile folders,
    ''' so the copy starts with none of those from the source tree.
    ''' </summary>
    Private Shared Sub Copy(ByVal source As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each f As String In Directory.GetFiles(source)
            Dim name As String = Path.GetFileName(f)
            If Not name.EndsWith(".db") AndAlso name <> "log.xml" AndAlso name <> "event.xml" Then File.Copy(f, Path.Combine(target, name))
        Next
        For Each d As String In Directory.GetDirectories(source)
            Dim name As String = Path.GetFileName(d)
            If name <> "obj" AndAlso name <> "uploadfile" Then Copy(d, Path.Combine(target, name))
        Next
    End Sub

    ''' <summary>
    ''' page is relative and has no leading slash. An empty page gives the site root.
    ''' </summary>
    Public Function Url(ByVal page As String) As String
        Return "http://127.0.0.1:" & Port & "/" & page
    End Function

    ''' <summary>Runs SQL on the site's database with sqlite3 and gives back what it prints.</summary>
    Public Function Sql(ByVal command As String) As String
        ' The database path is quoted, so a temp path with spaces stays one argument.
        Dim start As New ProcessStartInfo("sqlite3", """" & Path.Combine(WebRoot, "database/news.db") & """")
        start.UseShellExecute = False
        start.RedirectStandardInput = True
        start.RedirectStandardOutput = True
        Using sqlite As Process = Process.Start(start)
            sqlite.StandardInput.Write(command)
            ' Closing stdin ends sqlite3's input so the process exits. Output is read to the end
            ' before waiting, so a full pipe cannot block the exit.
            sqlite.StandardInput.Close()
            Dim output As String = sqlite.StandardOutput.ReadToEnd()
            sqlite.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    ''' <summary>Adds an article of the given type (made when missing) and gives back its newsid.</summary>
    Public Function AddArticle(ByVal title As String, ByVal published As Boolean, Optional ByVal typeid As Integer = 1) As Integer
        ' INSERT OR IGNORE keeps an existing type row with that typeid. shenghe is 2 when
        ' published and 1 otherwise. For example, AddArticle("A", True) stores shenghe 2 under
        ' typeid 1, named 类型1. Only the last SELECT prints anything, so the output is the new
        ' article's row id.
        Return CInt(Sql("INSERT OR IGNORE INTO type (typeid,type,nclassid) VALUES (" & typeid & ",'类型" & typeid & "',1);" &
            "INSERT INTO article (title,content,typeid,nclassid,typename,author,Nfrom,shenghe,about,addauthor,picurl,dateandtime) VALUES ('" &
            title & "','<p>" & title & " 正文</p>'," & typeid & ",1,'类型" & typeid & "','作者" & title & "','本站'," & If(published, 2, 1) & ",'key','admin','','2026-12-01');" &
            "SELECT last_insert_rowid();"))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Sends TERM to the bash host and waits up to 30 seconds before deleting the copied web
        ' root.
        Process.Start("kill", "-TERM " & host.Id).WaitForExit()
        host.WaitForExit(30000)
        Directory.Delete(WebRoot, True)
    End Sub
End Class

''' <summary>A browser: keeps cookies, follows redirects, posts forms back with their hidden fields.</summary>
Public Class Browser
    ''' <summary>
    ''' One container for every request this browser makes, so cookies set by any response,
    ''' redirects included, go with later requests.
    ''' </summary>
    Public ReadOnly Cookies As New CookieContainer()
    ''' <summary>
    ''' The URL of the last response. Relative form actions and Location headers are resolved
    ''' against it.
    ''' </summary>
    Public LastUrl As String
    ''' <summary>
    ''' Body of the last page. Click, PostBack and PostBackFile read their form data from it.
    ''' </summary>
    Public Html As String

    ''' <summary>Clicks the postback link showing linkText, within the given part of the last page.</summary>
    Public Function Click(ByVal linkText As String, Optional ByVal part As String = Nothing) As String
        ' Matches an anchor whose __doPostBack call has HTML-encoded quotes and an empty argument.
        ' Its target goes into __EVENTTARGET. When no link matches, the target is an empty string.
        Dim target As String = Regex.Match(If(part, Html), "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">" & linkText & "<").Groups(1).Value
        Return PostBack(New Dictionary(Of String, String) From {{"__EVENTTARGET", target}})
    End Function

    ''' <summary>Clicks a postback link of the grid row that shows rowText.</summary>
    Public Function ClickInRow(ByVal rowText As String, ByVal linkText As String) As String
        ' The tempered pattern stops at the first </tr>, so the match is a single row holding
        ' rowText. Singleline lets the row span line breaks.
        Return Click(linkText, Regex.Match(Html, "<tr[^>]*>(?:(?!</tr>).)*" & Regex.Escape(rowText) & "(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Value)
    End Function

    Public Function [Get](ByVal url As String) As String
        Return Send(url, Nothing)
    End Function

    ''' <summary>Posts the last page's form back: its hidden fields, then the given fields.</summary>
    Public Function PostBack(ByVal fields As Dictionary(Of String, String)) As String
        Dim body As New StringBuilder()
        For Each field As KeyValuePair(Of String, String) In FormFields(fields)
            ' Each pair is percent-encoded and followed by &. The trailing & leaves an empty last
            ' pair.
            body.Append(Uri.EscapeDataString(field.Key) & "=" & Uri.EscapeDataString(field.Value) & "&")
        Next
        Return Send(FormAction(), Encoding.UTF8.GetBytes(body.ToString()), "application/x-www-form-urlencoded")
    End Function

    ''' <summary>Posts the last page's form back as multipart/form-data with one file.</summary>
    Public Function PostBackFile(ByVal fields As Dictionary(Of String, String), ByVal fileField As String, ByVal fileName As String, ByVal content As Byte()) As String
        Dim boundary As String = "----melranor" & Guid.NewGuid().ToString("N")
        Dim body As New MemoryStream()
        ' The byte count is taken from the same UTF-8 encoding, so multi-byte text is written in
        ' full.
        Dim part As Action(Of String) = Sub(text) body.Write(Encoding.UTF8.GetBytes(text), 0, Encoding.UTF8.GetByteCount(text))
        For Each field As KeyValuePair(Of String, String) In FormFields(fields)
            part("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & field.Key & """" & vbCrLf & vbCrLf & field.Value & vbCrLf)
        Next
        part("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & fileField & """; filename=""" & fileName & """" & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf & vbCrLf)
        ' The file bytes are written raw. The closing boundary after them starts with CRLF, as
        ' multipart requires.
        body.Write(content, 0, content.Length)
        part(vbCrLf & "--" & boundary & "--" & vbCrLf)
        Return Send(FormAction(), body.ToArray(), "multipart/form-data; boundary=" & boundary)
    End Function

    Private Function FormFields(ByVal fields As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim all As New Dictionary(Of String, String)
        ' Only hidden inputs whose attributes appear in exactly the order type, name, id, value
        ' are picked up. The given fields are added after them, so a given field overrides a
        ' hidden field of the same name.
        For Each m As Match In Regex.Matches(Html, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            all(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        For Each field As KeyValuePair(Of String, String) In fields
            all(field.Key) = field.Value
        Next
        Return all
    End Function

    Private Function FormAction() As String
        ' The action is HTML-decoded and resolved against LastUrl. With no form on the page, the
        ' empty action resolves to LastUrl itself.
        Return New Uri(New Uri(LastUrl), WebUtility.HtmlDecode(Regex.Match(Html, "<form [^>]*action=""([^""]*)""").Groups(1).Value)).ToString()
    End Function

    Public Function Send(ByVal url As String, ByVal body As Byte(), Optional ByVal contentType As String = Nothing) As String
        Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
        request.CookieContainer = Cookies
        request.Timeout = 120000
        ' Redirects are followed by hand below, so each Location can be re-decoded and the
        ' follow-up request goes through this same method.
        request.AllowAutoRedirect = False
        request.UserAgent = "Mozilla/5.0 (X11; Linux x86_64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0 Safari/537.36"
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = contentType
            Using stream As Stream = request.GetRequestStream()
                stream.Write(body, 0, body.Length)
            End Using
        End If
        Dim response As HttpWebResponse
        Try
            response = CType(request.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            response = CType(ex.Response, HttpWebResponse)
        End Try
        Using response
            ' Set before any redirect is followed, so a relative Location resolves against the URL
            ' that sent it.
            LastUrl = response.ResponseUri.ToString()
            Dim location As String = response.Headers("Location")
            If location IsNot Nothing Then
                ' as a browser does, the Location's bytes are read as UTF-8
                location = Encoding.UTF8.GetString(Encoding.GetEncoding(28591).GetBytes(location))
                ' Follows the redirect as a GET with no body, even when the first request was a
                ' POST. The recursive call sets LastUrl and Html to the final page.
                Return Send(New Uri(New Uri(LastUrl), location).ToString(), Nothing)
            End If
            ' The body is always read as UTF-8, whatever charset the response declares.
            Using reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
                Html = reader.ReadToEnd()
            End Using
        End Using
        Return Html
    End Function
End Class
