Public Class FlashTests
    <Fact>
    Public Sub FormatStr_TurnsUbbIntoHtml()
        Dim html As String = flash.article_function.FormatStr(flash.article_function.changechr("<b>" & vbCrLf & "[b]bold[/b] [color=red]red[/color]" & vbLf & "[url=http://example.com/]site[/url] [img]http://example.com/a.gif[/img]"))
        Assert.StartsWith("&lt;b&gt;<BR><b>bold</b> <font color=""red"">red</font><BR><a href=""http://example.com/"" target=_blank>site</a> <img src='http://example.com/a.gif'", html)
    End Sub
End Class
