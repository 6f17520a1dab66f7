<%@ Control Language="C#" AutoEventWireup="true" Inherits="melranor.news.counter" %>
<asp:Label id="Label_counter" runat="server" />
