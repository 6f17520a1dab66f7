<%@ Control Language="C#" AutoEventWireup="false" Inherits="melranor.news.admin_top" %>
<table width="100%" border="0" cellpadding="4" cellspacing="0" bgcolor="#e8f4ff"><tr><td>
<b>文章管理系统</b> |
<asp:Panel id="Panel_super" runat="server" Visible="false">
  <a href="admin_manage.aspx">文章管理</a> | <a href="admin_manage.aspx?shenghe=1">待审文章</a> | <a href="article_add.aspx">添加文章</a> | <a href="admin_zhuanti.aspx">专题管理</a> |
  <a href="admin_sort.aspx">栏目管理</a> | <a href="admin_inputuser.aspx">用户组管理</a> | <a href="admin_systemman.aspx">管理员管理</a> |
  <a href="admin_system.aspx">系统设置</a> | <a href="admin_logmang.aspx">日志管理</a> | <a href="admin_logout.aspx">退出</a>
</asp:Panel>
<asp:Panel id="Panel_check" runat="server" Visible="false">
  <a href="admin_manage.aspx">文章管理</a> | <a href="admin_manage.aspx?shenghe=1">待审文章</a> | <a href="article_add.aspx">添加文章</a> | <a href="admin_zhuanti.aspx">专题管理</a> | <a href="admin_logout.aspx">退出</a>
</asp:Panel>
<asp:Panel id="Panel_normal" runat="server" Visible="false">
  <a href="admin_manage.aspx">文章管理</a> | <a href="admin_manage.aspx?shenghe=1">待审文章</a> | <a href="article_add.aspx">添加文章</a> | <a href="admin_logout.aspx">退出</a>
</asp:Panel>
</td></tr></table>
