Option Explicit On 
Option Strict On

Imports System
Imports System.Configuration
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports melranor.article.twotipclass

''' <summary>
''' Page code that checks a user name and password, issues a forms-authentication cookie plus a
''' "UserInfo" cookie on success, and counts failed attempts per typed user name in the application
''' cache to block further tries.
''' </summary>
Public Class userlogin
    Inherits System.Web.UI.Page

    Protected WithEvents username As System.Web.UI.WebControls.TextBox
    Protected WithEvents password As System.Web.UI.WebControls.TextBox
    Protected WithEvents Requiredfieldvalidator1 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents Regularexpressionvalidator1 As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents RequiredFieldValidator As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents RegularExpressionValidator As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents error_message As System.Web.UI.WebControls.Label
    Protected WithEvents hide_error_message As System.Web.UI.WebControls.Panel
    Protected WithEvents return_index As System.Web.UI.WebControls.HyperLink
    Protected WithEvents Panellogin As System.Web.UI.WebControls.Panel
    Protected WithEvents Panelloginresult As System.Web.UI.WebControls.Panel
    Protected WithEvents Labelloginreadme As System.Web.UI.WebControls.Label
    Protected WithEvents login_button As System.Web.UI.WebControls.Button

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '在此处放置初始化页的用户代码
        InitializeComponent()
    End Sub
#End Region
    '判断作者是否登陆成功，若是登陆成功则关闭登陆页面，显示相应登陆结果
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The counter key is "login_count" followed by whatever is in the user name box; a missing
        ' cache entry is Nothing, which CInt turns into 0. The button is disabled only once the
        ' count exceeds 3, which first happens after the fourth recorded failure.
        If CInt(Cache("login_count" & username.Text)) > 3 Then
            hide_error_message.Visible = True
            error_message.Text = "未登陆成功，登陆暂时封锁"
            login_button.Enabled = False
        End If

        ' A postback that did not arrive by HTTP POST gets a script alert and a history step back,
        ' and Response.End stops the request at that point.
        If IsPostBack = True Then
            If Request.HttpMethod <> "POST" Then
                Response.Write("<script language=JavaScript>{alert('非法方式提交数据，请重新输入！');}</script>")
                Response.Write("<script Language=Javascript>javascript:history.go(-1);</script>")
                Response.End()
                Response.Clear()
            End If
        End If
    End Sub

    Private Sub login_button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles login_button.Click
        ' Page_Load runs before this click handler, so a button it disabled for a blocked user
        ' name makes the handler return without checking the password.
        If Not login_button.Enabled Then Exit Sub
        Dim iuser As iUserClass
        Dim chkinfo As CheckUserState
        ' The user component comes from a factory given the configured assembly path, and its
        ' connection string is set before CheckUserLogin is called.
        iuser = HowToUsingMelranor.iUserClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        iuser.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringB")
        chkinfo = iuser.CheckUserLogin(username.Text, password.Text)
        ' An empty UserName in the result is treated as a failed login and goes to the counting
        ' branch.
        If chkinfo.UserName <> "" Then
            ' Only a LockUser value of 0 lets the login through; any other value shows the
            ' account-locked message.
            If chkinfo.LockUser = 0 Then
                ' The authentication cookie is not persistent and is scoped to the whole site
                ' path.
                FormsAuthentication.SetAuthCookie(chkinfo.UserName, False, "/")
                ' The permission values travel in one multi-value cookie that expires two hours
                ' after login.
                Dim NUser As New HttpCookie("UserInfo")
                NUser.Path = "/"
                NUser.Expires = DateTime.Now.AddHours(2)
                NUser.Values("UserName") = chkinfo.UserName
                NUser.Values("UserClass") = chkinfo.UserClass
                NUser.Values("UserGroup") = chkinfo.UserGroup
                NUser.Values("Html_Level") = chkinfo.Html_Level
                NUser.Values("Upload_Level") = chkinfo.Upload_Level
                NUser.Values("ShengHe_Level") = chkinfo.ShengHe_Level
                NUser.Values("MonthePlan_level") = chkinfo.MonthePlan_level
                Response.Cookies.Add(NUser)
                Session("Upload_Level") = chkinfo.Upload_Level
                Panellogin.Visible = False
                Panelloginresult.Visible = True
                Labelloginreadme.Text = "请您遵守本站的约定，并合理的使用你的权限！"

            Else
                hide_error_message.Visible = True
                error_message.Text = "你的帐号因故已经被系统管理员封锁！"
                login_button.Enabled = False
            End If
        Else
            hide_error_message.Visible = True
            ' Each failure re-inserts the counter with a sliding expiry equal to the session
            ' timeout in minutes, so every new failure restarts that window. For example, a stored
            ' count of 3 becomes 4, the test below fails, and the button is disabled.
            Cache.Insert("login_count" & username.Text, CInt(Cache("login_count" & username.Text)) + 1, Nothing, Caching.Cache.NoAbsoluteExpiration, TimeSpan.FromMinutes(Session.Timeout))
            If CInt(Cache("login_count" & username.Text)) < 4 Then
                error_message.Text = "请检查您的帐号和密码是否正确，注意区分字符大小写"
            Else
                error_message.Text = "你已经三次未登陆成功，登陆暂时封锁"
                login_button.Enabled = False
            End If
        End If
    End Sub
    '将int型转换为字符串
    Private Function changeinttostring(ByVal _tempint As String) As String
        If _tempint = "1" Then
            Return "有"
        Else
            Return "无"
        End If
    End Function

End Class
