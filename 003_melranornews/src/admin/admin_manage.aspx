<%@ Page Language="C#" AutoEventWireup="false" Inherits="melranor.news.admin_manage" %>
<%@ Register TagPrefix="melranor" Namespace="melranor.article.Components" Assembly="solmetia" %>
<%@ Register TagPrefix="uc1" TagName="admin_top" Src="admin_top.ascx" %>
<%@ Register TagPrefix="uc1" TagName="admin_menu" Src="admin_menu.ascx" %>
<html>
<head><title>文章管理</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form id="Form1" method="post" runat="server">
<uc1:admin_top id="admin_top1" runat="server" />
<uc1:admin_menu id="admin_menu1" runat="server" />
<p><asp:HyperLink id="return_index" runat="server" NavigateUrl="admin_manage.aspx">文章管理</asp:HyperLink> &gt;
<asp:HyperLink id="return_type" runat="server" /> &gt; <asp:Label id="return_title" runat="server" />
<asp:Label id="addzhuanti_error_message" runat="server" ForeColor="Red" /></p>
<table id="aa" runat="server" width="100%" border="0" cellpadding="0" cellspacing="0">
  <tr><td>
    <melranor:DataGridPading id="DataGridPading1" runat="server" SetPadingArticleImgUrl="../images/bullet.gif">
      <Columns>
        <asp:HyperLinkColumn Text="编辑" DataNavigateUrlField="newsid" DataNavigateUrlFormatString="Admin_editview.aspx?newsid={0}" />
      </Columns>
    </melranor:DataGridPading>
  </td></tr>
</table>
</form>
</body>
</html>
