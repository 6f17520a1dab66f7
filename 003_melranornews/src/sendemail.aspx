<%@ Page Language="C#" AutoEventWireup="false" Inherits="melranor.news.sendemail" %>
<html>
<head><title>推荐给朋友</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Panel id="Panel_send" runat="server" Visible="false">
  你的名字 <asp:TextBox id="TextBox_send_name" runat="server" />
  <asp:RequiredFieldValidator id="Requiredfieldsend_name" runat="server" ControlToValidate="TextBox_send_name" ErrorMessage="请输入你的名字" /><br>
  朋友的名字 <asp:TextBox id="TextBox_receive_name" runat="server" />
  <asp:RequiredFieldValidator id="Requiredfieldreceive_name" runat="server" ControlToValidate="TextBox_receive_name" ErrorMessage="请输入朋友的名字" /><br>
  朋友的EMAIL <asp:TextBox id="TextBox_receive_email" runat="server" />
  <asp:RequiredFieldValidator id="validEmailRequired" runat="server" ControlToValidate="TextBox_receive_email" ErrorMessage="请输入EMAIL" />
  <asp:RegularExpressionValidator id="validEmailRegExp" runat="server" ControlToValidate="TextBox_receive_email" ValidationExpression="\w+([-+.]\w+)*@\w+([-.]\w+)*" ErrorMessage="EMAIL格式不对" /><br>
  留言<br><asp:TextBox id="TextBox_content" runat="server" TextMode="MultiLine" Rows="5" Columns="40" /><br>
  <asp:Button id="send_button" runat="server" Text="发送" />
</asp:Panel>
<asp:Panel id="Panel_result" runat="server" Visible="false"><asp:Label id="Label_result" runat="server" /></asp:Panel>
</form>
</body>
</html>
