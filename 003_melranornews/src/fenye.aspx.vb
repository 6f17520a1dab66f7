Imports melranor.article.twotipclass
Imports melranor.article.Components
Imports System.Configuration

Public Class fenye
    Inherits System.Web.UI.Page
	Protected WithEvents return_index As System.Web.UI.WebControls.HyperLink
	Protected WithEvents return_type As System.Web.UI.WebControls.HyperLink
	Protected WithEvents return_title As System.Web.UI.WebControls.Label
	Protected WithEvents new_top As System.Web.UI.WebControls.Label
	Protected WithEvents new_hot As System.Web.UI.WebControls.Label
	Protected WithEvents ArticleTop1 As ArticleTop
	Protected WithEvents DataGridPading1 As DataGridPading
	Protected WithEvents aa As System.Web.UI.HtmlControls.HtmlTable
	Protected WithEvents ArticleTop2 As ArticleTop
	

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '设计器所必需的。
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Returns value only if it is a non-empty run of ASCII digits, and otherwise returns "0". For
    ''' example, "12" stays "12", while "12a", "-1", "" or a missing value give "0", so only digits
    ''' reach the SQL filters.
    ''' </summary>
    Private Function SafeId(ByVal value As String) As String
        If value Is Nothing OrElse value = "" Then Return "0"
        Dim ch As Char
        For Each ch In value
            If ch < "0"c OrElse ch > "9"c Then Return "0"
        Next
        Return value
    End Function

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Passed as a name to Bulid_Pading. Each filter below appends its raw query value, e.g.
        ' nclassid=3 gives "article_nclassid_3".
        Dim tablename As String = "article"
        Dim zhuantiid As String
        Dim key As String, str_where As String = ""
        return_type.Text = " 全部栏目 "
        new_top.Text = " 全部栏目 "
        new_hot.Text = " 全部栏目 "
        return_title.Text = " 所有文章 "
        ' select_name stays raw for the link URLs below, while its encoded copy select_text is
        ' what the labels show.
        Dim select_name As String = Trim(Request.QueryString("select_name"))
        Dim select_text As String = Server.HtmlEncode(select_name)
        '栏目
        If Request.QueryString("nclassid") <> "" Then
            return_type.Text = select_text
            new_top.Text = select_text
            new_hot.Text = select_text
            return_type.NavigateUrl = "fenye.aspx?nclassid=" & Request.QueryString("nclassid") & "&select_name=" & select_name
            return_title.Text = " 所有文章 "
            tablename &= "_nclassid_" & Request.QueryString("nclassid")
            ' Assigned with =, not appended, so when several filters are given the later branch
            ' wins. For example, nclassid=3&typeid=5 leaves only " and typeid=5", while tablename
            ' becomes "article_nclassid_3_typeid_5".
            str_where = " and nclassid=" & SafeId(Request.QueryString("nclassid"))
        End If
        '类型
        If Request.QueryString("typeid") <> "" Then
            return_type.Text = select_text
            new_top.Text = select_text
            new_hot.Text = select_text
            return_type.NavigateUrl = "fenye.aspx?typeid=" & Request.QueryString("typeid") & "&select_name=" & select_name
            return_title.Text = " 所有文章 "
            tablename &= "_typeid_" & Request.QueryString("typeid")
            str_where = " and typeid=" & SafeId(Request.QueryString("typeid"))
        End If
        '专题ID
        zhuantiid = Request.QueryString("zhuantiid")
        Dim zhuantiname As String = Request.QueryString("zhuantiname")
        ' The topic filter needs both zhuantiid and zhuantiname, so it is ignored if only one is
        ' present. When it applies, it replaces any column or type condition.
        If zhuantiid <> "" And zhuantiname <> "" Then
            return_type.Text = "专题文章"
            return_type.NavigateUrl = "zhuantilist.aspx"
            return_title.Text = Server.HtmlEncode(zhuantiname)
            tablename &= "_zhuantiid_" & zhuantiid
            str_where = " and zhuantiid=" & SafeId(zhuantiid)
        End If
        key = Request.QueryString("key")
        If key <> "" Then
            Dim changewordstring As iStringClass
            changewordstring = HowToUsingMelranor.iStringClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
            ' changechr rewrites the search key through the iStringClass helper. An empty key
            ' skips both this step and the search branch.
            key = changewordstring.changechr(key)
        End If
        ' A missing searchtype converts to 0, making title search the default. Values other than 0
        ' to 3 add no text condition.
        Dim searchtype As Integer = Request.QueryString("searchtype")
        Dim sqltext As String
        If key <> "" Then
            ' Doubling single quotes keeps the key inside the SQL string literal, e.g. O'Brien
            ' becomes O''Brien.
            Dim likekey As String = key.Replace("'", "''")
            If searchtype = 0 Then str_where &= " and (title like '%" & likekey & "%')"
            If searchtype = 1 Then str_where &= " and (content like '%" & likekey & "%')"
            If searchtype = 2 Then str_where &= " and (dateandtime like '%" & likekey & "%')"
            If searchtype = 3 Then str_where &= " and (author like '%" & likekey & "%')"
            return_type.Text = "检索范围"
            return_title.Text = Server.HtmlEncode(Request.QueryString("searchtypeway")) & " <IMG height=""9"" src=""images/dot.gif""> " & new_top.Text & " <IMG height=""9"" src=""images/dot.gif""> 检索词：" & key
            ' A search replaces the accumulated name with "search", dropping the column, type or
            ' topic suffixes.
            tablename = "search"
            ' Search results omit the zhuantiid column that the plain listing selects. Both
            ' queries keep only rows with shenghe=2, newest first.
            sqltext = "SELECT  newsid,title,author,dateandtime,typeid,nclassid, shtmlurl, shtml_y " & _
            "FROM article where shenghe=2" & str_where & " order by dateandtime desc"
        Else
            sqltext = "SELECT  newsid,title,author,dateandtime,typeid,nclassid,zhuantiid, shtmlurl, shtml_y " & _
            "FROM article where shenghe=2" & str_where & " order by dateandtime desc"
        End If
        Dim ppi As PadingPageInfo
        With ppi
            ' The five arrays are parallel by index. Index 0 describes the title column, paired
            ' with listview.aspx and the newsid field, and indexes 1 and 2 describe the plain
            ' author and time columns.
            Dim c_headname As String() = {"标题", "作者", "时间"}
            Dim c_itemfiled As String() = {"title", "author", "dateandtime"}
            Dim c_urlname As String() = {"listview.aspx", "", ""}
            Dim c_urlexpress As String() = {"newsid", "", ""}
            Dim c_w As Integer() = {0, 160, 80}

            .PadingDataKeyFiled = "newsid"
            .PadingColumnHeaderName = c_headname
            .PadingColumnItemFiled = c_itemfiled
            .PadingColumnUrlExpress = c_urlexpress
            .PadingColumnUrlName = c_urlname
            .PadingColumnWidth = c_w
        End With
        DataGridPading1.SetPadingPageInfo = ppi
        DataGridPading1.SetPadingPageSize = 17
        '*为了不和首页重复，每页为十七个*/
        Dim listpage As iArticleClass

        ' The article helper receives its connection string and log setting before Bulid_Pading
        ' runs sqltext into DataGridPading1.
        listpage = HowToUsingMelranor.iArticleClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        '取得必要参数
        listpage.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")
        listpage.SetLogXmlDocument = ConfigurationSettings.AppSettings("logxml")

        listpage.Bulid_Pading(DataGridPading1, tablename, sqltext)
        '生成分页列表
    End Sub

End Class
