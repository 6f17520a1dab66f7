<%@ Control Language="C#" AutoEventWireup="false" Inherits="melranor.news.admin_menu" %>
<asp:TextBox id="search_key" runat="server" Columns="16" />
<asp:DropDownList id="search_type" runat="server">
  <asp:ListItem Value="0">标题</asp:ListItem>
  <asp:ListItem Value="1">内容</asp:ListItem>
  <asp:ListItem Value="2">日期</asp:ListItem>
  <asp:ListItem Value="3">作者</asp:ListItem>
</asp:DropDownList>
<asp:DropDownList id="menunclass" runat="server" />
<asp:Button id="search_botton" runat="server" Text="搜索" />
