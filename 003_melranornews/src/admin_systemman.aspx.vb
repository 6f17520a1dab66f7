Imports System.Web.UI.WebControls
Imports melranor.article
Imports System.Diagnostics
Imports melranor.article.twotipclass


''' <summary>
''' Lets a session whose KEY is "super" list, add, edit and delete administrator accounts. Page_Load
''' configures the paged grid's columns, has the article class bind the ArticleAdmin rows and cache
''' them under "AdminMange", and fills the column dropdown from the "class_type" cache. edit_sysman
''' reads those two cached views to prefill the form and switches add_user_button's text, which
''' add_user_button_Click then reads to choose between INSERT and UPDATE. Both the delete and save
''' handlers redirect back here with a message query parameter, which Page_Load displays.
''' </summary>
Public Class admin_systemman
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents return_type As System.Web.UI.WebControls.HyperLink
    Protected WithEvents editid As System.Web.UI.WebControls.TextBox
    Protected WithEvents addusername As System.Web.UI.WebControls.TextBox
    Protected WithEvents addtruename As System.Web.UI.WebControls.TextBox
    Protected WithEvents user_power_D As System.Web.UI.WebControls.DropDownList
    Protected WithEvents addpassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents user_manage_D As System.Web.UI.WebControls.DropDownList
    Protected WithEvents add_user_button As System.Web.UI.WebControls.Button
    Protected WithEvents error_message As System.Web.UI.WebControls.Label
    Protected WithEvents aa As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents DataGridPading1 As melranor.article.Components.DataGridPading

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any other session value is sent away, and Response.End stops the rest of the page from
        ' running after the redirect.
        If Session("KEY") <> "super" Then
            Response.Redirect("index.aspx")
            Response.End()
        End If
        Dim message As String = Request.QueryString("message")

        ' The message arrives from the redirects in delete_sysman and add_user_button_Click, and
        ' is HTML-encoded so that it shows as literal text.
        If Not message = "" Then
            Me.error_message.Text = Server.HtmlEncode(message)
        End If

        Me.return_type.Text = "增加新管理员"

        '绑定数据表格
        Dim objArticleClass As twotipclass.iArticleClass
        Dim sqlCommand As String = "SELECT * FROM ArticleAdmin order by id asc"


        Dim mypadinginfo As Components.PadingPageInfo

        ' The arrays set below run in parallel, so index i of the header, field, URL, name and
        ' width arrays all describe grid column i.
        With mypadinginfo
            '设置数据库编号字段
            .PadingDataKeyFiled = "Id"
            '设置数据表头
            Dim _headername(4) As String
            _headername(0) = "用户名"
            _headername(1) = "真实姓名"
            _headername(2) = "密 码"
            _headername(3) = "权 限"
            _headername(4) = "管理栏目"
            .PadingColumnHeaderName = _headername
            '设置数据绑定栏目
            Dim _itemfiled(4) As String
            _itemfiled(0) = "UserName"
            _itemfiled(1) = "trueName"
            ' The password column has no bound field, so its cells stay empty.
            _itemfiled(2) = ""
            _itemfiled(3) = "OsKey"
            _itemfiled(4) = "TypeSelect"
            .PadingColumnItemFiled = _itemfiled
            '设置数据绑定的Columnbutton属性
            Dim _nameexpress(4) As String
            _nameexpress(0) = ""
            _nameexpress(1) = ""
            _nameexpress(2) = ""
            _nameexpress(3) = ""
            _nameexpress(4) = ""
            Dim _urlexpress(4) As String
            _urlexpress(0) = ""
            _urlexpress(1) = ""
            _urlexpress(2) = ""
            _urlexpress(3) = ""
            _urlexpress(4) = ""
            .PadingColumnUrlExpress = _urlexpress
            .PadingColumnUrlName = _nameexpress
            '设置数据表头的宽度
            Dim column_width(4) As Integer
            ' Width 0 is given to the first column, which shows UserName.
            column_width(0) = 0
            column_width(1) = 80
            column_width(2) = 120
            column_width(3) = 120
            column_width(4) = 120
            .PadingColumnWidth = column_width
        End With
        '设置分页内容
        DataGridPading1.SetPadingPageInfo = mypadinginfo

        ' Each grid page shows at most 15 rows.
        DataGridPading1.SetPadingPageSize = 15

        '初始化类
        objArticleClass = twotipclass.HowToUsingMelranor.iArticleClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
        ' The connection string and log document are set before Bulid_Pading, which uses them to
        ' query and fill the "AdminMange" cache.
        objArticleClass.SetDBConnstring = System.Configuration.ConfigurationSettings.AppSettings("ConnstringA")
        objArticleClass.SetLogXmlDocument = System.Configuration.ConfigurationSettings.AppSettings("eventxml")

        '从Cache中绑定
        objArticleClass.Bulid_Pading(DataGridPading1, "AdminMange", sqlCommand)

        '增加文章类别选项
        objArticleClass.Addarticle_Sort(user_manage_D, "class_type")
    End Sub

    Sub edit_sysman(ByVal s As Object, ByVal e As DataGridCommandEventArgs)
        ' DataKeys holds each row's Id, because PadingDataKeyFiled is set to "Id", and ItemIndex
        ' selects the clicked row on the current page.
        Dim mycodeid As Integer = DataGridPading1.DataKeys(e.Item.ItemIndex)
        Dim dv1 As New System.Data.DataView
        dv1 = CType(Cache("AdminMange"), System.Data.DataView)
        ' Find requires the view to be sorted on the key column first; if the id is missing, Find
        ' returns -1 and the Item lookups below throw.
        dv1.Sort = "id"
        Dim _dv1_RowIndex As Integer = dv1.Find(mycodeid)
        Me.addusername.Text = dv1.Item(_dv1_RowIndex).Row("username")
        Me.addtruename.Text = dv1.Item(_dv1_RowIndex).Row("truename")
        ' The password box is left blank on purpose, since an UPDATE with a blank password keeps
        ' the stored hash.
        Me.addpassword.Text = ""
        ' editid carries the record id to add_user_button_Click, which builds the UPDATE's WHERE
        ' clause from it.
        Me.editid.Text = mycodeid

        Me.error_message.Text = "目前您的操作：编辑管理员" & Server.HtmlEncode(Convert.ToString(dv1.Item(_dv1_RowIndex).Row("username"))) & "的信息！"
        Me.return_type.Text = "编辑管理员信息"
        ' This text is the mode flag: add_user_button_Click builds an UPDATE only when the button
        ' shows exactly this string.
        Me.add_user_button.Text = "编辑管理员信息"

        Dim _oskey As String = dv1.Item(_dv1_RowIndex).Row("oskey")
        ' Assumes the power dropdown lists super, normal and then the remaining role; any other
        ' oskey value selects index 2.
        If _oskey = "super" Then
            Me.user_power_D.SelectedIndex = 0
        ElseIf _oskey = "normal" Then
            Me.user_power_D.SelectedIndex = 1
        Else : Me.user_power_D.SelectedIndex = 2
        End If

        Dim _selectTypes As String = dv1.Item(_dv1_RowIndex).Row("typeselect")
        Dim ldv As System.Data.DataView
        ldv = CType(Cache("class_type"), System.Data.DataView)
        ' Using m as the dropdown index assumes user_manage_D lists its items in the same order as
        ' the cached "class_type" view; if nothing matches, the current selection stays.
        For m As Integer = 0 To ldv.Count - 1
            If _selectTypes = ldv.Item(m).Row("value") Then
                Me.user_manage_D.SelectedIndex = m
                Exit For
            End If
        Next
    End Sub

    Sub delete_sysman(ByVal s As Object, ByVal e As DataGridCommandEventArgs)
        ' Deletion uses the grid key directly, without checking the cached view.
        Dim mycodeid As Integer = DataGridPading1.DataKeys(e.Item.ItemIndex)
        Dim objArticleClass As twotipclass.iArticleClass = twotipclass.HowToUsingMelranor.iArticleClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
        objArticleClass.SetDBConnstring = System.Configuration.ConfigurationSettings.AppSettings("ConnstringA")

        Dim _systemtag As String
        ' A log entry is written only when the delete succeeds, with the session's trueName and
        ' the client address.
        If objArticleClass.DelSelectAdminUser(mycodeid) Then
            _systemtag = "删除ID号为" & mycodeid & "的管理员成功！"
            'log
            Dim iSystemClass As twotipclass.iSystemClass = twotipclass.HowToUsingMelranor.iSystemClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
            iSystemClass.SetLogXmlSchema = System.Configuration.ConfigurationSettings.AppSettings("logxsd")
            iSystemClass.SetLogXmlDocument = System.Configuration.ConfigurationSettings.AppSettings("eventxml")
            iSystemClass.Log_Add_cache("删除管理员", Session("trueName"), _systemtag, Request.UserHostAddress())
        Else
            _systemtag = "删除管理员失败，请重新删除！"
        End If
        ' The redirect discards the postback, and the new request shows the URL-encoded message
        ' and a grid rebuilt by Page_Load.
        Response.Redirect("admin_systemman.aspx?message=" & Server.UrlEncode(_systemtag))

    End Sub

    Private Sub add_user_button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles add_user_button.Click
        ' Values are read from the raw posted form fields, keyed by control name, rather than from
        ' the server controls.
        Dim _addusername As String = Request.Form("addusername")
        Dim _addtruename As String = Request.Form("addtruename")
        Dim _addpassword As String = Request.Form("addpassword")
        Dim _user_manage_D As String = Request.Form("user_manage_D")
        Dim _user_power_D As String = Request.Form("user_power_D")
        Dim _m_id As Integer
        ' M_id is 0 when no managed column is chosen and 1 otherwise.
        If _user_manage_D = "" Then
            _m_id = 0
        Else : _m_id = 1
        End If
        Dim _sqlselect As String
        Dim _sqlquery As String
        ' The hash is computed even for an empty password, but in edit mode it is written only
        ' when a password was typed.
        Dim _passwdhash As String = HowToUsingMelranor.iStringClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath")).md5_screat_string(_addpassword)
        ' If the button text matches neither mode, both SQL strings remain Nothing when they are
        ' passed on below.
        If Me.add_user_button.Text = "增加新管理员" Then
            _sqlselect = "SELECT * FROM ArticleAdmin where username='" & SqlText(_addusername) & "'"
            '增加新管理员
            _sqlquery = "Insert into ArticleAdmin (Username,Truename,Passwd,typeselect,oskey,M_id) values " & _
            "('" & SqlText(_addusername) & "','" & SqlText(_addtruename) & "','" & _passwdhash & "','" & SqlText(_user_manage_D) & "','" & SqlText(_user_power_D) & "'," & _m_id & ")"
        ElseIf Me.add_user_button.Text = "编辑管理员信息" Then
            ' Converting editid's text to Integer throws if the box does not hold a number.
            Dim _deeditid As Integer = editid.Text
            ' The duplicate-name check leaves out the row being edited, so an admin can keep their
            ' own username.
            _sqlselect = "SELECT * FROM ArticleAdmin where username='" & SqlText(_addusername) & "' and id <> " & _deeditid & " "
            ' For example, with addpassword empty the SET list skips Passwd entirely, and with
            ' "abc" it adds ,Passwd='<hash of abc>'.
            _sqlquery = "UPDATE ArticleAdmin set Username = '" & SqlText(_addusername) & "',Truename='" & SqlText(_addtruename) & "'" & If(_addpassword = "", "", ",Passwd='" & _passwdhash & "'") & ",typeselect='" & SqlText(_user_manage_D) & "',oskey='" & SqlText(_user_power_D) & "',M_id=" & _m_id & " WHERE id = " & _deeditid & ""
        End If

        Dim objArticleClass As twotipclass.iArticleClass = twotipclass.HowToUsingMelranor.iArticleClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
        objArticleClass.SetDBConnstring = System.Configuration.ConfigurationSettings.AppSettings("ConnstringA")
        Dim _systemtag As String
        ' The method receives both the duplicate-check SELECT and the write statement, and its
        ' Boolean result decides the message and whether a log entry is written.
        If objArticleClass.AddNew_Edit_AdminUser(_sqlselect, _sqlquery) Then
            ' The message is the button text followed by the username, so it reads as either an
            ' add or an edit result.
            _systemtag = Me.add_user_button.Text & _addusername & "成功！"

            'log
            Dim iSystemClass As twotipclass.iSystemClass = twotipclass.HowToUsingMelranor.iSystemClass(System.Configuration.ConfigurationSettings.AppSettings("AssemblyFilePath"))
            iSystemClass.SetLogXmlSchema = System.Configuration.ConfigurationSettings.AppSettings("logxsd")
            iSystemClass.SetLogXmlDocument = System.Configuration.ConfigurationSettings.AppSettings("eventxml")
            iSystemClass.Log_Add_cache(Me.add_user_button.Text, Session("trueName"), _systemtag, Request.UserHostAddress())
        Else
            _systemtag = Me.add_user_button.Text & _addusername & "失败，请重新修改！"
        End If
        Response.Redirect("admin_systemman.aspx?message=" & Server.UrlEncode(_systemtag))

    End Sub

    Private Shared Function SqlText(ByVal value As String) As String
        ' Doubles each single quote so the value fits inside a SQL string literal, e.g. O'Neil
        ' becomes O''Neil.
        Return Replace(value, "'", "''")
    End Function

    ''' <summary>
    ''' Maps an oskey code to its display label, and any unknown code yields a bold HTML warning
    ''' label; the return type is left undeclared, so it is Object.
    ''' </summary>
    Public Shared Function oskeychange(ByVal _temp_oskey As String)
        Dim _tempchange As String
        If _temp_oskey = "super" Then
            _tempchange = "系统管理员"
        ElseIf _temp_oskey = "normal" Then
            _tempchange = "一般管理员"
        ElseIf _temp_oskey = "check" Then
            _tempchange = "文章审核员"
        Else : _tempchange = "<b>非法权限者</b>"
        End If
        Return _tempchange
    End Function
End Class
