<%@ Page Language="C#" AutoEventWireup="false" Inherits="melranor.news.admin_inputuser" %>
<%@ Register TagPrefix="melranor" Namespace="melranor.article.Components" Assembly="solmetia" %>
<%@ Register TagPrefix="uc1" TagName="admin_top" Src="admin_top.ascx" %>
<html>
<head><title>用户组管理</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form id="Form1" method="post" runat="server">
<uc1:admin_top id="admin_top1" runat="server" />
<p><asp:Label id="addzhuanti_error_message" runat="server" ForeColor="Red" /></p>
<asp:Panel id="add_user_level" runat="server" Visible="false">
  新用户组 <asp:TextBox id="usergroupname" runat="server" />
  HTML权限 <asp:DropDownList id="htmllevel" runat="server"><asp:ListItem Value="0">无</asp:ListItem><asp:ListItem Value="1">有</asp:ListItem></asp:DropDownList> 上传权限 <asp:DropDownList id="uploadlevel" runat="server"><asp:ListItem Value="0">无</asp:ListItem><asp:ListItem Value="1">有</asp:ListItem></asp:DropDownList> 自动审核 <asp:DropDownList id="shenghelevel" runat="server"><asp:ListItem Value="0">无</asp:ListItem><asp:ListItem Value="1">有</asp:ListItem></asp:DropDownList> 站内权限 <asp:DropDownList id="montheplanlevel" runat="server"><asp:ListItem Value="0">无</asp:ListItem><asp:ListItem Value="1">有</asp:ListItem></asp:DropDownList>
  <asp:Button id="addusergroup" runat="server" Text="增加用户组" />
</asp:Panel>
<asp:Panel id="edit_user_level" runat="server" Visible="false">
  <asp:TextBox id="edit_usergroupid" runat="server" ReadOnly="true" Columns="4" /> 组名称 <asp:TextBox id="username" runat="server" />
  HTML权限 <asp:DropDownList id="user_html" runat="server"><asp:ListItem Value="0">无</asp:ListItem><asp:ListItem Value="1">有</asp:ListItem></asp:DropDownList> 上传权限 <asp:DropDownList id="user_upload" runat="server"><asp:ListItem Value="0">无</asp:ListItem><asp:ListItem Value="1">有</asp:ListItem></asp:DropDownList> 自动审核 <asp:DropDownList id="user_shenghe" runat="server"><asp:ListItem Value="0">无</asp:ListItem><asp:ListItem Value="1">有</asp:ListItem></asp:DropDownList> 站内权限 <asp:DropDownList id="user_login" runat="server"><asp:ListItem Value="0">无</asp:ListItem><asp:ListItem Value="1">有</asp:ListItem></asp:DropDownList>
  <asp:Button id="add_user_button" runat="server" Text="编辑用户组" />
</asp:Panel>
<table id="aa" runat="server" width="100%" border="0" cellpadding="0" cellspacing="0">
  <tr><td>
    <melranor:DataGridPading id="DataGridPading1" runat="server" SetPadingArticleImgUrl="../images/bullet.gif" OnEditCommand="usergroup_edit" OnDeleteCommand="usergroup_delete">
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
