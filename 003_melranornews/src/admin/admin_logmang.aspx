<%@ Page Language="C#" AutoEventWireup="true" ValidateRequest="false" Inherits="melranor.news.admin_logmang" %>
<%@ Register TagPrefix="melranor" Namespace="melranor.article.Components" Assembly="solmetia" %>
<%@ Register TagPrefix="uc1" TagName="admin_top" Src="admin_top.ascx" %>
<html>
<head><title>日志管理</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form id="Form1" method="post" runat="server">
<uc1:admin_top id="admin_top1" runat="server" />
<p><asp:Label id="logtype_Label" runat="server" /> | <asp:HyperLink id="aboutHyperLink" runat="server" />
<asp:Label id="addzhuanti_error_message" runat="server" ForeColor="Red" /></p>
<asp:TextBox id="logEntryRepeater" runat="server" TextMode="MultiLine" Rows="20" Columns="90" /><br>
<asp:Button id="backup_button" runat="server" Text="数据操作日志备份" /> <asp:Button id="delete_button" runat="server" Text="删除数据操作日志" />
</form>
</body>
</html>
