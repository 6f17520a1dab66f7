<%@ Application Language="C#" Inherits="melranor.news.flashGlobal" %>
