Imports System.Data.SqlClient
Imports System.Configuration
Public MustInherit Class admin_menu
    Inherits System.Web.UI.UserControl
    Protected WithEvents search_key As System.Web.UI.WebControls.TextBox
    Protected WithEvents search_botton As System.Web.UI.WebControls.Button
    Protected WithEvents SqlConn As System.Data.SqlClient.SqlConnection
    Protected WithEvents search_type As System.Web.UI.WebControls.DropDownList
    Protected WithEvents menunclass As System.Web.UI.WebControls.DropDownList


#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '不要删除或移动该行。
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This applies the same role check as admin_manage: any KEY other than super, check or
        ' normal redirects to index.aspx.
        If Not (Session("KEY") = "super" Or Session("KEY") = "check" Or Session("KEY") = "normal") Then
            Response.Redirect("index.aspx")
            Response.End()
        End If

        ' The dropdown is filled only on the first load, so a postback keeps the selected item for
        ' search_botton_Click.
        If Not IsPostBack Then
            Dim typeselecttype As String
            Dim typeselectnclass As String
            Dim myarticleclass As melranor.article.twotipclass.iArticleClass = melranor.article.twotipclass.HowToUsingMelranor.iArticleClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
            myarticleclass.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")
            myarticleclass.SetLogXmlDocument = ConfigurationSettings.AppSettings("logxml")
            typeselectnclass = ""
            typeselecttype = ""
            If Session("typeselect") <> "" Then
                If InStr(Session("typeselect"), "typeid=") <> 0 Then
                    typeselecttype = Session("typeselect")
                ElseIf InStr(Session("typeselect"), "Nclassid=") <> 0 Or InStr(Session("typeselect"), "nclassid=") <> 0 Then
                    typeselectnclass = Session("typeselect")
                End If
                myarticleclass.AdminMenu(menunclass, typeselectnclass, typeselecttype)
            Else
                ' With no session restriction, the menu is filled by Addarticle_Sort using
                ' "class_type".
                myarticleclass.Addarticle_Sort(menunclass, "class_type")
            End If
        End If


    End Sub

    ''' <summary>
    ''' Builds a search URL for admin_manage from the keyword, the search type and the chosen menu
    ''' item, then redirects to it.
    ''' </summary>
    Private Sub search_botton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles search_botton.Click
        Dim keyword As String
        Dim myarticleclass_str As melranor.article.twotipclass.iStringClass = melranor.article.twotipclass.HowToUsingMelranor.iStringClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        keyword = myarticleclass_str.changechr(search_key.Text)

        Dim searchtypeway, searchtype, select_name, select_value, get_url, get_title As String


        searchtype = search_type.SelectedItem.Value
        ' The item value becomes the numeric searchtype, and its text becomes the searchtypeway
        ' label shown in the results header.
        searchtypeway = search_type.SelectedItem.Text

        select_value = menunclass.SelectedItem.Value
        select_name = menunclass.SelectedItem.Text

        If select_value = "" Then
            get_title = ""
        Else
            ' The selected value is inserted as raw query text after "&". For example, "typeid=2"
            ' reaches admin_manage as its typeid parameter; an empty value adds nothing.
            get_title = "&" & select_value & "&select_name=" & select_name
        End If

        ' For example, the result could be
        ' admin_manage.aspx?key=news&searchtype=0&searchtypeway=Title&typeid=2&select_name=Sports.
        get_url = "admin_manage.aspx?key=" & keyword & "&searchtype=" & searchtype & "&searchtypeway=" & searchtypeway & get_title
        Response.Redirect(get_url)

    End Sub
End Class
