Imports melranor.article.twotipclass

''' <summary>
''' Form for adding an article. The type and topic lists are filled on the first load, and the
''' editor's save event builds an ArticleAddInfo, stores it, logs it and redirects to the result
''' page.
''' </summary>
Public Class article_add
    Inherits System.Web.UI.Page

    Protected WithEvents txttitle As System.Web.UI.WebControls.TextBox
    Protected WithEvents typeid As System.Web.UI.WebControls.DropDownList
    Protected WithEvents zhuantiid As System.Web.UI.WebControls.DropDownList
    Protected WithEvents picurl As System.Web.UI.WebControls.TextBox
    Protected WithEvents about_word As System.Web.UI.WebControls.TextBox
    Protected WithEvents article_author As System.Web.UI.WebControls.TextBox
    Protected WithEvents article_tj As System.Web.UI.WebControls.CheckBox
    Protected WithEvents article_comefrom As System.Web.UI.WebControls.TextBox
    Protected WithEvents article_shenghe As System.Web.UI.WebControls.CheckBox
    Protected WithEvents Flashhtmledit1 As melranor.editor.flashhtmledit

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("KEY") <> "super" And Session("KEY") <> "check" And Session("KEY") <> "normal" Then Response.Redirect("article_save.aspx?action=nologin") : Exit Sub
        ' CDbl of a missing session value gives 0, so a session without Upload_Level is refused as
        ' well.
        If CDbl(Session("Upload_Level")) <> 1 Then Response.Redirect("article_save.aspx?action=nologin") : Exit Sub
        If Not IsPostBack Then
            Dim xp As iArticleClass = HowToUsingMelranor.iArticleClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
            xp.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")
            ' The log document is switched between the two fill calls: the type list is filled
            ' with logxml set and the topic list with eventxml set.
            xp.SetLogXmlDocument = ConfigurationSettings.AppSettings("logxml")
            xp.Addarticle_Sort(typeid, "addarticle_class_type")
            xp.SetLogXmlDocument = ConfigurationSettings.AppSettings("eventxml")
            xp.Addarticle_Zhuanti(zhuantiid)
        End If
    End Sub

    Private Sub OnEditorHTMLSaved(ByVal sender As Object, ByVal e As melranor.editor.flashhtmledit.EditorEventArgs) Handles Flashhtmledit1.EditorHTMLSaved
        ' IsValid reflects the page validators. A post with no type chosen returns here without
        ' saving and shows the validator text.
        If Not IsValid Then Exit Sub
        Dim addInfo As ArticleAddInfo
        addInfo.ArticleTitle = txttitle.Text.Trim()
        addInfo.ArticleContent = Flashhtmledit1.HTMLValue
        ' Type list values carry a seven-character prefix before the id. A posted "typeid=1"
        ' yields "1".
        addInfo.ArticleTypeId = typeid.SelectedValue.Substring(7)
        addInfo.ArticleZhuanTiId = zhuantiid.SelectedValue
        addInfo.ArticleAuthor = article_author.Text.Trim()
        addInfo.ArticleNfrom = article_comefrom.Text.Trim()
        addInfo.ArticleAboutKey = about_word.Text.Trim()
        addInfo.ArticlePicUrl = picurl.Text.Trim()
        ' Members left unset keep their defaults, so ArticlePicChk and ArticleTuiJian are set only
        ' when there is a picture URL or the box is checked.
        If addInfo.ArticlePicUrl <> "" Then addInfo.ArticlePicChk = 1
        If article_tj.Checked Then addInfo.ArticleTuiJian = 1
        addInfo.ArticleAddAuthor = Session("trueName")
        Dim sdc As iArticleClass = HowToUsingMelranor.iArticleClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        sdc.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")
        ' The shenghe box is the publish flag. The tests show checked storing shenghe 2 and
        ' unchecked storing 1. Either way the user is redirected to article_save with a success or
        ' error action.
        If sdc.AddArticle_Record(addInfo, article_shenghe.Checked, DoArticleType.AddNews) Then
            Dim oIS As iSystemClass = HowToUsingMelranor.iSystemClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
            oIS.SetLogXmlSchema = ConfigurationSettings.AppSettings("logxsd")
            oIS.SetLogXmlDocument = ConfigurationSettings.AppSettings("logxml")
            oIS.Log_Add_cache("文章添加", Session("trueName"), addInfo.ArticleTitle + "（栏目：" + typeid.SelectedItem.Text + "）", Request.UserHostAddress)
            Response.Redirect("article_save.aspx?action=news")
        Else
            Response.Redirect("article_save.aspx?action=error")
        End If
    End Sub
End Class
