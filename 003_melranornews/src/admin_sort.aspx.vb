Imports melranor.article.twotipclass

''' <summary>
''' Super-only page that lists every aNclass row from the ConnstringA database in a paged grid.
''' </summary>
Public Class admin_sort
    Inherits System.Web.UI.Page

    Protected WithEvents DataGrid1 As System.Web.UI.WebControls.DataGrid

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Other keys go to the login page, and Redirect ends the request.
        If Session("KEY") <> "super" Then
            Response.Redirect("index.aspx")
            Response.End()
        End If
        Dim articleclass As iArticleClass = HowToUsingMelranor.iArticleClass(ConfigurationSettings.AppSettings("AssemblyFilePath"))
        articleclass.SetDBConnstring = ConfigurationSettings.AppSettings("ConnstringA")
        articleclass.Bulid_Pading(DataGrid1, "aNclass_admin", "select * from aNclass", False)
    End Sub
End Class
