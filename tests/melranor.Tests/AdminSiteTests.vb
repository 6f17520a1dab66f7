''' <summary>
''' Exercises the other admin pages (topics, categories, user groups and their users,
''' administrators, site settings and logs) through a logged-in Browser. Results are confirmed by
''' page messages and by querying the database through site.Sql. Fields turns a flat name/value list
''' into the dictionary PostBack sends, and Admin logs in through AdminArticleTests.AdminLogIn. Row
''' actions go through ClickInRow with a cell pattern and a link text. AdminPagingTests, below,
''' checks that grid commands on a second page act on the row clicked.
''' </summary>
Public Class AdminSiteTests
    Implements IClassFixture(Of SiteHost)

    Private ReadOnly site As SiteHost

    Public Sub New(ByVal site As SiteHost)
        Me.site = site
    End Sub

    ''' <summary>
    ''' Defaults to the seeded admin; tests pass other names to log in as accounts they create.
    ''' </summary>
    Private Function Admin(Optional ByVal name As String = "admin", Optional ByVal password As String = "admin") As Browser
        Dim b As New Browser()
        AdminArticleTests.AdminLogIn(site, b, name, password)
        Return b
    End Function

    ''' <summary>
    ''' Reads pairs two at a time, so Fields("a","1","b","2") gives a=1 and b=2. A repeated name
    ''' keeps its last value, and an odd count runs past the end of the array.
    ''' </summary>
    Private Shared Function Fields(ByVal ParamArray pairs As String()) As Dictionary(Of String, String)
        Dim all As New Dictionary(Of String, String)
        For i As Integer = 0 To pairs.Length - 1 Step 2
            all(pairs(i)) = pairs(i + 1)
        Next
        Return all
    End Function

    <Fact>
    Public Sub Topics_AreAddedRenamedAndDeletedWhileTheirArticlesStay()
        Dim b As Browser = Admin()
        b.Get(site.Url("admin/admin_zhuanti.aspx"))
        Assert.Contains("增加专题…科技专题…成功", b.PostBack(Fields("add_zhuanti_name", "科技专题", "add_zhuanti", "增加专题")))
        Assert.Contains("增加专题…A&amp;B+C…成功", b.PostBack(Fields("add_zhuanti_name", "A&B+C", "add_zhuanti", "增加专题")))
        Dim id As String = site.Sql("SELECT zhuantiid FROM zhuanti WHERE zhuantiname='科技专题'")
        Dim article As Integer = site.AddArticle("专题里的文章", True)
        site.Sql("UPDATE article SET zhuantiid=" & id & " WHERE newsid=" & article)
        ' Clicking edit in the topic's row opens a form already holding its current name.
        Assert.Contains("value=""科技专题""", b.ClickInRow(">科技专题<", "编辑"))
        Assert.Contains("更新专题…科学专题…成功", b.PostBack(Fields("zhuanti_edit_text", "科学专题", "edit_zhuanti", "更新专题")))
        Assert.Contains("删除专题…科学专题…成功", b.ClickInRow(">科学专题<", "删除"))
        Assert.Equal("0", site.Sql("SELECT count(*) FROM zhuanti WHERE zhuantiid=" & id))
        ' "0|2": after the topic is deleted the article's zhuantiid is 0, and it stays published
        ' with shenghe 2.
        Assert.Equal("0|2", site.Sql("SELECT zhuantiid,shenghe FROM article WHERE newsid=" & article))
    End Sub

    <Fact>
    Public Sub Categories_TypesAreAddedRenamedAndDeletedOnlyWhenEmpty()
        Dim b As Browser = Admin()
        b.Get(site.Url("admin/admin_sort_next.aspx"))
        Assert.EndsWith("/admin/admin_sort.aspx", b.LastUrl)
        Assert.Contains("admin_sort_next.aspx?nclassid=1&amp;nclass=新闻中心", b.Html)
        b.Get(site.Url("admin/admin_sort_next.aspx?nclassid=1&nclass=" & Uri.EscapeDataString("新闻中心")))
        Assert.Contains("增加栏目…体育…成功", b.PostBack(Fields("add_sort_name", "体育", "add_sort_button", "增加栏目")))
        Dim typeid As String = site.Sql("SELECT typeid FROM type WHERE type='体育'")
        Dim article As Integer = site.AddArticle("体育新闻", True, CInt(typeid))
        b.ClickInRow(">体育<", "编辑")
        Assert.Contains("更新栏目…运动…成功！<BR>其下所属的文章的栏目也同时成功", b.PostBack(Fields("edit_sort_name", "运动", "Button_edittype", "更新栏目")))
        Assert.Equal("运动", site.Sql("SELECT typename FROM article WHERE newsid=" & article))
        b.ClickInRow(">运动<", "删除")
        ' The type still holds an article, so deleting it fails.
        Assert.Contains("的栏目失败", b.PostBack(Fields("Button_deltype", "删除栏目")))
        b.ClickInRow(">运动<", "删除")
        ' This button deletes the type's articles, which the next delete needs.
        Assert.Contains("栏目名为：运动 的栏目成功", b.PostBack(Fields("Button_delarticle", "删除栏目下的文章")))
        b.ClickInRow(">运动<", "删除")
        Dim html As String = b.PostBack(Fields("Button_deltype", "删除栏目"))
        Assert.Contains("删除序号为" & typeid & "的栏目成功", html)
        Assert.DoesNotContain("的栏目失败", html)
        Assert.Contains("增加栏目…R&amp;B #1…成功", b.PostBack(Fields("add_sort_name", "R&B #1", "add_sort_button", "增加栏目")))
        ' The redirect after adding keeps the parent nclass ahead of the message.
        Assert.Contains("nclass=新闻中心&message=", b.LastUrl)
        ' "0|0" means both the type row and its article are gone.
        Assert.Equal("0|0", site.Sql("SELECT count(*), (SELECT count(*) FROM article WHERE newsid=" & article & ") FROM type WHERE typeid=" & typeid))
    End Sub

    <Fact>
    Public Sub UserGroups_AreAddedEditedAndDeletedOnlyWhenEmpty()
        Dim b As Browser = Admin()
        b.Get(site.Url("admin/admin_inputuser.aspx"))
        Assert.Contains("增加新用户组 &#39;编辑组&#39; 成功", b.PostBack(Fields("usergroupname", "编辑组", "htmllevel", "1", "uploadlevel", "0", "shenghelevel", "1", "montheplanlevel", "0", "addusergroup", "增加用户组")))
        b.Get(site.Url("admin/admin_inputuser.aspx"))
        Assert.Contains("增加新用户组 &#39;R&amp;D #2&#39; 成功", b.PostBack(Fields("usergroupname", "R&D #2", "htmllevel", "1", "uploadlevel", "0", "shenghelevel", "1", "montheplanlevel", "0", "addusergroup", "增加用户组")))
        Dim id As String = site.Sql("SELECT UserGroupId FROM UserGroup WHERE UserGroup='编辑组'")
        Assert.Contains("admin_GroupUser.aspx?UserGroupId=" & id & "&amp;UserGroup=编辑组", b.Html)
        b.ClickInRow(">编辑组<", "编辑")
        Assert.Contains("编辑用户组 &#39;编辑部&#39; 成功", b.PostBack(Fields("username", "编辑部", "user_html", "1", "user_upload", "1", "user_shenghe", "0", "user_login", "1", "add_user_button", "编辑用户组")))
        ' The four level flags are stored in the order posted: Html, Upload, ShengHe, MonthePlan.
        Assert.Equal("编辑部|1|1|0|1", site.Sql("SELECT UserGroup,Html_Level,Upload_Level,ShengHe_Level,MonthePlan_level FROM UserGroup WHERE UserGroupId=" & id))
        site.Sql("INSERT INTO UserDB (UserName,UserGroupId,UserGroup) VALUES ('组员'," & id & ",'编辑部')")
        Assert.Contains("删除用户组不成功", b.ClickInRow(">编辑部<", "删除"))
        site.Sql("DELETE FROM UserDB WHERE UserName='组员'")
        Assert.Contains("的用户组成功", b.ClickInRow(">编辑部<", "删除"))
        Assert.Equal("0", site.Sql("SELECT count(*) FROM UserGroup WHERE UserGroupId=" & id))
    End Sub

    <Fact>
    Public Sub GroupUsers_AreListedEditedAndDeleted()
        FormTests.Register(site, New Browser(), "组内用户")
        Dim b As Browser = Admin()
        b.Get(site.Url("admin/admin_GroupUser.aspx?UserGroupId=1&UserGroup=" & Uri.EscapeDataString("普通用户")))
        Assert.Contains(">组内用户<", b.ClickInRow(">组内用户<", "编辑"))
        Assert.Contains("请选择用户组", b.PostBack(Fields("edit_usergroup", "", "edit_button", "修改用户")))
        Assert.Contains("编辑用户 &#39;组内用户&#39; 成功", b.PostBack(Fields("edit_usergroup", "5", "edit_lockuser", "on", "edit_password", "new456", "edit_button", "修改用户")))
        Assert.Equal("5|校内一般用户|1", site.Sql("SELECT UserGroupId,UserGroup,LockUser FROM UserDB WHERE UserName='组内用户'"))
        Assert.Contains("被系统管理员封锁", FormTests.LogIn(site, New Browser(), "组内用户", "new456"))
        ' UserGroup=x only changes the heading; the list is selected by UserGroupId alone.
        b.Get(site.Url("admin/admin_GroupUser.aspx?UserGroupId=5&UserGroup=x"))
        Assert.Contains("删除用户 &#39;组内用户&#39; 成功", b.ClickInRow(">组内用户<", "删除"))
        Assert.Equal("0", site.Sql("SELECT count(*) FROM UserDB WHERE UserName='组内用户'"))
    End Sub

    <Fact>
    Public Sub Administrators_AreAddedEditedAndDeletedAndOnlySuperMayManage()
        Dim b As Browser = Admin()
        b.Get(site.Url("admin/admin_systemman.aspx"))
        Dim add As Dictionary(Of String, String) = Fields("addusername", "editor", "addtruename", "小编", "addpassword", "pw1", "user_power_D", "normal", "user_manage_D", "", "add_user_button", "增加新管理员")
        Assert.Contains("增加新管理员editor成功", b.PostBack(add))
        Assert.Contains("增加新管理员editor失败", b.PostBack(add))
        ' Count 1 after two adds shows the duplicate was not stored. The password column holds a
        ' fixed hex string, not the typed text.
        Assert.Equal("1|6E6FDF956D04289354DCF1619E28FE77", site.Sql("SELECT count(*),PassWD FROM ArticleAdmin WHERE UserName='editor'"))
        b.ClickInRow(">editor<", "编辑")
        Assert.Contains("value=""编辑管理员信息""", b.Html)
        ' Neither the plain password nor its stored form appears in the edit page.
        Assert.DoesNotContain("pw1", b.Html)
        Assert.DoesNotContain("6E6FDF956D04289354DCF1619E28FE77", b.Html)
        Assert.Contains("编辑管理员信息editor成功", b.PostBack(Fields("addusername", "editor", "addtruename", "小编二", "addpassword", "", "user_power_D", "normal", "user_manage_D", "", "add_user_button", "编辑管理员信息")))
        Assert.Equal("1|小编二|normal", site.Sql("SELECT count(*),TrueName,OsKey FROM ArticleAdmin WHERE UserName='editor'"))
        Assert.EndsWith("/admin/admin_first.aspx", Admin("editor", "pw1").LastUrl)
        b.ClickInRow(">editor<", "编辑")
        b.PostBack(Fields("addusername", "editor", "addtruename", "小编二", "addpassword", "pw2", "user_power_D", "normal", "user_manage_D", "", "add_user_button", "编辑管理员信息"))

        Dim normal As Browser = Admin("editor", "pw2")
        Assert.EndsWith("/admin/admin_first.aspx", normal.LastUrl)
        For Each page As String In New String() {"admin_systemman.aspx", "admin_system.aspx", "admin_logmang.aspx", "admin_sort_next.aspx?nclassid=1"}
            normal.Get(site.Url("admin/" & page))
            Assert.EndsWith("/admin/index.aspx", normal.LastUrl)
        Next

        b.Get(site.Url("admin/admin_systemman.aspx"))
        Assert.Contains("的管理员成功", b.ClickInRow(">editor<", "删除"))
        Assert.Equal("0", site.Sql("SELECT count(*) FROM ArticleAdmin WHERE UserName='editor'"))
    End Sub

    <Fact>
    Public Sub SiteSettings_UpdateTheDatabaseAndTheFooterAtOnce()
        Dim b As Browser = Admin()
        b.Get(site.Url("admin/admin_system.aspx"))
        Dim html As String = b.PostBack(Fields("WebTitle", "新标题", "Weburl", "http://127.0.0.1/", "copyright", "新版权", "webmastermail", "m@localhost",
            "addreadme", "说明", "opentime", "2005-01-01", "badword", "", "SMTPServer", "127.0.0.1", "ipstart", "127.0.0.0", "ipend", "127.0.0.255",
            "iflockip", "0", "uploadFlag", "0", "EmailFlag", "1", "htmlurl", "0", "system_edit", "保存设置"))
        Assert.Contains("更新系统设置成功", html)
        Assert.Equal("新版权|新标题", site.Sql("SELECT copyright,WebTitle FROM websystem"))
        html = New Browser().Get(site.Url("index.aspx"))
        Assert.Contains(">新版权<", html)
        Assert.Contains(">新标题<", html)
    End Sub

    <Fact>
    Public Sub Logs_AreShownBackedUpAndReset()
        Dim b As Browser = Admin()
        b.Get(site.Url("admin/admin_zhuanti.aspx"))
        b.PostBack(Fields("add_zhuanti_name", "日志专题", "add_zhuanti", "增加专题"))
        Dim html As String = b.Get(site.Url("admin/admin_logmang.aspx?action=usereventlog"))
        Assert.Contains("增加专题…日志专题…成功", html)
        html = b.PostBack(Fields("backup_button", "用户操作日志备份"))
        ' The backup file name is read from the page message, not assumed.
        Dim backup As String = Text.RegularExpressions.Regex.Match(html, "备份日志为：xml/(event_\d+\.xml)").Groups(1).Value
        Assert.Contains("日志专题", File.ReadAllText(Path.Combine(site.WebRoot, "xml", backup)))
        b.Get(site.Url("admin/admin_logmang.aspx?action=usereventlog"))
        html = b.PostBack(Fields("delete_button", "删除用户操作日志"))
        Assert.Contains("删除用户操作日志成功", html)
        html = b.Get(site.Url("admin/admin_logmang.aspx?action=usereventlog"))
        Assert.DoesNotContain("日志专题", html)
        Assert.Contains("删除用户操作日志成功", html)
    End Sub

    <Fact>
    Public Sub Topics_ShowAtOnceOnEveryTopicList()
        Dim b As Browser = Admin()
        b.Get(site.Url("admin/admin_zhuanti.aspx"))
        b.PostBack(Fields("add_zhuanti_name", "先有专题", "add_zhuanti", "增加专题"))
        Assert.Contains(">先有专题<", New Browser().Get(site.Url("zhuantilist.aspx")))
        Assert.Contains(">先有专题<", b.Get(site.Url("admin/article_add.aspx")))
        b.Get(site.Url("admin/admin_zhuanti.aspx"))
        Assert.Contains(">后加专题<", b.PostBack(Fields("add_zhuanti_name", "后加专题", "add_zhuanti", "增加专题")))
        Assert.Contains(">后加专题<", New Browser().Get(site.Url("zhuantilist.aspx")))
        Assert.Contains(">后加专题<", b.Get(site.Url("admin/article_add.aspx")))
    End Sub

    <Fact>
    Public Sub DataLog_IsBackedUpAndResetAfterATypeRename()
        Dim b As Browser = Admin()
        b.Get(site.Url("admin/admin_sort_next.aspx?nclassid=1&nclass=x"))
        b.PostBack(Fields("add_sort_name", "日志栏目", "add_sort_button", "增加栏目"))
        b.ClickInRow(">日志栏目<", "编辑")
        b.PostBack(Fields("edit_sort_name", "日志栏目二", "Button_edittype", "更新栏目"))
        For Each button As String() In New String()() {New String() {"backup_button", "数据操作日志备份", "备份数据操作日志成功"}, New String() {"delete_button", "删除数据操作日志", "删除数据操作日志成功"}}
            Dim html As String = b.Get(site.Url("admin/admin_logmang.aspx"))
            Dim log As String = Net.WebUtility.HtmlDecode(Text.RegularExpressions.Regex.Match(html, "<textarea[^>]*>(.*?)</textarea>", Text.RegularExpressions.RegexOptions.Singleline).Groups(1).Value)
            Assert.Contains("<BR>", log)
            Assert.Contains(button(2), b.PostBack(Fields("logEntryRepeater", log, button(0), button(1))))
        Next
    End Sub

    <Fact>
    Public Sub QueryText_IsShownAsTextOnTheListPages()
        Dim b As Browser = Admin()
        Dim mark As String = Uri.EscapeDataString("标记<1>")
        For Each page As String In New String() {"admin/admin_manage.aspx?message=" & mark, "admin/admin_manage.aspx?nclassid=1&select_name=" & mark,
                "admin/admin_manage.aspx?zhuantiid=1&zhuantiname=" & mark, "admin/admin_manage.aspx?key=x&searchtypeway=" & mark,
                "admin/admin_zhuanti.aspx?message=" & mark, "zhuantilist.aspx?message=" & mark}
            Dim html As String = b.Get(site.Url(page))
            Assert.Contains("标记&lt;1&gt;", html)
            Assert.DoesNotMatch(">[^<""]*标记<1>", html)
        Next
    End Sub

    <Fact>
    Public Sub Names_ThatDifferOnlyInCaseAreOneName()
        FormTests.Register(site, New Browser(), "casereader")
        Assert.Contains("此帐号已经存在", FormTests.Register(site, New Browser(), "CaseReader"))
        Dim b As Browser = Admin("ADMIN", "admin")
        Assert.EndsWith("/admin/admin_first.aspx", b.LastUrl)
        For Each form As String() In New String()() {
                New String() {"admin_zhuanti.aspx", "add_zhuanti_name", "add_zhuanti", "增加专题", "增加专题失败"},
                New String() {"admin_sort_next.aspx?nclassid=1&nclass=x", "add_sort_name", "add_sort_button", "增加栏目", "增加栏目失败"},
                New String() {"admin_inputuser.aspx", "usergroupname", "addusergroup", "增加用户组", "不成功"}}
            For Each name As String In New String() {"casename", "CaseName"}
                b.Get(site.Url("admin/" & form(0)))
                ' The level fields are posted to all three forms so the user group form is
                ' complete. Only the page after the second, case-changed post is checked.
                b.PostBack(Fields(form(1), name, form(2), form(3), "htmllevel", "0", "uploadlevel", "0", "shenghelevel", "0", "montheplanlevel", "0"))
            Next
            Assert.Contains(form(4), b.Html)
        Next
        b.Get(site.Url("admin/admin_systemman.aspx"))
        Assert.Contains("增加新管理员Admin失败", b.PostBack(Fields("addusername", "Admin", "addtruename", "另一个", "addpassword", "pw", "user_power_D", "normal", "user_manage_D", "", "add_user_button", "增加新管理员")))
    End Sub
End Class

''' <summary>
''' Checks paging on four admin grids: topics, categories, user groups and administrators.
''' </summary>
Public Class AdminPagingTests
    Implements IClassFixture(Of SiteHost)

    Private ReadOnly site As SiteHost

    Public Sub New(ByVal site As SiteHost)
        Me.site = site
    End Sub

    <Fact>
    Public Sub GridCommands_OnPageTwoActOnTheRowClicked()
        Dim rows As New Text.StringBuilder()
        For i As Integer = 1 To 19
            ' Zero padding turns 1 into "01", keeping every batch name the same length.
            Dim n As String = i.ToString("00")
            rows.Append("INSERT INTO zhuanti (zhuantiname) VALUES ('批量专题" & n & "');INSERT INTO type (type,nclassid) VALUES ('批量栏目" & n & "',1);" &
                "INSERT INTO UserGroup (UserGroup) VALUES ('批量组" & n & "');INSERT INTO ArticleAdmin (UserName,TrueName,PassWD,OsKey) VALUES ('batch" & n & "','批量','x','normal');")
        Next
        site.Sql(rows.ToString())
        Dim b As New Browser()
        AdminArticleTests.AdminLogIn(site, b, "admin", "admin")
        b.Get(site.Url("admin/admin_zhuanti.aspx"))
        b.PostBack(New Dictionary(Of String, String) From {{"add_zhuanti_name", "批量专题20"}, {"add_zhuanti", "增加专题"}})
        For Each list As String() In New String()() {New String() {"admin_zhuanti.aspx", "批量专题19"}, New String() {"admin_sort_next.aspx?nclassid=1&nclass=x", "批量栏目19"},
                                                      New String() {"admin_inputuser.aspx", "批量组19"}, New String() {"admin_systemman.aspx", "batch19"}}
            b.Get(site.Url("admin/" & list(0)))
            b.Click("下一页")
            ' The edit form must hold the "19" name, not the row at the same index on the first
            ' page.
            Assert.Contains("value=""" & list(1) & """", b.ClickInRow(">" & list(1) & "<", "编辑"))
        Next
        b.Get(site.Url("admin/admin_zhuanti.aspx"))
        b.Click("下一页")
        b.ClickInRow(">批量专题19<", "删除")
        ' "0|1": the clicked row is gone and the first-page row "02" remains.
        Assert.Equal("0|1", site.Sql("SELECT count(*), (SELECT count(*) FROM zhuanti WHERE zhuantiname='批量专题02') FROM zhuanti WHERE zhuantiname='批量专题19'"))
    End Sub
End Class
