Imports System.Text.RegularExpressions

''' <summary>
''' Drives the admin article pages end to end with a Browser against the shared SiteHost fixture,
''' checking both the returned HTML and the database through site.Sql. Each test logs in with
''' AdminLogIn, which loads the login form first and then posts it back so the form's own state goes
''' with the post. Save adds the editor's image-button coordinates so the post raises the editor's
''' save event. Tests share one site and database, so each adds its own rows and checks them by
''' unique titles.
''' </summary>
Public Class AdminArticleTests
    Implements IClassFixture(Of SiteHost)

    Private ReadOnly site As SiteHost

    ''' <summary>
    ''' xUnit builds a new instance for every test, so this insert runs before each one. OR IGNORE
    ''' keeps the repeats from failing, and type 1 exists for the forms that post typeid=1.
    ''' </summary>
    Public Sub New(ByVal site As SiteHost)
        Me.site = site
        site.Sql("INSERT OR IGNORE INTO type (typeid,type,nclassid) VALUES (1,'国内',1);")
    End Sub

    ''' <summary>
    ''' Shared so AdminSiteTests logs in the same way. The returned HTML and b.LastUrl are those of
    ''' the page reached after the post, such as admin_first.aspx after a good login.
    ''' </summary>
    Friend Shared Function AdminLogIn(ByVal site As SiteHost, ByVal b As Browser, ByVal name As String, ByVal password As String) As String
        b.Get(site.Url("admin/index.aspx"))
        Return b.PostBack(New Dictionary(Of String, String) From {{"username", name}, {"password", password}, {"login_button", "登录"}})
    End Function

    Private Function Admin() As Browser
        Dim b As New Browser()
        AdminLogIn(site, b, "admin", "admin")
        Return b
    End Function

    Private Shared Function Save(ByVal b As Browser, ByVal fields As Dictionary(Of String, String)) As String
        ' An image button arrives in a form post as its name with .x and .y coordinates. Sending
        ' both makes the post count as a click of the editor's save button.
        fields("Flashhtmledit1$saveButton.x") = "3"
        fields("Flashhtmledit1$saveButton.y") = "3"
        Return b.PostBack(fields)
    End Function

    <Fact>
    Public Sub LogIn_LandsOnTheMenuOrRefusesAndLocksAfterThreeFailures()
        Dim b As New Browser()
        Dim html As String = AdminLogIn(site, b, "admin", "admin")
        Assert.EndsWith("/admin/admin_first.aspx", b.LastUrl)
        Assert.Contains("admin_systemman.aspx", html)
        Assert.Contains("admin_logout.aspx", html)
        b.Get(site.Url("admin/admin_logout.aspx"))
        b.Get(site.Url("admin/admin_first.aspx"))
        Assert.EndsWith("/admin/index.aspx", b.LastUrl)
        ' With an empty password the login fails and the browser stays on the login page.
        AdminLogIn(site, b, "admin", "")
        Assert.EndsWith("/admin/index.aspx", b.LastUrl)

        site.Sql("INSERT INTO ArticleAdmin (UserName, TrueName, PassWD, OsKey) VALUES ('guarded', '守', '21232F297A57A5A743894A0E4A801FC3', 'normal');")
        For i As Integer = 1 To 3
            Assert.Contains("请检查您的帐号和密码是否正确", AdminLogIn(site, New Browser(), "guarded", "bad"))
        Next
        html = AdminLogIn(site, New Browser(), "guarded", "bad")
        Assert.Contains("登陆暂时封锁", html)
        Assert.Matches("name=""login_button""[^>]*disabled", html)
        html = AdminLogIn(site, New Browser(), "guarded", "admin")
        Assert.Contains("登陆暂时封锁", html)
    End Sub

    <Fact>
    Public Sub AdminPages_SendAVisitorWithoutLoginBackToIndex()
        Dim b As New Browser()
        b.Get(site.Url("admin/admin_manage.aspx"))
        Assert.EndsWith("/admin/index.aspx", b.LastUrl)
        b.Get(site.Url("admin/Admin_editview.aspx?newsid=1"))
        Assert.Contains("/admin/article_save.aspx?action=nologin", b.LastUrl)
        Assert.Contains("您没有登录或没有这个权限", b.Html)
    End Sub

    <Fact>
    Public Sub Manage_ListsPublishedArticlesAndSearchesThem()
        Dim shown As Integer = site.AddArticle("管理列表文章", True, 20)
        site.AddArticle("管理待审文章", False, 20)
        Dim b As Browser = Admin()
        Dim html As String = b.Get(site.Url("admin/admin_manage.aspx?typeid=20&select_name=x"))
        ' The HTML escapes the ampersand in the link, hence &amp; after the id.
        Assert.Contains("../listview.aspx?newsid=" & shown & "&amp;", html)
        Assert.Contains("Admin_editview.aspx?newsid=" & shown, html)
        Assert.DoesNotContain("管理待审文章", html)
        html = b.PostBack(New Dictionary(Of String, String) From {
            {"admin_menu1$search_key", "列表"}, {"admin_menu1$search_type", "0"}, {"admin_menu1$menunclass", ""}, {"admin_menu1$search_botton", "搜索"}})
        Assert.Contains("/admin/admin_manage.aspx?key=", b.LastUrl)
        Assert.Contains(">管理列表文章<", html)
        Assert.Equal(1, Regex.Matches(html, "Admin_editview.aspx\?newsid=").Count)
    End Sub

    <Fact>
    Public Sub Add_SavesPublishedAndPendingArticles()
        Dim b As Browser = Admin()
        For Each published As Boolean In New Boolean() {True, False}
            b.Get(site.Url("admin/article_add.aspx"))
            Dim fields As New Dictionary(Of String, String) From {
                {"txttitle", "新增" & published.ToString()}, {"typeid", "typeid=1"}, {"zhuantiid", "0"}, {"article_author", "编辑"},
                {"article_comefrom", "本站"}, {"about_word", "k"}, {"picurl", ""}, {"HTMLContent", "<p>新增正文</p>"}}
            If published Then fields("article_shenghe") = "on"
            Assert.Contains("文章添加成功", Save(b, fields))
        Next
        ' site.Sql joins the selected columns with "|". A checked shenghe stores 2, and addauthor
        ' is the admin's session true name.
        Assert.Equal("2|<p>新增正文</p>|编辑|管理员", site.Sql("SELECT shenghe,content,author,addauthor FROM article WHERE title='新增True'"))
        Assert.Equal("1", site.Sql("SELECT shenghe FROM article WHERE title='新增False'"))
    End Sub

    <Fact>
    Public Sub Edit_ChangesTheArticleShownOnListView()
        Dim id As Integer = site.AddArticle("编辑前", True)
        site.Sql("INSERT OR IGNORE INTO type (typeid,type,nclassid) VALUES (2,'国际',1);")
        Dim b As Browser = Admin()
        ' Expiring the UserInfo cookie leaves only the session, so the edit must work without that
        ' cookie.
        b.Cookies.Add(New Net.Cookie("UserInfo", "", "/", "127.0.0.1") With {.Expired = True})
        b.Get(site.Url("admin/Admin_editview.aspx?newsid=" & id))
        Assert.Contains("value=""编辑前""", b.Html)
        Assert.Contains("Button_repub", b.Html)
        Dim html As String = Save(b, New Dictionary(Of String, String) From {
            {"txttitle", "编辑后"}, {"typeid", "typeid=2"}, {"zhuantiid", "0"}, {"article_author", "改者"},
            {"article_comefrom", "本站"}, {"about_word", "k"}, {"picurl", ""}, {"article_shenghe", "on"}, {"HTMLContent", "<p>改过的正文</p>"}})
        Assert.Contains("文章修改成功", html)
        ' One row across both titles means the edit updated in place.
        Assert.Equal("1", site.Sql("SELECT count(*) FROM article WHERE title IN ('编辑前','编辑后')"))
        Assert.Contains("编辑后（栏目：", File.ReadAllText(Path.Combine(site.WebRoot, "xml/event.xml")))
        html = New Browser().Get(site.Url("listview.aspx?newsid=" & id))
        Assert.Contains(">编辑后<", html)
        Assert.Contains("<p>改过的正文</p>", html)
    End Sub

    <Fact>
    Public Sub PublishUnpublishDelete_MoveTheArticleBetweenStates()
        Dim id As Integer = site.AddArticle("待发布", False)
        Dim b As Browser = Admin()
        b.Get(site.Url("admin/Admin_editview.aspx?newsid=" & id))
        Assert.Contains("发布常规格式ID为…" & id & "…的文章成功", b.PostBack(New Dictionary(Of String, String) From {{"Button_pubnormal", "发布文章"}}))
        Assert.Equal("2|管理员", site.Sql("SELECT shenghe,checkpeople FROM article WHERE newsid=" & id))

        b.Get(site.Url("admin/Admin_editview.aspx?newsid=" & id))
        Assert.Contains("已成功撤消", b.PostBack(New Dictionary(Of String, String) From {{"Button_repub", "撤消发布"}}))
        Assert.Equal("1", site.Sql("SELECT shenghe FROM article WHERE newsid=" & id))

        b.Get(site.Url("admin/Admin_editview.aspx?newsid=" & id))
        Assert.Contains("已成功删除", b.PostBack(New Dictionary(Of String, String) From {{"Button_del_sh", "删除文章"}}))
        Assert.Equal("0", site.Sql("SELECT count(*) FROM article WHERE newsid=" & id))
    End Sub

    <Fact>
    Public Sub AddAndEdit_KeepApostrophesAndTheAdminSearchFindsThem()
        Dim b As Browser = Admin()
        Dim fields As New Dictionary(Of String, String) From {
            {"txttitle", "It's a test"}, {"typeid", "typeid=1"}, {"zhuantiid", "0"}, {"article_author", "O'Neil"},
            {"article_comefrom", "本站"}, {"about_word", "it's"}, {"picurl", ""}, {"article_shenghe", "on"}, {"HTMLContent", "<p>x</p>"}}
        b.Get(site.Url("admin/article_add.aspx"))
        Assert.Contains("文章添加成功", Save(b, fields))
        Dim id As String = site.Sql("SELECT newsid FROM article WHERE author='O''Neil'")
        b.Get(site.Url("admin/Admin_editview.aspx?newsid=" & id))
        fields("txttitle") = "It's edited"
        Assert.Contains("文章修改成功", Save(b, fields))
        Assert.Contains("It&#39;s edited", New Browser().Get(site.Url("listview.aspx?newsid=" & id)))
        Assert.Contains("Admin_editview.aspx?newsid=" & id & """", b.Get(site.Url("admin/admin_manage.aspx?searchtype=3&key=" & Uri.EscapeDataString("O'Neil"))))
    End Sub

    <Fact>
    Public Sub AddAndEdit_RefuseAnArticleWithoutAType()
        Dim id As Integer = site.AddArticle("有栏目", True)
        Dim b As Browser = Admin()
        For Each page As String In New String() {"admin/article_add.aspx", "admin/Admin_editview.aspx?newsid=" & id}
            b.Get(site.Url(page))
            Dim html As String = Save(b, New Dictionary(Of String, String) From {
                {"txttitle", "无栏目"}, {"typeid", ""}, {"zhuantiid", "0"}, {"article_author", "a"},
                {"article_comefrom", "b"}, {"about_word", "k"}, {"picurl", ""}, {"HTMLContent", "<p>x</p>"}})
            Assert.Matches("id=""(typeid_val|readme_add)"" style=""color:Red;"">请选择栏目<", html)
        Next
        ' || is SQL string concatenation, so the result reads count|title, e.g. "0|有栏目".
        Assert.Equal("0|有栏目", site.Sql("SELECT (SELECT count(*) FROM article WHERE title='无栏目') || '|' || title FROM article WHERE newsid=" & id))
    End Sub

    <Fact>
    Public Sub PendingArticles_AreReachedFromTheMenuForEditing()
        Dim pending As Integer = site.AddArticle("待审菜单文章", False)
        Dim published As Integer = site.AddArticle("已发布菜单文章", True)
        Dim b As Browser = Admin()
        Dim link As String = Regex.Match(b.Get(site.Url("admin/admin_first.aspx")), "href=""([^""]+)"">待审文章<").Groups(1).Value
        Dim html As String = b.Get(site.Url("admin/" & link))
        Assert.Contains("Admin_editview.aspx?newsid=" & pending & """", html)
        Assert.DoesNotContain("Admin_editview.aspx?newsid=" & published & """", html)
    End Sub
End Class
