Imports melranor.article.twotipclass
Imports System.Configuration
Public Class upload
    Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    'NOTE: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它。

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '不要删除或移动以下这行
        '
        InitializeComponent()
    End Sub

#End Region
    Protected WithEvents button_upfile As System.Web.UI.WebControls.Button
    Protected WithEvents inpfileup As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents Panel_uploadbutton As System.Web.UI.WebControls.Panel
    Protected WithEvents Panel_insertbutton As System.Web.UI.WebControls.Panel
    Protected WithEvents error_message As System.Web.UI.WebControls.Label
    Protected WithEvents Image1 As System.Web.UI.WebControls.Image
    Protected WithEvents uploadfileurl As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Panel_message As System.Web.UI.WebControls.Panel
    Protected WithEvents Panel_selectfile As System.Web.UI.WebControls.Panel

    ''' <summary>
    ''' This runs on every request, postbacks included, before the button handler. Three cases
    ''' redirect to filenotfound.aspx: the login check fails, Upload_Level is not 1, or the
    ''' application-wide uploadFlag is 1. A missing Upload_Level session value converts to 0 through
    ''' CDbl, so it also redirects.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置初始化页的用户代码

        Dim userclass As iUserClass = HowToUsingMelranor.iUserClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        ' The connection string has to be set before GetUserLoginCheck reads it.
        userclass.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringB")
        If userclass.GetUserLoginCheck = False Then Response.Redirect("filenotfound.aspx")
        If CDbl(Session("Upload_Level")) <> 1 Then
            Response.Redirect("filenotfound.aspx")
        Else
            'sys check code
            If Application("uploadFlag") = 1 Then
                Response.Redirect("filenotfound.aspx")
            Else
                ' The panels are reset here on each load. The click handler then overrides them
                ' after a successful or failed upload.
                Panel_selectfile.Visible = True
                Panel_uploadbutton.Visible = True
                Panel_message.Visible = False
                Panel_insertbutton.Visible = False
            End If
        End If
    End Sub


    Private Sub button_upfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles button_upfile.Click
        ' An empty posted file name means no file was chosen. The handler stops early and the
        ' panels stay as Page_Load left them.
        If inpfileup.PostedFile.FileName = "" Then
            error_message.Text = "错误！"
            Exit Sub
        End If
        Dim sysclass As iSystemClass
        Dim uploadclass As iFileDoClass = HowToUsingMelranor.iFileDoClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        Dim is_tip As Boolean = False

        ' The watermark text, colour, size limit, allowed types and target folder are all set
        ' before AddSealTextImages uses them.
        uploadclass.SetImageSealText = ConfigurationSettings.AppSettings("AddImagesSealText")
        uploadclass.SetImageSealFontColor = System.Drawing.Color.BlueViolet
        uploadclass.SetAllowFileUpLoadSize = ConfigurationSettings.AppSettings("AllowFileUpLoadSize")
        uploadclass.SetAllowFileUpLoadType = ConfigurationSettings.AppSettings("AllowFileUpLoadTypeA")
        uploadclass.SetFileUpLoadPath = ConfigurationSettings.AppSettings("FileUpLoadPath")

        is_tip = uploadclass.AddSealTextImages(inpfileup.PostedFile, True, True, False)
        ' On failure, the upload class's message is shown and the file picker and button are
        ' hidden, so this render offers no retry.
        If is_tip = False Then
            error_message.Text = uploadclass.GetUploadFileMessage
            Panel_message.Visible = True
            Panel_selectfile.Visible = False
            Panel_uploadbutton.Visible = False
            Exit Sub
        End If
        Panel_message.Visible = True
        error_message.Text = uploadclass.GetUploadFileMessage
        Image1.ImageUrl = ConfigurationSettings.AppSettings("UpLoadUrl") & uploadclass.GetUploadFileName
        sysclass = HowToUsingMelranor.iSystemClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        sysclass.SetLogXmlDocument = ConfigurationSettings.AppSettings("eventxml")
        sysclass.SetLogXmlSchema = ConfigurationSettings.AppSettings("logxsd")
        ' The log entry takes the user name from the UserInfo cookie. It records the size in
        ' kilobytes using floating division: 51200 bytes gives "50KB" and 1536 gives "1.5KB". The
        ' host is logged as address-name.
        sysclass.Log_Add_cache("上传文件", Request.Cookies("UserInfo").Values("UserName"), uploadclass.GetUploadFileName & "（大小：" & CStr(uploadclass.GetUploadsize / 1024) & "KB）", Request.UserHostAddress & "-" & Request.UserHostName)
        ' The hidden field stores the full file URL for the insert step. The preview image above
        ' is built from the UpLoadUrl setting plus the stored file name.
        uploadfileurl.Value = ConfigurationSettings.AppSettings("uploadurl") & uploadclass.GetUploadFileName
        Panel_selectfile.Visible = False
        Panel_uploadbutton.Visible = False
        Panel_insertbutton.Visible = True
    End Sub
End Class
