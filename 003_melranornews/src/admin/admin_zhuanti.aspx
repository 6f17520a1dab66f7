<%@ Page Language="C#" AutoEventWireup="false" Inherits="melranor.news.admin_zhuanti" %>
<%@ Register TagPrefix="melranor" Namespace="melranor.article.Components" Assembly="solmetia" %>
<%@ Register TagPrefix="uc1" TagName="admin_top" Src="admin_top.ascx" %>
<html>
<head><title>专题管理</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form id="Form1" method="post" runat="server">
<uc1:admin_top id="admin_top1" runat="server" />
<p><asp:HyperLink id="return_type" runat="server" /> &gt; <asp:Label id="return_title" runat="server" />
<asp:Label id="addzhuanti_error_message" runat="server" ForeColor="Red" /></p>
<asp:Panel id="Panel_add_zhuanti" runat="server" Visible="false">
  新专题 <asp:TextBox id="add_zhuanti_name" runat="server" /> <asp:Button id="add_zhuanti" runat="server" Text="增加专题" />
</asp:Panel>
<asp:Panel id="Panel_edit_zhuanti" runat="server" Visible="false">
  专题名称 <asp:TextBox id="zhuanti_edit_text" runat="server" /> <input type="hidden" id="zhuanti_select_id" runat="server" />
  <asp:Button id="edit_zhuanti" runat="server" Text="更新专题" />
</asp:Panel>
<table id="aa" runat="server" width="100%" border="0" cellpadding="0" cellspacing="0">
  <tr><td>
    <melranor:DataGridPading id="DataGridPading1" runat="server" SetPadingArticleImgUrl="../images/bullet.gif" OnEditCommand="zhuanti_edit" OnDeleteCommand="zhuanti_delete">
      <Columns>
        <asp:ButtonColumn Text="编辑" CommandName="Edit" />
        <asp:ButtonColumn Text="删除" CommandName="Delete" />
      </Columns>
    </melranor:DataGridPading>
  </td></tr>
</table>
</form>
</body>
</html>
