<%@ Page Language="C#" %>
<html>
<head><title>不能上传</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body><p>您没有上传文件的权限，或者系统没有开放上传功能。请先<a href="../../userlogin.aspx">登录</a>。</p></body>
</html>
