Imports melranor.article.twotipclass
Imports System.Configuration

''' <summary>
''' Administrator login page. It checks the name and password through the user component, fills the
''' session and an UserInfo cookie on success, and counts failures per user name in the application
''' cache to lock the form.
''' </summary>
Public Class article_admin_index
    Inherits System.Web.UI.Page

    Protected WithEvents login_button As System.Web.UI.WebControls.Button
    Protected WithEvents error_message As System.Web.UI.WebControls.Label
    Protected WithEvents hide_error_message As System.Web.UI.WebControls.Panel
#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    'NOTE: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它。

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '不要删除或移动以下这行
        '
        InitializeComponent()
    End Sub

    Protected WithEvents username As System.Web.UI.WebControls.TextBox
    Protected WithEvents Requiredfieldvalidator1 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents Regularexpressionvalidator1 As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents password As System.Web.UI.WebControls.TextBox
    Protected WithEvents RequiredFieldValidator As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents RegularExpressionValidator As System.Web.UI.WebControls.RegularExpressionValidator

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The key uses the posted name, so a postback checks the count for the name just typed
        ' before the click handler runs. A missing entry compares as 0. On a first visit the box
        ' is empty and the key is the bare prefix.
        If Cache("admin_login_count" & username.Text) > 3 Then
            hide_error_message.Visible = True
            error_message.Text = "未登陆成功，登陆暂时封锁"
            login_button.Enabled = False
        End If
        If IsPostBack = True Then
            ' A postback that arrives by any method other than POST gets a script that alerts and
            ' steps back in history, and the response ends.
            If Request.HttpMethod <> "POST" Then
                Response.Write("<script language=JavaScript>{alert('非法方式提交数据，请重新输入！');}</script>")
                Response.Write("<script Language=Javascript>javascript:history.go(-1);</script>")
                Response.End() : Response.Clear()
            End If
        End If
    End Sub

    Private Sub login_button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles login_button.Click
        ' Page_Load may have disabled the button for a locked name. This check refuses that name
        ' even with the right password.
        If Not login_button.Enabled Then Exit Sub
        Dim iuser As iUserClass = HowToUsingMelranor.iUserClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        iuser.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")
        Dim ruser As AdminUserInfo = iuser.CheckAdminUserLogin(username.Text, password.Text)
        ' An empty UserName in the result marks a failed check.
        If ruser.UserName <> "" Then
            Session("admin_login_state") = "login"
            Session("UserName") = ruser.UserName
            Session("trueName") = ruser.TrueName
            ' OsKey becomes the session KEY that the admin pages compare with "super", "check" or
            ' "normal".
            Session("KEY") = ruser.OsKey
            Session("M_id") = ruser.M_id
            Session("typeselect") = ruser.TypeSelect
            ' article_add requires Upload_Level to equal 1, so every admin who logs in here may
            ' add articles.
            Session("Upload_Level") = 1


            'FormsAuthentication:

            System.Web.Security.FormsAuthentication.SetAuthCookie(ruser.UserName, False, "/")

            '写入到Cookies中的一些用户信息
            Dim cokUserInfo As New System.Web.HttpCookie("UserInfo")
            cokUserInfo.Path = "/"
            cokUserInfo.Expires = System.DateTime.Now.AddHours(2) '添加2小时的cookie
            cokUserInfo.Values("UserName") = ruser.UserName
            cokUserInfo.Values("UserClass") = ruser.TrueName
            cokUserInfo.Values("UserGroup") = "管理员" '用户组
            cokUserInfo.Values("Html_Level") = 1 '添加html的权限
            cokUserInfo.Values("Upload_Level") = 1 '添加文件上传的权限
            cokUserInfo.Values("ShengHe_Level") = 1 '添加审核的权限
            cokUserInfo.Values("MonthePlan_level") = 1
            Response.Cookies.Add(cokUserInfo)
            Response.Redirect("admin_first.aspx")
        Else
            hide_error_message.Visible = True
            ' Stores the old count plus one; a missing entry plus 1 gives 1. Sliding expiration of
            ' Session.Timeout minutes keeps the entry while the name keeps being tried, since each
            ' read or write renews it.
            Cache.Insert("admin_login_count" & username.Text, Cache("admin_login_count" & username.Text) + 1, Nothing, Caching.Cache.NoAbsoluteExpiration, TimeSpan.FromMinutes(Session.Timeout))
            ' Counts 1 to 3 give the retry message. From count 4 on, the lock message shows and
            ' the button is disabled.
            If Cache("admin_login_count" & username.Text) < 4 Then
                error_message.Text = "请检查您的帐号和密码是否正确，注意区分字符大小写"
            Else
                error_message.Text = "你已经三次未登陆成功，登陆暂时封锁"
                login_button.Enabled = False
            End If
        End If
    End Sub

End Class
