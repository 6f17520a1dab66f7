Imports melranor.article.twotipclass
Imports System.Configuration

Public Class quote
    Inherits System.Web.UI.Page

    Protected WithEvents insercode As System.Web.UI.WebControls.Panel
    Protected WithEvents TextBox1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents DropDownList1 As System.Web.UI.WebControls.DropDownList
    Protected WithEvents quotecontent As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Button1 As System.Web.UI.WebControls.Button
    Protected WithEvents changecode As System.Web.UI.WebControls.Panel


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

    ''' <summary>
    ''' On the first request only, this fills the dropdown from the LanguageType enum and shows the
    ''' input panel while hiding the result panel. Postbacks skip it, so the list keeps its
    ''' view-state items and the selection the user made.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            DropDownList1.DataSource = [Enum].GetValues(GetType(LanguageType))
            DropDownList1.DataBind()
            changecode.Visible = True
            insercode.Visible = False
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim strResult As String
        Dim myobj As iStringClass = HowToUsingMelranor.iStringClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        Dim xmlfilepath As String = ConfigurationSettings.AppSettings("CodeXml")
        Dim xsdfilepath As String = ConfigurationSettings.AppSettings("CodeXsd")
        Dim selectcodestring As ProgramCodeInfo
        ' Both helper objects are built from the assembly path in AssemblyFilePath. The code XML
        ' and schema paths must be set on iXmlCode before SelectRecorder is called.
        Dim iXmlCode As iXmlCodeClass = melranor.article.twotipclass.HowToUsingMelranor.iXmlCodeClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))

        iXmlCode.SetCodeXmlDocumentFile = xmlfilepath
        iXmlCode.SetCodeXmlSchemaFile = xsdfilepath

        ' Index 0 gets only changechr. Any other index is used twice: as an enum value to look up
        ' a member name for SelectRecorder, and as a number for TransFormLanguageText. For
        ' example, index 2 selects the member whose value is 2, so this assumes enum values match
        ' list positions.
        If DropDownList1.SelectedIndex > 0 Then
            selectcodestring = iXmlCode.SelectRecorder([Enum].GetName(GetType(LanguageType), DropDownList1.SelectedIndex))
            strResult = myobj.TransFormLanguageText(TextBox1.Text, DropDownList1.SelectedIndex, selectcodestring)
        Else
            strResult = myobj.changechr(TextBox1.Text)
        End If

        ' The converted text goes inside a pre block in a styled table, headed with the selected
        ' language's text. The markup is stored in the hidden field so it is sent out with the
        ' rendered page.
        quotecontent.Value = "<table width=95% border=0 align=Center cellpadding=6 cellspacing=0 style=""border: 1px Groove #6595d6; TABLE-LAYOUT: fixed""><tr><td bgcolor=#e8f4ff style=""WORD-WRAP: break-word""><font style=""color: #990000;font-weight:bold"">以下是" & DropDownList1.SelectedValue & "代码引用：</font><pre>" & strResult & "</pre></td></tr></table>"
        ' Hiding the input panel and showing the result panel reverses what the first load set up.
        changecode.Visible = False
        insercode.Visible = True
    End Sub


End Class
