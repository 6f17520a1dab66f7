<%@ Page Language="C#" AutoEventWireup="false" ValidateRequest="false" Inherits="melranor.news.admin_sort_next" %>
<%@ Register TagPrefix="melranor" Namespace="melranor.article.Components" Assembly="solmetia" %>
<%@ Register TagPrefix="uc1" TagName="admin_top" Src="admin_top.ascx" %>
<html>
<head><title>栏目管理</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form id="Form1" method="post" runat="server">
<uc1:admin_top id="admin_top1" runat="server" />
<p><asp:HyperLink id="return_type" runat="server" NavigateUrl="admin_sort.aspx">栏目管理</asp:HyperLink> &gt; <asp:Label id="return_title" runat="server" />
<asp:Label id="addzhuanti_error_message" runat="server" ForeColor="Red" /></p>
<asp:Panel id="Panel_add" runat="server" Visible="false">
  新栏目 <asp:TextBox id="add_sort_name" runat="server" /> <asp:Button id="add_sort_button" runat="server" Text="增加栏目" />
</asp:Panel>
<asp:Panel id="Panel_edit" runat="server" Visible="false">
  序号 <asp:TextBox id="editid" runat="server" ReadOnly="true" Columns="4" /> 栏目名称 <asp:TextBox id="edit_sort_name" runat="server" />
  <asp:Button id="Button_edittype" runat="server" Text="更新栏目" />
</asp:Panel>
<asp:Panel id="Panel_del" runat="server" Visible="false">
  序号 <asp:TextBox id="deltypeid" runat="server" ReadOnly="true" Columns="4" /> 栏目名称 <asp:TextBox id="deltypename" runat="server" ReadOnly="true" />
  <asp:Button id="Button_deltype" runat="server" Text="删除栏目" /> <asp:Button id="Button_delarticle" runat="server" Text="删除栏目下的文章" />
</asp:Panel>
<table id="aa" runat="server" width="100%" border="0" cellpadding="0" cellspacing="0">
  <tr><td>
    <melranor:DataGridPading id="DataGridPading1" runat="server" SetPadingArticleImgUrl="../images/bullet.gif" OnEditCommand="sort_edit" OnDeleteCommand="sort_delete">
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
