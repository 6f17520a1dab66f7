' Lets a super administrator view and edit site-wide settings held in application state and in the
' websystem table. On each load the page fills its controls from application state and shows any
' status message passed back in the query string. On submit the click handler reads the posted
' form, writes one UPDATE through the iArticleClass helper, and on success logs the change and
' copies the posted values into application state. It then redirects to itself, so the next GET
' redisplays the saved values with the result message.
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports melranor.article.twotipclass.HowToUsingMelranor
Imports System.Configuration.ConfigurationSettings

Public Class admin_system
    Inherits System.Web.UI.Page

    Protected WithEvents Weburl As System.Web.UI.WebControls.TextBox
    Protected WithEvents WebTitle As System.Web.UI.WebControls.TextBox
    Protected WithEvents copyright As System.Web.UI.WebControls.TextBox
    Protected WithEvents webmastermail As System.Web.UI.WebControls.TextBox
    Protected WithEvents addreadme As System.Web.UI.WebControls.TextBox
    Protected WithEvents opentime As System.Web.UI.WebControls.TextBox
    Protected WithEvents badword As System.Web.UI.WebControls.TextBox
    Protected WithEvents SMTPServer As System.Web.UI.WebControls.TextBox
    Protected WithEvents iflockip As System.Web.UI.WebControls.DropDownList
    Protected WithEvents uploadFlag As System.Web.UI.WebControls.DropDownList
    Protected WithEvents EmailFlag As System.Web.UI.WebControls.DropDownList
    Protected WithEvents htmlurl As System.Web.UI.WebControls.DropDownList
    Protected WithEvents system_edit As System.Web.UI.WebControls.Button
    Protected WithEvents addzhuanti_error_message As System.Web.UI.WebControls.Label
    Protected WithEvents ipstart As System.Web.UI.WebControls.TextBox
    Protected WithEvents ipend As System.Web.UI.WebControls.TextBox
    Protected WithEvents SqlConn As System.Data.SqlClient.SqlConnection

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '在此处放置用户代码以初始化页面
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Runs on every request, postbacks included, so it overwrites the controls' Text before the
    ''' click handler runs; the handler still sees the submitted values because it reads
    ''' Request.Form directly.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '授权判断 
        If Session("KEY") <> "super" Then

            Response.Redirect("index.aspx")
            Response.End()

        End If
        copyright.Text = Application("copyright")
        WebTitle.Text = Application("WebTitle")
        Weburl.Text = Application("weburl")
        addreadme.Text = Application("addreadme")
        SMTPServer.Text = Application("SMTPServer")
        opentime.Text = Application("opentime")
        webmastermail.Text = Application("webmastermail")
        badword.Text = Application("badword")
        ' Application values are compared numerically through late binding: a stored "0" or an
        ' unset value selects index 0, while "1", "2" or any other nonzero number selects index 1.
        ' The same mapping is used for the three flags below.
        If Application("iflockip") = 0 Then
            iflockip.SelectedIndex = 0
        Else
            iflockip.SelectedIndex = 1
        End If
        If Application("uploadFlag") = 0 Then
            uploadFlag.SelectedIndex = 0
        Else
            uploadFlag.SelectedIndex = 1
        End If
        If Application("EmailFlag") = 0 Then
            EmailFlag.SelectedIndex = 0
        Else
            EmailFlag.SelectedIndex = 1
        End If
        If Application("htmlurl") = 0 Then
            htmlurl.SelectedIndex = 0
        Else
            htmlurl.SelectedIndex = 1
        End If
        ipstart.Text = Application("interipstar")
        ipend.Text = Application("interipend")
        Dim message As String
        message = Request.QueryString("message")
        ' Only non-empty messages are shown, HTML-encoded so text carried in the query string
        ' renders as plain text in the label.
        If message <> "" Then
            addzhuanti_error_message.Text = Server.HtmlEncode(message)
            Exit Sub
        End If
    End Sub

    Private Sub system_edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles system_edit.Click
        Dim interipstar, interipend, copyright, opentime, badword, SMTPServer, webmastermail, readme As String
        Dim lockip, uploadflag, EmailFlag, htmlurl As Integer

        interipstar = Trim(Request.Form("ipstart"))
        interipend = Request.Form("ipend")
        copyright = Request.Form("copyright")

        Dim message, websetting As String
        Dim WebTitle, weburl As String

        WebTitle = Request.Form("WebTitle")
        weburl = Trim(Request.Form("weburl"))
        opentime = Trim(Request.Form("opentime"))
        badword = Trim(Request.Form("badword"))
        SMTPServer = Request.Form("SMTPServer")
        webmastermail = Request.Form("webmastermail")
        readme = Request.Form("addreadme")
        ' CType turns the posted strings into integers; an empty or non-numeric value raises an
        ' exception before any SQL is built.
        lockip = CType(Request.Form("iflockip"), Integer)
        uploadflag = CType(Request.Form("uploadFlag"), Integer)
        EmailFlag = CType(Request.Form("EmailFlag"), Integer)
        htmlurl = CType(Trim(Request.Form("htmlurl")), Integer)
        Dim iArticleClassapp As article.twotipclass.iArticleClass
        ' Single quotes in each text value are doubled so the text stays inside its SQL literal;
        ' the four flags are inserted unquoted as integers. With no WHERE clause, the statement
        ' sets these columns on every row of websystem.
        websetting = "UPDATE websystem set copyright='" & Replace(copyright, "'", "''") & "',WebTitle='" & Replace(WebTitle, "'", "''") & "',weburl='" & Replace(weburl, "'", "''") & "',opentime='" & Replace(opentime, "'", "''") & "',badword='" & Replace(badword, "'", "''") & "',SMTPServer='" & Replace(SMTPServer, "'", "''") & "',webmastermail='" & Replace(webmastermail, "'", "''") & "',addreadme='" & Replace(readme, "'", "''") & "',iflockip=" & lockip & ",uploadFlag=" & uploadflag & ",EmailFlag=" & EmailFlag & ",htmlurl=" & htmlurl & ",interipstar='" & Replace(interipstar, "'", "''") & "',interipend='" & Replace(interipend, "'", "''") & "'"
        ' The helper is obtained from the assembly at the configured path and must receive its
        ' connection string before the query runs.
        iArticleClassapp = article.twotipclass.HowToUsingMelranor.iArticleClass(AppSettings("AssemblyFilePath"))
        iArticleClassapp.SetDBConnstring = AppSettings("ConnstringA")
        Dim saved As Boolean
        ' The Boolean result decides both the message and whether logging and the
        ' application-state update below happen.
        saved = iArticleClassapp.OneSelect_doDBRecoder(websetting)
        If saved = True Then
            message = "更新系统设置成功！"
            Dim iSystemClass As article.twotipclass.iSystemClass
            iSystemClass = article.twotipclass.HowToUsingMelranor.iSystemClass(AppSettings("AssemblyFilePath"))
            iSystemClass.SetLogXmlSchema = AppSettings("logxsd")
            iSystemClass.SetLogXmlDocument = AppSettings("logxml")
            ' Only successful saves are logged, with the session's trueName and the client
            ' address.
            iSystemClass.Log_Add_cache("更新系统设置", Session("trueName"), message, Request.UserHostAddress)
        Else

            message = "更新系统设置失败，请重新修改！"

        End If

        ' The application values change only with a saved update. They hold the raw form strings,
        ' while the database gets the converted integers.
        If saved = True Then
            Application("copyright") = Request.Form("copyright")
            Application("WebTitle") = Request.Form("WebTitle")
            Application("addreadme") = Request.Form("addreadme")
            Application("weburl") = Trim(Request.Form("weburl"))
            Application("htmlurl") = Request.Form("htmlurl")
            Application("webmastermail") = Request.Form("webmastermail")
            Application("EmailFlag") = Request.Form("EmailFlag")
            Application("SMTPServer") = Request.Form("SMTPServer")
            Application("opentime") = Request.Form("opentime")
            Application("badword") = Request.Form("badword")
            Application("uploadFlag") = Request.Form("uploadFlag")
            Application("iflockip") = Request.Form("iflockip")
            Application("interipstar") = Request.Form("ipstart")
            Application("interipend") = Request.Form("ipend")
        End If
        ' Redirecting to this page turns the postback into a fresh GET, so Page_Load displays the
        ' message and reloads the controls from the updated application state.
        Response.Redirect("admin_system.aspx?message=" & message)
    End Sub

End Class
