' Administers user groups: Page_Load binds a paged grid of the UserGroup table on every request
' and shows the add panel, and a message passed back in the query string. The row handlers read
' the clicked row's UserGroupId from the grid's DataKeys, then either load that group into the
' edit panel or delete it. The add and save buttons build a CheckUserState from the dropdowns and
' pass it to a freshly created user class. On success they write a log entry through the system
' class. Each action ends by redirecting to this page with a result message, which the next
' Page_Load displays.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports melranor.article.twotipclass
Imports melranor.article.Components


Public Class admin_inputuser
Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shows validation errors directly, or the encoded result message carried back by a redirect.
    ''' </summary>
    Protected WithEvents addzhuanti_error_message As System.Web.UI.WebControls.Label
    Protected WithEvents Sqlquery_list As System.Data.SqlClient.SqlDataAdapter
    Protected WithEvents add_user_button As System.Web.UI.WebControls.Button
    Protected WithEvents username As System.Web.UI.WebControls.TextBox
    Protected WithEvents user_html As System.Web.UI.WebControls.DropDownList
    Protected WithEvents user_upload As System.Web.UI.WebControls.DropDownList
    Protected WithEvents user_shenghe As System.Web.UI.WebControls.DropDownList
    Protected WithEvents user_login As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Grid whose DataKeys hold UserGroupId for each row on the current page; the edit and delete
    ''' handlers rely on that key.
    ''' </summary>
    Protected WithEvents DataGridPading1 As melranor.article.Components.DataGridPading
    Protected WithEvents aa As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents usergroupname As System.Web.UI.WebControls.TextBox
    Protected WithEvents htmllevel As System.Web.UI.WebControls.DropDownList
    Protected WithEvents uploadlevel As System.Web.UI.WebControls.DropDownList
    Protected WithEvents shenghelevel As System.Web.UI.WebControls.DropDownList
    Protected WithEvents montheplanlevel As System.Web.UI.WebControls.DropDownList
    Protected WithEvents addusergroup As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Only one of this panel and edit_user_level is visible; Page_Load resets to add mode, and
    ''' usergroup_edit switches to edit mode.
    ''' </summary>
    Protected WithEvents add_user_level As System.Web.UI.WebControls.Panel
    Protected WithEvents edit_user_level As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' Carries the id of the group being edited from usergroup_edit to add_user_button_Click across
    ''' the postback.
    ''' </summary>
    Protected WithEvents edit_usergroupid As System.Web.UI.WebControls.TextBox


#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求此方法调用。
        '不要使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Runs on postbacks too, with no IsPostBack check, so the panels return to add mode on
        ' each request. Row events fire after Load, which lets usergroup_edit override this.
        add_user_level.Visible = True
        edit_user_level.Visible = False

        Dim message As String = Request.QueryString("message")
        ' A missing query parameter gives Nothing, which VB compares equal to "", so only a real
        ' message is shown. It is HTML-encoded because it comes from the URL.
        If Not message = "" Then
            addzhuanti_error_message.Text = Server.HtmlEncode(message)
        End If

        Dim m_articleClass As iArticleClass    'Class类，建立一个系统常规

        Dim m_ssql As String
        m_ssql = "SELECT * FROM UserGroup"

        Dim m_pageinfo1 As New PadingPageInfo

        ' The five arrays are parallel: entry i of each describes grid column i, so they must keep
        ' the same length and order. Only the first column, the group name, has a link target and
        ' a URL expression.
        Dim m_content_name As String() = {"组名称", "HTML权限", "上传权限", "自动审核", "站内权限"}
        Dim m_content_values As String() = {"UserGroup", "Html_Level", "Upload_Level", "ShengHe_Level", "MonthePlan_Level"}
        Dim m_content_url As String() = {"admin_GroupUser.aspx", "", "", "", ""}
        Dim m_url_express As String() = {"UserGroupId|UserGroup", "", "", "", ""}
        Dim m_width As Integer() = {0, 80, 80, 80, 80}

        ' Sets the key field that fills DataGridPading1.DataKeys, which the edit and delete
        ' handlers index by row.
        m_pageinfo1.PadingDataKeyFiled = "UserGroupId"
        m_pageinfo1.PadingColumnHeaderName = m_content_name
        m_pageinfo1.PadingColumnItemFiled = m_content_values
        m_pageinfo1.PadingColumnUrlExpress = m_url_express
        m_pageinfo1.PadingColumnUrlName = m_content_url
        m_pageinfo1.PadingColumnWidth = m_width

        ' The page info and page size are set before Bulid_Pading, so the grid is built with these
        ' columns and 15 rows per page.
        DataGridPading1.SetPadingPageInfo = m_pageinfo1

        DataGridPading1.SetPadingPageSize = 15

        m_articleClass = HowToUsingMelranor.iArticleClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
        m_articleClass.SetDBConnstring = System.Configuration.ConfigurationSettings.AppSettings("ConnstringB")
        m_articleClass.SetLogXmlDocument = System.Configuration.ConfigurationSettings.AppSettings("eventxml")

        ' The grid is rebound on every load, so after a redirect it already reflects an added,
        ' edited or deleted group.
        m_articleClass.Bulid_Pading(DataGridPading1, "UserGroup", m_ssql)

    End Sub

    ''' <summary>
    ''' Shows the edit panel, fetches the clicked group through UserGroupInfo, and copies its fields
    ''' into the edit controls.
    ''' </summary>
    Public Sub usergroup_edit(ByVal s As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        add_user_level.Visible = False
        edit_user_level.Visible = True

        Dim m_article As iUserClass
        Dim m_userstate As CheckUserState

        Dim m_in_delid As Integer
        m_in_delid = DataGridPading1.DataKeys(e.Item.ItemIndex)

        m_article = HowToUsingMelranor.iUserClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
        m_article.SetDBConnstring = System.Configuration.ConfigurationSettings.AppSettings("ConnstringB")

        m_userstate = m_article.UserGroupInfo(m_in_delid)

        ' Saves the id in the text box so the save button knows which group to update.
        edit_usergroupid.Text = m_in_delid
        username.Text = m_userstate.UserGroup
        ' The levels are used as item positions, e.g. Html_Level 2 selects the third item. The
        ' save path reads SelectedValue, so the item values must match their positions for an edit
        ' to round-trip unchanged.
        user_html.SelectedIndex = m_userstate.Html_Level
        user_upload.SelectedIndex = m_userstate.Upload_Level
        user_shenghe.SelectedIndex = m_userstate.ShengHe_Level
        user_login.SelectedIndex = m_userstate.MonthePlan_level


    End Sub

    ''' <summary>
    ''' Deletes the group in the clicked row, logs the deletion, and redirects with the outcome.
    ''' </summary>
    Public Sub usergroup_delete(ByVal s As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)

        Dim m_in_delid As Integer
        m_in_delid = DataGridPading1.DataKeys(e.Item.ItemIndex)

        ' A key of 0 is treated as no group and stops the delete.
        If m_in_delid = 0 Then
            addzhuanti_error_message.Text = "请检查要删除的用户组是否存在？！"
        Else
            Dim article As iUserClass
            article = HowToUsingMelranor.iUserClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
            article.SetDBConnstring = System.Configuration.ConfigurationSettings.AppSettings("ConnstringB")

            ' A False result covers both a missing group and a group that still has users, as the
            ' failure message says.
            If article.DelSelect_UserGroup(m_in_delid) = True Then

                Dim m_systemclass As iSystemClass    'Class类，建立一个系统常规
                m_systemclass = HowToUsingMelranor.iSystemClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
                m_systemclass.SetLogXmlSchema = System.Configuration.ConfigurationSettings.AppSettings("logxsd")
                m_systemclass.SetLogXmlDocument = System.Configuration.ConfigurationSettings.AppSettings("eventxml")
                ' The log entry records the signed-in name from Session("trueName") and the client
                ' address.
                m_systemclass.Log_Add_cache("删除用户组", Session("trueName"), "删除ID号为 '" & m_in_delid & "' 的用户组成功！", Request.UserHostAddress)

                Response.Redirect("admin_inputuser.aspx?message=删除ID号为 '" & m_in_delid & "' 的用户组成功！！")
            Else

                Response.Redirect("admin_inputuser.aspx?message=删除用户组不成功！请检查要删除的用户组是否存在？或是检查此用户组下是否还存在着用户？！")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds a new group from the add panel's name box and level dropdowns.
    ''' </summary>
    Private Sub addusergroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles addusergroup.Click
        Dim article As iUserClass
        Dim m_userstate As CheckUserState
        Dim m_in_cg As String

        ' An empty name stops here without a redirect, so the error shows on the current page.
        If usergroupname.Text = "" Then
            addzhuanti_error_message.Text = "请检查输入的内容，用户组名称不能为空！"
        Else

            m_userstate = New CheckUserState
            m_userstate.UserGroup = usergroupname.Text
            m_userstate.Html_Level = htmllevel.SelectedValue
            m_userstate.Upload_Level = uploadlevel.SelectedValue
            m_userstate.ShengHe_Level = shenghelevel.SelectedValue
            m_userstate.MonthePlan_level = montheplanlevel.SelectedValue

            article = HowToUsingMelranor.iUserClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
            article.SetDBConnstring = System.Configuration.ConfigurationSettings.AppSettings("ConnstringB")

            If article.AddNewUserGroup(m_userstate) = True Then

                Dim m_systemclass As iSystemClass    'Class类，建立一个系统常规
                m_systemclass = HowToUsingMelranor.iSystemClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
                m_systemclass.SetLogXmlSchema = System.Configuration.ConfigurationSettings.AppSettings("logxsd")
                m_systemclass.SetLogXmlDocument = System.Configuration.ConfigurationSettings.AppSettings("eventxml")
                m_systemclass.Log_Add_cache("增加新用户组", Session("trueName"), "增加新用户组 '" & usergroupname.Text & "' 成功！", Request.UserHostAddress)

                m_in_cg = "增加新用户组 '" & usergroupname.Text & "' 成功！"
            Else

                m_in_cg = "增加新用户组 '" & usergroupname.Text & "' 不成功！请检查输入的内容是否合法！"
            End If

            ' UrlEncode keeps the Chinese text and quotes intact in the query string. Page_Load
            ' then reads the message back decoded.
            Response.Redirect("admin_inputuser.aspx?message=" & Server.UrlEncode(m_in_cg))
        End If
    End Sub

    ''' <summary>
    ''' Despite its name, this saves the edit panel: it updates the group whose id usergroup_edit
    ''' stored in edit_usergroupid.
    ''' </summary>
    Private Sub add_user_button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles add_user_button.Click

        ' Both the name and the stored id must be present. Or evaluates both sides, which is
        ' harmless here.
        If username.Text = "" Or edit_usergroupid.Text = "" Then
            addzhuanti_error_message.Text = "请检查输入的内容，用户组名称不能为空！"
        Else

            ' Convert.ToInt32 throws if the text is not an integer. Normally it holds the id
            ' written by usergroup_edit.
            Dim in_usergroup As Integer = Convert.ToInt32(edit_usergroupid.Text)

            Dim article As iUserClass
            Dim m_userstate As CheckUserState
            Dim m_in_cg As String

            m_userstate = New CheckUserState
            m_userstate.UserGroup = username.Text
            m_userstate.Html_Level = user_html.SelectedValue
            m_userstate.Upload_Level = user_upload.SelectedValue
            m_userstate.ShengHe_Level = user_shenghe.SelectedValue
            m_userstate.MonthePlan_level = user_login.SelectedValue

            article = HowToUsingMelranor.iUserClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
            article.SetDBConnstring = System.Configuration.ConfigurationSettings.AppSettings("ConnstringB")

            ' Only a True result writes a log entry. Either way, the outcome text is sent back
            ' through the redirect below.
            If article.EditSelectUserGroup(m_userstate, in_usergroup) = True Then

                Dim m_systemclass As iSystemClass    'Class类，建立一个系统常规
                m_systemclass = HowToUsingMelranor.iSystemClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
                m_systemclass.SetLogXmlSchema = System.Configuration.ConfigurationSettings.AppSettings("logxsd")
                m_systemclass.SetLogXmlDocument = System.Configuration.ConfigurationSettings.AppSettings("eventxml")
                m_systemclass.Log_Add_cache("编辑用户组", Session("trueName"), "编辑用户组 '" & username.Text & "' 成功！", Request.UserHostAddress)

                m_in_cg = "编辑用户组 '" & username.Text & "' 成功！"
            Else

                m_in_cg = "编辑用户组 '" & username.Text & "' 不成功！请检查输入的内容是否合法！"
            End If

            Response.Redirect("admin_inputuser.aspx?message=" & Server.UrlEncode(m_in_cg))
        End If
    End Sub

End Class
