''' <summary>
''' Home page code-behind with no logic of its own. Page_Load is empty, and nothing here sets the
''' seven hyperlinks or the nine ArticleTop controls, so what they show comes from the page markup
''' and from ArticleTop itself. Page_Init only calls InitializeComponent, whose body is empty.
''' </summary>
Public Class index
    Inherits System.Web.UI.Page

    Protected WithEvents Hyperlink4 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents Hyperlink7 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents HyperLink1 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents Hyperlink2 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents Hyperlink6 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents Hyperlink5 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents Hyperlink3 As System.Web.UI.WebControls.HyperLink

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    '注意: 以下占位符声明是 Web 窗体设计器所必需的。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '不要删除或移动下面这行。
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' These ArticleTop fields are bound by control ID in the markup. A field whose name does not
    ''' match a control ID stays Nothing.
    ''' </summary>
    Protected WithEvents ArticleTop1 As melranor.article.Components.ArticleTop
    Protected WithEvents Articlepic As melranor.article.Components.ArticleTop
    Protected WithEvents ArticleTop2 As melranor.article.Components.ArticleTop
    Protected WithEvents ArticleTop3 As melranor.article.Components.ArticleTop
    Protected WithEvents ArticleTop4 As melranor.article.Components.ArticleTop
    Protected WithEvents ArticleTop5 As melranor.article.Components.ArticleTop
    Protected WithEvents ArticleTop6 As melranor.article.Components.ArticleTop
    Protected WithEvents ArticleTop7 As melranor.article.Components.ArticleTop
    Protected WithEvents ArticleTop9 As melranor.article.Components.ArticleTop

    ''' <summary>
    ''' Runs on every request, including postbacks, but does nothing.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
    End Sub

End Class
