<%@ Page Language="C#" AutoEventWireup="false" Inherits="melranor.news.admin_sort" %>
<%@ Register TagPrefix="melranor" Namespace="melranor.article.Components" Assembly="solmetia" %>
<%@ Register TagPrefix="uc1" TagName="admin_top" Src="admin_top.ascx" %>
<html>
<head><title>栏目管理</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form id="Form1" method="post" runat="server">
<uc1:admin_top id="admin_top1" runat="server" />
<asp:DataGrid id="DataGrid1" runat="server" AutoGenerateColumns="false" Width="100%">
  <Columns>
    <asp:BoundColumn DataField="Nclassid" HeaderText="序号" />
    <asp:TemplateColumn HeaderText="栏目名称">
      <ItemTemplate><a href='admin_sort_next.aspx?nclassid=<%# DataBinder.Eval(Container.DataItem, "Nclassid") %>&amp;nclass=<%# DataBinder.Eval(Container.DataItem, "Nclass") %>'><%# DataBinder.Eval(Container.DataItem, "Nclass") %></a></ItemTemplate>
    </asp:TemplateColumn>
  </Columns>
</asp:DataGrid>
</form>
</body>
</html>
