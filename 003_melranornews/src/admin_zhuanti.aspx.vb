Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports melranor.article.twotipclass

''' <summary>
''' Page that lists topic records in a paged grid and lets an admin add, rename or delete them.
''' Every action handler ends by redirecting back here with a message query string, and Page_Load
''' shows that message.
''' </summary>
Public Class admin_zhuanti
    Inherits System.Web.UI.Page

#Region " Web Form 设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    ''' <summary>
    ''' Its DataKeys hold the zhuantiid of each row, set through PadingDataKeyFiled below, and both
    ''' zhuanti_edit and zhuanti_delete read ids from them by item index.
    ''' </summary>
    Protected WithEvents DataGridPading1 As melranor.article.Components.DataGridPading
    Protected WithEvents aa As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents edit_zhuanti As System.Web.UI.WebControls.Button
    Protected WithEvents Panel_edit_zhuanti As System.Web.UI.WebControls.Panel
    Protected WithEvents Panel_add_zhuanti As System.Web.UI.WebControls.Panel
    Protected WithEvents zhuanti_edit_text As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Carries the id of the row picked in zhuanti_edit across the postback, so that
    ''' edit_zhuanti_Click knows which record to update.
    ''' </summary>
    Protected WithEvents zhuanti_select_id As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents return_type As System.Web.UI.WebControls.HyperLink
    Protected WithEvents return_title As System.Web.UI.WebControls.Label
    Protected WithEvents add_zhuanti_name As System.Web.UI.WebControls.TextBox
    Protected WithEvents add_zhuanti As System.Web.UI.WebControls.Button
    Protected WithEvents addzhuanti_error_message As System.Web.UI.WebControls.Label

    '注意: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它。
    Private designerPlaceholderDeclaration As System.Object
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '在此处放置使用设计器初始化页的用户代码
        InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' Rebuilds the grid on every request, postbacks included, so the grid is bound before any grid
    ''' command handler runs.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Holds the result text that the add, edit and delete handlers put in the redirect URL. It
        ' is HTML-encoded because it comes from the query string and is written into a label.
        Dim error_message As String = Request.QueryString("message")
        If error_message <> "" Then
            addzhuanti_error_message.Text = Server.HtmlEncode(error_message)
        End If




            ' Shown on each load. When zhuanti_edit runs later in the same postback, it hides this
            ' panel and shows the edit panel instead.
            Panel_add_zhuanti.Visible = True


            Dim hta As melranor.article.twotipclass.iArticleClass
            Dim PadingInfo As New melranor.article.Components.PadingPageInfo

            ' The arrays below are parallel by column index: header, data field, link page, link
            ' expression and width. The third column, with the header 备注, has no data field.
            PadingInfo.PadingDataKeyFiled = "zhuantiid"
            Dim PadingColumnHeaderName() As String = {"专题名称", "专题加入者", "备注"}
            PadingInfo.PadingColumnHeaderName = PadingColumnHeaderName
            Dim PadingColumnItemFiled() As String = {"zhuantiname", "addusername", ""}
            PadingInfo.PadingColumnItemFiled = PadingColumnItemFiled
            Dim PadingColumnUrlName() As String = {"admin_manage.aspx", "", ""}

            ' Only the first column links, to admin_manage.aspx, with an expression that pairs the
            ' zhuantiid and zhuantiname fields.
            Dim PadingColumnUrlExpress() As String = {"zhuantiid|zhuantiname", "", ""}
            PadingInfo.PadingColumnUrlExpress = PadingColumnUrlExpress
            PadingInfo.PadingColumnUrlName = PadingColumnUrlName


            Dim PadingColumnWidth() As Integer = {0, 160, 80}
            PadingInfo.PadingColumnWidth = PadingColumnWidth
            DataGridPading1.SetPadingPageInfo = PadingInfo

            ' Selects exactly the fields that the grid columns, the data key and zhuanti_edit
            ' read.
            Dim sql_s As String = "SELECT zhuantiid,zhuantiname,addusername FROM zhuanti"
            DataGridPading1.SetPadingPageSize = 17
            hta = HowToUsingMelranor.iArticleClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
            hta.SetDBConnstring = System.Configuration.ConfigurationSettings.AppSettings("ConnstringA")
            hta.SetLogXmlDocument = System.Configuration.ConfigurationSettings.AppSettings("eventxml")

            ' zhuanti_edit reads Cache("article_zhuant") as a DataView, so this key and that one
            ' must stay identical.
            hta.Bulid_Pading(DataGridPading1, "article_zhuant", sql_s)

    End Sub

    ''' <summary>
    ''' Only the super and check roles may add; any other session is sent to index.aspx.
    ''' </summary>
    Private Sub add_zhuanti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles add_zhuanti.Click
        If Not (Session("KEY") = "super" Or Session("KEY") = "check") Then
            Response.Redirect("index.aspx")
            Response.End()
        End If
        Dim zhuanti_name As String = add_zhuanti_name.Text
        Dim hta As melranor.article.twotipclass.iArticleClass
        ' Doubling single quotes keeps the name inside the SQL literal; for example, O'Brien
        ' becomes O''Brien. The same is done for the insert values.
        Dim check_sql As String = "select zhuantiname from zhuanti where zhuantiname='" & Replace(zhuanti_name, "'", "''") & "'"
        Dim return_verify As Boolean
        ' The record's addusername comes from Session("trueName").
        Dim insert_sql As String = "Insert into zhuanti (zhuantiname,addusername) values ('" & Replace(zhuanti_name, "'", "''") & "','" & Replace(CStr(Session("trueName")), "'", "''") & "')"
        Dim message As String
        hta = melranor.article.twotipclass.HowToUsingMelranor.iArticleClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
        hta.SetDBConnstring = System.Configuration.ConfigurationSettings.AppSettings("ConnstringA")

        ' The Boolean that AddNew_Edit_AdminUser returns for the check query and the insert query
        ' chooses the message and whether a log entry is written.
        return_verify = hta.AddNew_Edit_AdminUser(check_sql, insert_sql)
        If return_verify = True Then

            message = "增加专题…" & zhuanti_name & "…成功！"
            Dim hts As melranor.article.twotipclass.iSystemClass

            hts = melranor.article.twotipclass.HowToUsingMelranor.iSystemClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
            hts.SetLogXmlSchema = System.Configuration.ConfigurationSettings.AppSettings("logxsd")
            ' The log writer is configured from the logxsd and eventxml settings before it is
            ' used.
            hts.SetLogXmlDocument = System.Configuration.ConfigurationSettings.AppSettings("eventxml")

            hts.Log_Add_cache("增加专题", Session("trueName"), message, Request.UserHostAddress)

        Else
            message = "增加专题失败，请重新"
        End If
        ' The message is URL-encoded so that the text and its punctuation survive the query string
        ' back to Page_Load.
        Response.Redirect("admin_zhuanti.aspx?message=" & Server.UrlEncode(message))

    End Sub

    ''' <summary>
    ''' Grid command handler with no Handles clause. It turns the clicked item's data key into a row
    ''' of the cached DataView and fills the edit panel from that row.
    ''' </summary>
    Public Sub zhuanti_edit(ByVal s As Object, ByVal e As DataGridCommandEventArgs)

        Panel_add_zhuanti.Visible = False
        Panel_edit_zhuanti.Visible = True

        Dim id As Integer
        id = DataGridPading1.DataKeys.Item(e.Item.ItemIndex)

        Dim zhuanti_inside_id As Integer

        Dim current_dataview As New DataView
        current_dataview = Cache("article_zhuant")
        ' DataView.Find searches the sort column, so sorting by zhuantiid lets Find(id) return
        ' that row's position; for example, key 42 gives the index of the row whose zhuantiid is
        ' 42.
        current_dataview.Sort = "zhuantiid"
        zhuanti_inside_id = current_dataview.Find(id)
        zhuanti_edit_text.Text = current_dataview(zhuanti_inside_id).Row("zhuantiname")
        ' Storing the id here, rather than relying on the grid, keeps the id available after the
        ' panel switch and postback.
        zhuanti_select_id.Value = current_dataview(zhuanti_inside_id).Row("zhuantiid")
        addzhuanti_error_message.Text = "目前您的操作：编辑专题 " & current_dataview(zhuanti_inside_id).Row("zhuantiname") & " ！"
    End Sub

    Public Sub zhuanti_delete(ByVal s As Object, ByVal e As DataGridCommandEventArgs)

        Dim action_message As String
        Dim zhuanti_name As String
        Dim datakey_zhuanti_id As Integer , inside_zhuanti_id As Integer
        ' Both variables receive the same data key, and only inside_zhuanti_id is passed on.
        datakey_zhuanti_id = DataGridPading1.DataKeys.Item(e.Item.ItemIndex)
        inside_zhuanti_id = DataGridPading1.DataKeys.Item(e.Item.ItemIndex)


        Dim hta As melranor.article.twotipclass.iArticleClass
        hta = melranor.article.twotipclass.HowToUsingMelranor.iArticleClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
        hta.SetDBConnstring = System.Configuration.ConfigurationSettings.AppSettings("ConnstringA")

        Dim zhuanti_return_string As String
        zhuanti_return_string = hta.DelSelectZhuanTi(inside_zhuanti_id)
        ' The reply is read as a five-character status, one separator character and then the name;
        ' for example, "Right:News" gives status "Right" and name "News".
        zhuanti_name = zhuanti_return_string.Substring(6)
        If zhuanti_return_string.Substring(0, 5) = "Right" Then
            action_message = "删除专题…" & zhuanti_name & "…成功！"
            Dim hts As melranor.article.twotipclass.iSystemClass

            hts = melranor.article.twotipclass.HowToUsingMelranor.iSystemClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
            hts.SetLogXmlSchema = System.Configuration.ConfigurationSettings.AppSettings("logxsd")
            hts.SetLogXmlDocument = System.Configuration.ConfigurationSettings.AppSettings("eventxml")

            ' A log entry is written only when the status is "Right".
            hts.Log_Add_cache("删除专题", Session("trueName"), action_message, Request.UserHostAddress)

        Else

            action_message = "删除专题…" & zhuanti_name & "…失败，请重新删除！"

        End If
        Response.Redirect("admin_zhuanti.aspx?message=" & Server.UrlEncode(action_message))


    End Sub

    Private Sub edit_zhuanti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles edit_zhuanti.Click

        ' Unlike adding, editing is open to all three roles.
        If Not (Session("KEY") = "super" Or Session("KEY") = "check" Or Session("KEY") = "normal") Then
            Response.Redirect("index.aspx")
            Response.End()
        End If
        Dim id As Integer
        id = zhuanti_select_id.Value


        Dim hta As melranor.article.twotipclass.iArticleClass
        ' The duplicate check looks for the new name only on other rows, by excluding the edited
        ' row's own id.
        Dim check_sql As String = "select zhuantiname from zhuanti where zhuantiname='" & Replace(zhuanti_edit_text.Text, "'", "''") & "' and zhuantiid<>" & id

        Dim return_verify As Boolean
        ' id is an Integer, so it is joined into the SQL as a bare number without quotes.
        Dim update_sql As String = "UPDATE zhuanti set zhuantiname = '" & Replace(zhuanti_edit_text.Text, "'", "''") & "' WHERE zhuantiid = " & id & ""
        Dim message As String

        hta = melranor.article.twotipclass.HowToUsingMelranor.iArticleClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
        hta.SetDBConnstring = System.Configuration.ConfigurationSettings.AppSettings("ConnstringA")

        return_verify = hta.AddNew_Edit_AdminUser(check_sql, update_sql)
        ' As in add_zhuanti_Click, the Boolean decides both the message and whether a log entry is
        ' written.
        If return_verify = True Then

            message = "更新专题…" & zhuanti_edit_text.Text & "…成功！"
            Dim hts As melranor.article.twotipclass.iSystemClass

            hts = melranor.article.twotipclass.HowToUsingMelranor.iSystemClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
            hts.SetLogXmlSchema = System.Configuration.ConfigurationSettings.AppSettings("logxsd")
            hts.SetLogXmlDocument = System.Configuration.ConfigurationSettings.AppSettings("eventxml")

            hts.Log_Add_cache("更新专题", Session("trueName"), message, Request.UserHostAddress)

        Else

            message = "更新专题失败，请重新修改！"

        End If

        ' Returns to this page, where Page_Load shows the message and rebuilds the grid from a
        ' fresh query.
        Response.Redirect("admin_zhuanti.aspx?message=" & Server.UrlEncode(message))

    End Sub

End Class
