''' <summary>
''' Ends an admin session on load by abandoning and emptying the session and clearing the values of
''' the UserInfo response cookie, then redirects the browser to index.aspx.
''' </summary>
Public Class admin_logout
    Inherits System.Web.UI.Page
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
        ' 在此处放置用户代码以初始化页面

        Session.Abandon()
        Session.RemoveAll()


        Response.Cookies("UserInfo").Values.Clear()

        Response.Redirect("index.aspx")
    End Sub

End Class
