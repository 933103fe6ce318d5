' Converts text between HTML and plain forms. One group of methods passes straight to
' System.Web.HttpUtility for entity and URL encoding. An older group does replace-based work on
' entities, line breaks and tags, and a last group converts between strings and byte arrays one
' character per byte. HTMLToPlainTextF chains the older helpers: it drops the head, turns "<br />"
' into line breaks, strips style sections and tags, decodes entities, runs HTMLConstToCharF and
' collapses doubled line endings. Several methods catch exceptions, pass them to cLog.AddAction
' and return what they had so far.
Imports CrLf = LibLorbeto.Compat.modCompatGlobals
Imports LibLorbeto.Compat.CompatStd
Imports LibLorbeto.Globals
Imports System.Text

Public Class clsHTML
    Public Sub New()

    End Sub

#Region "REAL DECODER/ENCODER STUFF"
    Public Function HtmlDecode(ByVal StringToDecode As String) As String
        Return System.Web.HttpUtility.HtmlDecode(StringToDecode)
    End Function

    Public Function HtmlEncode(ByVal StringToEncode As String) As String
        Return System.Web.HttpUtility.HtmlEncode(StringToEncode)
    End Function

    Public Function UrlDecode(ByVal StringToDecode As String) As String
        Return System.Web.HttpUtility.UrlDecode(StringToDecode)
    End Function

    ''' <summary>
    ''' HttpUtility.UrlEncode writes a space as "+" and percent-encodes reserved characters, so "a
    ''' b&amp;c" becomes "a+b%26c".
    ''' </summary>
    Public Function UrlEncode(ByVal StringToEncode As String) As String
        Return System.Web.HttpUtility.UrlEncode(StringToEncode)
    End Function

#End Region

