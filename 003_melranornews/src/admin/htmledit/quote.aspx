<%@ Page Language="C#" AutoEventWireup="false" ValidateRequest="false" Inherits="melranor.news.quote" %>
<html>
<head><title>插入代码</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Panel id="changecode" runat="server">
  <asp:TextBox id="TextBox1" runat="server" TextMode="MultiLine" Rows="12" Columns="60" /><br>
  <asp:DropDownList id="DropDownList1" runat="server" />
  <asp:Button id="Button1" runat="server" Text="转换" />
</asp:Panel>
<asp:Panel id="insercode" runat="server" Visible="false">
  代码已转换，插入到编辑器中。
  <input type="hidden" id="quotecontent" runat="server" />
  <script type="text/javascript">opener.imageURL = document.getElementById('quotecontent').value; opener.InsertNewImagea(); window.close();</script>
</asp:Panel>
</form>
</body>
</html>
