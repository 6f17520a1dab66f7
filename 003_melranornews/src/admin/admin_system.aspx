<%@ Page Language="C#" AutoEventWireup="false" Inherits="melranor.news.admin_system" %>
<%@ Register TagPrefix="melranor" Namespace="melranor.article.Components" Assembly="solmetia" %>
<%@ Register TagPrefix="uc1" TagName="admin_top" Src="admin_top.ascx" %>
<html>
<head><title>系统设置</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form id="Form1" method="post" runat="server">
<uc1:admin_top id="admin_top1" runat="server" />
<p><asp:Label id="addzhuanti_error_message" runat="server" ForeColor="Red" /></p>
<table border="0" cellpadding="3">
  <tr><td>网站名称</td><td><asp:TextBox id="WebTitle" runat="server" /></td></tr>
  <tr><td>网站地址</td><td><asp:TextBox id="Weburl" runat="server" /></td></tr>
  <tr><td>版权信息</td><td><asp:TextBox id="copyright" runat="server" /></td></tr>
  <tr><td>站长信箱</td><td><asp:TextBox id="webmastermail" runat="server" /></td></tr>
  <tr><td>网站说明</td><td><asp:TextBox id="addreadme" runat="server" /></td></tr>
  <tr><td>开站时间</td><td><asp:TextBox id="opentime" runat="server" /></td></tr>
  <tr><td>过滤字词</td><td><asp:TextBox id="badword" runat="server" /></td></tr>
  <tr><td>SMTP服务器</td><td><asp:TextBox id="SMTPServer" runat="server" /></td></tr>
  <tr><td>内部IP起止</td><td><asp:TextBox id="ipstart" runat="server" /> - <asp:TextBox id="ipend" runat="server" /></td></tr>
  <tr><td>锁定IP</td><td><asp:DropDownList id="iflockip" runat="server"><asp:ListItem Value="0">不锁定</asp:ListItem><asp:ListItem Value="1">锁定</asp:ListItem></asp:DropDownList></td></tr>
  <tr><td>文件上传</td><td><asp:DropDownList id="uploadFlag" runat="server"><asp:ListItem Value="0">开放</asp:ListItem><asp:ListItem Value="1">关闭</asp:ListItem></asp:DropDownList></td></tr>
  <tr><td>EMAIL推荐</td><td><asp:DropDownList id="EmailFlag" runat="server"><asp:ListItem Value="0">关闭</asp:ListItem><asp:ListItem Value="1">开放</asp:ListItem></asp:DropDownList></td></tr>
  <tr><td>静态页面</td><td><asp:DropDownList id="htmlurl" runat="server"><asp:ListItem Value="0">否</asp:ListItem><asp:ListItem Value="1">是</asp:ListItem></asp:DropDownList></td></tr>
  <tr><td></td><td><asp:Button id="system_edit" runat="server" Text="保存设置" /></td></tr>
</table>
</form>
</body>
</html>
