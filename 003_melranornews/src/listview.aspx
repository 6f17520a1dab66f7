<%@ Page Language="C#" AutoEventWireup="false" Inherits="melranor.news.article_listview" %>
<%@ Register TagPrefix="melranor" Namespace="melranor.article.Components" Assembly="solmetia" %>
<%@ Register TagPrefix="uc1" TagName="head" Src="head.ascx" %>
<%@ Register TagPrefix="uc1" TagName="bottom" Src="bottom.ascx" %>
<html>
<head><title>文章</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form id="Form1" method="post" runat="server">
<uc1:head id="head1" runat="server" />
<table width="760" border="0" align="center" cellpadding="4" cellspacing="0">
  <tr>
    <td valign="top">
      <asp:HyperLink id="return_index" runat="server" NavigateUrl="index.aspx">首页</asp:HyperLink> &gt;
      <asp:HyperLink id="return_type" runat="server" /> &gt; <asp:HyperLink id="return_zhuanti" runat="server" /> &gt;
      <asp:Label id="return_title" runat="server" />
      <h2><asp:Label id="return_title_1" runat="server" /></h2>
      <div><asp:Label id="return_info" runat="server" /></div>
      <div><asp:Label id="return_content" runat="server" /></div>
      <div><asp:Label id="return_checkpeople" runat="server" /></div>
      <div><a href="sendemail.aspx?tempurl=<%= Server.UrlEncode(courenturl) %>&amp;temptitle=<%= Server.UrlEncode(currenttitle) %>">推荐给朋友</a></div>
      <b>相关文章</b>
      <melranor:ArticleTop id="ArticleTop1" runat="server" SetShowTopType="AboutKey" SetTopNum="5" />
    </td>
    <td id="Panel_top" runat="server" valign="top" width="200">
      <b><asp:Label id="top_new" runat="server" />最新</b>
      <melranor:ArticleTop id="Articletop2" runat="server" SetShowTopType="News" SetTopNum="8" SetTopWordLenth="20" />
      <b><asp:Label id="top_hot" runat="server" />热门</b>
      <melranor:ArticleTop id="ArticleTop3" runat="server" SetShowTopType="Hot" SetTopNum="8" SetTopWordLenth="20" />
    </td>
  </tr>
</table>
</form>
<uc1:bottom id="bottom1" runat="server" />
