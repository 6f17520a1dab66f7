Imports System.Configuration
Imports melranor.article.twotipclass
''' <summary>
''' Registration page: it fills the user-class list on every request, and on a valid submit it
''' registers a new user and logs the success.
''' </summary>
Public Class user_reg
    Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents UsersName As System.Web.UI.WebControls.TextBox
    Protected WithEvents UsersPwd As System.Web.UI.WebControls.TextBox
    Protected WithEvents UsersEmail As System.Web.UI.WebControls.TextBox
    Protected WithEvents userpwd_val As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents email_val As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents Regular_email As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents username_val As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents check_user As System.Web.UI.WebControls.Label
    Protected WithEvents btnReg As System.Web.UI.WebControls.Button
    Protected WithEvents panel_reg As System.Web.UI.WebControls.Panel
    Protected WithEvents ConfirmPwd As System.Web.UI.WebControls.TextBox
    Protected WithEvents confirm_val As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents Comparepassword As System.Web.UI.WebControls.CompareValidator
    Protected WithEvents DropDownList_userognization As System.Web.UI.WebControls.DropDownList
    Protected WithEvents return_index As System.Web.UI.WebControls.HyperLink
    Protected WithEvents passwordquestion As System.Web.UI.WebControls.TextBox
    Protected WithEvents Requiredfieldvalidator1 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents questionanswer As System.Web.UI.WebControls.TextBox
    Protected WithEvents Requiredfieldvalidator2 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents Panel_reg_resualt As System.Web.UI.WebControls.Panel

#End Region

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求该调用。
        InitializeComponent()
    End Sub


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        'application层 创建一个user对象

        Dim iUserClass As iUserClass
        ' The user component is created through HowToUsingMelranor from the assembly path in app
        ' settings. It is given the "ConnstringB" connection string before it is asked to fill the
        ' list.
        iUserClass = HowToUsingMelranor.iUserClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        'User对象创建，user组件创建
        iUserClass.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringB")
        ' There is no IsPostBack check, so this runs on postbacks as well, before btnReg_Click.
        iUserClass.AddUser_UserClass(DropDownList_userognization)


    End Sub

    Private Sub btnReg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReg.Click
        If Not IsValid Then Exit Sub
        ' Values are read from the raw posted form, keyed by the control IDs, not from the
        ' controls' Text properties. For the drop-down list, the posted value is that of the
        ' selected item.
        Dim UsersUserName As String = Request.Form("UsersName") '得到Usersid
        Dim UsersPassWord As String = Request.Form("UsersPwd")
        Dim UserQuestion As String = Request.Form("passwordquestion")
        Dim UserAnswer As String = Request.Form("questionanswer")
        Dim UsersClass As String = Request.Form("DropDownList_userognization") '得到Usersclass
        Dim UsersEmail As String = Request.Form("UsersEmail")

        ' The registration record is filled field by field below and passed to UserReg.
        Dim NormalUser As NormalUserRegInfo


        Dim iUserClass As iUserClass

        NormalUser.UserName = UsersUserName
        NormalUser.UserPassWord = UsersPassWord
        NormalUser.Quesion = UserQuestion
        NormalUser.Answer = UserAnswer
        NormalUser.UserClass = UsersClass
        NormalUser.UserEmail = UsersEmail

        '创建一个User对象
        iUserClass = HowToUsingMelranor.iUserClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))


        iUserClass.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringB")
        '注册用户
        Dim UserRegFlag As Boolean = iUserClass.UserReg(NormalUser, False)

        If UserRegFlag = True Then

            panel_reg.Visible = False
            Panel_reg_resualt.Visible = True
            Dim iSystemClass As iSystemClass

            ' The log component is created the same way, and both log paths are set before the
            ' entry is added.
            iSystemClass = HowToUsingMelranor.iSystemClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))

            iSystemClass.SetLogXmlSchema = ConfigurationSettings.AppSettings("logxsd")
            iSystemClass.SetLogXmlDocument = ConfigurationSettings.AppSettings("eventxml")
            ' The entry records the action, the user name, a message and the client's IP address.
            iSystemClass.Log_Add_cache("注册用户", NormalUser.UserName, "注册用户 '" & NormalUser.UserName & "' 成功！", Request.UserHostAddress)
        Else
            ' The form panel stays visible, so the user can change the name and submit again.
            check_user.Text = "提示：此帐号已经存在，请更换用户名称"
        End If



    End Sub
End Class
