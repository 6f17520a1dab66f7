<%@ Page Language="C#" AutoEventWireup="false" Inherits="melranor.news.admin_GroupUser" %>
<%@ Register TagPrefix="uc1" TagName="admin_top" Src="admin_top.ascx" %>
<html>
<head><title>用户管理</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form id="Form1" method="post" runat="server">
<uc1:admin_top id="admin_top1" runat="server" />
<p><a href="admin_inputuser.aspx">用户组管理</a> &gt; <asp:Label id="group_label" runat="server" />
<asp:Label id="message_label" runat="server" ForeColor="Red" /></p>
<asp:Panel id="Panel_edit" runat="server" Visible="false">
  <input type="hidden" id="edit_userid" runat="server" />
  用户 <asp:Label id="edit_username" runat="server" /> 用户组 <asp:DropDownList id="edit_usergroup" runat="server" />
  <asp:CheckBox id="edit_lockuser" runat="server" Text="锁定" /> 新密码 <asp:TextBox id="edit_password" runat="server" />
  <asp:Button id="edit_button" runat="server" Text="修改用户" />
</asp:Panel>
<asp:DataGrid id="DataGrid1" runat="server" DataKeyField="UserId" AutoGenerateColumns="false" Width="100%" OnEditCommand="user_edit" OnDeleteCommand="user_delete">
  <Columns>
    <asp:BoundColumn DataField="UserName" HeaderText="用户名" />
    <asp:BoundColumn DataField="UserClass" HeaderText="类别" />
    <asp:BoundColumn DataField="UserEmail" HeaderText="EMAIL" />
    <asp:BoundColumn DataField="LockUser" HeaderText="锁定" />
    <asp:BoundColumn DataField="LastLogin" HeaderText="最后登录" />
    <asp:ButtonColumn Text="编辑" CommandName="Edit" />
    <asp:ButtonColumn Text="删除" CommandName="Delete" />
  </Columns>
</asp:DataGrid>
</form>
</body>
</html>
