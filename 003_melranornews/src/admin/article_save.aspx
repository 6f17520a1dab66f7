<%@ Page Language="C#" AutoEventWireup="false" Inherits="melranor.news.article_save" %>
<%@ Register TagPrefix="uc1" TagName="admin_top" Src="admin_top.ascx" %>
<html>
<head><title>操作结果</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<asp:Panel id="article_add_state" runat="server" Visible="false">文章添加成功！<a href="article_add.aspx">继续添加</a> <a href="admin_manage.aspx">文章管理</a></asp:Panel>
<asp:Panel id="article_edit_state" runat="server" Visible="false">文章修改成功！<a href="admin_manage.aspx">文章管理</a></asp:Panel>
<asp:Panel id="article_add_error" runat="server" Visible="false">操作失败，请检查您的输入！<a href="admin_manage.aspx">文章管理</a></asp:Panel>
<asp:Panel id="article_add_nologin" runat="server" Visible="false">您没有登录或没有这个权限！<a href="index.aspx">登录</a></asp:Panel>
<asp:Panel id="Panel_admin_del" runat="server" Visible="false"><asp:Label id="Label_resultmessage" runat="server" /> <a href="admin_manage.aspx">文章管理</a></asp:Panel>
</body>
</html>