#Region "CRUDE OLD HTML/TEXT CONVERTER STUFF"
    Public Function HTMLConstToCharF(ByVal StringToStrip As String) As String
        ' Blank or whitespace-only input returns "" rather than the input.
        If Trim(StringToStrip) = "" Then Return ""

        StringToStrip = Replace(StringToStrip, "&hellip;", "...", , , CompareMethod.Text)
        StringToStrip = Replace(StringToStrip, "&bull;", Chr(149), , , CompareMethod.Text)
        ' Entity names are case-sensitive: &prime; is a single and &Prime; a double prime.
        StringToStrip = Replace(StringToStrip, "&prime;", "'", , , CompareMethod.Binary)
        StringToStrip = Replace(StringToStrip, "&Prime;", ConstPublic.ascii_DblQuote, , , CompareMethod.Binary)

        ' Instr gives a position, and any non-zero position counts as True, so the numeric pass
        ' runs only when "&#" occurs.
        If Instr(StringToStrip, "&#", CompareMethod.Text) Then
            ' These codes are all above 254, so without these lines the generic loop below would
            ' delete them instead of giving a look-alike character.
            StringToStrip = Replace(StringToStrip, "&#8211;", "-", , , CompareMethod.Text)
            StringToStrip = Replace(StringToStrip, "&#8212;", "-", , , CompareMethod.Text)

            StringToStrip = Replace(StringToStrip, "&#8216;", "'", , , CompareMethod.Text)
            StringToStrip = Replace(StringToStrip, "&#8217;", "'", , , CompareMethod.Text)
            StringToStrip = Replace(StringToStrip, "&#8220;", ConstPublic.ascii_DblQuote, , , CompareMethod.Text)
            StringToStrip = Replace(StringToStrip, "&#8221;", ConstPublic.ascii_DblQuote, , , CompareMethod.Text)
            StringToStrip = Replace(StringToStrip, "&#8230;", "...", , , CompareMethod.Text)
            StringToStrip = Replace(StringToStrip, "&#8242;", "'", , , CompareMethod.Text)
            StringToStrip = Replace(StringToStrip, "&#8243;", ConstPublic.ascii_DblQuote, , , CompareMethod.Text)
            StringToStrip = Replace(StringToStrip, "&#8364;", Chr(128), , , CompareMethod.Text)
            StringToStrip = Replace(StringToStrip, "&#8226;", Chr(149), , , CompareMethod.Text)

            Dim iL, Ctr, iCode As Integer
            Dim sCh As String

            Ctr = Instr(StringToStrip, "&#", CompareMethod.Text)
            While Ctr > 0
                ' With no ";" after the "&#", the loop stops and leaves the rest of the text as it
                ' is.
                iL = Instr(Ctr, StringToStrip, ";", CompareMethod.Text)
                If iL > 0 Then
                    ' The code is the text between "&#" and ";": "&#65;" at position 1 has its ";"
                    ' at 5, so Mid takes 2 characters from position 3, giving "65".
                    sCh = Mid(StringToStrip, Ctr + 2, iL - Ctr - 2)
                    ' Only codes 1 to 254 become characters. For example, &#65; gives "A". Hex
                    ' forms such as &#x41; give Val 0 and are removed.
                    If Val(sCh) > 0 And Val(sCh) < 255 Then
                        StringToStrip = Replace(StringToStrip, "&#" & sCh & ";", Chr(CInt(Val(sCh))))
                    Else
                        StringToStrip = Replace(StringToStrip, "&#" & sCh & ";", "")
                    End If
                    ' Every copy of that entity was replaced at once, so the search restarts from
                    ' the beginning for the next one.
                    Ctr = Instr(StringToStrip, "&#", CompareMethod.Text)
                Else
                    Ctr = 0
                End If
            End While
        End If

        Return StringToStrip
    End Function

    Public Function ReplaceCRLFWithBR(ByVal StringToAlter As String) As String
        Try
            'format any text from notepads or other applications
            StringToAlter = Replace(StringToAlter, CrLf.vbCrLf, CrLf.vbCr)
            ' Line endings are first made single CRs so that a CRLF gives one break, not two:
            ' "a{CRLF}b{LF}c" ends as "a<br />{CRLF}b<br />{CRLF}c".
            StringToAlter = Replace(StringToAlter, CrLf.vbLf, CrLf.vbCr)
            StringToAlter = Replace(StringToAlter, CrLf.vbCr, "<br />" & CrLf.vbCrLf)

        Catch exx As Exception
            cLog.AddAction(exx, System.Reflection.MethodBase.GetCurrentMethod)
        End Try

        Return StringToAlter
    End Function

    Public Function TextToHtmlConst(ByVal StringToEncode As String) As String
        Dim sOut As New StringBuilder, sCh As String = ""
        Dim iCode As Integer, i As Integer
        Dim iHighest As Integer = Asc("z")

        ' Nothing gives "" here, while an empty string falls through to an empty result.
        If StringToEncode Is Nothing Then
            Return ""
        Else
            'need case sensitive
            StringToEncode = Replace(StringToEncode, Chr(133), "&hellip;")
            ' Both the single character and three dots become &hellip; before the loop, so "a...b"
            ' gives "a&hellip;b".
            StringToEncode = Replace(StringToEncode, "...", "&hellip;")
            StringToEncode = Replace(StringToEncode, "--", "&mdash;")
            StringToEncode = Replace(StringToEncode, Chr(150), "&ndash;")
            StringToEncode = Replace(StringToEncode, Chr(151), "&mdash;")
            StringToEncode = Replace(StringToEncode, Chr(169), "&copy;")
            ' Only this replacement ignores case, so "(C)" also becomes &copy;.
            StringToEncode = Replace(StringToEncode, "(c)", "&copy;", , , CompareMethod.Text)

            Try
                For i = 0 To StringToEncode.Length - 1
                    sCh = StringToEncode.Chars(i)
                    iCode = AscW(sCh)
                    ' Anything above "z" (122) becomes a numeric code. For example, "{" gives
                    ' "&#123;" and "é" gives "&#233;". The named entities added above use only
                    ' lower characters, so they pass through.
                    If iCode > iHighest Then
                        sOut.Append("&#" & iCode & ";")
                    Else
                        sOut.Append(sCh)
                    End If
                Next
            Catch ex As Exception
                sOut.Append(StringToEncode)
            End Try

            Return sOut.ToString
        End If
    End Function

    Public Function HTMLToPlainTextF(ByVal StringToConvert As String) As String
        ' Whitespace-only input returns "" here too.
        If Trim(StringToConvert) = "" Then Return ""

        Try
            ' Only the text after the first "</head>" is kept, so a title does not end up in the
            ' plain text.
            StringToConvert = TrimHeadTagsF(StringToConvert)
            StringToConvert = ConvertBRF(StringToConvert)
            ' Tags go before entities are decoded, so an escaped angle bracket stays text.
            StringToConvert = StripHTMLF(StringToConvert)
            StringToConvert = HTMLToCharF(StringToConvert)
            StringToConvert = cHTML.HTMLConstToCharF(StringToConvert)

            'get rid of excessive carriage returns and line feeds
            StringToConvert = Replace(StringToConvert, CrLf.vbCr & CrLf.vbCr, CrLf.vbCrLf)
            ' Each pair is replaced in a single pass: four CRs in a row become two CRLF pairs, and
            ' a normal blank line (CRLF CRLF) contains neither pair and stays as it is.
            StringToConvert = Replace(StringToConvert, CrLf.vbLf & CrLf.vbLf, CrLf.vbCrLf)
            Return StringToConvert
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
            ' On failure the text is returned as converted up to that step.
            Return StringToConvert
        End Try
    End Function

    Public Function CalcWordCount(ByVal StringToCount As String) As Integer
        Return cText.Wordcount(StringToCount)
    End Function

    Public Function MyReplaceF(ByVal StringToAlter As String, ByVal Find As String, ByVal ReplaceWith As String, ByVal CaseSensitive As Boolean) As String
        ' CaseSensitive selects a binary compare; otherwise case is ignored.
        Return Replace(StringToAlter, Find, ReplaceWith, , , If(CaseSensitive, CompareMethod.Binary, CompareMethod.Text))
    End Function

    Public Function ConvertBRF(ByVal LoadedString As String) As String
        ' Only the exact "<br />" form, in any case, becomes a line break; "<br>" or "<br/>" is
        ' left for StripHTMLF.
        Return Replace(LoadedString, "<br />", CrLf.vbCrLf, , , CompareMethod.Text)
    End Function

    Public Function StripStyleSectionsF(ByVal StringToAlter As String) As String
        Return cText.StripBetweenTagsF(StringToAlter, "<style", "</style>")
    End Function

    Public Function StripBetweenTagsF(ByVal StringToAlter As String, ByVal TagText As String) As String
        Return cText.StripBetweenTagsF(StringToAlter, cXML.CreateOpenTag(TagText), cXML.CreateCloseTag(TagText))
    End Function

    Public Function StripBetweenTagsF(ByVal StringToAlter As String, ByVal StartTag As String, ByVal EndTag As String) As String
        Return cText.StripBetweenTagsF(StringToAlter, StartTag, EndTag)
    End Function

    Public Function StripHTMLF(ByVal StringToAlter As String) As String
        ' Style sections go first, then a pass with "<" and ">" as the delimiters.
        StringToAlter = StripStyleSectionsF(StringToAlter)
        Return StripBetweenTagsF(StringToAlter, "<", ">")
    End Function

    Public Function HTMLToCharF(ByVal StringToStrip As String) As String
        Return System.Web.HttpUtility.HtmlDecode(StringToStrip)
    End Function

    Public Function CharToHTMLF(ByVal StringToStrip As String) As String
        Return System.Web.HttpUtility.HtmlEncode(StringToStrip)
    End Function

    ''' <summary>
    ''' Same call as HtmlDecode and HTMLToCharF; ConvertCharToHTML likewise matches HtmlEncode and
    ''' CharToHTMLF.
    ''' </summary>
    Public Function ConvertHTMLToChar(ByVal StringToStrip As String) As String
        Return System.Web.HttpUtility.HtmlDecode(StringToStrip)
    End Function

    Public Function ConvertCharToHTML(ByVal StringToStrip As String) As String
        Return System.Web.HttpUtility.HtmlEncode(StringToStrip)
    End Function

    Public Function TrimHeadTagsF(ByVal LoadedString As String) As String
        ' The match ignores case, and Mid skips the 7 characters of the tag: in
        ' "<head>x</head>body" the tag starts at 8, so the text from 15 on, "body", is kept.
        Dim iPos As Integer = Instr(1, LoadedString, "</head>", CompareMethod.Text)
        If iPos > 0 Then LoadedString = Mid(LoadedString, iPos + 7)
        Return LoadedString
    End Function

