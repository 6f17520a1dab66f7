<%@ Page Language="C#" AutoEventWireup="false" Inherits="melranor.news.user_reg" %>
<html>
<head><title>用户注册</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:HyperLink id="return_index" runat="server" NavigateUrl="index.aspx">返回首页</asp:HyperLink>
<asp:Panel id="panel_reg" runat="server">
  <table border="0" cellpadding="3">
    <tr><td>用户名</td><td><asp:TextBox id="UsersName" runat="server" />
      <asp:RequiredFieldValidator id="username_val" runat="server" ControlToValidate="UsersName" ErrorMessage="请输入用户名" />
      <asp:Label id="check_user" runat="server" ForeColor="Red" /></td></tr>
    <tr><td>密码</td><td><asp:TextBox id="UsersPwd" runat="server" TextMode="Password" />
      <asp:RequiredFieldValidator id="userpwd_val" runat="server" ControlToValidate="UsersPwd" ErrorMessage="请输入密码" /></td></tr>
    <tr><td>确认密码</td><td><asp:TextBox id="ConfirmPwd" runat="server" TextMode="Password" />
      <asp:RequiredFieldValidator id="confirm_val" runat="server" ControlToValidate="ConfirmPwd" ErrorMessage="请确认密码" />
      <asp:CompareValidator id="Comparepassword" runat="server" ControlToValidate="ConfirmPwd" ControlToCompare="UsersPwd" ErrorMessage="两次密码不同" /></td></tr>
    <tr><td>密码提问</td><td><asp:TextBox id="passwordquestion" runat="server" />
      <asp:RequiredFieldValidator id="Requiredfieldvalidator1" runat="server" ControlToValidate="passwordquestion" ErrorMessage="请输入提问" /></td></tr>
    <tr><td>提问答案</td><td><asp:TextBox id="questionanswer" runat="server" />
      <asp:RequiredFieldValidator id="Requiredfieldvalidator2" runat="server" ControlToValidate="questionanswer" ErrorMessage="请输入答案" /></td></tr>
    <tr><td>电子邮件</td><td><asp:TextBox id="UsersEmail" runat="server" />
      <asp:RequiredFieldValidator id="email_val" runat="server" ControlToValidate="UsersEmail" ErrorMessage="请输入电子邮件" />
      <asp:RegularExpressionValidator id="Regular_email" runat="server" ControlToValidate="UsersEmail" ValidationExpression="\w+([-+.]\w+)*@\w+([-.]\w+)*" ErrorMessage="电子邮件格式不对" /></td></tr>
    <tr><td>用户类别</td><td><asp:DropDownList id="DropDownList_userognization" runat="server" /></td></tr>
    <tr><td></td><td><asp:Button id="btnReg" runat="server" Text="注册" /></td></tr>
  </table>
</asp:Panel>
<asp:Panel id="Panel_reg_resualt" runat="server" Visible="false">注册成功！请<a href="userlogin.aspx">登录</a>。</asp:Panel>
</form>
</body>
</html>
