Imports System.Web.UI
Imports System.Web.UI.WebControls

Public MustInherit Class bottom
    Inherits System.Web.UI.UserControl

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '设计器所必需的。
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Builds the footer entirely in code. Controls render in the order they are added, so the
    ''' literal table markup, links, label and closing tags must stay in this sequence.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim li_strWebCopy As String = "<table width=""760"" border=""0"" align=""center"" cellpadding=""5"" cellspacing=""5"">" & _
    "<tr><td align=""middle"">Copyright @" & Application("Opentime") & "  All Rights Reserved "
        Me.Controls.Add(New LiteralControl(li_strWebCopy))

        Dim link1 As New HyperLink()
        link1.NavigateUrl = Application("weburl")
        link1.Text = Application("WebTitle")
        Me.Controls.Add(link1)

        li_strWebCopy = "<br>设计制作："
        Me.Controls.Add(New LiteralControl(li_strWebCopy))
        Dim link2 As New HyperLink()
        ' The mailto: prefix turns the webmaster address held in application state into an e-mail
        ' link.
        link2.NavigateUrl = "mailto:" & Application("webmastermail")
        link2.Text = Application("copyright")
        Me.Controls.Add(link2)
        li_strWebCopy = "<br>"
        Me.Controls.Add(New LiteralControl(li_strWebCopy))
        Dim Label1 As New Label()
        Label1.Text = Application("addreadme")
        Me.Controls.Add(Label1)
        ' Also closes body and html, so this control has to be the last thing rendered on the
        ' page.
        li_strWebCopy = "</td></tr></table></body></html>"
        Me.Controls.Add(New LiteralControl(li_strWebCopy))
    End Sub

End Class
