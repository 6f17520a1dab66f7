<%@ Page Language="C#" AutoEventWireup="false" Inherits="melranor.news.zhuanti" %>
<%@ Register TagPrefix="melranor" Namespace="melranor.article.Components" Assembly="solmetia" %>
<%@ Register TagPrefix="uc1" TagName="head" Src="head.ascx" %>
<%@ Register TagPrefix="uc1" TagName="bottom" Src="bottom.ascx" %>
<html>
<head><title>专题</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form id="Form1" method="post" runat="server">
<uc1:head id="head1" runat="server" />
<table width="760" border="0" align="center" cellpadding="4" cellspacing="0">
  <tr>
    <td valign="top">
      <asp:HyperLink id="return_index" runat="server" NavigateUrl="index.aspx">首页</asp:HyperLink> &gt;
      <asp:HyperLink id="return_type" runat="server" /> &gt; <asp:Label id="return_title" runat="server" />
      <asp:Label id="addzhuanti_error_message" runat="server" ForeColor="Red" />
      <table id="aa" runat="server" width="100%" border="0" cellpadding="0" cellspacing="0">
        <tr><td><melranor:DataGridPading id="DataGridPading1" runat="server" /></td></tr>
      </table>
    </td>
    <td valign="top" width="200">
      <b>最新文章</b>
      <melranor:ArticleTop id="ArticleTop1" runat="server" SetShowTopType="News" SetTopNum="8" SetTopWordLenth="20" />
      <b>热门文章</b>
      <melranor:ArticleTop id="ArticleTop2" runat="server" SetShowTopType="Hot" SetTopNum="8" SetTopWordLenth="20" />
    </td>
  </tr>
</table>
</form>
<uc1:bottom id="bottom1" runat="server" />
