''' <summary>
''' Gates admin pages by session role and shows one menu panel for that role. On Load, check_login
''' runs first: unless Session("KEY") is "super", "check" or "normal", it redirects to index.aspx
''' and ends the response. After that, three If blocks compare the same key against three different
''' values, so at most one block runs. That block makes its own panel visible and hides the other
''' two.
''' </summary>
Public MustInherit Class admin_top
    Inherits System.Web.UI.UserControl

#Region " Web Form 设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents Panel_super As System.Web.UI.WebControls.Panel
    Protected WithEvents Panel_check As System.Web.UI.WebControls.Panel
    Protected WithEvents Panel_normal As System.Web.UI.WebControls.Panel

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '在此处放置使用设计器初始化该用户控件的用户代码
        InitializeComponent()
    End Sub

#End Region


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        check_login()
        If Session("KEY") = "super" Then
            Panel_super.Visible = True
            Panel_check.Visible = False
            Panel_normal.Visible = False
        End If
        If Session("KEY") = "check" Then
            Panel_check.Visible = True
            Panel_super.Visible = False
            Panel_normal.Visible = False
        End If
        If Session("KEY") = "normal" Then
            Panel_normal.Visible = True
            Panel_super.Visible = False
            Panel_check.Visible = False
        End If
    End Sub
    Sub check_login()
        If Not (Session("KEY") = "super" Or Session("KEY") = "check" Or Session("KEY") = "normal") Then
            Response.Redirect("index.aspx")
            Response.End()
        End If
    End Sub
End Class
