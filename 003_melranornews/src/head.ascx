<%@ Control Language="C#" AutoEventWireup="false" Inherits="melranor.news.head" %>
<table width="760" border="0" align="center" cellpadding="3" cellspacing="0">
  <tr>
    <td><a href="index.aspx"><b>首页</b></a> | <a href="zhuantilist.aspx">专题</a> | <a href="fenye.aspx">全部文章</a> | <a href="user_reg.aspx">注册</a> | <a href="userlogin.aspx">登录</a></td>
    <td align="right">
      <asp:TextBox id="search_key" runat="server" Columns="16" />
      <asp:DropDownList id="search_type" runat="server">
        <asp:ListItem Value="0">标题</asp:ListItem>
        <asp:ListItem Value="1">内容</asp:ListItem>
        <asp:ListItem Value="2">日期</asp:ListItem>
        <asp:ListItem Value="3">作者</asp:ListItem>
      </asp:DropDownList>
      <asp:DropDownList id="nclass" runat="server" />
      <asp:Button id="search_botton" runat="server" Text="搜索" />
    </td>
  </tr>
</table>
