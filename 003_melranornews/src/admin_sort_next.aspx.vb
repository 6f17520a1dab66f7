' Admin page for the child categories (rows of the type table) under one parent category, which is
' named by the nclassid and nclass query values. Page_Load checks the session key, shows the add
' panel and fills a paged grid. The grid's edit and delete commands switch to the edit or delete
' panel and put the chosen row's typeid and name into text boxes. The button handlers read those
' boxes and run SQL through an iArticleClass built from app settings. They log successes through
' iSystemClass and redirect back here with a message that Page_Load displays.
Imports System
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.Common
Imports System.Configuration
Imports melranor.article.twotipclass
Imports melranor.article.Components
Public Class admin_sort_next
    Inherits System.Web.UI.Page
#Region " WebForm Designer Generated Code "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN:  Web 窗体设计器要求此方法调用。
        '不得使用代码编辑器修改它。
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents return_type As System.Web.UI.WebControls.HyperLink
    Protected WithEvents return_title As System.Web.UI.WebControls.Label
    Protected WithEvents add_sort_button As System.Web.UI.WebControls.Button
    Protected WithEvents addzhuanti_error_message As System.Web.UI.WebControls.Label
    Protected WithEvents Panel_add As System.Web.UI.WebControls.Panel
    Protected WithEvents Panel_del As System.Web.UI.WebControls.Panel
    Protected WithEvents Button_deltype As System.Web.UI.WebControls.Button
    Protected WithEvents Button_delarticle As System.Web.UI.WebControls.Button
    Protected WithEvents add_sort_name As System.Web.UI.WebControls.TextBox
    Protected WithEvents edit_sort_name As System.Web.UI.WebControls.TextBox
    Protected WithEvents Panel_edit As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' Grid filled by Bulid_Pading; its DataKeys hold each row's typeid, which sort_edit and
    ''' sort_delete read back by item index.
    ''' </summary>
    Protected WithEvents DataGridPading1 As DataGridPading
    Protected WithEvents aa As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents Button_edittype As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' editid, deltypeid and deltypename carry the selected row from a grid command to the later
    ''' button postback that acts on it.
    ''' </summary>
    Protected WithEvents editid As System.Web.UI.WebControls.TextBox
    Protected WithEvents deltypeid As System.Web.UI.WebControls.TextBox
    Protected WithEvents deltypename As System.Web.UI.WebControls.TextBox

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面

        If Session("KEY") <> "super" Then
            Response.Redirect("index.aspx")
            Response.End()
        End If


        ' The panels reset to the add view on every load. Grid command handlers run after Load, so
        ' they can still switch to the edit or delete view.
        Panel_add.Visible = True
        Panel_edit.Visible = False
        Panel_del.Visible = False

        Dim nclassid As Integer, nclass_s As String
        ' A missing nclassid converts to 0 and sends the user back to admin_sort.aspx. Text that
        ' is not a number makes CInt throw.
        nclassid = CInt(Request.QueryString("nclassid"))
        nclass_s = Request.QueryString("nclass")
        If nclassid <> 0 Then
            return_title.Text = Server.HtmlEncode(nclass_s) & "：下级栏目设置"
        Else
            Response.Redirect("admin_sort.aspx")
        End If


        Dim messages As String
        messages = Request.QueryString("message")

        If messages <> "" Then
            ' The message is HTML-encoded, then the encoded uppercase break tag is turned back
            ' into markup, so "A<BR>B" becomes "A&lt;BR&gt;B" and then "A<BR>B" again. Only that
            ' exact tag is restored.
            addzhuanti_error_message.Text = Replace(Server.HtmlEncode(messages), "&lt;BR&gt;", "<BR>")
        End If


        Dim selectid As String
        selectid = "select * from type where nclassid=" & nclassid

        ' Parallel arrays: index i of each one describes grid column i. For example, column 1
        ' shows field "type" under the second header at width 160. Both URL arrays hold empty
        ' strings for all three columns.
        Dim aColumnHeaderName(), aColumnItemFiled() As String, aColumnUrlName(), aColumnUrlExpress() As String
        Dim aColumnWidth() As Integer
        Dim Mymelranor_dataGrid As melranor.article.Components.PadingPageInfo
        Mymelranor_dataGrid = New melranor.article.Components.PadingPageInfo()

        aColumnHeaderName = New String(2) {}
        aColumnHeaderName(0) = "序号"
        aColumnHeaderName(1) = "栏目名称"
        aColumnHeaderName(2) = "加入时间"

        aColumnItemFiled = New String(2) {}
        aColumnItemFiled(0) = "typeid"
        aColumnItemFiled(1) = "type"
        aColumnItemFiled(2) = "typetime"


        aColumnUrlName = New String(2) {}
        aColumnUrlName(0) = ""
        aColumnUrlName(1) = ""
        aColumnUrlName(2) = ""


        aColumnUrlExpress = New String(2) {}
        aColumnUrlExpress(0) = ""
        aColumnUrlExpress(1) = ""
        aColumnUrlExpress(2) = ""


        aColumnWidth = New Integer(2) {}
        aColumnWidth(0) = 40
        aColumnWidth(1) = 160
        aColumnWidth(2) = 120

        With Mymelranor_dataGrid

            ' Setting the key field to typeid is what makes DataKeys return type ids for the edit
            ' and delete commands.
            .PadingDataKeyFiled = "typeid"
            .PadingColumnHeaderName = aColumnHeaderName
            .PadingColumnItemFiled = aColumnItemFiled
            .PadingColumnUrlExpress = aColumnUrlExpress
            .PadingColumnUrlName = aColumnUrlName
            .PadingColumnWidth = aColumnWidth

        End With

        DataGridPading1.SetPadingPageInfo = Mymelranor_dataGrid
        ' The grid shows 15 rows per page.
        DataGridPading1.SetPadingPageSize = 15

        Dim myiArticleClass_select As iArticleClass
        myiArticleClass_select = HowToUsingMelranor.iArticleClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        myiArticleClass_select.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")
        myiArticleClass_select.SetLogXmlDocument = ConfigurationSettings.AppSettings("logxml")
        ' The grid is bound to the child rows of this parent only, because selectid filters on the
        ' integer nclassid.
        myiArticleClass_select.Bulid_Pading(DataGridPading1, "type_admin", selectid, False)


    End Sub

    ''' <summary>
    ''' Handles a grid command: takes the clicked row's typeid from DataKeys and loads its name with
    ''' Select_filed_from_Type. It then prefills the edit box and editid so that
    ''' Button_edittype_Click knows which row to rename.
    ''' </summary>
    Sub sort_edit(ByVal s As Object, ByVal e As DataGridCommandEventArgs)

        Panel_edit.Visible = True
        Panel_add.Visible = False
        Panel_del.Visible = False

        Dim typeid As Integer
        Dim arr_xml As String

        typeid = DataGridPading1.DataKeys(e.Item.ItemIndex)

        Dim myiSql As iArticleClass = HowToUsingMelranor.iArticleClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        myiSql.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")
        arr_xml = myiSql.Select_filed_from_Type(typeid, "type")

        edit_sort_name.Text = arr_xml
        editid.Text = typeid
        addzhuanti_error_message.Text = "目前您的操作：编辑二级栏目" & Server.HtmlEncode(arr_xml) & "的信息！"

    End Sub

    ''' <summary>
    ''' Same lookup as sort_edit, but it fills deltypeid and deltypename, which both delete buttons
    ''' read.
    ''' </summary>
    Sub sort_delete(ByVal s As Object, ByVal e As DataGridCommandEventArgs)

        Panel_edit.Visible = False
        Panel_add.Visible = False
        Panel_del.Visible = True

        Dim typeid As Integer
        Dim arr_xml As String

        typeid = DataGridPading1.DataKeys(e.Item.ItemIndex)

        Dim myiSql As iArticleClass = HowToUsingMelranor.iArticleClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        myiSql.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")
        arr_xml = myiSql.Select_filed_from_Type(typeid, "type")

        deltypename.Text = arr_xml
        deltypeid.Text = typeid

    End Sub


    Private Sub add_sort_button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles add_sort_button.Click
        Dim messages As String
        Dim addzhuanti_sql As String = "", addzhuanti_sql_s As String = ""

        If Session("KEY") <> "super" Then
            Response.Redirect("index.aspx")
            Response.End()
        End If

        Dim typeid As String, nclassid As String
        typeid = add_sort_name.Text
        ' The round trip through CInt keeps the value spliced into the SQL numeric, and a missing
        ' value becomes 0.
        nclassid = CStr(CInt(Request.QueryString("nclassid")))

        ' Doubling apostrophes keeps a name such as O'Neil inside its literal as 'O''Neil'. The
        ' first query looks for the same name under the same parent, and the second inserts the
        ' new row. A False result is reported as a possible duplicate name.
        addzhuanti_sql = "select type from type where type='" & Replace(typeid, "'", "''") & "' and nclassid=" & nclassid & ""
        addzhuanti_sql_s = "Insert into type (type,nclassid) values ('" & Replace(typeid, "'", "''") & "'," & nclassid & ")"

        Dim iSql_add As iArticleClass
        iSql_add = HowToUsingMelranor.iArticleClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        iSql_add.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")

        If iSql_add.AddNew_Edit_AdminUser(addzhuanti_sql, addzhuanti_sql_s) = True Then
            messages = "增加栏目…" & typeid & "…成功！"

            Dim sysclass As iSystemClass
            sysclass = HowToUsingMelranor.iSystemClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
            sysclass.SetLogXmlSchema = ConfigurationSettings.AppSettings("logxsd")
            sysclass.SetLogXmlDocument = ConfigurationSettings.AppSettings("logxml")
            ' A log entry is written only on success and records the session's trueName and the
            ' client address.
            sysclass.Log_Add_cache("增加栏目", Session("trueName"), messages, Request.UserHostAddress)

        Else

            messages = "增加栏目失败，此栏目可能已经存在，请更换栏目名称，请重新修改！"

        End If

        ' The redirect reloads this page for the same parent category with the outcome in the query
        ' string, and Page_Load then shows it.
        Response.Redirect(Request.Path & "?nclassid=" & Request.QueryString("nclassid") & "&nclass=" & Server.UrlEncode(Request.QueryString("nclass")) & "&message=" & Server.UrlEncode(messages))


    End Sub

    ''' <summary>
    ''' Deletes the selected type row. The article query for the same typeid is passed alongside the
    ''' delete to DeleteDBRecoder.
    ''' </summary>
    Private Sub Button_deltype_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_deltype.Click

        Dim delsql As String, messages As String
        Dim delsql_select As String
        Dim typeid As Integer

        ' deltypeid must have been filled by sort_delete on an earlier postback. Empty text makes
        ' CInt throw here.
        typeid = CInt(deltypeid.Text)
        delsql_select = "select typeid from article where typeid=" & typeid & ""
        delsql = "delete from type where typeid=" & typeid & ""

        Dim iSql_del As iArticleClass
        iSql_del = HowToUsingMelranor.iArticleClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        iSql_del.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")

        If iSql_del.DeleteDBRecoder(delsql_select, delsql) = True Then
            messages = "删除序号为" & typeid & "的栏目成功！"
            Dim sysclass As iSystemClass
            sysclass = HowToUsingMelranor.iSystemClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
            sysclass.SetLogXmlSchema = ConfigurationSettings.AppSettings("logxsd")
            sysclass.SetLogXmlDocument = ConfigurationSettings.AppSettings("logxml")
            sysclass.Log_Add_cache("删除栏目", Session("trueName"), messages, Request.UserHostAddress)

        Else
            messages = "删除序号为" & typeid & "的栏目失败，请重新删除！"
        End If

        Response.Redirect(Request.Path & "?nclassid=" & Request.QueryString("nclassid") & "&nclass=" & Server.UrlEncode(Request.QueryString("nclass")) & "&message=" & Server.UrlEncode(messages))

    End Sub

    ''' <summary>
    ''' Deletes the article rows that belong to the selected typeid, passing an empty first query to
    ''' DeleteDBRecoder. This handler leaves the type row in place.
    ''' </summary>
    Private Sub Button_delarticle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_delarticle.Click

        Dim delsql As String, messages As String
        Dim typeid As Integer
        typeid = CInt(deltypeid.Text)

        delsql = "delete from article where typeid=" & typeid & ""
        Dim iSql_del As iArticleClass
        iSql_del = HowToUsingMelranor.iArticleClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        iSql_del.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")

        If iSql_del.DeleteDBRecoder("", delsql) = True Then
            ' The name in the message comes from deltypename, filled when the row was picked, not
            ' from the database at delete time.
            messages = "删除序号为：" & typeid & "，栏目名为：" & deltypename.Text & " 的栏目成功！"

            Dim sysclass As iSystemClass
            sysclass = HowToUsingMelranor.iSystemClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
            sysclass.SetLogXmlSchema = ConfigurationSettings.AppSettings("logxsd")
            sysclass.SetLogXmlDocument = ConfigurationSettings.AppSettings("logxml")
            sysclass.Log_Add_cache("删除栏目", Session("trueName"), messages, Request.UserHostAddress)

        Else
            messages = "删除序号为：" & typeid & "，栏目名为：" & deltypename.Text & " 的栏目失败，请重新删除！"
        End If

        Response.Redirect(Request.Path & "?nclassid=" & Request.QueryString("nclassid") & "&nclass=" & Server.UrlEncode(Request.QueryString("nclass")) & "&message=" & Server.UrlEncode(messages))

    End Sub

    ''' <summary>
    ''' Renames a type and then updates the typename copies stored on its articles, in that order.
    ''' </summary>
    Private Sub Button_edittype_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_edittype.Click

        Dim edittypeid As Integer
        Dim edittypename As String
        Dim editsql1 As String, editsql2 As String, editsql3 As String
        Dim messages As String


        edittypeid = CInt(editid.Text)
        edittypename = edit_sort_name.Text

        ' The duplicate check excludes the row being edited (typeid <>), so saving a row with its
        ' current name does not count as a clash.
        editsql1 = "select type from type where type='" & Replace(edittypename, "'", "''") & "'and typeid <> " & edittypeid & ""
        editsql2 = "UPDATE type set type = '" & Replace(edittypename, "'", "''") & "' WHERE typeid = " & edittypeid & ""
        editsql3 = "update article set typename='" & Replace(edittypename, "'", "''") & "' where typeid= " & edittypeid & ""

        Dim iSql_edit As iArticleClass
        iSql_edit = HowToUsingMelranor.iArticleClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        iSql_edit.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")

        If iSql_edit.AddNew_Edit_AdminUser(editsql1, editsql2) = True Then
            messages = "更新栏目…" & edittypename & "…成功！"

            Dim sysclass As iSystemClass
            sysclass = HowToUsingMelranor.iSystemClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
            sysclass.SetLogXmlSchema = ConfigurationSettings.AppSettings("logxsd")
            sysclass.SetLogXmlDocument = ConfigurationSettings.AppSettings("logxml")
            sysclass.Log_Add_cache("更新栏目", Session("trueName"), messages, Request.UserHostAddress)

            ' Article names are synced only after the rename succeeds. Either outcome is appended
            ' after a break tag, giving the two-line message that Page_Load restores.
            If iSql_edit.OneSelect_doDBRecoder(editsql3) = True Then
                messages = messages & "<BR>其下所属的文章的栏目也同时成功！"
                sysclass.Log_Add_cache("更新文章栏目", Session("trueName"), messages, Request.UserHostAddress)
            Else
                messages = messages & "<BR>其下所属的文章的栏目没有同步得到更新！"
            End If
        Else

            messages = "更新栏目失败，请重新修改！"

        End If

        ' The message may contain the break tag. URL encoding carries it through the query string,
        ' and Page_Load's encode-then-restore step turns it back into a line break.
        Response.Redirect(Request.Path & "?nclassid=" & Request.QueryString("nclassid") & "&nclass=" & Server.UrlEncode(Request.QueryString("nclass")) & "&message=" & Server.UrlEncode(messages))

    End Sub
End Class
