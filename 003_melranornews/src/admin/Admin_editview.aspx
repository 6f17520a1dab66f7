<%@ Page Language="C#" AutoEventWireup="false" ValidateRequest="false" Inherits="melranor.news.Admin_editview" %>
<%@ Register TagPrefix="melranor" Namespace="melranor.editor" Assembly="melranoreditor" %>
<%@ Register TagPrefix="uc1" TagName="admin_top" Src="admin_top.ascx" %>
<html>
<head><title>文章编辑</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form id="Form1" method="post" runat="server">
<uc1:admin_top id="admin_top1" runat="server" />
<asp:Label id="readme_add" runat="server" ForeColor="Red" /><br>
<table border="0" cellpadding="3">
  <tr><td>标题</td><td><asp:TextBox id="txttitle" runat="server" Columns="60" /></td></tr>
  <tr><td>栏目</td><td><asp:DropDownList id="typeid" runat="server" /><asp:RequiredFieldValidator id="typeid_val" runat="server" ControlToValidate="typeid" ErrorMessage="请选择栏目" /> 专题 <asp:DropDownList id="zhuantiid" runat="server" /></td></tr>
  <tr><td>作者</td><td><asp:TextBox id="article_author" runat="server" /> 来源 <asp:TextBox id="article_comefrom" runat="server" /></td></tr>
  <tr><td>关键词</td><td><asp:TextBox id="about_word" runat="server" /> 图片 <asp:TextBox id="picurl" runat="server" /></td></tr>
  <tr><td></td><td><asp:CheckBox id="article_tj" runat="server" Text="推荐" /> <asp:CheckBox id="article_shenghe" runat="server" Text="发布" /></td></tr>
  <tr><td>内容</td><td style="height:400px"><melranor:flashhtmledit id="Flashhtmledit1" runat="server" /></td></tr>
</table>
<asp:Panel id="Panel_manage" runat="server" Visible="false">
  <asp:Button id="Button_repub" runat="server" Text="撤消发布" /> <asp:Button id="Button_del" runat="server" Text="删除文章" />
</asp:Panel>
<asp:Panel id="Panel_shenghe" runat="server" Visible="false">
  <asp:Button id="Button_pubnormal" runat="server" Text="发布文章" /> <asp:Button id="Button_pubhtml" runat="server" Text="发布为HTML" />
  <asp:Button id="Button_pubxml" runat="server" Text="发布为XML" /> <asp:Button id="Button_del_sh" runat="server" Text="删除文章" />
</asp:Panel>
</form>
</body>
</html>
