''' <summary>
''' Shows a result page after an article action: Page_Load reads the action query value and makes at
''' most one of the declared panels visible. For an admin delete it also shows a message passed in
''' the query string, HTML-encoded before display.
''' </summary>
Public Class article_save
    Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '设计器所必需的。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim action As String
        action = Request.QueryString("action")
        ' Comparisons are exact and case-sensitive, so a value such as "News" or a missing action
        ' turns on no panel here.
        If action = "news" Then
            article_add_state.Visible = True
        ElseIf action = "edit" Then
            article_edit_state.Visible = True
        ElseIf action = "error" Then
            article_add_error.Visible = True
        ElseIf action = "nologin" Then
            article_add_nologin.Visible = True
        ElseIf action = "admindel" Then
            Panel_admin_del.Visible = True
            Label_resultmessage.Text = Server.HtmlEncode(Request.QueryString("message"))
        End If
    End Sub

    Protected WithEvents article_edit_state As System.Web.UI.WebControls.Panel
    Protected WithEvents article_add_state As System.Web.UI.WebControls.Panel
    Protected WithEvents article_add_nologin As System.Web.UI.WebControls.Panel
    Protected WithEvents Panel_admin_del As System.Web.UI.WebControls.Panel
	Protected WithEvents Label_resultmessage As System.Web.UI.WebControls.Label
	Protected WithEvents article_add_error As System.Web.UI.WebControls.Panel

End Class
