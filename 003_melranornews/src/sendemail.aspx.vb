''' <summary>
''' Lets a visitor e-mail a friend a recommendation for an article whose title and address arrive in
''' the query string. On first load, the application-wide "EmailFlag" value decides whether the send
''' form or a notice panel is shown. Every request copies "tempurl" and "temptitle" into fields, so
''' they are set again on the postback that runs the click handler. Clicking send builds the message
''' from the text boxes and those fields, attaches an image and sends it through the SMTP server
''' held in application state. It then swaps in the result panel with a success or failure text.
''' </summary>
Public Class sendemail
    Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents TextBox_receive_email As System.Web.UI.WebControls.TextBox
    Protected WithEvents TextBox_content As System.Web.UI.WebControls.TextBox
    Protected WithEvents TextBox_send_name As System.Web.UI.WebControls.TextBox
    Protected WithEvents TextBox_receive_name As System.Web.UI.WebControls.TextBox
    Protected WithEvents send_button As System.Web.UI.WebControls.Button
    Protected WithEvents validEmailRequired As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents validEmailRegExp As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents Requiredfieldsend_name As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents Requiredfieldreceive_name As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents Panel_send As System.Web.UI.WebControls.Panel
    Protected WithEvents Panel_result As System.Web.UI.WebControls.Panel
    Protected WithEvents Label_result As System.Web.UI.WebControls.Label

#End Region
    ''' <summary>
    ''' Page fields do not survive between requests, so Page_Load refills these on postbacks too,
    ''' before the click handler reads them.
    ''' </summary>
    Private _tempurl As String
    Private _temptitle As String


#Region "Init()函数"
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Web 窗体设计器要求该调用。
        InitializeComponent()
    End Sub
#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Panel visibility is chosen only on the first request; later postbacks keep the
        ' visibility the panels already had.
        If IsPostBack = False Then
            ' Any value other than 1, including a missing entry, shows the notice instead of the
            ' form.
            If Application("EmailFlag") = 1 Then
                Panel_send.Visible = True
                Panel_result.Visible = False
            Else
                Panel_result.Visible = True
                Panel_send.Visible = False
                Label_result.Text = "请谅解，目前系统没有开放EMAIL发送功能！"

            End If
        End If
        _tempurl = Request.QueryString("tempurl")
        _temptitle = Request.QueryString("temptitle")
    End Sub

    Private Sub send_button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles send_button.Click
        ' Exits before building any mail when a validator failed: the required e-mail, its format
        ' check or either name.
        If Not IsValid Then Exit Sub
        Dim myMail As New System.Web.Mail.MailMessage
        myMail.From = Application("webmastermail")
        myMail.To = TextBox_receive_email.Text
        ' Strips CR and LF from the combined subject so it stays on one header line; a title "A"
        ' CR LF "B" becomes "AB".
        myMail.Subject = Replace(Replace("你的朋友" + TextBox_send_name.Text + "给你推荐的文章：" + _temptitle, vbCr, ""), vbLf, "")
        myMail.Body = TextBox_receive_name.Text + "你好！" + vbCrLf + _
                     vbCrLf + "给你推荐一篇文章，请看看！ " + vbCrLf + _
                     "文章题目为：" + _temptitle + vbCrLf + _
                     "请从这个地址浏览：" + _tempurl + vbCrLf + _
                     vbCrLf + vbCrLf + _
                     TextBox_content.Text + vbCrLf + _
                     vbCrLf + "这封信来自你的朋友" + TextBox_send_name.Text + "。" + _
                     vbCrLf + vbCrLf & Application("WebTitle") & "祝你快乐！"
        ' The relative path is resolved against the current page's folder on disk.
        Dim attachment As New System.Web.Mail.MailAttachment(Server.MapPath("images\dxlog1.gif"))
        myMail.Attachments.Add(attachment)

        ' SmtpServer is a shared static setting, so it is assigned just before each send.
        System.Web.Mail.SmtpMail.SmtpServer = Application("SMTPServer")

        ' Any exception from Send ends in the same failure text, and the result panel is shown
        ' either way.
        Try
            System.Web.Mail.SmtpMail.Send(myMail)
            Label_result.Text = "EMAIL发送成功！"
        Catch
            Label_result.Text = "EMAIL发送过程中出现错误，可能是不能解析邮件地址，请重新发送！"
        End Try

        Panel_result.Visible = True
        Panel_send.Visible = False

    End Sub
End Class
