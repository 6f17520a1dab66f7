<%@ Page Language="C#" %>
<%@ Register TagPrefix="uc1" TagName="admin_top" Src="admin_top.ascx" %>
<html>
<head><title>文章管理系统</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<uc1:admin_top id="admin_top1" runat="server" />
<p>欢迎使用文章管理系统，请从上面的菜单选择要做的工作。</p>
</body>
</html>
