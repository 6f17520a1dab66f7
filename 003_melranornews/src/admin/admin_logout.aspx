<%@ Page Language="C#" AutoEventWireup="false" Inherits="melranor.news.admin_logout" %>
