<%@ Page Language="C#" AutoEventWireup="false" Inherits="melranor.news.upload" %>
<html>
<head><title>上传图片</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form id="Form1" method="post" enctype="multipart/form-data" runat="server">
<asp:Label id="error_message" runat="server" ForeColor="Red" />
<asp:Panel id="Panel_selectfile" runat="server" Visible="false"><input type="file" id="inpfileup" runat="server" /></asp:Panel>
<asp:Panel id="Panel_uploadbutton" runat="server" Visible="false"><asp:Button id="button_upfile" runat="server" Text="上传" /></asp:Panel>
<asp:Panel id="Panel_message" runat="server" Visible="false"><asp:Image id="Image1" runat="server" /></asp:Panel>
<asp:Panel id="Panel_insertbutton" runat="server" Visible="false">
  <input type="hidden" id="uploadfileurl" runat="server" />
  <input type="button" value="插入图片" onclick="opener.imageURL='src=&quot;'+document.getElementById('uploadfileurl').value+'&quot;';opener.AltText='';opener.InsertNewImage();window.close();" />
</asp:Panel>
</form>
</body>
</html>
