<%@ Page Language="C#" AutoEventWireup="false" Inherits="melranor.news.admin_systemman" %>
<%@ Register TagPrefix="melranor" Namespace="melranor.article.Components" Assembly="solmetia" %>
<%@ Register TagPrefix="uc1" TagName="admin_top" Src="admin_top.ascx" %>
<html>
<head><title>管理员管理</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form id="Form1" method="post" runat="server">
<uc1:admin_top id="admin_top1" runat="server" />
<p><asp:HyperLink id="return_type" runat="server" NavigateUrl="admin_systemman.aspx" />
<asp:Label id="error_message" runat="server" ForeColor="Red" /></p>
<table border="0" cellpadding="3">
  <tr><td>用户名</td><td><asp:TextBox id="addusername" runat="server" /> <asp:TextBox id="editid" runat="server" ReadOnly="true" Columns="4" /></td></tr>
  <tr><td>真实姓名</td><td><asp:TextBox id="addtruename" runat="server" /></td></tr>
  <tr><td>密码</td><td><asp:TextBox id="addpassword" runat="server" /></td></tr>
  <tr><td>权限</td><td><asp:DropDownList id="user_power_D" runat="server">
    <asp:ListItem Value="super">系统管理员</asp:ListItem><asp:ListItem Value="normal">一般管理员</asp:ListItem><asp:ListItem Value="check">文章审核员</asp:ListItem>
  </asp:DropDownList></td></tr>
  <tr><td>管理栏目</td><td><asp:DropDownList id="user_manage_D" runat="server" /></td></tr>
  <tr><td></td><td><asp:Button id="add_user_button" runat="server" Text="增加新管理员" /></td></tr>
</table>
<table id="aa" runat="server" width="100%" border="0" cellpadding="0" cellspacing="0">
  <tr><td>
    <melranor:DataGridPading id="DataGridPading1" runat="server" SetPadingArticleImgUrl="../images/bullet.gif" OnEditCommand="edit_sysman" OnDeleteCommand="delete_sysman">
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
