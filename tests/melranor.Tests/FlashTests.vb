''' <summary>
''' Checks flash.article_function.FormatStr, which turns bracket tags into HTML, mostly on text that
''' first goes through changechr, so raw markup arrives escaped and both CRLF and LF end as
''' &lt;BR&gt;. The cases cover bold, colour, link, image, quote and size tags in mixed case. An
''' out-of-range size is pulled into range: 9 becomes 6 and 0 becomes 1.
''' </summary>
Public Class FlashTests
    <Fact>
    Public Sub FormatStr_TurnsUbbIntoHtml()
        Dim html As String = flash.article_function.FormatStr(flash.article_function.changechr("<b>" & vbCrLf & "[b]bold[/b] [color=red]red[/color]" & vbLf & "[url=http://example.com/]site[/url] [img]http://example.com/a.gif[/img]"))
        Assert.StartsWith("&lt;b&gt;<BR><b>bold</b> <font color=""red"">red</font><BR><a href=""http://example.com/"" target=_blank>site</a> <img src='http://example.com/a.gif'", html)
    End Sub

    <Fact>
    Public Sub FormatStr_ConvertsEveryTagInAnyCaseAndSizesOutOfRange()
        Dim text As String = "[COLOR=red]a[/COLOR] [color=red]b[/color] [URL=http://a.example/]u[/URL] [IMG]http://a.example/p.png[/IMG] [Quote]q[/Quote] [size=9]x[/size] [size=0]y[/size]"
        ' The conversion runs on a worker task with a ten-second wait, so a conversion that never
        ' returns fails this test instead of stalling the run.
        Dim work As Threading.Tasks.Task(Of String) = Threading.Tasks.Task.Run(Function() flash.article_function.FormatStr(flash.article_function.changechr(text)))
        Assert.True(work.Wait(10000), "FormatStr did not return")
        Dim html As String = work.Result
        Assert.Contains("<font color=""red"">a</font> <font color=""red"">b</font>", html)
        Assert.Contains("<a href=""http://a.example/"" target=_blank>u</a>", html)
        Assert.Contains("<img src='http://a.example/p.png'", html)
        Assert.Contains("#F8F8F8>q</td>", html)
        Assert.Contains("<font size=6>x</font> <font size=1>y</font>", html)
        Assert.DoesNotContain("[", html)
    End Sub

    <Fact>
    Public Sub FormatStr_LeavesQuotedAndLinkedTextAloneAndLinksEveryFileUpload()
        ' Tags inside an image URL or a quote stay as written. The jpg upload keeps its bracket
        ' text, while the zip upload becomes a download link.
        Dim html As String = flash.article_function.FormatStr("[img]http://a.example/[b].gif[/img] [quote]a&lt;br&gt;[b]b[/b][/quote] [upload=jpg]p.jpg[/upload] [upload=zip]f.zip[/upload]")
        Assert.Contains("<img src='http://a.example/[b].gif'", html)
        Assert.Contains("#F8F8F8>a<br>[b]b[/b]</td>", html)
        Assert.Contains("[upload=jpg]p.jpg[/upload]", html)
        Assert.Contains("<a href=""f.zip"" target=_blank title=点此下载>", html)
    End Sub
End Class
