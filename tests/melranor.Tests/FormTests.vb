Imports System.Diagnostics
Imports System.Drawing
Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' All tests share one SiteHost, so they share one running site and one database. Each test
''' registers its own user names, because rows added by one test are still there for the next.
''' </summary>
Public Class FormTests
    Implements IClassFixture(Of SiteHost)

    Private ReadOnly site As SiteHost

    Public Sub New(ByVal site As SiteHost)
        Me.site = site
    End Sub

    ''' <summary>
    ''' Takes the value attribute of the tag whose id comes before value in that same tag, then
    ''' HTML-decodes it. When nothing matches, the failed match gives an empty string, not an error.
    ''' </summary>
    Private Shared Function Value(ByVal html As String, ByVal id As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(html, "id=""" & id & """[^>]*value=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>
    ''' Loads the registration page first, so PostBack has that page's hidden fields and form action
    ''' to post to. The password is always pass123. Pass a different confirm value to make the two
    ''' passwords differ. The email defaults to name@localhost.
    ''' </summary>
    Friend Shared Function Register(ByVal site As SiteHost, ByVal b As Browser, ByVal name As String, Optional ByVal confirm As String = "pass123", Optional ByVal email As String = Nothing) As String
        b.Get(site.Url("user_reg.aspx"))
        Return b.PostBack(New Dictionary(Of String, String) From {
            {"UsersName", name}, {"UsersPwd", "pass123"}, {"ConfirmPwd", confirm}, {"passwordquestion", "问"},
            {"questionanswer", "答"}, {"UsersEmail", If(email, name & "@localhost")}, {"DropDownList_userognization", "学生"}, {"btnReg", "注册"}})
    End Function

    ''' <summary>
    ''' Like Register, this loads the page before posting back, and it returns the page reached
    ''' after any redirects.
    ''' </summary>
    Friend Shared Function LogIn(ByVal site As SiteHost, ByVal b As Browser, ByVal name As String, ByVal password As String) As String
        b.Get(site.Url("userlogin.aspx"))
        Return b.PostBack(New Dictionary(Of String, String) From {{"username", name}, {"password", password}, {"login_button", "登录"}})
    End Function

    <Fact>
    Public Sub Register_AddsAMemberOnceAndWiresItsValidators()
        Dim b As New Browser()
        Dim form As String = b.Get(site.Url("user_reg.aspx"))
        ' (?s) lets .* cross line breaks, so the validator's id and its target control may sit on
        ' different lines.
        Assert.Matches("(?s)id=""username_val"".*controltovalidate.*UsersName", form)
        Assert.Contains("WebResource.axd", form)
        Assert.Contains("注册成功", Register(site, b, "newreader"))
        ' sqlite3 prints the columns of a row joined by "|".
        Assert.Equal("newreader|学生|普通用户", site.Sql("SELECT UserName,UserClass,UserGroup FROM UserDB WHERE UserName='newreader'"))
        ' A fresh browser carries no cookies from the first registration, so the only reason for
        ' the rejection is the duplicate name.
        Assert.Contains("此帐号已经存在", Register(site, New Browser(), "newreader"))
        ' Both the confirm password and the email are bad here. The page must show the password
        ' message, and the count check shows that no row was added.
        Assert.Contains("两次密码不同", Register(site, b, "mismatch", "other", "not-an-email"))
        Assert.Equal("0", site.Sql("SELECT count(*) FROM UserDB WHERE UserName='mismatch'"))
    End Sub

    <Fact>
    Public Sub ValidatorScript_IsServedWithoutThePageFooter()
        Dim b As New Browser()
        Dim page As String = b.Get(site.Url("user_reg.aspx"))
        ' Trailing whitespace is removed, so the page must end exactly with its closing tags.
        Assert.EndsWith("</table></body></html>", page.TrimEnd())
        ' Script src values are HTML-encoded (&amp; between query parts), so they are decoded
        ' before being requested.
        Dim scripts As MatchCollection = Regex.Matches(page, "src=""/(WebResource.axd[^""]+)""")
        Assert.NotEmpty(scripts)
        For Each script As Match In scripts
            Assert.DoesNotContain("</html>", b.Get(site.Url(WebUtility.HtmlDecode(script.Groups(1).Value))))
        Next
    End Sub

    <Fact>
    Public Sub LogIn_SetsTheUserInfoCookieOrShowsTheError()
        Register(site, New Browser(), "loginreader")
        Dim b As New Browser()
        LogIn(site, b, "loginreader", "wrong")
        Assert.Contains("请检查您的帐号和密码是否正确", b.Html)
        Assert.Contains("登录成功", LogIn(site, b, "loginreader", "pass123"))
        ' The cookie's UTF-8 bytes arrive as one Latin-1 character each. Turning them back into
        ' bytes with code page 28591 and decoding them as UTF-8 recovers the Chinese group name.
        Dim raw As String = b.Cookies.GetCookies(New Uri(site.Url("")))("UserInfo").Value
        Dim info As String = System.Text.Encoding.UTF8.GetString(System.Text.Encoding.GetEncoding(28591).GetBytes(raw))
        Assert.Contains("UserName=loginreader", info)
        Assert.Contains("UserGroup=普通用户", info)
        Assert.Contains("Upload_Level=1", info)
        ' Each of these attempts uses a fresh browser, so the expected lock cannot come from one
        ' session's cookies. With the wrong attempt above, that makes five wrong passwords before
        ' the right one is refused.
        For i As Integer = 1 To 4
            LogIn(site, New Browser(), "loginreader", "wrong")
        Next
        Dim locked As String = LogIn(site, New Browser(), "loginreader", "pass123")
        Assert.Contains("登陆暂时封锁", locked)
        Assert.DoesNotContain("登录成功", locked)
    End Sub

    <Fact>
    Public Sub SendEmail_SendsTheRecommendationOrSaysItCannot()
        Dim b As New Browser()
        Dim url As String = site.Url("sendemail.aspx?tempurl=" & Uri.EscapeDataString("http://127.0.0.1/listview.aspx?newsid=7") & "&temptitle=" & Uri.EscapeDataString("推荐的文章"))
        Dim fields As New Dictionary(Of String, String) From {
            {"TextBox_send_name", "小明"}, {"TextBox_receive_name", "小红"}, {"TextBox_receive_email", "friend@localhost"},
            {"TextBox_content", "看看"}, {"send_button", "发送"}}
        ' No mail server is listening yet, so the send must report its error.
        b.Get(url)
        Assert.Contains("EMAIL发送过程中出现错误", b.PostBack(fields))
        ' The page is reloaded before every postback, because PostBack posts the form and hidden
        ' fields of the last page loaded.
        b.Get(url)
        fields("TextBox_receive_email") = "friend"
        ' An address with no @ must be refused as badly formatted before any send is attempted.
        Assert.DoesNotContain("EMAIL发送", b.PostBack(fields))
        Assert.Contains("EMAIL格式不对", b.Html)
        fields("TextBox_receive_email") = "friend@localhost"

        Dim maildir As String = Path.Combine(site.WebRoot, "maildir")
        ' Starts an aiosmtpd server that writes each message it receives into maildir. The
        ' two-second sleep gives it time to bind port 25 before the form is posted.
        Dim smtp As Process = Process.Start("/usr/bin/python3", "-m aiosmtpd -n -l 127.0.0.1:25 -c aiosmtpd.handlers.Mailbox " & maildir)
        Try
            Threading.Thread.Sleep(2000)
            b.Get(url)
            Assert.Contains("EMAIL发送成功", b.PostBack(fields))
        Finally
            ' This runs in Finally, so the mail server is stopped even when the assertion fails.
            ' It is sent TERM and given up to ten seconds to exit.
            Process.Start("kill", "-TERM " & smtp.Id).WaitForExit()
            smtp.WaitForExit(10000)
        End Try
        ' Parses the first file in maildir/new and prints its subject, its body text and the names
        ' of its attachments. UTF-8 is forced on both the Python side and the .NET side, so the
        ' Chinese text compares intact.
        Dim read As New ProcessStartInfo("/usr/bin/python3", "-c ""import email,email.policy,glob,sys; m=email.message_from_binary_file(open(glob.glob(sys.argv[1]+'/new/*')[0],'rb'),policy=email.policy.default); print(m['Subject']); print(m.get_body().get_content()); print([a.get_filename() for a in m.iter_attachments()])"" " & maildir)
        read.UseShellExecute = False
        read.RedirectStandardOutput = True
        read.StandardOutputEncoding = System.Text.Encoding.UTF8
        read.EnvironmentVariables("PYTHONIOENCODING") = "utf-8"
        Dim message As String = Process.Start(read).StandardOutput.ReadToEnd()
        Assert.Contains("你的朋友小明给你推荐的文章：推荐的文章", message)
        Assert.Contains("请从这个地址浏览：http://127.0.0.1/listview.aspx?newsid=7", message)
        Assert.Contains("dxlog1.gif", message)
    End Sub

    <Fact>
    Public Sub Quote_ColoursKeywordsOfTheChosenLanguage()
        Dim b As New Browser()
        b.Get(site.Url("admin/htmledit/quote.aspx"))
        ' With VB chosen, keywords are coloured and the markup inside the string literal is
        ' escaped.
        Dim html As String = b.PostBack(New Dictionary(Of String, String) From {{"TextBox1", "Dim s As String = ""<b>"""}, {"DropDownList1", "VB"}, {"Button1", "转换"}})
        Dim code As String = Value(html, "quotecontent")
        Assert.Contains("以下是VB代码引用", code)
        Assert.Contains("<font color=Blue>Dim</font>", code)
        Assert.Contains("<font color=Red>String</font>", code)
        Assert.Contains("&lt;b&gt;", code)
        b.Get(site.Url("admin/htmledit/quote.aspx"))
        ' With Normal chosen, nothing is coloured, but the text is still escaped and wrapped in
        ' <pre>.
        html = b.PostBack(New Dictionary(Of String, String) From {{"TextBox1", "Dim <i>"}, {"DropDownList1", "Normal"}, {"Button1", "转换"}})
        code = Value(html, "quotecontent")
        Assert.Contains("<pre>Dim &lt;i&gt;</pre>", code)
    End Sub

    <Fact>
    Public Sub Upload_ResizesAndStoresAnImageForAMemberOnly()
        Dim b As New Browser()
        b.Get(site.Url("admin/htmledit/uploadfile.aspx"))
        ' An anonymous visitor is redirected. LastUrl shows the page that is reached after the
        ' redirect is followed.
        Assert.EndsWith("/admin/htmledit/filenotfound.aspx", b.LastUrl)

        Register(site, New Browser(), "uploader")
        Register(site, New Browser(), "reader")
        ' Creates group 90 with Upload_Level 0 and moves reader into it.
        site.Sql("INSERT INTO UserGroup (UserGroupId,UserGroup,Upload_Level) VALUES (90,'只读',0); UPDATE UserDB SET UserGroupId=90 WHERE UserName='reader'")
        LogIn(site, b, "reader", "pass123")
        ' This browser copies reader's cookies but swaps in a UserInfo cookie claiming
        ' Upload_Level=1. The page must still redirect, so that claim alone does not open the
        ' upload page.
        Dim forged As New Browser()
        For Each c As Cookie In b.Cookies.GetCookies(New Uri(site.Url("")))
            forged.Cookies.Add(If(c.Name = "UserInfo", New Cookie("UserInfo", "UserName=reader&Upload_Level=1", "/", "127.0.0.1"), c))
        Next
        forged.Get(site.Url("admin/htmledit/uploadfile.aspx"))
        Assert.EndsWith("/admin/htmledit/filenotfound.aspx", forged.LastUrl)
        LogIn(site, b, "uploader", "pass123")
        b.Get(site.Url("admin/htmledit/uploadfile.aspx"))
        ' Posting an empty file part with no file name must produce the error text.
        Assert.Contains("错误！", b.PostBackFile(New Dictionary(Of String, String) From {{"button_upfile", "上传"}}, "inpfileup", "", New Byte() {}))

        ' The 320×240 upload is expected back at 160×120, half its size on each side.
        Dim png As New MemoryStream()
        Using picture As New Bitmap(320, 240)
            picture.Save(png, Imaging.ImageFormat.Png)
        End Using
        b.Get(site.Url("admin/htmledit/uploadfile.aspx"))
        Dim html As String = b.PostBackFile(New Dictionary(Of String, String) From {{"button_upfile", "上传"}}, "inpfileup", "photo.png", png.ToArray())
        Dim url As String = Value(html, "uploadfileurl")
        Assert.Matches("^/uploadfile/\d+\.png$", url)
        Using stored As Image = Image.FromFile(Path.Combine(site.WebRoot, url.TrimStart("/"c)))
            Assert.Equal(160, stored.Width)
            Assert.Equal(120, stored.Height)
        End Using
        ' The stored image is fetched without any cookies, and it must be served as image/png.
        Dim served As HttpWebResponse = CType(WebRequest.Create(site.Url(url.TrimStart("/"c))).GetResponse(), HttpWebResponse)
        Assert.Equal("image/png", served.ContentType)
        served.Close()
    End Sub
End Class
