<%@ Page Language="C#" AutoEventWireup="false" Inherits="melranor.news.index" %>
<%@ Register TagPrefix="melranor" Namespace="melranor.article.Components" Assembly="solmetia" %>
<%@ Register TagPrefix="uc1" TagName="head" Src="head.ascx" %>
<%@ Register TagPrefix="uc1" TagName="counter" Src="counter.ascx" %>
<%@ Register TagPrefix="uc1" TagName="bottom" Src="bottom.ascx" %>
<html>
<head><title>首页</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form id="Form1" method="post" runat="server">
<uc1:head id="head1" runat="server" />
<table width="760" border="0" align="center" cellpadding="4" cellspacing="0">
  <tr>
    <td valign="top" width="200">
      <b>图片新闻</b>
      <melranor:ArticleTop id="Articlepic" runat="server" SetShowTopType="Pic" SetPicStyle="Vertical" SetTopNum="2" />
      <b>网站统计</b><br>
      <uc1:counter id="counter1" runat="server" />
    </td>
    <td valign="top">
      <b>最新文章</b> <asp:HyperLink id="HyperLink1" runat="server" NavigateUrl="fenye.aspx">更多</asp:HyperLink>
      <melranor:ArticleTop id="ArticleTop1" runat="server" SetShowTopType="News" SetTopNum="10" />
      <b>推荐文章</b> <asp:HyperLink id="Hyperlink2" runat="server" NavigateUrl="fenye.aspx">更多</asp:HyperLink>
      <melranor:ArticleTop id="ArticleTop2" runat="server" SetShowTopType="BestNews" SetTopNum="6" />
      <b>文章摘要</b> <asp:HyperLink id="Hyperlink3" runat="server" NavigateUrl="fenye.aspx">更多</asp:HyperLink>
      <melranor:ArticleTop id="ArticleTop3" runat="server" SetShowTopType="Content" SetContentStyle="Vertical" SetTopContentShowBool="true" SetTopNum="2" />
      <b>新闻中心</b> <asp:HyperLink id="Hyperlink4" runat="server" NavigateUrl="fenye.aspx?nclassid=1">更多</asp:HyperLink>
      <melranor:ArticleTop id="ArticleTop4" runat="server" SetShowTopType="News" SetTopTypeName="nclassid=1" SetTopNum="6" />
      <b>栏目文章</b> <asp:HyperLink id="Hyperlink5" runat="server" NavigateUrl="fenye.aspx?typeid=1">更多</asp:HyperLink>
      <melranor:ArticleTop id="ArticleTop5" runat="server" SetShowTopType="News" SetTopTypeName="typeid=1" SetTopNum="6" />
      <b>栏目文章</b> <asp:HyperLink id="Hyperlink6" runat="server" NavigateUrl="fenye.aspx?typeid=2">更多</asp:HyperLink>
      <melranor:ArticleTop id="ArticleTop6" runat="server" SetShowTopType="News" SetTopTypeName="typeid=2" SetTopNum="6" />
    </td>
    <td valign="top" width="200">
      <b>热门文章</b> <asp:HyperLink id="Hyperlink7" runat="server" NavigateUrl="fenye.aspx">更多</asp:HyperLink>
      <melranor:ArticleTop id="ArticleTop7" runat="server" SetShowTopType="Hot" SetTopNum="8" SetTopWordLenth="20" />
      <b>全部文章</b>
      <melranor:ArticleTop id="ArticleTop9" runat="server" SetShowTopType="All" SetTopNum="8" SetTopWordLenth="20" />
    </td>
  </tr>
</table>
</form>
<uc1:bottom id="bottom1" runat="server" />
