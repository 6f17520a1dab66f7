<%@ Page Language="C#" AutoEventWireup="false" Inherits="melranor.news.article_admin_index" %>
<html>
<head><title>管理登录</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form id="Form1" method="post" runat="server">
<h3>管理员登录</h3>
<asp:Panel id="hide_error_message" runat="server" Visible="false"><asp:Label id="error_message" runat="server" ForeColor="Red" /></asp:Panel>
用户名 <asp:TextBox id="username" runat="server" />
<asp:RequiredFieldValidator id="Requiredfieldvalidator1" runat="server" ControlToValidate="username" ErrorMessage="请输入用户名" />
<asp:RegularExpressionValidator id="Regularexpressionvalidator1" runat="server" ControlToValidate="username" ValidationExpression="[^'&quot;&lt;&gt;]{1,50}" ErrorMessage="用户名含有不允许的字符" /><br>
密码 <asp:TextBox id="password" runat="server" TextMode="Password" />
<asp:RequiredFieldValidator id="RequiredFieldValidator" runat="server" ControlToValidate="password" ErrorMessage="请输入密码" />
<asp:RegularExpressionValidator id="RegularExpressionValidator" runat="server" ControlToValidate="password" ValidationExpression=".{1,50}" ErrorMessage="密码太长" /><br>
<asp:Button id="login_button" runat="server" Text="登录" />
</form>
</body>
</html>
