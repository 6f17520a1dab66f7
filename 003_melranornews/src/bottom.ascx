<%@ Control Language="C#" AutoEventWireup="false" Inherits="melranor.news.bottom" %>