#End Region

#Region "TEMPORARY FUCTIONS TO SAVE CHANGING TO Web.HttpUtility.* ACROSS ALL APPS FOR NOW"
    Private Function EncodeAngleBrackets(ByVal StringToEncode As String) As String
        'should be required for JS, instead of use should move to db MS Access,
        'until then these two functions should not be used as they are not effective.
        If StringToEncode Is Nothing Then
            Return ""
        Else
            ''maybe more... whole reason stupid MS sql server has to be used in many bespoke apps
            ''Actually this has just highlighted MS Access will not allow '<' or '>' this should clear these , < & >  OK then, WHAT ABOUT ', OR "
            ''what about & as "look for"&pixels have '"+ ....  BAD IE Leaves " Problem
            Return StringToEncode.Replace("<", "&l*t;").Replace(">", "&g*t;")
        End If
    End Function

    Private Function DecodeAngleBrackets(ByVal StringToDecode As String) As String
        'should be required only for JS, instead of use should move to db MS Access,
        'until then these two functions should not be used as they are not effective.
        If StringToDecode Is Nothing Then
            Return ""
        Else
            Return StringToDecode.Replace("&l*t;", "<").Replace("&g*t;", ">")
        End If
    End Function
#End Region

#Region "BYTE/STRING CONVERTERS"
    ''' <summary>
    ''' Reads bytes until the first zero byte, so an array of three bytes with a zero second gives
    ''' one character. Each byte goes through Chr, and the result is trimmed. A Nothing array is
    ''' caught and logged, giving "".
    ''' </summary>
    Public Function ByteArrayToString(ByRef ByteArray() As Byte) As String
        Dim StringFromByte As String = ""

        Try
            Dim iByte As Integer
            Dim bCh As Byte
            Dim sbText As New System.Text.StringBuilder

            For iByte = 0 To ByteArray.Length - 1
                bCh = ByteArray(iByte)

                If bCh > 0 Then
                    sbText.Append(Chr(bCh))
                Else
                    Exit For
                End If
            Next

            StringFromByte = sbText.ToString.Trim
        Catch exx As Exception
            cLog.AddAction(exx, System.Reflection.MethodBase.GetCurrentMethod)
        End Try

        Return StringFromByte
    End Function

    Public Function StringToByteArray(ByVal strText As String) As Byte()
        Dim byteBuffer() As Byte = Nothing

        ' Nothing or an empty string returns Nothing, not an empty array.
        If strText IsNot Nothing AndAlso strText.Length <> 0 Then
            Try
                'convert to byte Stream 
                Dim iChar As Integer
                Dim iCharArr() As Byte = New Byte(strText.Length - 1) {}

                For iChar = 0 To strText.Length - 1
                    ' A character whose Asc code falls outside 0 to 255 makes CByte throw; the
                    ' exception is logged and Nothing is returned.
                    iCharArr(iChar) = CByte(Asc(strText.Chars(iChar)))
                Next

                byteBuffer = (CType(iCharArr, Byte()))
            Catch exx As Exception
                cLog.AddAction(exx, System.Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If

        Return byteBuffer
    End Function


#End Region

End Class
