Option Explicit On 
Option Strict On

Imports System
Imports System.Configuration
Imports System.Data.SqlClient
Imports melranor.article.twotipclass

''' <summary>
''' Page that shows every special-topic row in a paged grid and displays a message passed in the
''' query string.
''' </summary>
Public Class zhuanti
    Inherits System.Web.UI.Page

    Protected WithEvents add_zhuanti_name As System.Web.UI.WebControls.TextBox
    Protected WithEvents add_zhuanti As System.Web.UI.WebControls.Button
    Protected WithEvents return_index As System.Web.UI.WebControls.HyperLink
    Protected WithEvents ArticleTop1 As melranor.article.Components.ArticleTop
    Protected WithEvents ArticleTop2 As melranor.article.Components.ArticleTop
    Protected WithEvents DataGridPading1 As melranor.article.Components.DataGridPading
    Protected WithEvents aa As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents addzhuanti_error_message As System.Web.UI.WebControls.Label

    Protected return_type As System.Web.UI.WebControls.HyperLink
    Protected return_title As System.Web.UI.WebControls.Label
    Protected sqlqureyselect As String

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '在此处放置初始化页的用户代码
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The query-string message is HTML-encoded before it goes into the label, so markup in it
        ' is shown as text.
        Dim message As String = Request.QueryString("message")
        If message <> "" Then
            addzhuanti_error_message.Text = Server.HtmlEncode(message)
        End If
        
        return_type.Text = "专题文章 "
        return_title.Text = "全部专题"

        Dim iarticle As iArticleClass
        Dim pdinfo As New melranor.article.Components.PadingPageInfo

        ' The five column arrays are matched by index: entry i gives the header, data field, link
        ' page, link expression and width of grid column i. The third column has no data field,
        ' and only the first column links to fenye.aspx.
        Dim ColumnHeaderName As String() = {"专题名称", "专题加入者", "备注"}
        Dim ColumnItemFiled As String() = {"zhuantiname", "addusername", ""}
        Dim ColumnUrlName As String() = {"fenye.aspx", "", ""}
        Dim ColumnUrlExpress As String() = {"zhuantiid|zhuantiname", "", ""}
        Dim ColumnWidth As Integer() = {0, 160, 80}
        ' The key field and both named data fields are exactly the columns selected by the query
        ' below.
        pdinfo.PadingDataKeyFiled = "zhuantiid"
        pdinfo.PadingColumnHeaderName = ColumnHeaderName
        pdinfo.PadingColumnItemFiled = ColumnItemFiled
        pdinfo.PadingColumnUrlExpress = ColumnUrlExpress
        pdinfo.PadingColumnUrlName = ColumnUrlName
        pdinfo.PadingColumnWidth = ColumnWidth

        ' Page info, query text and a page size of 17 rows are all set before the component builds
        ' the grid.
        DataGridPading1.SetPadingPageInfo = pdinfo
        sqlqureyselect = "SELECT zhuantiid,zhuantiname,addusername FROM zhuanti"
        DataGridPading1.SetPadingPageSize = 17

        iarticle = HowToUsingMelranor.iArticleClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        ' The article component is configured with the ConnstringA connection string and the event
        ' XML setting before Bulid_Pading runs.
        iarticle.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")
        iarticle.SetLogXmlDocument = ConfigurationSettings.AppSettings("eventxml")

        iarticle.Bulid_Pading(DataGridPading1, "article_zhuant", sqlqureyselect)
    End Sub

   
End Class
