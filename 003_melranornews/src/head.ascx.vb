Imports melranor.article
''' <summary>
''' Header user control. It fills a category list once and turns a search submit into a redirect to
''' fenye.aspx with query parameters.
''' </summary>
Public MustInherit Class head
    Inherits System.Web.UI.UserControl

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '不要删除或移动下面这行。
        InitializeComponent()
    End Sub

#End Region
    Protected WithEvents search_key As System.Web.UI.WebControls.TextBox
    Protected WithEvents search_type As System.Web.UI.WebControls.DropDownList
    Protected WithEvents search_botton As System.Web.UI.WebControls.Button
    Protected WithEvents nclass As System.Web.UI.WebControls.DropDownList

    ''' <summary>
    ''' The category list is filled only on first load. On postback the items come back from view
    ''' state, which keeps the user's selection.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        If Not IsPostBack Then
            Dim articleclass As twotipclass.iArticleClass
            articleclass = twotipclass.HowToUsingMelranor.iArticleClass(System.Configuration.ConfigurationSettings.AppSettings.Item("AssemblyFilePath"))
            articleclass.SetDBConnstring = System.Configuration.ConfigurationSettings.AppSettings.Item("ConnstringA")
            articleclass.SetLogXmlDocument = System.Configuration.ConfigurationSettings.AppSettings.Item("logxml")
            articleclass.Addarticle_Sort(nclass, "class_type")
        End If
    End Sub


    Private Sub search_botton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles search_botton.Click
        Dim istc As twotipclass.iStringClass
        Dim key, [type], type_name, _class, _class_name, js, _path As String
        istc = twotipclass.HowToUsingMelranor.iStringClass(System.Configuration.ConfigurationSettings.AppSettings.Item("AssemblyFilePath"))
        ' The key goes through changechr before URL encoding.
        key = istc.changechr(search_key.Text)
        [type] = Me.search_type.SelectedItem.Value
        type_name = Me.search_type.SelectedItem.Text
        _class = Me.nclass.SelectedItem.Value
        _class_name = Me.nclass.SelectedItem.Text
        ' An empty category value adds nothing. Any other value is appended after "&" with no
        ' parameter name, so each list value must carry its own name=value pair. For example,
        ' value "typeid=5" with text "News" adds "&typeid=5&select_name=News".
        If _class = "" Then
            js = ""
        Else
            js = "&" & _class & "&select_name=" & Server.UrlEncode(_class_name)
        End If
        ' The search type value is inserted without UrlEncode, so its list values must already be
        ' URL-safe.
        _path = "fenye.aspx?key=" & Server.UrlEncode(key) & "&searchtype=" & [type] & "&searchtypeway=" & Server.UrlEncode(type_name) & js
        Response.Redirect(_path)
    End Sub
End Class
