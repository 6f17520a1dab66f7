' An admin page, open only when the session KEY is "super", that shows one of two XML logs as text
' and lets the admin back it up or clear it. Data operations are shown by default, and user events
' when action=usereventlog. Page_Load chooses the file into _temp_xmlfilename, reads it through
' the configured schema into a DataView and writes each entry into the text box. The click
' handlers depend on that field, so they need Page_Load to have run earlier in the same postback.
' Each handler records its own action into the matching log, then redirects back with a status
' message in the query string.
Imports System.Xml
Imports System.Data

Imports System.Configuration.ConfigurationSettings
Imports System.Web.HttpServerUtility
Imports System.Web.HttpApplication
Imports melranor.article.twotipclass.HowToUsingMelranor
Public Class admin_logmang
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Schema path read once per page instance; it is applied to the DataSet before the XML is
    ''' loaded.
    ''' </summary>
    Dim xsdXmlSchema As String = AppSettings("logxsd")
    Dim myXmlDataDocument As New XmlDataDocument
    Dim mytempdata As DataView
    Dim _temp_xmlfilename As String

    Protected WithEvents logEntryRepeater As System.Web.UI.WebControls.TextBox
    Protected WithEvents backup_button As System.Web.UI.WebControls.Button
    Protected WithEvents delete_button As System.Web.UI.WebControls.Button
    Protected WithEvents addzhuanti_error_message As System.Web.UI.WebControls.Label
    Protected WithEvents logtype_Label As System.Web.UI.WebControls.Label
    Protected WithEvents aboutHyperLink As System.Web.UI.WebControls.HyperLink

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '将用户代码置于以下区域中。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Any session whose KEY is not exactly "super" is sent to index.aspx before any log is
        ' read.
        If (Session("KEY") <> "super") Then
            Response.Redirect("index.aspx")
            Response.End()
        End If
        Dim ShowMessage As String = Request.QueryString("message")
        ' Status text arrives from the redirects at the end of the click handlers; it is encoded
        ' because it comes from the query string.
        If ShowMessage <> "" Then
            addzhuanti_error_message.Text = Server.HtmlEncode(ShowMessage)
        End If
        Dim tempaction As String = Request.QueryString("action")
        ' Besides the file, this branch sets the button texts that the click handlers later
        ' compare to choose which log receives their own entry.
        If tempaction = "usereventlog" Then
            _temp_xmlfilename = AppSettings("eventxml")
            delete_button.Text = "删除用户操作日志"
            backup_button.Text = "用户操作日志备份"
            logtype_Label.Text = "用户操作日志"
            aboutHyperLink.Text = "数据操作日志"
            aboutHyperLink.NavigateUrl = "admin_logmang.aspx"
        Else
            _temp_xmlfilename = AppSettings("logxml")
            logtype_Label.Text = "数据操作日志"
            aboutHyperLink.Text = "用户操作日志"
            aboutHyperLink.NavigateUrl = "admin_logmang.aspx?action=usereventlog"
        End If
        Dim i As Int32
        Try
            ' The schema must be read before Load so the DataSet already has the Entry table and
            ' columns to map the XML into; loaded later, the rows would not appear.
            myXmlDataDocument.DataSet.ReadXmlSchema(xsdXmlSchema)
            myXmlDataDocument.Load(_temp_xmlfilename)
            mytempdata = myXmlDataDocument.DataSet.Tables("Entry").DefaultView
            ' Highest ID first, so the text box lists entries in descending ID order.
            mytempdata.Sort = "ID Desc"
            For i = 0 To mytempdata.Count - 1
                logEntryRepeater.Text += ("记录时间：" & mytempdata(i).Item("Date") & ControlChars.Lf)
                logEntryRepeater.Text += ("事件主题：" & mytempdata(i).Item("Tittle") & "    事件人：" & mytempdata(i).Item("Name") & "    IP地址：" & mytempdata(i).Item("IpAdress") & ControlChars.Lf)
                logEntryRepeater.Text += ("事件内容： " & mytempdata(i).Item("Message") & ControlChars.Lf & ControlChars.Lf)
            Next
        Catch ex As Exception
            ' Any failure in reading, mapping or sorting ends here, leaving whatever text was
            ' already appended.
            addzhuanti_error_message.Text = "读入日志文件出错，请与管理员联系"
        End Try
    End Sub

    Private Sub backup_button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles backup_button.Click
        Dim temp_time As String = System.IO.File.GetLastAccessTime(_temp_xmlfilename)
        Dim temp_filename As String = System.IO.Path.GetFileName(_temp_xmlfilename)
        ' Only "-", "/", " " and ":" are stripped, so the stamp depends on how the server culture
        ' formats the last access time.
        temp_time = Replace$(temp_time, "-", "")
        temp_time = Replace$(temp_time, "/", "")
        temp_time = Replace$(temp_time, " ", "")
        temp_time = Replace$(temp_time, ":", "")
        ' Replace changes every dot, so "log.xml" becomes "log_S.xml" with stamp S, but
        ' "a.log.xml" becomes "a_S.log_S.xml".
        temp_filename = Replace$(temp_filename, ".", "_" & temp_time & ".")
        ' The setting is prefixed with no separator added, so it must already end in a path
        ' separator.
        Dim temp_backup_filename As String = AppSettings("LogBackUpContent") & temp_filename
        ' When the log file is absent nothing is copied, yet the entry and the success message
        ' below are still produced.
        If System.IO.File.Exists(_temp_xmlfilename) Then
            System.IO.File.Copy(_temp_xmlfilename, temp_backup_filename, True)
        End If
        Dim userdefinesystem As melranor.article.twotipclass.iSystemClass
        userdefinesystem = iSystemClass(AppSettings("AssemblyFilePath"))
        userdefinesystem.SetLogXmlSchema = AppSettings("logxsd")
        Dim tempmessage As String
        ' Matches only when Page_Load set the user-event text; otherwise the backup is recorded in
        ' the data log.
        If backup_button.Text = "用户操作日志备份" Then
            tempmessage = "备份用户操作日志成功！备份日志为：" & temp_backup_filename
            userdefinesystem.SetLogXmlDocument = AppSettings("eventxml")
            userdefinesystem.Log_Add_cache("备份用户操作日志", Session("trueName"), tempmessage, Request.UserHostAddress)
        Else
            tempmessage = "备份数据操作日志成功！备份日志为：" & temp_backup_filename
            userdefinesystem.SetLogXmlDocument = AppSettings("logxml")
            userdefinesystem.Log_Add_cache("备份数据操作日志", Session("trueName"), tempmessage, Request.UserHostAddress)
        End If
        ' The message travels back in the query string, where Page_Load shows it on the next
        ' request.
        Response.Redirect("admin_logmang.aspx?message=" & tempmessage)
    End Sub

    Private Sub delete_button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles delete_button.Click
        Dim tempnormalFileName As String
        tempnormalFileName = AppSettings("normalxml")
        If System.IO.File.Exists(tempnormalFileName) Then
            ' Clearing means overwriting the current log with the normalxml file; when that file
            ' is absent the log is left unchanged.
            System.IO.File.Copy(tempnormalFileName, _temp_xmlfilename, True)
        End If
        Dim userdefinesystem As melranor.article.twotipclass.iSystemClass
        userdefinesystem = iSystemClass(AppSettings("AssemblyFilePath"))
        userdefinesystem.SetLogXmlSchema = AppSettings("logxsd")
        Dim tempmessage As String
        ' The entry is added after the overwrite, so the freshly cleared log holds this deletion
        ' record.
        If delete_button.Text = "删除用户操作日志" Then
            tempmessage = "删除用户操作日志成功！"
            userdefinesystem.SetLogXmlDocument = AppSettings("eventxml")
            userdefinesystem.Log_Add_cache("删除用户操作日志", Session("trueName"), tempmessage, Request.UserHostAddress)
        Else
            tempmessage = "删除数据操作日志成功！"
            userdefinesystem.SetLogXmlDocument = AppSettings("logxml")
            userdefinesystem.Log_Add_cache("删除数据操作日志", Session("trueName"), tempmessage, Request.UserHostAddress)
        End If
        Response.Redirect("admin_logmang.aspx?message=" & tempmessage)
    End Sub


End Class
