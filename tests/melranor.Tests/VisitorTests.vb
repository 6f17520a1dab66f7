Imports System.Text.RegularExpressions

Public Class VisitorTests
    Implements IClassFixture(Of SiteHost)

    ''' <summary>
    ''' The class fixture is shared by every test in the class, so articles added by one test stay
    ''' in the site for the others; each test puts its articles under its own type id, from 10 to
    ''' 14, to keep its checks apart.
    ''' </summary>
    Private ReadOnly site As SiteHost

    Public Sub New(ByVal site As SiteHost)
        Me.site = site
    End Sub

    ''' <summary>The part of a list page that holds its grid, without the side blocks.</summary>
    Private Shared Function Grid(ByVal html As String) As String
        ' The slice runs from the first "DataGridPading1" up to the first "new_top"; if either
        ' marker is missing or comes in the wrong order, Substring gets a negative argument and
        ' throws.
        Dim start As Integer = html.IndexOf("DataGridPading1")
        Return html.Substring(start, html.IndexOf("new_top") - start)
    End Function

    <Fact>
    Public Sub HomePage_ShowsPublishedArticlesOnly()
        site.AddArticle("首页已发布", True, 10)
        site.AddArticle("首页未发布", False, 10)
        Dim html As String = New Browser().Get(site.Url(""))
        ' Only the block between the "最新文章" and "推荐文章" headings is checked for the published
        ' title, while the unpublished title must be absent from the whole page.
        Dim latest As String = html.Substring(html.IndexOf("最新文章"), html.IndexOf("推荐文章") - html.IndexOf("最新文章"))
        Assert.Contains("首页已发布", latest)
        Assert.DoesNotContain("首页未发布", html)
        ' A newsid with no article still returns a page with the home page's latest list.
        Assert.Contains("最新文章", New Browser().Get(site.Url("index.aspx?newsid=99999")))
    End Sub

    <Fact>
    Public Sub Fenye_ListsATypes17APageAndPagesOn()
        For i As Integer = 1 To 20
            site.AddArticle("分页" & i.ToString("00"), True, 11)
        Next
        site.AddArticle("别的类型", True, 12)
        Dim b As New Browser()
        Dim first As String = b.Get(site.Url("fenye.aspx?typeid=11"))
        ' The 20 type-11 titles split into 17 on the first page and 3 on the second; the regex
        ' counts only titles written as text between ">" and "<", such as ">分页07<".
        Assert.Equal(17, Regex.Matches(Grid(first), ">分页\d\d<").Count)
        Assert.DoesNotContain("别的类型", Grid(first))
        Assert.Contains("listview.aspx?newsid=", first)
        ' The second page is reached through the pager link on the page just loaded, not by
        ' building a URL.
        Dim second As String = b.Click("下一页")
        Assert.Equal(3, Regex.Matches(Grid(second), ">分页\d\d<").Count)
    End Sub

    <Fact>
    Public Sub Search_LandsOnFenyeWithTheMatchingTitleOnly()
        site.AddArticle("搜索目标文章", True, 13)
        site.AddArticle("另一篇无关", True, 13)
        site.AddArticle("搜索R&B文章", True, 13)
        site.AddArticle("搜索R其他", True, 13)
        Dim b As New Browser()
        ' Each search starts with a fresh load of the index page before posting the header's
        ' search fields.
        b.Get(site.Url("index.aspx"))
        Dim html As String = b.PostBack(New Dictionary(Of String, String) From {
            {"head1$search_key", "目标"}, {"head1$search_type", "0"}, {"head1$nclass", ""}, {"head1$search_botton", "搜索"}})
        Assert.Contains("/fenye.aspx?key=", b.LastUrl)
        Assert.Contains(">搜索目标文章<", Grid(html))
        Assert.DoesNotContain("另一篇无关", Grid(html))
        b.Get(site.Url("index.aspx"))
        ' "R&B" checks that the whole key is used: if it were cut at "&" to "R", the title "搜索R其他"
        ' would match as well.
        html = b.PostBack(New Dictionary(Of String, String) From {
            {"head1$search_key", "R&B"}, {"head1$search_type", "0"}, {"head1$nclass", ""}, {"head1$search_botton", "搜索"}})
        Assert.Contains(">搜索R&B文章<", Grid(html))
        Assert.DoesNotContain("搜索R其他", Grid(html))
    End Sub

    <Fact>
    Public Sub ListView_ShowsTheArticleCountsAHitAndSendsAMissingOneToTheErrorPage()
        Dim id As Integer = site.AddArticle("浏览文章", True, 14)
        Dim b As New Browser()
        Dim html As String = b.Get(site.Url("listview.aspx?newsid=" & id))
        Assert.Contains("<span id=""return_title_1"">浏览文章</span>", html)
        Assert.Contains("<p>浏览文章 正文</p>", html)
        Assert.Contains("作者浏览文章", html)
        Assert.Contains("sendemail.aspx?tempurl=", html)
        ' After one view, the stored hits value must read "1".
        Assert.Equal("1", site.Sql("SELECT hits FROM article WHERE newsid=" & id))
        b.Get(site.Url("listview.aspx?newsid=99999"))
        Assert.EndsWith("/js/error.htm", b.LastUrl)
        ' With the type and article renamed to "R&B", shtml_y set to 1 and shtmlurl pointing at
        ' missing.htm, the page must still show the body and encode the name as R%26B.
        site.Sql("UPDATE type SET type='R&B' WHERE typeid=14; UPDATE article SET typename='R&B', shtml_y=1, shtmlurl='missing.htm' WHERE newsid=" & id)
        html = b.Get(site.Url("listview.aspx?newsid=" & id))
        Assert.Contains("<p>浏览文章 正文</p>", html)
        Assert.Contains("select_name=R%26B", html)
    End Sub

    <Fact>
    Public Sub TopicList_LinksEachTopicToItsArticles()
        ' The insert and last_insert_rowid() run in one Sql call, so the returned value is the new
        ' topic's id.
        Dim id As String = site.Sql("INSERT INTO zhuanti (zhuantiname,addusername) VALUES ('校园专题','admin'); SELECT last_insert_rowid();")
        Dim html As String = New Browser().Get(site.Url("zhuantilist.aspx"))
        Assert.Contains("href=""fenye.aspx?zhuantiid=" & id & "&amp;zhuantiname=校园专题&amp;"" target=""_blank"">校园专题</a>", html)
    End Sub

    <Fact>
    Public Sub Counter_CountsANewVisitAndShowsWhereItComesFrom()
        Dim first As New Browser()
        ' A first visit is made before today's count is read; the second Browser's three requests
        ' must then raise it by exactly one, not once per page.
        first.Get(site.Url("index.aspx"))
        Dim before As Integer = CInt(site.Sql("SELECT today FROM counters WHERE id=1"))
        Dim visitor As New Browser()
        visitor.Get(site.Url("index.aspx"))
        visitor.Get(site.Url("fenye.aspx?typeid=1"))
        Dim html As String = visitor.Get(site.Url("index.aspx"))
        Assert.Equal(before + 1, CInt(site.Sql("SELECT today FROM counters WHERE id=1")))
        Assert.Contains("您来自：私有网络内部地址", html)
        Assert.Contains("Copyright melranor news", html)
    End Sub
End Class
