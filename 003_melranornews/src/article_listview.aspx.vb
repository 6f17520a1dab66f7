Imports melranor.article
''' <summary>
''' Shows one article chosen by the "newsid" query value. It either redirects to a prebuilt static
''' HTML copy or fills the labels from the record returned by GetArticle_View.
''' </summary>
Public Class article_listview
    Inherits System.Web.UI.Page
    Protected return_index As System.Web.UI.WebControls.HyperLink
    Protected return_title As System.Web.UI.WebControls.Label
    Protected return_title_1 As System.Web.UI.WebControls.Label
    Protected return_info As System.Web.UI.WebControls.Label
    Protected return_content As System.Web.UI.WebControls.Label
    Protected return_checkpeople As System.Web.UI.WebControls.Label
    Protected return_type As System.Web.UI.WebControls.HyperLink
    Protected return_zhuanti As System.Web.UI.WebControls.HyperLink
    Protected top_new As System.Web.UI.WebControls.Label
    '记录当前页
    Public courenturl As String
    Public currenttitle As String

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '不要删除或移动下面这行。
        InitializeComponent()
    End Sub

#End Region
    Protected WithEvents Panel_top As System.Web.UI.HtmlControls.HtmlTableCell

    Protected WithEvents emailbutton As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ArticleTop1 As melranor.article.Components.ArticleTop

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        courenturl = Request.Url.ToString

        Dim id As Integer
        Dim way As String
        Dim htmlwritepath As String
        Dim iac As twotipclass.iArticleClass
        Dim istc As twotipclass.iStringClass
        Dim av As twotipclass.ArticleListView

        ' A missing newsid gives 0 through CInt(Nothing). A non-numeric value throws
        ' InvalidCastException.
        id = CInt(Request.QueryString.Item("newsid"))
        way = Request.QueryString.Item("way")
        iac = twotipclass.HowToUsingMelranor.iArticleClass(System.Configuration.ConfigurationSettings.AppSettings.Item("AssemblyFilePath"))
        iac.SetDBConnstring = System.Configuration.ConfigurationSettings.AppSettings.Item("ConnstringA")
        ' Only way=adminway takes this branch. Session KEY must be "super", "check" or "normal",
        ' or the user is sent to the error page. Admin views pass False to GetArticle_View and
        ' public views pass True.
        If way <> "" And way = "adminway" Then
            If Session.Item("KEY") <> "super" And Session.Item("KEY") <> "check" And Session.Item("KEY") <> "normal" Then
                Response.Redirect("js/error.htm", True)
                Exit Sub
            End If
            av = iac.GetArticle_View(id, False)
        Else
            av = iac.GetArticle_View(id, True)
        End If

        ' When GetArticle_View reports no usable article, the user goes to the error page instead
        ' of seeing empty labels.
        If av.ArticleBool = False Then
            Response.Redirect("js/error.htm", True)
        Else

            ' The static copy is used only when ArticleShtml_Y is 1, the URL is non-empty and the
            ' file exists under "html_write". For example, a flagged article whose file was
            ' deleted falls through to the dynamic render below. AndAlso skips the file check when
            ' the earlier tests fail.
            If av.ArticleShtml_Y = 1 And av.ArticleShtmlUrl <> "" AndAlso System.IO.File.Exists(System.Configuration.ConfigurationSettings.AppSettings.Item("html_write") + av.ArticleShtmlUrl) Then

                Dim htmlreadpath As String

                ' The same relative ArticleShtmlUrl is joined to "html_read" for the browser URL
                ' and to "html_write" for the disk path. The two settings must point to the same
                ' folder.
                htmlreadpath = System.Configuration.ConfigurationSettings.AppSettings.Item("html_read") + av.ArticleShtmlUrl
                htmlwritepath = System.Configuration.ConfigurationSettings.AppSettings.Item("html_write") + av.ArticleShtmlUrl
                If System.IO.File.Exists(htmlwritepath) Then
                    Response.Redirect(htmlreadpath, True)
                End If
            Else

                ' The topic name "无" gets no link, but its text is still shown.
                If av.ArticleZhuanTiName <> "无" Then
                    return_zhuanti.NavigateUrl = "fenye.aspx?zhuantiid=" & CStr(av.ArticleZhuanTiId) & "&zhuantiname=" & Server.UrlEncode(av.ArticleZhuanTiName)
                End If
                return_zhuanti.Text = Server.HtmlEncode(av.ArticleZhuanTiName)
                return_type.Text = Server.HtmlEncode(av.ArticleTypeName)
                ' A type id of 0 leaves the type label without a link.
                If av.ArticleTypeId <> 0 Then
                    return_type.NavigateUrl = "fenye.aspx?typeid=" & CStr(av.ArticleTypeId) & "&select_name=" & Server.UrlEncode(av.ArticleTypeName)
                End If
                istc = twotipclass.HowToUsingMelranor.iStringClass(System.Configuration.ConfigurationSettings.AppSettings.Item("AssemblyFilePath"))
                ' The shortened title from GetWordTrueLength(…, 24) goes in return_title, while
                ' return_title_1 keeps the full title.
                return_title.Text = Server.HtmlEncode(istc.GetWordTrueLength(av.ArticleTitle, 24))
                return_title_1.Text = Server.HtmlEncode(av.ArticleTitle)
                currenttitle = av.ArticleTitle
                return_info.Text = "<A href=" & Chr(34) & "http://home.school.example" & Chr(34) & ">示例网站文章管理系统</A><br><br>作者：<font color=" & Chr(34) & "#FF0000" & Chr(34) & ">" & Server.HtmlEncode(av.ArticleAuthor) & "</font>    来源：<font color=" & Chr(34) & "#FF0000" & Chr(34) & ">" & Server.HtmlEncode(av.ArticleNfrom) & "</font>    阅读：( <font color=" & Chr(34) & "#FF0000" & Chr(34) & ">" & CStr(av.ArticleHits) & "</font> )次<br><br>"
                ' The content is assigned without HtmlEncode, so the article's stored markup
                ' renders as HTML, unlike the encoded fields around it.
                return_content.Text = av.ArticleContent
                return_checkpeople.Text = "投稿：" & Server.HtmlEncode(av.ArticleAddAuthor) & "   审核：" & Server.HtmlEncode(av.ArticleCheckPeople) & "   发布时间：<font color=" & Chr(34) & "#FF0000" & Chr(34) & ">" & av.ArticleDateAndTime & "</font>"
                top_new.Text = Server.HtmlEncode(av.ArticleTypeName)
                ' top_hot is declared further down the class. Declaration order does not matter in
                ' VB.
                top_hot.Text = Server.HtmlEncode(av.ArticleTypeName)
            End If
        End If
    End Sub
    Protected WithEvents top_hot As System.Web.UI.WebControls.Label
    Protected WithEvents Articletop2 As melranor.article.Components.ArticleTop
    Protected WithEvents ArticleTop3 As melranor.article.Components.ArticleTop

End Class
