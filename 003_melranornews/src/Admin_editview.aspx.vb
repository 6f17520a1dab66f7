Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Configuration
Imports melranor.editor
Imports melranor.article
Imports melranor.article.twotipclass
Public Class Admin_editview
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shows status text on the page; Page_Load and OnEditorHTMLSaved overwrite or append to it,
    ''' and it is the only in-page feedback, because the other actions redirect.
    ''' </summary>
    Protected WithEvents readme_add As System.Web.UI.WebControls.Label
    Protected WithEvents txttitle As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Column list, filled on every request by Addarticle_Sort. Each item value carries a "typeid="
    ''' prefix before the numeric id, which both the selection loop in Page_Load and the
    ''' Substring(7) in OnEditorHTMLSaved depend on.
    ''' </summary>
    Protected WithEvents typeid As System.Web.UI.WebControls.DropDownList
    Protected WithEvents zhuantiid As System.Web.UI.WebControls.DropDownList
    Protected WithEvents picurl As System.Web.UI.WebControls.TextBox
    Protected WithEvents about_word As System.Web.UI.WebControls.TextBox
    Protected WithEvents article_author As System.Web.UI.WebControls.TextBox
    Protected WithEvents article_tj As System.Web.UI.WebControls.CheckBox
    Protected WithEvents article_comefrom As System.Web.UI.WebControls.TextBox
    Protected WithEvents Flashhtmledit1 As melranor.editor.flashhtmledit
    ''' <summary>
    ''' Review checkbox: checked maps to ArticleShengHe = 2, unchecked to 1, both when loading and
    ''' when saving.
    ''' </summary>
    Protected WithEvents article_shenghe As System.Web.UI.WebControls.CheckBox
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents Button_repub As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Shown only for articles whose review state is 2; Panel_shenghe is shown otherwise, so
    ''' exactly one of the two panels becomes visible for an existing article.
    ''' </summary>
    Protected WithEvents Panel_manage As System.Web.UI.WebControls.Panel
    Protected WithEvents Button_del_sh As System.Web.UI.WebControls.Button
    Protected WithEvents Button_del As System.Web.UI.WebControls.Button
    Protected WithEvents Button_pubnormal As System.Web.UI.WebControls.Button
    Protected WithEvents Button_pubhtml As System.Web.UI.WebControls.Button
    Protected WithEvents Button_pubxml As System.Web.UI.WebControls.Button
    Protected WithEvents Panel_shenghe As System.Web.UI.WebControls.Panel


    ''' <summary>
    ''' Article id read from the "newsid" query string in Page_Load. Page_Load runs before the
    ''' button click handlers, so every handler below acts on the id of the current request.
    ''' </summary>
    Private _newsid As Integer

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        Flashhtmledit1.SetShowCopyRight = "editor@site.example"
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any session role other than the three listed, including no session value at all, is sent
        ' to the nologin page.
        If Session("KEY") <> "super" And Session("KEY") <> "check" And Session("KEY") <> "normal" Then Response.Redirect("article_save.aspx?action=nologin") : Exit Sub
        ' CDbl of a missing session value gives 0, so a session without Upload_Level is rejected
        ' the same way as a wrong level.
        If CDbl(Session("Upload_Level")) <> 1 Then Response.Redirect("article_save.aspx?action=nologin") : Exit Sub
        AddHandler Flashhtmledit1.EditorHTMLSaved, AddressOf Me.OnEditorHTMLSaved
        ' Both drop-down lists are rebuilt on every request, including postbacks. The log document
        ' is switched between the two fill calls, so the column list and the topic list are loaded
        ' with different log targets.
        Dim xp As iArticleClass = HowToUsingMelranor.iArticleClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        xp.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")
        xp.SetLogXmlDocument = ConfigurationSettings.AppSettings("logxml")
        xp.Addarticle_Sort(typeid, "addarticle_class_type")
        xp.SetLogXmlDocument = ConfigurationSettings.AppSettings("eventxml")
        xp.Addarticle_Zhuanti(zhuantiid)
        ' A missing newsid converts to 0 and takes the "no article chosen" branch; a non-numeric
        ' value fails the Integer conversion.
        _newsid = Request.QueryString("newsid")
        If (_newsid = 0) Then
            readme_add.Text = "请注意，您目前处在新闻文章编辑状态下，但你并没有选择好相应要修改的文章！<BR>请选择你要修改的文章！"
        Else
            Dim xp2 As iArticleClass = HowToUsingMelranor.iArticleClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
            xp2.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")
            ' A second article object is used here with only the connection string set; no log
            ' document is assigned to it.
            Dim myview As ArticleListView = xp2.GetArticle_View(_newsid, False)
            ' When the article does not exist, the method stops before any form field is filled,
            ' so the editor and inputs keep their defaults.
            If Not myview.ArticleBool Then
                readme_add.Text = "请注意，您目前处在新闻文章编辑状态下，你所选择要修改的文章并不存在！<BR>请选择你要修改的文章！" : Exit Sub
            End If
            readme_add.Text = "请注意，您目前处在新闻文章编辑状态下！<BR>请及时保存你已经修改过的文章！"
            '----------------------------------------已经进入文章修改状态-------------------------------------------
            If myview.ArticleShtml_Y Then
                readme_add.Text += "<br>注：此文已经发布为HTML/XML格式的文档：" + myview.ArticleShtmlUrl
            Else
                readme_add.Text += "<br>注：此文没有发布成HTML/XML格式的文档！"
            End If
            ' The review value decides which action panel appears; for example, state 2 shows
            ' Panel_manage with the publish, unpublish and delete buttons, and any other value
            ' shows Panel_shenghe.
            If myview.ArticleShengHe = 2 Then
                Panel_manage.Visible = True
                article_shenghe.Checked = True
            Else
                Panel_shenghe.Visible = True
                article_shenghe.Checked = False
            End If
            txttitle.Text = myview.ArticleTitle
            picurl.Text = myview.ArticlePicUrl
            about_word.Text = myview.ArticleAboutKey
            article_author.Text = myview.ArticleAuthor
            article_comefrom.Text = myview.ArticleNfrom
            ' Only a value of 1 checks the box; any other value leaves the checkbox in its default
            ' state.
            If myview.ArticleTuiJian = 1 Then article_tj.Checked = True
            Dim ii As Integer
            ' The stored type id is matched against the prefixed item values. For example,
            ' ArticleTypeId 12 selects the item whose value is "typeid=12", and if no item
            ' matches, the default selection stays.
            For ii = 0 To typeid.Items.Count - 1
                If typeid.Items(ii).Value = "typeid=" & myview.ArticleTypeId Then
                    typeid.SelectedIndex = ii
                    Exit For
                End If
            Next

            Dim jj As Integer
            For jj = 0 To zhuantiid.Items.Count - 1
                ' Topic items are compared without a prefix, so their values must equal the stored
                ' topic id exactly.
                If zhuantiid.Items(jj).Value = myview.ArticleZhuanTiId Then
                    zhuantiid.SelectedIndex = jj
                    Exit For
                End If
            Next
            Flashhtmledit1.HTMLValue = myview.ArticleContent
        End If
    End Sub

    ''' <summary>
    ''' Field values are read from the posted form by control name through Request.Params, not from
    ''' the control properties; only the article body comes from the editor control.
    ''' </summary>
    Private Sub OnEditorHTMLSaved(ByVal sender As Object, ByVal e As melranor.editor.flashhtmledit.EditorEventArgs) Handles Flashhtmledit1.EditorHTMLSaved
        '-----------------------------------------------完成修改，正在保存中-----------------------------------------------------
        If Session("KEY") <> "super" And Session("KEY") <> "check" And Session("KEY") <> "normal" Then Response.Redirect("article_save.aspx?action=nologin") : Exit Sub
        ' An empty posted column value stops the save with a prompt, before anything is collected.
        If Request.Params.Item("typeid") = "" Then readme_add.Text = "请选择栏目" : Exit Sub
        Dim addInfo As ArticleAddInfo
        ' When the page was opened without a newsid, this value is 0.
        addInfo.ArticleNewsId = _newsid '文章ID
        addInfo.ArticleAboutKey = Request.Params.Item("about_word").Trim() '关键词
        addInfo.ArticleAuthor = Request.Params.Item("article_author").Trim() '作者
        Dim istc As iStringClass = HowToUsingMelranor.iStringClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        ' The editor HTML goes through StringChangeSql before it is stored.
        addInfo.ArticleContent = istc.StringChangeSql(Flashhtmledit1.HTMLValue) '文章内容
        addInfo.ArticleNfrom = Request.Params.Item("article_comefrom").Trim() '来自
        ' A non-empty picture URL sets ArticlePicChk to 1; a blank one stores an empty URL with
        ' flag 0.
        If Not (Request.Params.Item("picurl").Trim() = "") Then
            addInfo.ArticlePicUrl = Request.Params.Item("picurl").Trim() '图片输入）
            addInfo.ArticlePicChk = 1 '图片抓取
        Else
            addInfo.ArticlePicUrl = ""
            addInfo.ArticlePicChk = 0 '图片抓取
        End If
        addInfo.ArticleTitle = Request.Params.Item("txttitle").Trim() '标题
        ' Substring(7) removes the 7-character "typeid=" prefix, so "typeid=12" becomes "12". This
        ' relies on the prefix added by Addarticle_Sort.
        addInfo.ArticleTypeId = Request.Params.Item("typeid").Substring(7) '文章所属类别ID
        addInfo.ArticleZhuanTiId = Request.Params.Item("zhuantiid")
        ' A checked checkbox posts "on"; an unchecked one posts nothing, so the comparison is
        ' False and the article is stored as not recommended.
        If (Request.Params.Item("article_tj") = "on") Then
            addInfo.ArticleTuiJian = 1
        Else
            addInfo.ArticleTuiJian = 0
        End If
        Dim sh As Boolean
        ' The review flag is stored twice: as 2 or 1 in ArticleShengHe, and as the Boolean sh
        ' passed to AddArticle_Record.
        If (Request.Params.Item("article_shenghe") = "on") Then
            sh = True
            addInfo.ArticleShengHe = 2
        Else
            sh = False
            addInfo.ArticleShengHe = 1
        End If
        ' The session's display name is recorded as the checking person on every edit, whatever
        ' the review state.
        addInfo.ArticleCheckPeople = Session("trueName")
        '-----------------------------------------------完成整体收集工作-------------------------------------------------------
        Dim sdc As iArticleClass = HowToUsingMelranor.iArticleClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        sdc.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")
        Dim oIS As iSystemClass = HowToUsingMelranor.iSystemClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        oIS.SetLogXmlSchema = ConfigurationSettings.AppSettings("logxsd")
        oIS.SetLogXmlDocument = ConfigurationSettings.AppSettings("logxml")
        ' EditNews makes AddArticle_Record update the record for ArticleNewsId, not insert a new
        ' one.
        If (sdc.AddArticle_Record(addInfo, sh, melranor.article.twotipclass.DoArticleType.EditNews)) Then
            ' The column name for the log is found by looking up the posted, still-prefixed value
            ' in the list Page_Load rebuilt. The same entry is then written twice, first to the
            ' logxml document and then, after switching, to the eventxml document.
            oIS.Log_Add_cache("文章编辑", Session("trueName"), addInfo.ArticleTitle + "（栏目：" + typeid.Items.FindByValue(Request.Params.Item("typeid")).Text + "）", Request.UserHostAddress)
            oIS.SetLogXmlDocument = ConfigurationSettings.AppSettings("eventxml")
            oIS.Log_Add_cache("文章编辑", Session("trueName"), addInfo.ArticleTitle + "（栏目：" + typeid.Items.FindByValue(Request.Params.Item("typeid")).Text + "）", Request.UserHostAddress)
            Response.Redirect("article_save.aspx?action=edit")
        Else
            Response.Redirect("article_save.aspx?action=error")
        End If
    End Sub

    ''' <summary>
    ''' Withdraws the published copy of the article through InactiveArticle_Publiced_ID, passing the
    ''' HtmlWrite setting. On success, the entry is logged to both the logxml and eventxml
    ''' documents.
    ''' </summary>
    Private Sub Button_repub_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_repub.Click
        If Session("KEY") <> "super" And Session("KEY") <> "check" And Session("KEY") <> "normal" Then Response.Redirect("article_save.aspx?action=nologin") : Exit Sub
        Dim sdc As iArticleClass = HowToUsingMelranor.iArticleClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        sdc.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")
        Dim messageshow As String
        If sdc.InactiveArticle_Publiced_ID(_newsid, ConfigurationSettings.AppSettings("HtmlWrite")) Then
            messageshow = "撤消ID为…" & _newsid & "…的文章已成功撤消！"
            '写LOG
            Dim oIS As iSystemClass = HowToUsingMelranor.iSystemClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
            oIS.SetLogXmlSchema = ConfigurationSettings.AppSettings("logxsd")
            oIS.SetLogXmlDocument = ConfigurationSettings.AppSettings("logxml")
            oIS.Log_Add_cache("撤消已发布的文章", Session("trueName"), messageshow, Request.UserHostAddress)
            oIS.SetLogXmlDocument = ConfigurationSettings.AppSettings("eventxml")
            oIS.Log_Add_cache("撤消已发布的文章", Session("trueName"), messageshow, Request.UserHostAddress)
        Else
            messageshow = "撤消ID为…" & _newsid & "…的文章失败，请检查您的选择！"
        End If
        ' Success and failure both end on the same result page, with the outcome carried only in
        ' the message parameter.
        Response.Redirect("article_save.aspx?action=admindel&message=" + messageshow)
    End Sub

    Private Sub Button_del_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_del.Click
        If Session("KEY") <> "super" And Session("KEY") <> "check" And Session("KEY") <> "normal" Then Response.Redirect("article_save.aspx?action=nologin") : Exit Sub
        Dim sdc As iArticleClass = HowToUsingMelranor.iArticleClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        sdc.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")
        Dim messageshow As String
        ' True here and False in Button_del_sh_Click are the only difference between the two
        ' delete calls. This handler's log label marks a published article and is written only to
        ' the logxml document.
        If sdc.DeleteArticle_Publiced_ID(_newsid, ConfigurationSettings.AppSettings("HtmlWrite"), True) Then
            messageshow = "删除ID为…" & _newsid & "…的文章已成功删除！"
            Dim oIS As iSystemClass = HowToUsingMelranor.iSystemClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
            oIS.SetLogXmlSchema = ConfigurationSettings.AppSettings("logxsd")
            oIS.SetLogXmlDocument = ConfigurationSettings.AppSettings("logxml")
            oIS.Log_Add_cache("删除已发布的文章", Session("trueName"), messageshow, Request.UserHostAddress)
        Else
            messageshow = "删除ID为…" & _newsid & "…的文章失败，请检查您的选择！"
        End If
        Response.Redirect("article_save.aspx?action=admindel&message=" + messageshow)
    End Sub

    Private Sub Button_del_sh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_del_sh.Click
        If Session("KEY") <> "super" And Session("KEY") <> "check" And Session("KEY") <> "normal" Then Response.Redirect("article_save.aspx?action=nologin") : Exit Sub
        Dim sdc As iArticleClass = HowToUsingMelranor.iArticleClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        sdc.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")
        Dim messageshow As String
        If sdc.DeleteArticle_Publiced_ID(_newsid, ConfigurationSettings.AppSettings("HtmlWrite"), False) Then
            messageshow = "删除ID为…" & _newsid & "…的文章已成功删除！"
            Dim oIS As iSystemClass = HowToUsingMelranor.iSystemClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
            oIS.SetLogXmlSchema = ConfigurationSettings.AppSettings("logxsd")
            ' Unlike Button_del_Click, this delete is logged only to the eventxml document, under
            ' the unpublished-article label.
            oIS.SetLogXmlDocument = ConfigurationSettings.AppSettings("eventxml")
            oIS.Log_Add_cache("删除未发布的文章", Session("trueName"), messageshow, Request.UserHostAddress)
        Else
            messageshow = "删除ID为…" & _newsid & "…的文章失败，请检查您的选择！"
        End If
        Response.Redirect("article_save.aspx?action=admindel&message=" + messageshow)
    End Sub

    Private Sub Button_pubnormal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_pubnormal.Click
        If Session("KEY") <> "super" And Session("KEY") <> "check" And Session("KEY") <> "normal" Then Response.Redirect("article_save.aspx?action=nologin") : Exit Sub
        Dim sdc As iArticleClass = HowToUsingMelranor.iArticleClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        sdc.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")
        Dim messageshow As String
        ' Publishing passes the session display name as the publisher along with the HtmlWrite
        ' setting. On success, the entry is logged to both documents, as on withdrawal.
        If sdc.PublicArticle_ID(_newsid, Session("trueName"), ConfigurationSettings.AppSettings("HtmlWrite")) Then
            messageshow = "发布常规格式ID为…" & _newsid & "…的文章成功！"
            Dim oIS As iSystemClass = HowToUsingMelranor.iSystemClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
            oIS.SetLogXmlSchema = ConfigurationSettings.AppSettings("logxsd")
            oIS.SetLogXmlDocument = ConfigurationSettings.AppSettings("logxml")
            oIS.Log_Add_cache("发布常规格式文章", Session("trueName"), messageshow, Request.UserHostAddress)
            oIS.SetLogXmlDocument = ConfigurationSettings.AppSettings("eventxml")
            oIS.Log_Add_cache("发布常规格式文章", Session("trueName"), messageshow, Request.UserHostAddress)
        Else
            messageshow = "发布常规格式ID为…" & _newsid & "…的文章失败，请检查您的选择！"
        End If
        Response.Redirect("article_save.aspx?action=admindel&message=" + messageshow)
    End Sub

    Private Sub Button_pubhtml_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_pubhtml.Click
        If Session("KEY") <> "super" And Session("KEY") <> "check" And Session("KEY") <> "normal" Then Response.Redirect("article_save.aspx?action=nologin") : Exit Sub
        Dim messageshow As String
        Response.Redirect("article_save.aspx?action=admindel&message=" + messageshow)
    End Sub

    Private Sub Button_pubxml_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_pubxml.Click
        If Session("KEY") <> "super" And Session("KEY") <> "check" And Session("KEY") <> "normal" Then Response.Redirect("article_save.aspx?action=nologin") : Exit Sub
        Dim messageshow As String
        Response.Redirect("article_save.aspx?action=admindel&message=" + messageshow)
    End Sub

#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

#End Region

End Class
