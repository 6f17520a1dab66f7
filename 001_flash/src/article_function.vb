''' <summary>
''' Converts bracket markup typed by users into HTML: bold, colors, sizes, links, images, quotes,
''' lists, uploads, and embedded Flash, Windows Media, RealPlayer, QuickTime and Director players.
''' It also has small helpers that escape text for SQL and HTML. FormatStr is the pipeline: it turns
''' line breaks into HTML, then runs the tag passes in a fixed order and ends with UnMsUBB. Most
''' passes share one loop: SearchUBB finds the first non-empty body between an opening and a closing
''' marker, that one tag pair is rewritten, and the loop repeats until nothing matches. Passes that
''' emit URLs or player markup wrap that text with MsUBB so that later passes cannot match tags
''' inside it, and UnMsUBB restores it at the end.
''' </summary>
Public Class article_function
    ''' <summary>
    ''' Copies the input one character at a time and doubles each single quote, so "it's" becomes
    ''' "it''s". For an empty string the loop never runs and strSql is still Nothing, so the result
    ''' is Nothing rather than "".
    ''' </summary>
    Public Shared Function CheckStr(ByVal str As String) As Object
        Dim strSql, strOld As String
        Dim i As Integer
        For i = 1 To Len(str)
            strOld = Mid(str, i, 1)
            If strOld = "'" Then strSql = strSql & Chr(39) & strOld Else strSql = strSql & strOld
        Next
        CheckStr = strSql
    End Function

    ''' <summary>
    ''' Has no return type and only assigns its result inside the If, so an empty input returns
    ''' Nothing.
    ''' </summary>
    Public Shared Function OnlineSQLencode(ByVal strPass As String)
        Dim strValue As String
        strValue = strPass
        If strValue <> "" Then
            ' The steps run in order, so the quotes added around % are doubled by the next line:
            ' "%" becomes "'%'" and then "''%''".
            strValue = strValue.Replace("%", "'%'")
            strValue = strValue.Replace("'", "''")
            strValue = strValue.Replace("|", "'|'")
            OnlineSQLencode = strValue
        End If
    End Function

    ''' <summary>
    ''' Escapes angle brackets and double quotes as HTML entities. It swaps the apostrophe, pipe and
    ''' percent sign for their full-width look-alikes, so none of those three characters is left in
    ''' the output.
    ''' </summary>
    Public Shared Function changechr(ByVal str As String)
        Dim retstr
        retstr = Replace(str, "<", "&lt;")
        retstr = Replace(retstr, ">", "&gt;")
        retstr = Replace(retstr, "'", "’")
        retstr = Replace(retstr, "|", "｜")
        retstr = Replace(retstr, "%", "％")
        retstr = Replace(retstr, """", "&quot;")
        changechr = retstr
    End Function

    ''' <summary>
    ''' Replaces every straight apostrophe with a typographic right quote and changes nothing else.
    ''' </summary>
    Public Shared Function changechrubbhtml(ByVal str As String)
        changechrubbhtml = Replace(str, "'", "’")
    End Function


    ''' <summary>
    ''' Pairs opening and closing tags by count, not by nesting. Each round turns the first
    ''' remaining fOTag into fROTag and the first remaining fCTag into fRCTag. Matching is
    ''' case-insensitive through vbTextCompare.
    ''' </summary>
    Public Shared Function doCode(ByVal fString, ByVal fOTag, ByVal fCTag, ByVal fROTag, ByVal fRCTag)
        Dim fOPointer, fCPointer
        fOPointer = InStr(1, fString, fOTag, vbTextCompare)
        fCPointer = InStr(1, fString, fCTag, vbTextCompare)
        ' The loop stops once either tag runs out. With two "[list]" and one "[/list]", one pair
        ' is converted and the second opening tag stays as literal text.
        Do While fCPointer > 0 And fOPointer > 0
            fString = Replace(fString, fOTag, fROTag, 1, 1, vbTextCompare)
            fString = Replace(fString, fCTag, fRCTag, 1, 1, vbTextCompare)
            fOPointer = InStr(1, fString, fOTag, vbTextCompare)
            fCPointer = InStr(1, fString, fCTag, vbTextCompare)
        Loop
        doCode = fString
    End Function

    ''' <summary>
    ''' The steps must stay in this order. Later passes rely on line breaks already being &lt;BR&gt;
    ''' or &lt;p&gt;&lt;/p&gt;, and on MsUBB-protected sections staying protected until UnMsUBB runs
    ''' last.
    ''' </summary>
    Public Shared Function FormatStr(ByVal fString As String) As String
        ' Removing carriage returns first makes CRLF and LF input alike. Two line feeds in a row
        ' then become an empty paragraph, and each single line feed becomes <BR>.
        fString = Replace(fString, vbCr, "")
        fString = Replace(fString, vbLf + vbLf, "<p></p>")
        fString = Replace(fString, vbLf, "<BR>")
        fString = Replace(fString, "[BR]", "<BR>")
        ' This is a case-sensitive replace, so every lowercase "c:" anywhere in the text is
        ' deleted.
        fString = Replace(fString, "c:", "")
        ' A bare [swf] tag gets a default size of 400 by 250, because FormatFlash only accepts the
        ' "[swf=w,h]" form.
        fString = Replace(fString, "[swf]", "[swf=400,250]", 1, -1, vbTextCompare)
        ' Media and image passes run before the formatting passes. Their URLs are protected with
        ' MsUBB first, so UBB_url and the others cannot rewrite text inside them.
        fString = FormatFlash(fString)
        fString = ubb_upload(fString)
        fString = UBB_align(fString)
        fString = ubb_img(fString)
        fString = ubb_move(fString)
        fString = ubb_fly(fString)
        ' ubb_html and ubb_code turn the <p></p> and <BR> added above back into line feeds inside
        ' their marked blocks.
        fString = ubb_html(fString)
        fString = ubb_code(fString)
        fString = ubb_quote(fString)
        fString = UBB_size(fString)
        fString = UBB_font(fString)
        fString = UBB_color(fString)
        fString = ubb_list(fString)
        fString = UBB_order(fString)
        fString = UBB_dir(fString)
        fString = UBB_mp(fString)
        fString = UBB_qt(fString)
        fString = UBB_rm(fString)
        fString = UBB_url(fString)
        ' Runs last so that every tag pass sees the protected text as not being a tag. It then
        ' puts back the brackets and slashes that MsUBB split up.
        fString = UnMsUBB(fString)
        FormatStr = fString
    End Function

    ''' <summary>
    ''' Uses String.Replace, which is case-sensitive and replaces every match, so "[B]" stays as it
    ''' is. Tags are not paired, so an unclosed "[b]" still becomes "&lt;b&gt;".
    ''' </summary>
    Public Shared Function UBB_order(ByVal text As String)
        Dim strHTMLCode
        strHTMLCode = text
        strHTMLCode = strHTMLCode.Replace("[b]", "<b>")
        strHTMLCode = strHTMLCode.Replace("[/b]", "</b>")
        strHTMLCode = strHTMLCode.Replace("[u]", "<u>")
        strHTMLCode = strHTMLCode.Replace("[/u]", "</u>")
        strHTMLCode = strHTMLCode.Replace("[blue]", "<font color='#000099'>")
        strHTMLCode = strHTMLCode.Replace("[/blue]", "</font>")
        strHTMLCode = strHTMLCode.Replace("[red]", "<font color='#990000'>")
        strHTMLCode = strHTMLCode.Replace("[/red]", "</font>")
        UBB_order = strHTMLCode
    End Function

    ''' <summary>
    ''' Rewrites one "[color=value]body[/color]" per round. The open tag is replaced by a font tag,
    ''' and then the first copy of that font tag, followed by the same body and "[/color]", gets its
    ''' closing tag.
    ''' </summary>
    Public Shared Function UBB_color(ByVal ubb_temp As String)
        Dim temp_ubb_code, temp_ubb_code2
        Dim temp_cust_code, temp_cust_start
        temp_cust_code = ubb_temp
        Do While temp_cust_code <> ""
            temp_ubb_code = SearchUBB(temp_cust_code, "[color=", "]")
            If temp_ubb_code <> "" Then
                ' AttrText escapes the color value, so quotes or angle brackets in it cannot end
                ' the color attribute.
                temp_cust_start = "<font color=""" & AttrText(temp_ubb_code) & """>"
                ' The body search starts from this exact open tag. SearchUBB skips empty bodies,
                ' so "[color=red][/color]" is never matched and ends the loop.
                temp_ubb_code2 = SearchUBB(temp_cust_code, "[color=" & temp_ubb_code & "]", "[/color]")
                If temp_ubb_code2 <> "" Then
                    temp_cust_code = Replace(temp_cust_code, "[color=" & temp_ubb_code & "]", temp_cust_start, 1, 1, vbTextCompare)
                    ' The closing tag is found by searching for the new start tag plus the body.
                    ' This ties it to the open tag just rewritten, not to some other "[/color]"
                    ' earlier in the text.
                    temp_cust_code = Replace(temp_cust_code, temp_cust_start & temp_ubb_code2 & "[/color]", temp_cust_start & temp_ubb_code2 & "</font>", 1, 1, vbTextCompare)
                Else
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop
        UBB_color = temp_cust_code
    End Function

    ''' <summary>
    ''' Wraps each quoted body in a two-table frame that draws a border. The body goes through MsUBB
    ''' first, so tags inside a quote are not rewritten by UBB_size, UBB_font, UBB_color, ubb_list
    ''' or UBB_url, which run after this pass.
    ''' </summary>
    Public Shared Function ubb_quote(ByVal ubb_temp As String)
        Dim temp_ubb_code, temp_cust_code, temp_cust_start
        temp_cust_code = ubb_temp
        Do While temp_cust_code <> ""
            temp_ubb_code = SearchUBB(temp_cust_code, "[quote]", "[/quote]")
            If temp_ubb_code <> "" Then
                temp_cust_start = MsUBB(temp_ubb_code)
                temp_cust_start = temp_cust_start.Replace("[img]", "")
                temp_cust_start = temp_cust_start.Replace("[/img]", "")
                temp_cust_start = temp_cust_start.Replace("[swf]", "")
                temp_cust_start = temp_cust_start.Replace("[/swf]", "")
                temp_cust_start = temp_cust_start.Replace("[html]", "")
                temp_cust_start = temp_cust_start.Replace("[/html]", "")
                ' An escaped line break in the quoted text is turned back into a real <br>.
                temp_cust_start = temp_cust_start.Replace("&lt;br&gt;", "<br>")
                temp_cust_start = "<BR><table cellpadding=0 cellspacing=0 border=0 WIDTH=90% bgcolor=#000000 align=center><tr><td><table width=100% cellpadding=5 cellspacing=1 border=0><TR><TD BGCOLOR=#F8F8F8>" & temp_cust_start
                ' The first replace swaps "[quote]" plus the body for the framed start. The second
                ' finds that start plus "[/quote]" and appends the closing tags.
                temp_cust_code = Replace(temp_cust_code, "[quote]" & temp_ubb_code, temp_cust_start, 1, 1, vbTextCompare)
                temp_cust_code = Replace(temp_cust_code, temp_cust_start & "[/quote]", temp_cust_start & "</td></tr></table></td></tr></table><br>", 1, 1, vbTextCompare)
            Else
                Exit Do
            End If
        Loop
        ubb_quote = temp_cust_code
    End Function

    ''' <summary>
    ''' Turns "[img]url[/img]" into an img tag. The URL is first protected with MsUBB, then spaces
    ''' are encoded by furl, then it is checked and escaped by UrlAttr.
    ''' </summary>
    Public Shared Function ubb_img(ByVal ubb_temp As String)
        Dim temp_ubb_code, temp_cust_code, temp_cust_start
        temp_cust_code = ubb_temp
        Do While temp_cust_code <> ""
            temp_ubb_code = SearchUBB(temp_cust_code, "[img]", "[/img]")
            If temp_ubb_code <> "" Then
                ' MsUBB puts a marker after each slash, so "a/b.gif" becomes "a/" + marker +
                ' "b.gif" until UnMsUBB removes it. The scheme test in UrlAttr only looks before
                ' the colon, so the markers do not affect it.
                temp_cust_start = UrlAttr(furl(MsUBB(temp_ubb_code)))
                temp_cust_start = "<img src='" & temp_cust_start
                temp_cust_code = Replace(temp_cust_code, "[img]" & temp_ubb_code, temp_cust_start, 1, 1, vbTextCompare)
                ' The browser script shrinks any image wider than 250 pixels to 250 wide and opens
                ' the image in a new window when clicked. The title text tells the reader this.
                temp_cust_code = Replace(temp_cust_code, temp_cust_start & "[/img]", temp_cust_start & "' align=center border=0 title=按此在新窗口浏览图片 onload=""javascript:if(this.width>250)this.width=250"" onclick=""window.open(this.src,'_blank');"">", 1, 1, vbTextCompare)
            Else
                Exit Do
            End If
        Loop
        ubb_img = temp_cust_code
    End Function

    ''' <summary>
    ''' Only the "[url=address]text[/url]" form is handled. The address becomes a new-window link,
    ''' and the link text is not changed.
    ''' </summary>
    Public Shared Function UBB_url(ByVal ubb_temp)
        Dim temp_ubb_code, temp_ubb_code2, temp_cust_code, temp_cust_start
        temp_cust_code = ubb_temp
        Do While temp_cust_code <> ""
            temp_ubb_code = SearchUBB(temp_cust_code, "[url=", "]")
            If temp_ubb_code <> "" Then
                ' UrlAttr returns "" for javascript, vbscript and data addresses, so such a link
                ' is emitted with an empty href.
                temp_cust_start = "<a href=""" & UrlAttr(temp_ubb_code) & """ target=_blank>"
                temp_ubb_code2 = SearchUBB(temp_cust_code, "[url=" & temp_ubb_code & "]", "[/url]")
                If temp_ubb_code2 <> "" Then
                    temp_cust_code = Replace(temp_cust_code, "[url=" & temp_ubb_code & "]", temp_cust_start, 1, 1, vbTextCompare)
                    temp_cust_code = Replace(temp_cust_code, temp_cust_start & temp_ubb_code2 & "[/url]", temp_cust_start & temp_ubb_code2 & "</a>", 1, 1, vbTextCompare)
                Else
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop
        UBB_url = temp_cust_code
    End Function


    ''' <summary>
    ''' Only numeric sizes are accepted, and they are clamped to the HTML font size range of 1 to 6.
    ''' "[size=9]" becomes size 6 and "[size=0]" becomes size 1.
    ''' </summary>
    Public Shared Function UBB_size(ByVal ubb_temp As String)
        Dim temp_ubb_code, temp_ubb_code2, temp_cust_code, temp_cust_start
        temp_cust_code = ubb_temp
        Do While temp_cust_code <> ""
            temp_ubb_code = SearchUBB(temp_cust_code, "[size=", "]")
            ' A non-numeric value such as "[size=big]" ends the whole loop, so any valid size tags
            ' after it are also left unconverted.
            If temp_ubb_code <> "" And IsNumeric(temp_ubb_code) Then
                temp_cust_start = temp_ubb_code
                ' temp_cust_start still holds the matched text here. Late binding compares it as a
                ' number, so "12" counts as greater than 6.
                If temp_cust_start > 6 Then
                    temp_cust_start = 6
                End If
                If temp_cust_start < 1 Then
                    temp_cust_start = 1
                End If
                temp_cust_start = "<font size=" & temp_cust_start & ">"
                temp_ubb_code2 = SearchUBB(temp_cust_code, "[size=" & temp_ubb_code & "]", "[/size]")
                If temp_ubb_code2 <> "" Then
                    temp_cust_code = Replace(temp_cust_code, "[size=" & temp_ubb_code & "]", temp_cust_start, 1, 1, vbTextCompare)
                    temp_cust_code = Replace(temp_cust_code, temp_cust_start & temp_ubb_code2 & "[/size]", temp_cust_start & temp_ubb_code2 & "</font>", 1, 1, vbTextCompare)
                Else
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop
        UBB_size = temp_cust_code
    End Function

    ''' <summary>
    ''' Same pairing scheme as UBB_color, but the escaped value goes into the face attribute of a
    ''' font tag.
    ''' </summary>
    Public Shared Function UBB_font(ByVal ubb_temp As String)
        Dim temp_ubb_code, temp_ubb_code2, temp_cust_code, temp_cust_start
        temp_cust_code = ubb_temp
        Do While temp_cust_code <> ""
            temp_ubb_code = SearchUBB(temp_cust_code, "[font=", "]")
            If temp_ubb_code <> "" Then
                temp_cust_start = "<font face=""" & AttrText(temp_ubb_code) & """>"
                temp_ubb_code2 = SearchUBB(temp_cust_code, "[font=" & temp_ubb_code & "]", "[/font]")
                If temp_ubb_code2 <> "" Then
                    temp_cust_code = Replace(temp_cust_code, "[font=" & temp_ubb_code & "]", temp_cust_start, 1, 1, vbTextCompare)
                    temp_cust_code = Replace(temp_cust_code, temp_cust_start & temp_ubb_code2 & "[/font]", temp_cust_start & temp_ubb_code2 & "</font>", 1, 1, vbTextCompare)
                Else
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop
        UBB_font = temp_cust_code
    End Function

    ''' <summary>
    ''' Same pairing scheme as UBB_color, but the escaped value goes into a div align attribute and
    ''' the closing tag is &lt;/div&gt;.
    ''' </summary>
    Public Shared Function UBB_align(ByVal ubb_temp As String)
        Dim temp_ubb_code, temp_ubb_code2, temp_cust_code, temp_cust_start
        temp_cust_code = ubb_temp
        Do While temp_cust_code <> ""
            temp_ubb_code = SearchUBB(temp_cust_code, "[align=", "]")
            If temp_ubb_code <> "" Then
                temp_cust_start = "<div align=""" & AttrText(temp_ubb_code) & """>"
                temp_ubb_code2 = SearchUBB(temp_cust_code, "[align=" & temp_ubb_code & "]", "[/align]")
                If temp_ubb_code2 <> "" Then
                    temp_cust_code = Replace(temp_cust_code, "[align=" & temp_ubb_code & "]", temp_cust_start, 1, 1, vbTextCompare)
                    temp_cust_code = Replace(temp_cust_code, temp_cust_start & temp_ubb_code2 & "[/align]", temp_cust_start & temp_ubb_code2 & "</div>", 1, 1, vbTextCompare)
                Else
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop
        UBB_align = temp_cust_code
    End Function

    ''' <summary>
    ''' Runs doCode once for each list type and then once for "[*]" items. "[/list]" does not match
    ''' "[/list=1]", so each kind of list is paired only with its own closing tag.
    ''' </summary>
    Public Shared Function ubb_list(ByVal fString As String)
        fString = doCode(fString, "[list]", "[/list]", "<ul>", "</ul>")
        fString = doCode(fString, "[list=1]", "[/list=1]", "<ol type=1>", "</ol id=1>")
        fString = doCode(fString, "[list=a]", "[/list=a]", "<ol type=a>", "</ol id=a>")
        fString = doCode(fString, "[*]", "[/*]", "<li>", "</li>")
        fString = fString.Replace("[HR]", "<HR width=100% noshade size=1 color=#0772B1>")
        ubb_list = fString
    End Function

    ''' <summary>
    ''' Handles "[swf=w,h]url[/swf]". The tag is replaced by an object and embed pair that uses a
    ''' random placeholder, and then every copy of the placeholder is replaced with the protected,
    ''' checked URL.
    ''' </summary>
    Public Shared Function FormatFlash(ByVal ubb_temp As String)
        Dim temp_ubb_code, temp_cust_code, temp_cust_start, arrcustcode, temp_cust_end
        Dim tempurl
        temp_cust_code = ubb_temp
        Do While temp_cust_code <> ""
            temp_ubb_code = SearchUBB(temp_cust_code, "[swf=", "]")
            If temp_ubb_code <> "" Then
                arrcustcode = Split(temp_ubb_code, ",")
                ' Both size parts must be present and numeric. "[swf=400,250]" gives "400" and
                ' "250", while "[swf=400]" or "[swf=a,b]" ends the whole loop without converting
                ' any later Flash tag.
                If UBound(arrcustcode) = 1 Then
                    If IsNumeric(arrcustcode(0)) And IsNumeric(arrcustcode(1)) Then
                    Else
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
                Call Randomize

                ' The placeholder is "tempurl" followed by a number from 0 to 99999. It contains
                ' no brackets or slashes, so it is still intact after the template goes through
                ' MsUBB.
                tempurl = "tempurl" & Int(Rnd() * 100000)

                temp_cust_start = "<table width=""100%"" cellpadding=5 cellspacing=1 align=""center"" border=0><TR><TD align=""center""><object classid=clsid:D27CDB6E-AE6D-11cf-96B8-444553540000 codebase=http://download.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=5,0,0,0 width=" & arrcustcode(0) & " height=" & arrcustcode(1) & "><param name=movie value='" & tempurl & "'><param name=quality value=high><embed src='" & tempurl & "' quality=high pluginspage=http://www.macromedia.com/shockwave/download/index.cgi?P1_Prod_Version=ShockwaveFlash type=application/x-shockwave-flash width=" & arrcustcode(0) & " height=" & arrcustcode(1) & "></embed></object></td></tr></table>"
                ' Protecting the template keeps its closing tags and address slashes from matching
                ' any later tag pass. UnMsUBB restores them at the end.
                temp_cust_start = MsUBB(temp_cust_start)
                temp_cust_end = SearchUBB(temp_cust_code, "[swf=" & temp_ubb_code & "]", "[/swf]")
                If temp_cust_end <> "" Then
                    ' The whole tag, from the opening marker to "[/swf]", is replaced by the
                    ' template in one step.
                    temp_cust_code = Replace(temp_cust_code, "[swf=" & temp_ubb_code & "]" & temp_cust_end & "[/swf]", temp_cust_start, 1, 1, vbTextCompare)
                    ' String.Replace changes every copy, which fills both the movie param and the
                    ' embed src.
                    temp_cust_code = temp_cust_code.Replace(tempurl, UrlAttr(MsUBB(temp_cust_end)))
                Else
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop
        FormatFlash = temp_cust_code
    End Function

    ''' <summary>
    ''' Encodes spaces only. Every other character passes through unchanged.
    ''' </summary>
    Public Shared Function furl(ByVal url As String)
        Dim tempurl As String
        tempurl = url
        tempurl = tempurl.Replace(" ", "%20")
        furl = tempurl
    End Function

    ''' <summary>
    ''' Decodes first, so text that is already escaped is not escaped twice: "&amp;quot;x" decodes
    ''' to a quote plus x and is escaped back to "&amp;quot;x". The ampersand is escaped first, so
    ''' the entities added by later lines are not escaped again.
    ''' </summary>
    Private Shared Function AttrText(ByVal value As String) As String
        Dim s As String = System.Web.HttpUtility.HtmlDecode(value)
        If s Is Nothing Then Return ""
        s = s.Replace("&", "&amp;")
        s = s.Replace("""", "&quot;")
        s = s.Replace("'", "&#39;")
        s = s.Replace("<", "&lt;")
        s = s.Replace(">", "&gt;")
        Return s
    End Function

    ''' <summary>
    ''' Checks the scheme on a copy with every character at or below code 32 removed, which includes
    ''' spaces and control characters. This way " Data :x" is read as the data scheme. The value
    ''' returned is built from the original url, not from that copy.
    ''' </summary>
    Private Shared Function UrlAttr(ByVal url As String) As String
        Dim s As String = System.Web.HttpUtility.HtmlDecode(url)
        If s Is Nothing Then Return ""
        Dim plain As New System.Text.StringBuilder
        Dim i As Integer
        For i = 0 To s.Length - 1
            If AscW(s.Chars(i)) > 32 Then plain.Append(s.Chars(i))
        Next
        Dim scheme As String = plain.ToString()
        Dim colon As Integer = scheme.IndexOf(":")
        ' A colon at position 0, or no colon at all, means the URL has no scheme to check, and it
        ' goes straight to escaping.
        If colon > 0 Then
            scheme = scheme.Substring(0, colon).ToLower()
            If scheme = "javascript" Or scheme = "vbscript" Or scheme = "data" Then Return ""
        End If
        Return AttrText(url)
    End Function


    ''' <summary>
    ''' Handles "[upload=label]url[/upload]". The last three letters of the URL, lowercased, choose
    ''' the download icon. An image extension leaves the tag as literal text, and any other
    ''' extension becomes a download link.
    ''' </summary>
    Public Shared Function ubb_upload(ByVal ubb_temp As String)
        Dim temp_cust_code, temp_ubb_code, temp_cust_start, pic_end, temp_end_code
        Dim tempurl, pic
        temp_cust_code = ubb_temp
        Do While temp_cust_code <> ""
            temp_end_code = SearchUBB(temp_cust_code, "[upload=", "]")
            temp_ubb_code = "[upload=" & temp_end_code & "]"
            ' If there is no upload tag at all, temp_end_code is "" and this searches for
            ' "[upload=]". That normally finds nothing, which ends the loop.
            temp_cust_start = SearchUBB(temp_cust_code, temp_ubb_code, "[/upload]")
            If temp_cust_start <> "" Then
                tempurl = furl(MsUBB(temp_cust_start))
                ' Only three characters are checked, so "a.ZIP" matches zip.gif, while ".jpeg"
                ' gives "peg", which is treated as a download and shown with addon.gif.
                pic_end = LCase(Right(tempurl, 3))
                Select Case pic_end
                    Case "zip"
                        pic = "zip.gif"
                    Case "rar"
                        pic = "rar.gif"
                    Case "txt"
                        pic = "txt.gif"
                    Case "doc"
                        pic = "doc.gif"
                    Case "swf"
                        pic = "swf.gif"
                    Case "xls"
                        pic = "xls.gif"
                    Case Else
                        pic = "addon.gif"
                End Select
                If pic_end <> "jpg" And pic_end <> "gif" And pic_end <> "bmp" Then
                    ' The label appears in the link text between the fixed words for "file
                    ' uploaded by the author" and "click here to download".
                    tempurl = "<a href=""" & UrlAttr(tempurl) & """ target=_blank title=点此下载><img src=""images/" + pic + """ border=0>  作者上传的文件：" & temp_end_code & "，点此下载</a>"
                    temp_cust_code = Replace(temp_cust_code, temp_ubb_code & temp_cust_start & "[/upload]", tempurl, 1, 1, vbTextCompare)
                Else
                    ' For jpg, gif and bmp, only the opening tag is protected with MsUBB. This
                    ' stops the next round from finding the same tag again. UnMsUBB later turns it
                    ' back into visible "[upload=...]" text.
                    temp_cust_code = Replace(temp_cust_code, temp_ubb_code & temp_cust_start, MsUBB(temp_ubb_code) & temp_cust_start, 1, 1, vbTextCompare)
                End If
            Else
                Exit Do
            End If
        Loop
        ubb_upload = temp_cust_code
    End Function

    ''' <summary>
    ''' Removes the full-width "＄UBB_HTML＄" markers and leaves their content in place as raw HTML.
    ''' The line breaks that FormatStr added inside are turned back into line feeds.
    ''' </summary>
    Public Shared Function ubb_html(ByVal ubb_temp As String)
        Dim temp_ubb_code, temp_cust_code, temp_cust_start
        temp_cust_code = ubb_temp
        Do While temp_cust_code <> ""
            temp_ubb_code = SearchUBB(temp_cust_code, "＄UBB_HTML＄", "＄/UBB_HTML＄")
            If temp_ubb_code <> "" Then
                temp_cust_start = MsUBB(temp_ubb_code)
                temp_cust_start = temp_cust_start.Replace("<p></p>", vbLf + vbLf)
                temp_cust_start = temp_cust_start.Replace("<BR>", vbLf)
                ' String.Replace is case-sensitive and changes every copy of the marker plus the
                ' body, not just the first.
                temp_cust_code = temp_cust_code.Replace("＄UBB_HTML＄" & temp_ubb_code, temp_cust_start)
                temp_cust_code = temp_cust_code.Replace(temp_cust_start & "＄/UBB_HTML＄", temp_cust_start)
            Else
                Exit Do
            End If
        Loop
        ubb_html = temp_cust_code
    End Function


    ''' <summary>
    ''' Shows the content between the full-width "＄HTML＄" markers inside a textarea, with buttons
    ''' wired to the client functions runEx and copy. Only the line breaks that FormatStr added are
    ''' reversed, using case-sensitive matching.
    ''' </summary>
    Public Shared Function ubb_code(ByVal ubb_temp As String)
        Dim temp_ubb_code, temp_cust_code, temp_cust_start
        temp_cust_code = ubb_temp
        Do While temp_cust_code <> ""
            temp_ubb_code = SearchUBB(temp_cust_code, "＄HTML＄", "＄/HTML＄")
            If temp_ubb_code <> "" Then
                temp_cust_start = MsUBB(temp_ubb_code)
                temp_cust_start = Replace(temp_cust_start, "<p></p>", vbLf + vbLf, 1, -1, vbBinaryCompare)
                temp_cust_start = Replace(temp_cust_start, "<BR>", vbLf, 1, -1, vbBinaryCompare)
                ' The heading text says the article includes the HTML code snippet shown below.
                temp_cust_start = "<BR>&nbsp;&nbsp;&nbsp;&nbsp;<IMG src=images/code.gif align=absBottom>该篇文章附带的 HTML 代码片段如下：<table cellpadding=0 cellspacing=0 border=0 WIDTH=90% align=center><tr><td><TEXTAREA name=textfield style=""width:100%"" rows=10>" & temp_cust_start
                temp_cust_code = Replace(temp_cust_code, "＄HTML＄" & temp_ubb_code, temp_cust_start, 1, 1, vbTextCompare)
                temp_cust_code = Replace(temp_cust_code, temp_cust_start & "＄/HTML＄", temp_cust_start & "</TEXTAREA><INPUT onclick=runEx() type=button value=运行此段代码 name=Button1> <INPUT onclick=copy() type=button value=复制到剪贴板 name=Button2></td></tr></table>", 1, 1, vbTextCompare)
            Else
                Exit Do
            End If
        Loop
        ubb_code = temp_cust_code
    End Function

    ''' <summary>
    ''' Wraps the body in a scrolling marquee. The body is not protected, so tags inside it are
    ''' still converted by later passes.
    ''' </summary>
    Public Shared Function ubb_move(ByVal ubb_temp As String)
        Dim temp_ubb_code, temp_cust_code, temp_cust_start
        temp_cust_code = ubb_temp
        Do While temp_cust_code <> ""
            temp_ubb_code = SearchUBB(temp_cust_code, "[move]", "[/move]")
            If temp_ubb_code <> "" Then
                temp_cust_start = "<MARQUEE scrollamount=3>" & temp_ubb_code
                temp_cust_code = Replace(temp_cust_code, "[move]" & temp_ubb_code, temp_cust_start, 1, 1, vbTextCompare)
                temp_cust_code = Replace(temp_cust_code, temp_cust_start & "[/move]", temp_cust_start & "</marquee>", 1, 1, vbTextCompare)
            Else
                Exit Do
            End If
        Loop
        ubb_move = temp_cust_code
    End Function

    ''' <summary>
    ''' Like ubb_move, but the marquee is 90 percent wide and bounces back and forth.
    ''' </summary>
    Public Shared Function ubb_fly(ByVal ubb_temp As String)
        Dim temp_ubb_code, temp_cust_code, temp_cust_start
        temp_cust_code = ubb_temp
        Do While temp_cust_code <> ""
            temp_ubb_code = SearchUBB(temp_cust_code, "[fly]", "[/fly]")
            If temp_ubb_code <> "" Then
                temp_cust_start = "<marquee width=90% behavior=alternate scrollamount=3>" & temp_ubb_code
                temp_cust_code = Replace(temp_cust_code, "[fly]" & temp_ubb_code, temp_cust_start, 1, 1, vbTextCompare)
                temp_cust_code = Replace(temp_cust_code, temp_cust_start & "[/fly]", temp_cust_start & "</marquee>", 1, 1, vbTextCompare)
            Else
                Exit Do
            End If
        Loop
        ubb_fly = temp_cust_code
    End Function


    ''' <summary>
    ''' Same flow as FormatFlash, for a Windows Media player object. The placeholder swap here uses
    ''' a case-insensitive Replace over every match.
    ''' </summary>
    Public Shared Function UBB_mp(ByVal ubb_temp As String)
        Dim temp_ubb_code, temp_cust_code, temp_cust_start, arrcustcode, temp_cust_end
        Dim tempurl As String
        temp_cust_code = ubb_temp
        Do While temp_cust_code <> ""
            temp_ubb_code = SearchUBB(temp_cust_code, "[mp=", "]")
            If temp_ubb_code <> "" Then
                arrcustcode = Split(temp_ubb_code, ",")
                If UBound(arrcustcode) = 1 Then
                    If IsNumeric(arrcustcode(0)) And IsNumeric(arrcustcode(1)) Then
                    Else
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
                Call Randomize
                tempurl = "tempurl" & Int(Rnd() * 100000)
                temp_cust_start = "<object align=middle classid=CLSID:22d6f312-b0f6-11d0-94ab-0080c74c7e95 class=OBJECT id=MediaPlayer width=" & arrcustcode(0) & " height=" & arrcustcode(1) & " ><param name=ShowStatusBar value=-1><param name=Filename value='" & tempurl & "'><embed type=application/x-oleobject codebase=http://activex.microsoft.com/activex/controls/mplayer/en/nsmp2inf.cab#Version=5,1,52,701 flename=mp src='" & tempurl & "' width=" & arrcustcode(0) & " height=" & arrcustcode(1) & "></embed></object>"
                temp_cust_start = MsUBB(temp_cust_start)
                temp_cust_end = SearchUBB(temp_cust_code, "[mp=" & temp_ubb_code & "]", "[/mp]")
                If temp_cust_end <> "" Then
                    temp_cust_code = Replace(temp_cust_code, "[mp=" & temp_ubb_code & "]" & temp_cust_end & "[/mp]", temp_cust_start, 1, 1, vbTextCompare)
                    temp_cust_code = Replace(temp_cust_code, tempurl, UrlAttr(MsUBB(temp_cust_end)), 1, -1, vbTextCompare)
                Else
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop
        UBB_mp = temp_cust_code
    End Function

    ''' <summary>
    ''' Same flow as FormatFlash, but emits two RealPlayer objects that share one source and
    ''' console. One is the picture window of size w by h, and the other is a control panel w wide
    ''' and 32 high.
    ''' </summary>
    Public Shared Function UBB_rm(ByVal ubb_temp As String)
        Dim temp_ubb_code, temp_cust_code, temp_cust_start, arrcustcode, temp_cust_end
        Dim tempurl As String
        temp_cust_code = ubb_temp
        Do While temp_cust_code <> ""
            temp_ubb_code = SearchUBB(temp_cust_code, "[rm=", "]")
            If temp_ubb_code <> "" Then
                arrcustcode = Split(temp_ubb_code, ",")
                If UBound(arrcustcode) = 1 Then
                    If IsNumeric(arrcustcode(0)) And IsNumeric(arrcustcode(1)) Then
                    Else
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
                Call Randomize
                tempurl = "tempurl" & Int(Rnd() * 100000)
                ' The placeholder appears twice, and the replace after the tag swap fills both
                ' copies.
                temp_cust_start = "<OBJECT classid=clsid:CFCDAA03-8BE4-11cf-B84B-0020AFBBCCFA class=OBJECT id=RAOCX width=" & arrcustcode(0) & " height=" & arrcustcode(1) & "><PARAM NAME=SRC VALUE='" & tempurl & "'><PARAM NAME=CONSOLE VALUE=Clip1><PARAM NAME=CONTROLS VALUE=imagewindow><PARAM NAME=AUTOSTART VALUE=true></OBJECT><br><OBJECT classid=CLSID:CFCDAA03-8BE4-11CF-B84B-0020AFBBCCFA height=32 id=video2 width=" & arrcustcode(0) & "><PARAM NAME=SRC VALUE='" & tempurl & "'><PARAM NAME=AUTOSTART VALUE=-1><PARAM NAME=CONTROLS VALUE=controlpanel><PARAM NAME=CONSOLE VALUE=Clip1></OBJECT>"
                temp_cust_start = MsUBB(temp_cust_start)
                temp_cust_end = SearchUBB(temp_cust_code, "[rm=" & temp_ubb_code & "]", "[/rm]")
                If temp_cust_end <> "" Then
                    temp_cust_code = Replace(temp_cust_code, "[rm=" & temp_ubb_code & "]" & temp_cust_end & "[/rm]", temp_cust_start, 1, 1, vbTextCompare)
                    temp_cust_code = Replace(temp_cust_code, tempurl, UrlAttr(MsUBB(temp_cust_end)), 1, -1, vbTextCompare)
                Else
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop
        UBB_rm = temp_cust_code
    End Function

    ''' <summary>
    ''' Same flow as FormatFlash, but emits a single QuickTime embed with a black background that
    ''' starts playing on load.
    ''' </summary>
    Public Shared Function UBB_qt(ByVal ubb_temp As String)
        Dim temp_ubb_code, temp_cust_code, temp_cust_start, arrcustcode, temp_cust_end
        Dim tempurl As String
        temp_cust_code = ubb_temp
        Do While temp_cust_code <> ""
            temp_ubb_code = SearchUBB(temp_cust_code, "[qt=", "]")
            If temp_ubb_code <> "" Then
                arrcustcode = Split(temp_ubb_code, ",")
                If UBound(arrcustcode) = 1 Then
                    If IsNumeric(arrcustcode(0)) And IsNumeric(arrcustcode(1)) Then
                    Else
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
                Call Randomize
                tempurl = "tempurl" & Int(Rnd() * 100000)
                temp_cust_start = "<embed src='" & tempurl & "' width=" & arrcustcode(0) & " height=" & arrcustcode(1) & " autoplay=true loop=false controller=true playeveryframe=false cache=false scale=TOFIT bgcolor=#000000 kioskmode=false targetcache=false pluginspage=http://www.apple.com/quicktime/>"
                temp_cust_start = MsUBB(temp_cust_start)
                temp_cust_end = SearchUBB(temp_cust_code, "[qt=" & temp_ubb_code & "]", "[/qt]")
                If temp_cust_end <> "" Then
                    temp_cust_code = Replace(temp_cust_code, "[qt=" & temp_ubb_code & "]" & temp_cust_end & "[/qt]", temp_cust_start, 1, 1, vbTextCompare)
                    temp_cust_code = Replace(temp_cust_code, tempurl, UrlAttr(MsUBB(temp_cust_end)), 1, -1, vbTextCompare)
                Else
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop
        UBB_qt = temp_cust_code
    End Function

    ''' <summary>
    ''' Same flow as FormatFlash, for a Director object and embed pair.
    ''' </summary>
    Public Shared Function UBB_dir(ByVal ubb_temp As String)
        Dim temp_ubb_code, temp_cust_code, temp_cust_start, arrcustcode, temp_cust_end
        Dim tempurl As String
        temp_cust_code = ubb_temp
        Do While temp_cust_code <> ""
            temp_ubb_code = SearchUBB(temp_cust_code, "[dir=", "]")
            If temp_ubb_code <> "" Then
                arrcustcode = Split(temp_ubb_code, ",")
                If UBound(arrcustcode) = 1 Then
                    If IsNumeric(arrcustcode(0)) And IsNumeric(arrcustcode(1)) Then
                    Else
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
                Call Randomize
                tempurl = "tempurl" & Int(Rnd() * 100000)
                temp_cust_start = "<object classid=clsid:166B1BCA-3F9C-11CF-8075-444553540000 codebase=http://download.macromedia.com/pub/shockwave/cabs/director/sw.cab#version=7,0,2,0 width=" & arrcustcode(0) & " height=" & arrcustcode(1) & "><param name=src value='" & tempurl & "'><embed src='" & tempurl & "' pluginspage=http://www.macromedia.com/shockwave/download/ width=" & arrcustcode(0) & " height=" & arrcustcode(1) & "></embed></object>"
                temp_cust_start = MsUBB(temp_cust_start)
                temp_cust_end = SearchUBB(temp_cust_code, "[dir=" & temp_ubb_code & "]", "[/dir]")
                If temp_cust_end <> "" Then
                    temp_cust_code = Replace(temp_cust_code, "[dir=" & temp_ubb_code & "]" & temp_cust_end & "[/dir]", temp_cust_start, 1, 1, vbTextCompare)
                    temp_cust_code = Replace(temp_cust_code, tempurl, UrlAttr(MsUBB(temp_cust_end)), 1, -1, vbTextCompare)
                Else
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop
        UBB_dir = temp_cust_code
    End Function

    ''' <summary>
    ''' Returns the text between the first StartTxt and the next EndTxt after it, or "" if either is
    ''' missing. For "a[b]x[/b]" with "[b]" and "[/b]", StartPos is 2, EndPos is 6 and the result is
    ''' "x".
    ''' </summary>
    Public Shared Function SearchUBB(ByVal Txt As String, ByVal StartTxt As String, ByVal EndTxt As String)
        Dim Code, ReStr, StartPos, EndPos
        Code = Txt
        StartPos = 1
        ' An empty body keeps the loop going from just past that start tag. "[b][/b][b]y[/b]"
        ' skips the empty pair and returns "y", so callers never get an empty body.
        Do While ReStr = ""
            ReStr = ""
            StartPos = InStr(StartPos, Code, StartTxt, vbTextCompare)
            If StartPos = 0 Then
                Exit Do
            End If
            ' The end search starts at the start tag itself, not after it. So EndTxt must not
            ' occur inside StartTxt before its end, or the length passed to Mid would be negative.
            EndPos = InStr(StartPos, Code, EndTxt, vbTextCompare)
            If EndPos = 0 Then
                Exit Do
            End If
            StartPos = StartPos + Len(StartTxt)
            ReStr = Mid(Code, StartPos, EndPos - StartPos)
        Loop
        SearchUBB = ReStr
    End Function

    ''' <summary>
    ''' Puts the character with code 176 after each "[" and "/" and before each "]". "[b]" then no
    ''' longer matches any tag search, and the text is unchanged except for these markers.
    ''' </summary>
    Public Shared Function MsUBB(ByVal text As String)
        Dim strHTMLCode
        strHTMLCode = text
        strHTMLCode = strHTMLCode.Replace("[", "[" & Chr(176))
        strHTMLCode = strHTMLCode.Replace("]", Chr(176) & "]")
        strHTMLCode = strHTMLCode.Replace("/", "/" & Chr(176))
        MsUBB = strHTMLCode
    End Function

    ''' <summary>
    ''' Removes the markers in the same three forms MsUBB adds. FormatStr calls it last, so
    ''' protected text goes back to its plain brackets and slashes.
    ''' </summary>
    Public Shared Function UnMsUBB(ByVal text As String)
        Dim strHTMLCode
        strHTMLCode = text
        strHTMLCode = strHTMLCode.Replace("[" & Chr(176), "[")
        strHTMLCode = strHTMLCode.Replace(Chr(176) & "]", "]")
        strHTMLCode = strHTMLCode.Replace("/" & Chr(176), "/")
        UnMsUBB = strHTMLCode
    End Function
End Class
