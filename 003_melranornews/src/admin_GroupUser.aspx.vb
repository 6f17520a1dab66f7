Imports melranor.article.twotipclass

''' <summary>
''' Lists the users of one user group, chosen by the UserGroupId query value, for a super
''' administrator. One user at a time can be edited or deleted, and each change is logged and sent
''' back to this same list with a message.
''' </summary>
Public Class admin_GroupUser
    Inherits System.Web.UI.Page

    Protected WithEvents group_label As System.Web.UI.WebControls.Label
    Protected WithEvents message_label As System.Web.UI.WebControls.Label
    Protected WithEvents DataGrid1 As System.Web.UI.WebControls.DataGrid
    Protected WithEvents Panel_edit As System.Web.UI.WebControls.Panel
    Protected WithEvents edit_username As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Carries the id of the user chosen in user_edit across the postback to edit_button_Click,
    ''' which reads it back with CInt.
    ''' </summary>
    Protected WithEvents edit_userid As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents edit_usergroup As System.Web.UI.WebControls.DropDownList
    Protected WithEvents edit_lockuser As System.Web.UI.WebControls.CheckBox
    Protected WithEvents edit_password As System.Web.UI.WebControls.TextBox
    Protected WithEvents edit_button As System.Web.UI.WebControls.Button

    ''' <summary>
    ''' Each call builds a new user component bound to the ConnstringB database and the event log
    ''' document. Handlers that need several calls keep the result in a local so one object serves
    ''' them all.
    ''' </summary>
    Private Function Users() As iUserClass
        Dim userclass As iUserClass = HowToUsingMelranor.iUserClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        userclass.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringB")
        userclass.SetLogXmlDocument = ConfigurationSettings.AppSettings("eventxml")
        Return userclass
    End Function

    '记录操作并回到本组的用户列表
    Private Sub Done(ByVal title As String, ByVal message As String)
        Dim systemclass As iSystemClass = HowToUsingMelranor.iSystemClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        systemclass.SetLogXmlSchema = ConfigurationSettings.AppSettings("logxsd")
        systemclass.SetLogXmlDocument = ConfigurationSettings.AppSettings("eventxml")
        ' The author of the entry is the session's true name, set at admin login.
        systemclass.Log_Add_cache(title, Session("trueName"), message, Request.UserHostAddress)
        ' Val then CInt rebuild the group id, so a missing or non-numeric value becomes 0 and "7x"
        ' becomes 7. Redirect ends the request, so nothing after a call to Done runs.
        Response.Redirect("admin_GroupUser.aspx?UserGroupId=" & CInt(Val(Request.QueryString("UserGroupId"))) & "&UserGroup=" & Server.UrlEncode(Request.QueryString("UserGroup")) & "&message=" & Server.UrlEncode(message))
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any key other than "super", including a missing session value, is sent to the login
        ' page, and Redirect ends the request there.
        If Session("KEY") <> "super" Then
            Response.Redirect("index.aspx")
            Response.End()
        End If
        group_label.Text = Server.HtmlEncode(Request.QueryString("UserGroup"))
        message_label.Text = Server.HtmlEncode(Request.QueryString("message"))
        Dim articleclass As iArticleClass = HowToUsingMelranor.iArticleClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        articleclass.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringB")
        ' This runs on postbacks too, so the grid is filled before the row command handlers read
        ' DataKeys. The id passes through Val and CInt before it joins the SQL text.
        articleclass.Bulid_Pading(DataGrid1, "GroupUser", "select UserId,UserName,UserClass,UserEmail,LockUser,LastLogin from UserDB where UserGroupId=" & CInt(Val(Request.QueryString("UserGroupId"))), False)
        ' The group dropdown is filled only on the first request and keeps its items and selection
        ' across postbacks.
        If Not IsPostBack Then Users().AddUser_UserGroup(edit_usergroup)
    End Sub

    ''' <summary>
    ''' Row command for editing: takes the user id from DataKeys at the clicked row's index, then
    ''' shows and preloads the edit panel.
    ''' </summary>
    Public Sub user_edit(ByVal s As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        Dim userid As Integer = DataGrid1.DataKeys(e.Item.ItemIndex)
        Dim userinfo As CheckUserState = Users().Getuserinfo(userid)
        Panel_edit.Visible = True
        edit_userid.Value = userid
        edit_username.Text = Server.HtmlEncode(userinfo.UserName)
        ' The dropdown starts on the group being listed, not on a value read from the user record.
        edit_usergroup.SelectedValue = CStr(CInt(Val(Request.QueryString("UserGroupId"))))
        ' LockUser 1 means locked; any other value leaves the box clear.
        edit_lockuser.Checked = (userinfo.LockUser = 1)
    End Sub

    Public Sub user_delete(ByVal s As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        Dim userid As Integer = DataGrid1.DataKeys(e.Item.ItemIndex)
        Dim userclass As iUserClass = Users()
        ' The record is read before the delete so the user's name can still go into the log entry
        ' and the message.
        Dim userinfo As CheckUserState = userclass.Getuserinfo(userid)
        userclass.DelSelectUserDB(userid)
        Done("删除用户", "删除用户 '" & userinfo.UserName & "' 成功！")
    End Sub

    Private Sub edit_button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles edit_button.Click
        ' An empty group choice stops here with a message and no database call.
        If edit_usergroup.SelectedValue = "" Then message_label.Text = "请选择用户组！" : Exit Sub
        Dim userid As Integer = CInt(edit_userid.Value)
        Dim userclass As iUserClass = Users()
        Dim userinfo As CheckUserState = userclass.Getuserinfo(userid)
        ' The chosen item's text becomes the stored group name, and its value goes to
        ' EditSelectUserId as the group id. Posting value 5 stores 5 with that item's text.
        userinfo.UserGroup = edit_usergroup.SelectedItem.Text
        userinfo.LockUser = IIf(edit_lockuser.Checked, 1, 0)
        ' The typed password is passed along. Success goes through Done (log and redirect);
        ' failure stays on the page with the message.
        If userclass.EditSelectUserId(userinfo, userid, CInt(edit_usergroup.SelectedValue), edit_password.Text) Then
            Done("编辑用户", "编辑用户 '" & userinfo.UserName & "' 成功！")
        Else
            ' The name is HTML-encoded because this label shows it directly. On success the name
            ' travels URL-encoded and Page_Load encodes it for display.
            message_label.Text = "编辑用户 '" & Server.HtmlEncode(userinfo.UserName) & "' 不成功！"
        End If
    End Sub
End Class
