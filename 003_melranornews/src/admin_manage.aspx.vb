Imports System
Imports System.Data.SqlClient
Imports System.Configuration
Public Class admin_manage
    Inherits System.Web.UI.Page
    Protected WithEvents return_index As System.Web.UI.WebControls.HyperLink
    Protected WithEvents return_type As System.Web.UI.WebControls.HyperLink
    Protected WithEvents return_title As System.Web.UI.WebControls.Label
    Protected WithEvents aa As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents Sqlquery_list As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents addzhuanti_error_message As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Paging grid that is given its column layout and page size below, then filled by Bulid_Pading
    ''' at the end of Page_Load.
    ''' </summary>
    Protected WithEvents DataGridPading1 As melranor.article.Components.DataGridPading

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '不要删除或移动该行。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Only a session KEY of super, check or normal gets through. Any other value, including a
        ' missing entry, sends the browser to index.aspx and ends the response before the list is
        ' built.
        If Not (Session("KEY") = "super" Or Session("KEY") = "check" Or Session("KEY") = "normal") Then
            Response.Redirect("index.aspx")
            Response.End()
        End If

        Dim addzhuanti_error As String
        addzhuanti_error = Request.QueryString("message")

        ' A missing or empty message leaves the label as it is. Otherwise the text is HTML-encoded
        ' before it is shown.
        If addzhuanti_error <> "" Then
            addzhuanti_error_message.Text = Server.HtmlEncode(addzhuanti_error)
        End If


        Dim sys_name, classification, select_name As String
        Dim myarticleclass As melranor.article.twotipclass.iArticleClass
        Dim sql_key, si As String
        Dim page_info As melranor.article.Components.PadingPageInfo
        '此字符串是为每页的控件上显示进行分页连接
        si = "article"
        ' si grows by one suffix for each filter applied and is passed to Bulid_Pading as the
        ' paging key. sql_key collects " and ..." clauses that follow the shenghe condition in the
        ' final query.
        sql_key = ""

        return_type.Text = " 全部管理栏目 "
        return_title.Text = " 全部管理文章 "
        ' Zero means the session places no type or class restriction on the list.
        Dim nclassid As Integer = 0
        Dim typeid As Integer = 0

        If Session("typeselect") <> "" Then
            ' The session value is lower-cased and its prefix removed before CInt. For example,
            ' "TypeID=5" becomes "5", giving si "article_typeid_5" and sql_key " and typeid=5". A
            ' non-numeric remainder makes CInt throw.
            If InStr(Convert.ToString(Session("typeselect")).ToLower, "typeid=") <> 0 Then
                typeid = CInt(Replace(Convert.ToString(Session("typeselect")).ToLower, "typeid=", ""))
                return_type.NavigateUrl = "admin_manage.aspx?typeid=" & typeid & "&select_name=所有文章"
                return_title.Text = " 所有文章 "
                si = si & "_typeid_" & typeid
                sql_key = " and typeid=" & typeid
            ElseIf InStr(Convert.ToString(Session("typeselect")).ToLower, "nclassid=") <> 0 Then
                nclassid = CInt(Replace(Convert.ToString(Session("typeselect")).ToLower, "nclassid=", ""))
                return_type.NavigateUrl = "admin_manage.aspx?nclassid=" & nclassid & "&select_name=所有文章"
                return_title.Text = " 所有文章 "
                si = si & "_nclassid_" & nclassid
                sql_key = " and nclassid=" & nclassid
            End If
        End If
        select_name = Trim(Request.QueryString("select_name"))

        '获取文章所属栏目
        If Request.QueryString("nclassid") <> "" Then
            If nclassid <> 0 Then
                ' When the session already fixes nclassid, a query nclassid only changes the link
                ' and title; the SQL filter stays the session's. For example, session nclassid=3
                ' with query nclassid=7 still lists class 3. CDbl throws on non-numeric text.
                If nclassid = CDbl(Request.QueryString("nclassid")) Then

                Else
                    return_type.NavigateUrl = "admin_manage.aspx?nclassid=" & nclassid & "&select_name=" & select_name
                    return_title.Text = Server.HtmlEncode(select_name)
                End If
            Else
                return_type.Text = Server.HtmlEncode(select_name)
                return_type.NavigateUrl = "admin_manage.aspx?nclassid=" & Request.QueryString("nclassid") & "&select_name=" & select_name
                return_title.Text = " 所有文章 "
                si = si & "_nclassid_" & Request.QueryString("nclassid")
                ' Val followed by CLng turns "12abc" into 12 and text with no leading digits into
                ' 0. si, however, takes the raw query text.
                sql_key = " and nclassid=" & CLng(Val(Request.QueryString("nclassid")))
            End If
        End If

        ' This follows the same rules as nclassid. With no session restriction and both parameters
        ' given, the typeid clause replaces the nclassid clause in sql_key, while si keeps both
        ' suffixes.
        If Request.QueryString("typeid") <> "" Then
            If typeid <> 0 Then
                If typeid = CDbl(Request.QueryString("typeid")) Then

                Else
                    return_type.NavigateUrl = "admin_manage.aspx?typeid=" & typeid & "&select_name=" & select_name
                    return_title.Text = Server.HtmlEncode(select_name)
                End If
            Else
                return_type.Text = Server.HtmlEncode(select_name)
                return_type.NavigateUrl = "admin_manage.aspx?typeid=" & Request.QueryString("typeid") & "&select_name=" & select_name
                return_title.Text = " 所有文章 "
                si = si & "_typeid_" & Request.QueryString("typeid")
                sql_key = " and typeid=" & CLng(Val(Request.QueryString("typeid")))
            End If
        End If
        '获取文章专题信息
        classification = Request.QueryString("zhuantiid")
        sys_name = Request.QueryString("zhuantiname")

        ' The topic filter needs both zhuantiid and zhuantiname, and it replaces sql_key. Only a
        ' session typeid or nclassid is kept beside it. For example, zhuantiid=4 with session
        ' typeid=2 gives si "article_zhuantiid_4_typeid=2" and sql_key " and zhuantiid=4 and
        ' typeid=2".
        If classification <> "" And sys_name <> "" Then
            return_type.Text = "专题文章"
            return_type.NavigateUrl = "zhuantilist.aspx"
            return_title.Text = Server.HtmlEncode(sys_name)
            ' A nonzero Integer converts to True here, so this branch means the session set
            ' typeid.
            If typeid Then
                si = "article_zhuantiid_" & classification & "_typeid=" & typeid
                sql_key = " and zhuantiid=" & CLng(Val(classification)) & " and typeid=" & typeid
            ElseIf nclassid Then
                si = "article_zhuantiid_" & classification & "_nclassid=" & nclassid
                sql_key = " and zhuantiid=" & CLng(Val(classification)) & " and nclassid=" & nclassid
            Else
                si = si & "_zhuantiid_" & classification
                sql_key = " and zhuantiid=" & CLng(Val(classification))
            End If
        End If
        Dim shenghe As String = "2"
        ' shenghe defaults to "2" and switches only on the exact value "1", which also marks si.
        ' The value is placed straight after "shenghe=" in the WHERE clause.
        If Request.QueryString("shenghe") = "1" Then shenghe = "1" : si = si & "_shenghe1"
        '处理搜索操作
        Dim key As String
        Dim searchtypeway2 As Integer
        Dim sql_value As String

        key = Request.QueryString("key")
        If key <> "" Then
            Dim myassembly_str As melranor.article.twotipclass.iStringClass
            myassembly_str = melranor.article.twotipclass.HowToUsingMelranor.iStringClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
            ' changechr comes from the class loaded through the AssemblyFilePath setting and is
            ' applied to the keyword before it is used.
            key = myassembly_str.changechr(key)
        End If

        ' An absent value becomes 0, which selects title search. Non-numeric text throws on the
        ' implicit conversion.
        searchtypeway2 = Request.QueryString("searchtype")

        If key <> "" Then
            ' Single quotes are doubled for the SQL literal, so O'Neil becomes O''Neil. A
            ' searchtype outside 0 to 3 adds no text condition.
            Dim likekey As String = key.Replace("'", "''")
            If searchtypeway2 = 0 Then
                sql_key = sql_key & " and (title like '%" & likekey & "%')"
            End If
            If searchtypeway2 = 1 Then
                sql_key = sql_key & " and (content like '%" & likekey & "%')"
            End If
            If searchtypeway2 = 2 Then
                sql_key = sql_key & " and (dateandtime like '%" & likekey & "%')"
            End If
            If searchtypeway2 = 3 Then
                sql_key = sql_key & " and (author like '%" & likekey & "%')"
            End If
            return_type.Text = "检索范围"
            return_title.Text = Server.HtmlEncode(Request.QueryString("searchtypeway")) & " <IMG height=""9"" src=""../images/dot.gif""> " & Server.HtmlEncode(select_name) & " <IMG height=""9"" src=""../images/dot.gif""> 检索词：" & key
            ' A search resets si to "search", dropping earlier suffixes, while sql_key keeps the
            ' category and topic filters.
            si = "search"
            ' The search query leaves out zhuantiid. Both queries sort newest first and break ties
            ' by ascending newsid.
            sql_value = "SELECT newsid,title,author,dateandtime,typeid,nclassid, shtmlurl, shtml_y FROM article where shenghe=" & shenghe & sql_key & " order by dateandtime desc,newsid asc"
        Else
            sql_value = "SELECT newsid,title,author,dateandtime,typeid,nclassid,zhuantiid, shtmlurl, shtml_y FROM article where shenghe=" & shenghe & sql_key & " order by dateandtime desc,newsid asc"
        End If


        ' These four arrays run in parallel, one entry per grid column at indexes 0 to 3.
        Dim column_name As String() = New String(3) {"ID", "标题", "作者", "时间"}
        Dim column_Key As String() = New String(3) {"newsid", "title", "author", "dateandtime"}
        ' Only the title column links: the page comes from column_url and the field filling the
        ' link from column_Value, here newsid.
        Dim column_url As String() = New String(3) {"", "../listview.aspx", "", ""}
        Dim column_Value As String() = New String(3) {"", "newsid", "", ""}
        Dim column_width As Integer() = New Integer(3) {30, 0, 160, 80}

        page_info = New melranor.article.Components.PadingPageInfo
        With page_info
            .PadingDataKeyFiled = "newsid"
            .PadingColumnHeaderName = column_name
            .PadingColumnItemFiled = column_Key
            .PadingColumnUrlExpress = column_Value
            .PadingColumnUrlName = column_url
            .PadingColumnWidth = column_width
        End With
        DataGridPading1.SetPadingPageInfo = page_info
        ' Each page of the grid shows 17 rows.
        DataGridPading1.SetPadingPageSize = 17
        myarticleclass = melranor.article.twotipclass.HowToUsingMelranor.iArticleClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        myarticleclass.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")
        ' The article class is loaded from the configured assembly path and given the connection
        ' string and log setting before it builds the grid.
        myarticleclass.SetLogXmlDocument = ConfigurationSettings.AppSettings("logxml")


        ' The last argument is True only when shenghe stayed at its default of "2".
        myarticleclass.Bulid_Pading(DataGridPading1, si, sql_value, shenghe = "2")
    End Sub


End Class
