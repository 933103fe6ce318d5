' Converts text between the program's bracketed markup ([b], [i], [u], [s], [c]/[l]/[r], [hN],
' [pb]), RTF, HTML and plain text. MarkupToRTF fills an RTF header template with the font, builds
' an RTF body from the markup with a text-to-RTF converter, and then rewrites markup tags, special
' characters and paragraph spacing into RTF control words. RTF-to-markup and RTF-to-HTML both go
' through StripRichTextFormat; the HTML path then passes the markup to MarkupToHTMLExport, which
' escapes brackets, balances tags per paragraph, maps tags and encodes characters above 122 as
' entities. HTMLToMarkupNew goes the other way: it decodes entities, maps known tags and paragraph
' alignment to markup, and strips the remaining HTML. A second class rewrites third-person wording
' to first person with ordered, case-sensitive replacements.
Imports System.Text.RegularExpressions

Imports LibLorbeto.ConstPublic
Imports RTB = LibLorbeto.RTB

Imports LibLorbeto.VALRIRA

Imports LibLorbeto.Globals
Imports LibLorbeto.Compat

''' <summary>
''' Me is passed into module routines such as StripRichTextFormat, MarkupFontToRTF and
''' ReplaceMarkupTags, so those routines can reach this instance's public fields, including the
''' formatting flags below.
''' </summary>
Public Class clsRTF

    Public DebugPath As String = ""
    ''' <summary>
    ''' Cleared at the start of each MarkupToHTMLExport call and filled with the messages of
    ''' exceptions caught there, so after a call it holds only that call's errors.
    ''' </summary>
    Public cErrors As New clsCollection(Of String)


    ''' <summary>
    ''' Every new instance replaces the global RTF_Handler with the pass-through handler,
    ''' overwriting whatever handler was set before.
    ''' </summary>
    Public Sub New()
        Globals.RTF_Handler = New clsRtfDummyHandler
    End Sub

    Public Function RTFToMarkup(strRTF As String) As String
        ' Empty or Nothing input returns an empty string before the stripper runs; formatting is
        ' always preserved on this path.
        If String.IsNullOrEmpty(strRTF) Then Return ""
        Try
            Return StripRichTextFormat(Me, strRTF, True)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function MarkupToText(strMarkup As String) As String
        strMarkup = StripMarkupFormatting(strMarkup)
        Return strMarkup
    End Function

    Public Function MarkupToRTF(strMarkup As String) As String
        ' Uses a 12-point font and the full header, which includes \fcharset0 in the font table.
        Return MarkupToRTF(strMarkup, New RTB.Font("Times New Roman", 12), False)
    End Function

    Public Function MarkupToRTF(strMarkup As String, Font As RTB.Font,
                MinimalHeader As Boolean) As String
        Dim strFirstPass As String 'First pass at converting.
        Dim UsedDanglRoutine As Boolean
        Try
            Dim strFontName = Font.Name
            Dim sngFontSize = Font.Size
            ' Read from settings with a default of 40; SetParaSpacing applies it at the end in
            ' place of the template's \sa70.
            Dim ParaSpacing = CInt(cSettings.sGet("EditorParaSpacing", 40))

            DebugSave(strMarkup, "X1_InitialMarkup.txt")

            '20170713 Moving linebreaks from before the [/i] to after it.
            strMarkup = Replace(strMarkup, vbLf & "[/i]", "[/i]" & vbLf)

            '20171021 Remove adjacent left-alignment tags.
            strMarkup = Replace(strMarkup, "[/l][l]", "")

            DebugSave(strMarkup, "X1b_ModifiedMarkup.txt")

            Dim strNewRTF As String
            ' The two templates differ only in the \fcharset0 after \fnil. $FONTNAME$, $FONTSIZE$
            ' and $TEXTHERE$ are placeholders that are filled in below.
            If MinimalHeader Then
                strNewRTF =
                    "{\rtf1\ansi\deff0\nouicompat{\fonttbl{\f0\fnil $FONTNAME$;}}" _
                  & "{\*\generator yWriter}\viewkind4\uc1 " _
                  & "\pard\sa70\sl240\slmult1\f0\fs$FONTSIZE$\lang9 " _
                  & "$TEXTHERE$}"
            Else
                strNewRTF =
                    "{\rtf1\ansi\deff0\nouicompat{\fonttbl{\f0\fnil$FCHARSET$ $FONTNAME$;}}" _
                  & "{\*\generator yWriter}\viewkind4\uc1 " _
                  & "\pard\sa70\sl240\slmult1\f0\fs$FONTSIZE$\lang9 " _
                  & "$TEXTHERE$}"
                strNewRTF = Replace(strNewRTF, "$FCHARSET$", "\fcharset0")
            End If

            'Replace anything.
            strNewRTF = Replace(strNewRTF, "$FONTNAME$", strFontName, 1, -1, CompareMethod.Text)
            'XPress - font size is double.
            strNewRTF = Replace(strNewRTF, "$FONTSIZE$", sngFontSize * 2, 1, -1, CompareMethod.Text)

            ' At this point the header already holds the font name and \fs set to twice the point
            ' size, because RTF counts font size in half-points: 12 points gives \fs24.
            Dim DanglText As String 'For testing purposes.
            Dim NewText As String 'For testing purposes.

            ' Both converters run on the same markup. When they agree the shared result is kept;
            ' when they differ, this one is used. Either way, strFirstPass ends up equal to
            ' DanglText.
            DanglText = TextConverter.RTF.TextToRtf.ConvertPlainTextToRtf(strMarkup)

            strFirstPass = modRTFSubs.PlainTextToRTF(Globals.cRTF, strMarkup)
            NewText = strFirstPass

            If DanglText <> NewText Then
                UsedDanglRoutine = True
            End If

            If UsedDanglRoutine = True Then
                strFirstPass = DanglText
                cLog.AddDebug("Forced to use Dangl conversion since plain text to rtf did not " _
                            & "match the results.")
            Else
                strFirstPass = NewText
            End If

            DebugSave(strFirstPass, "X2a_Rtf_Text.txt")

            'Now replace beginning.
            strFirstPass = Replace(strFirstPass, "{\rtf1", "", 1, 1, CompareMethod.Binary)
            ' After the first "{\rtf1" is removed, the last character, the converter's closing
            ' brace, is dropped so that the body can sit inside the template, whose own final
            ' brace closes the group.
            strFirstPass = Left(strFirstPass, Len(strFirstPass) - 1)

            'Now need to work out what needs to go inbetween these strings.
            'Add in the 'bold' & 'italic' formatting.
            strNewRTF = Replace(strNewRTF, "$TEXTHERE$", strFirstPass)
            ' With an empty body, the template is returned with only its font name and size filled
            ' in, and none of the tag rewriting below runs.
            If strFirstPass.Length > 0 Then

                DebugSave(strNewRTF, "X2b_First Conversion.txt")

                ' Each call rewrites one markup tag pair into RTF control words. Underline and
                ' strike pass their own opening and closing words; bold and italic use the
                ' defaults of MarkupFontToRTF.
                strNewRTF = MarkupFontToRTF(Me, strNewRTF, "b")
                strNewRTF = MarkupFontToRTF(Me, strNewRTF, "i")
                strNewRTF = MarkupFontToRTF(Me, strNewRTF, "u", "ul", "ulnone")
                strNewRTF = MarkupFontToRTF(Me, strNewRTF, "s", "strike")

                '20170713 Add in highlighting.
                strNewRTF = MarkupHighlightToRTF(Me, strNewRTF)
                DebugSave(strNewRTF, "X3_After_Highlight.txt")

                strNewRTF = MarkupAlignmentToRTF(Me, strNewRTF)
                DebugSave(strNewRTF, "X4_After_Alignment.txt")

                ' Each special character becomes a control word followed by "\ ", and the next
                ' steps decide the delimiter from what follows.
                strNewRTF = Replace(strNewRTF, unicode_FancyLeftQuote, "\lquote\ ")
                strNewRTF = Replace(strNewRTF, unicode_FancyRightQuote, "\rquote\ ")
                strNewRTF = Replace(strNewRTF, unicode_FancyLeftQuoteDbl, "\ldblquote\ ")
                strNewRTF = Replace(strNewRTF, unicode_FancyRightQuoteDbl, "\rdblquote\ ")

                strNewRTF = Replace(strNewRTF, unicode_Bullet, "\bullet\ ")
                strNewRTF = Replace(strNewRTF, unicode_NBSP, "\~\ ")
                strNewRTF = Replace(strNewRTF, unicode_NDash, "\endash\ ")
                strNewRTF = Replace(strNewRTF, unicode_MDash, "\emdash\ ")

                ' The "\ " marker is collapsed here. A bullet followed by \par gives "\bullet\
                ' \par", which becomes "\bullet\par". A bullet followed by x gives "\bullet\ x",
                ' which becomes "\bullet x", so that the space serves as the delimiter.
                strNewRTF = Replace(strNewRTF, "\ \", "\")
                strNewRTF = Replace(strNewRTF, "\ ", " ")
                ' \~ is a control symbol and takes no delimiter, so a following space would print
                ' as text; the space is removed. The next line likewise drops the space between
                ' \par and a directly following control word.
                strNewRTF = Regex.Replace(strNewRTF, "\\~ ", "\~")
                strNewRTF = Regex.Replace(strNewRTF, "\\par \\", "\par\")

                DebugSave(strNewRTF, "X6_After_Slash_Replace.txt")
                ' A page-break marker becomes a paragraph reset, a page break, widow control and a
                ' new paragraph.
                strNewRTF = Replace(strNewRTF, "[pb]", "\pard \page \widowctrl \par")

                ' Runs after the named replacements, so quotes, bullets, dashes and no-break
                ' spaces have already become control words before EncodeUnicode sees the text.
                strNewRTF = EncodeUnicode(Me, strNewRTF)

                DebugSave(strNewRTF, "X7_After_Unicode.txt")

                ' With the default setting, "\sa70\sl240" in the header becomes "\sa40\sl240".
                strNewRTF = SetParaSpacing(strNewRTF, ParaSpacing)

                ' Drops a space left before the closing brace: "text }" becomes "text}".
                If strNewRTF.EndsWith(" }") Then
                    strNewRTF = strNewRTF.Substring(0, strNewRTF.Length - 2) & "}"
                End If

            End If

            DebugSave(strNewRTF, "X8_Complete.txt")
            DebugSave(strNewRTF, "X8_Complete.rtf")
            Return strNewRTF

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub DebugSave(strOutput As String, Filename As String)
    End Sub

    ''' <summary>
    ''' Replaces every "\sa" plus digits that is followed by a backslash, anywhere in the document
    ''' and not only in the header. A value such as "\sa70 " that is followed by a space does not
    ''' match and stays unchanged.
    ''' </summary>
    Public Function SetParaSpacing(strRTF As String, ParaSpacing As Integer) As String
        'Replace Paragraph spacing.
        Dim re As New Regex("\\sa[0-9]+\\")
        Dim sa As String = ParaSpacing.ToString
        strRTF = re.Replace(strRTF, "\sa" & sa & "\")
        Return strRTF
    End Function

    ''' <summary>
    ''' There is no empty-input shortcut here, so empty input goes straight to StripRichTextFormat.
    ''' PreserveFormatting is passed through unchanged.
    ''' </summary>
    Public Function RtfToPlainText(strRTF As String, PreserveFormatting As Boolean) As String 'Output Markup.
        'Returns Markup.
        Try
            Return StripRichTextFormat(Me, strRTF, PreserveFormatting)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Errors inside MarkupToHTMLExport are caught and logged there, so this can return partial
    ''' HTML. Errors raised while converting the RTF to markup propagate to the caller.
    ''' </summary>
    Public Function RtfToHTMLExport(RTF As String, IgnoreDocFont As Boolean) As String
        Dim strHTML As String = ""
        Try
            Dim strMarkup As String = RTFToMarkup(RTF)
            strHTML = MarkupToHTMLExport(strMarkup, IgnoreDocFont)
        Catch ex As Exception
            Throw ex
        End Try
        Return strHTML
    End Function

    Private mvarReplaceCount As Integer
    Public ReadOnly Property ReplaceCount() As Integer
        Get
            Return mvarReplaceCount
        End Get
    End Property

    Public colDoNotMatch As New clsCollection(Of String)

    ''' <summary>
    ''' Formatting open at the current point of an RTF conversion (StripRichTextFormat).
    ''' </summary>
    Public lBold, lItalic, lUnderline, lStrikeThru As Boolean
    Public lAlignLeft, lAlignCenter, lAlignRight As Boolean

    Public Function HTMLToMarkupNew(strHTML As String) As String
        Dim strBody As String
        ' When both body tags are present, only the text between them is converted; otherwise the
        ' whole input is used.
        If strHTML.IndexOf("<body>", IgnoreCase) >= 0 _
                        And strHTML.IndexOf("</body>", IgnoreCase) >= 0 Then
            strBody = cXML.ExtractBetweenTags(strHTML, "<body>", "</body>")
        Else
            strBody = strHTML
        End If

        ' A line break in the source is only white space, so wrapped text stays one paragraph.
        strBody = Replace(strBody, vbCr, "")
        strBody = Replace(strBody, vbLf, " ")

        'Fresh approach.
        'Decode.
        Dim strDecoded As String = System.Web.HttpUtility.HtmlDecode(strBody)

        'Now start replacing.
        strDecoded = ConvertKnownHTMLTagsToMarkup(strDecoded)

        'Check for <p style attributes.
        'If they exist, split, and process each item.
        Dim Paras() As String = Split(strDecoded, "</p>", False)

        ' Decoding runs before tag mapping, so an escaped "&lt;b&gt;" becomes "<b>" and then turns
        ' into [b]. Only pieces that start exactly with "<p style" (ignoring case) get alignment
        ' handling; a piece with leading text or spaces is skipped.
        Dim Para As String
        For I As Integer = 0 To Paras.Length - 1
            Para = Paras(I)
            If Para.StartsWith("<p style", System.StringComparison.InvariantCultureIgnoreCase) Then
                'This paragraph has a style applied.
                Para = HTMAlignConvert(Para, "center", "c")
                Para = HTMAlignConvert(Para, "left", "l")
                Para = HTMAlignConvert(Para, "right", "r")
                Paras(I) = Para
            End If
        Next
        ' Joining with CRLF turns each former paragraph end into a line break.
        strDecoded = Join(Paras, vbCrLf)

        ' Matches "<br>" in any case, but not forms such as "<br/>".
        strDecoded = Replace(strDecoded, "<br>", vbCrLf, 1, -1, CompareMethod.Text)

        strDecoded = cHTML.StripHTMLF(strDecoded)

        'Remove leading tabs/spaces etc.
        strDecoded = cText.EatJunkFromBothEnds(strDecoded)

        'Final cleanup - remove double breaks.
        While strDecoded.Contains(vbCrLf & vbCrLf) = True
            ' Repeats until none remain, so three consecutive breaks collapse to one.
            strDecoded = Replace(strDecoded, vbCrLf & vbCrLf, vbCrLf)
        End While

        Return strDecoded
    End Function


    ''' <summary>
    ''' Matches only exact, lowercase, attribute-free tags; "&lt;B&gt;" or "&lt;b class=...&gt;" are
    ''' left for the later HTML strip. &lt;mark&gt; maps to heading-level 1 markup.
    ''' </summary>
    Public Function ConvertKnownHTMLTagsToMarkup(strDecoded As String) As String
        Try
            strDecoded = Replace(strDecoded, "<i>", "[i]")
            strDecoded = Replace(strDecoded, "</i>", "[/i]")
            strDecoded = Replace(strDecoded, "<em>", "[i]")
            strDecoded = Replace(strDecoded, "</em>", "[/i]")
            strDecoded = Replace(strDecoded, "<b>", "[b]")
            strDecoded = Replace(strDecoded, "</b>", "[/b]")
            strDecoded = Replace(strDecoded, "<strong>", "[b]")
            strDecoded = Replace(strDecoded, "</strong>", "[/b]")
            strDecoded = Replace(strDecoded, "<u>", "[u]")
            strDecoded = Replace(strDecoded, "</u>", "[/u]")
            strDecoded = Replace(strDecoded, "<s>", "[s]")
            strDecoded = Replace(strDecoded, "</s>", "[/s]")
            strDecoded = Replace(strDecoded, "<strike>", "[s]")
            strDecoded = Replace(strDecoded, "</strike>", "[/s]")
            strDecoded = Replace(strDecoded, "<del>", "[s]")
            strDecoded = Replace(strDecoded, "</del>", "[/s]")

            '20180502 Experiment with highlighting HTML.
            strDecoded = Replace(strDecoded, "<mark>", "[h1]")
            strDecoded = Replace(strDecoded, "</mark>", "[/h1]")


            ' A Nothing result is returned as an empty string, both normally and after an error.
            Return If(strDecoded, "")
        Catch ex As Exception
            Return If(strDecoded, "")
        End Try
    End Function

    ''' <summary>
    ''' Example: '&lt;p style="text-align:center;"&gt;Hi' becomes '&lt;p
    ''' style="&gt;[c]&lt;;"&gt;Hi[/c]'. The markup letter now sits between two angle-bracket pairs
    ''' instead of inside an attribute. Only the first match is replaced, and the closing tag goes
    ''' at the end of the piece. "text-align: center" with a space does not match.
    ''' </summary>
    Private Function HTMAlignConvert(strHTM As String, HTMFormatting As String,
                MarkupLetter As String) As String
        If strHTM.IndexOf("text-align:" & HTMFormatting, IgnoreCase) >= 0 Then
            'p style="text-align:center;">
            strHTM = cText.ReplaceFirst(strHTM, "text-align:" & HTMFormatting, ">[" & MarkupLetter & "]<")
            strHTM = strHTM & "[/" & MarkupLetter & "]"
        End If
        Return strHTM

    End Function

    Public Function MarkupToHTMLExport(strMarkup As String, IgnoreDocFont As Boolean) As String
        Dim strHTML As String = ""
        Dim HtmlPassThrough As Boolean
        'Converts my markup tags for i, u etc to their <b> <i> equivalents.
        If strMarkup.Length = 0 Then Return ""

        cErrors.Clear()

        Try

            Dim NonAsciiFound As Boolean = False

            ' There are three branches. Input containing <html> has that marker removed and its
            ' markup keywords stripped, and it skips paragraph wrapping. Input containing <tex>
            ' yields an empty string. All other input is converted in full below.
            If strMarkup.IndexOf("<html>", IgnoreCase) >= 0 Then
                strHTML = Replace(strMarkup, "<html>", "", 1, -1, CompareMethod.Text)
                strHTML = StripMarkupFormatting(strHTML)
                HtmlPassThrough = True
            ElseIf strMarkup.IndexOf("<tex>", IgnoreCase) >= 0 Then
                strHTML = ""
            Else

                ' These run before angle brackets are escaped, while the marker pairs still
                ' contain literal < and >.
                strMarkup = cText.StripBetweenTagsF(strMarkup, "<TEX", "/TEX>")
                strMarkup = cText.StripBetweenTagsF(strMarkup, "<RTF", "/RTF>")
                strMarkup = cText.StripBetweenTagsF(strMarkup, "<rtfimg", "/rtfimg>")
                strMarkup = cText.StripBetweenTagsF(strMarkup, "<rtfurl", "/rtfurl>")

                Dim ascii_FancyLeftQuote As String = ConstPublic.ascii_FancyLeftQuote
                Dim ascii_FancyRightQuote As String = ConstPublic.ascii_FancyRightQuote
                Dim ascii_FancyLeftQuoteDbl As String = ConstPublic.ascii_FancyLeftQuoteDbl
                Dim ascii_FancyRightQuoteDbl As String = ConstPublic.ascii_FancyRightQuoteDbl
                Dim unicode_NBSP As String = ConstPublic.unicode_NBSP

                Dim strChar As String
                ' Threshold 122 is the code of "z"; any character above it is turned into an
                ' entity.
                Dim lngChar As Integer = Asc("z")
                Dim uFix As New Regex("\\u\d+")
                Dim DefaultFont = New RTB.Font("Arial", 10)

                Try

                    '-----------------------------------------------
                    'First pass at no formatting tags.
                    '-----------------------------------------------

                    strHTML = strMarkup
                    'Remove heading tags.
                    strHTML = Regex.Replace(strHTML, "\[h[0-9]+\]", "")
                    ' Heading and highlight markup is dropped entirely: "[h1]x[/h1]" becomes "x".
                    strHTML = Regex.Replace(strHTML, "\[\/h[0-9]+\]", "")

                    ' Literal brackets in the text are escaped before the markup tags are turned
                    ' into HTML, so text brackets show as characters while the tags added
                    ' afterwards stay real.
                    strHTML = Replace(strHTML, "<", "&lt;")
                    strHTML = Replace(strHTML, ">", "&gt;")

                    ' Balancing each paragraph before tag conversion ensures every exported
                    ' paragraph closes the tags it opens.
                    strHTML = FixSentenceTags("[i]", "[/i]", strHTML)

                    strHTML = FixSentenceTags("[b]", "[/b]", strHTML)

                    strHTML = FixSentenceTags("[u]", "[/u]", strHTML)

                    strHTML = FixSentenceTags("[s]", "[/s]", strHTML)

                    'Now replace <; should be unilateral...
                    strHTML = ReplaceMarkupTags(Me, strHTML, "i", "i")
                    ' Markup [s] becomes <del>, which matches the import side, where <s>, <strike>
                    ' and <del> all map to [s].
                    strHTML = ReplaceMarkupTags(Me, strHTML, "b", "b")
                    strHTML = ReplaceMarkupTags(Me, strHTML, "u", "u")
                    strHTML = ReplaceMarkupTags(Me, strHTML, "s", "del")

                    'Just because the last ones appear to silly.
                    strHTML = ReplaceMarkupTags(Me, strHTML, "c", "p align='center'", "p")
                    ' Alignment tags open a paragraph with an align attribute and close with a
                    ' plain </p>.
                    strHTML = ReplaceMarkupTags(Me, strHTML, "l", "p align='left'", "p")
                    strHTML = ReplaceMarkupTags(Me, strHTML, "r", "p align='right'", "p")

                    '20141018 Do these last so other tags aren't stripped.
                    strHTML = Replace(strHTML, ascii_FancyLeftQuote, "&lsquo;")
                    strHTML = Replace(strHTML, ascii_FancyLeftQuoteDbl, "&ldquo;")

                    strHTML = Replace(strHTML, ascii_FancyRightQuote, "&rsquo;")
                    strHTML = Replace(strHTML, ascii_FancyRightQuoteDbl, "&rdquo;")

                    strHTML = Replace(strHTML, unicode_NBSP, "&nbsp;")

                    '%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%
                    'Now see if there are any numbers > 122.
                    Dim lngChar1 As Integer
                    Dim I As Integer
                    Dim blnFilesIgnored As Boolean = False
                    Dim blnRepeat As Boolean = False
                    ' Each pass finds the first character above 122 ("z"), replaces every
                    ' occurrence with a decimal entity, and restarts because the string has
                    ' changed length. For example, é becomes &#233;. The entity characters are all
                    ' 122 or below, so the loop ends once none remain. {, |, } and ~ are above 122
                    ' and are encoded too.
                    Do
                        blnRepeat = False
                        ' Each pass rescans from index 0, so text with n distinct characters above
                        ' 122 takes n+1 passes.
                        For I = 0 To strHTML.Length - 1
                            strChar = strHTML.Substring(I, 1)
                            Try
                                lngChar1 = AscW(strChar)
                                If lngChar1 > lngChar Then

                                    NonAsciiFound = True

                                    strHTML = strHTML.Replace(strChar, "&#" & lngChar1 & ";")

                                    blnRepeat = True
                                    Exit For

                                End If


                            Catch ex As Exception
                                ' A failure on one character is logged and the scan moves on to
                                ' the next index.
                                cErrors.Add(ex.Message, "", Nothing, Nothing)
                                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
                            End Try
                        Next

                        If blnRepeat = False Then
                            Exit Do
                        End If

                    Loop While blnRepeat = True

                Catch ex As Exception
                    ' A failure in the whole first pass is logged, and strHTML keeps whatever it
                    ' held at that point.
                    cErrors.Add(ex.Message, "", Nothing, Nothing)
                    cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
                End Try
                '-----------------------------------------------
            End If

            If HtmlPassThrough = False Then
                ' Every line becomes a paragraph: "A" CRLF "B" becomes "<p class='Para'>A</p>"
                ' CRLF "<p class='Para'>B</p>". CRLF is normalised to LF first, so each break is
                ' counted once.
                strHTML = "<p class='Para'>" & strHTML
                strHTML = Replace(strHTML, vbCrLf, vbLf)
                strHTML = Replace(strHTML, vbLf, "</p>" & vbCrLf & "<p class='Para'>")
                'Tidy up
                strHTML = strHTML & "</p>"
                strHTML = Replace(strHTML, "</p>" & vbCrLf & "<p Class='Para'></i></p>", "</i></p>" & vbCrLf)
            End If

            '*****************************************************************************************
            'Other replaces.
            strHTML = Replace(strHTML, Chr(133), "&hellip;")
            ' These apply in every branch, including pass-through HTML, so a literal "--" or "(c)"
            ' anywhere becomes an entity, even inside an HTML comment.
            strHTML = Replace(strHTML, "...", "&hellip;")
            strHTML = Replace(strHTML, "--", "&mdash;")
            strHTML = Replace(strHTML, Chr(151), "&mdash;")
            strHTML = Replace(strHTML, Chr(169), "&copy;")
            strHTML = Replace(strHTML, "(c)", "&copy;", 1, -1, CompareMethod.Text)

            ' In the plain-markup branch the loop has already encoded every character above 122,
            ' so this mainly affects pass-through and <tex> input. Chr maps through the system
            ' code page. The format pads to four digits, so 233 becomes "&#0233;".
            If NonAsciiFound = False Then
                Dim intChar As Integer
                For intChar = 161 To 255
                    If strHTML.Contains(Chr(intChar)) Then
                        strHTML = strHTML.Replace(Chr(intChar), "&#" & Format(intChar, "0000") & ";")
                    End If
                Next
            End If

            'Ok, there's a start of sentence problem that I'm ignoring in the editor.
            'It only shows on export.  This is because I always wind the formatting
            'Back to the start of the sentence when editing, to make sure formatting
            'Is always applied to a 'whole sentence.  Going backwards, it shows
            'That a sentence has 2 ends vs one start, and leaves formatting unclosed.
            'I can't fathom a catch that doesn't look lame for the ebooks, so I'm going
            'to filter it out here.

            If InstrRev(strHTML, "<i>", -1, CompareMethod.Binary) > InstrRev(strHTML, "</i>", -1, CompareMethod.Binary) Then
                ' Runs only when the last "<i>" comes after the last "</i>". It then removes bold,
                ' underline and italic openers that sit directly before a paragraph close:
                ' "text<i></p>" becomes "text</p>".
                strHTML = Replace(strHTML, "<b></p>", "</p>")
                strHTML = Replace(strHTML, "<u></p>", "</p>")
                strHTML = Replace(strHTML, "<i></p>", "</p>")
            End If


        Catch ex As Exception
            ' Errors are logged, and the HTML built so far is returned rather than thrown.
            cErrors.Add(ex.Message, "", Nothing, Nothing)
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try

        Return strHTML

    End Function

    ''' <summary>
    ''' Works line by line, counting tags without regard to case. A line with more openers than
    ''' closers gets the missing closers appended, and the next line gets one opener prepended. For
    ''' example, "[i]A" LF "B[/i]" becomes "[i]A[/i]" LF "[i]B[/i]". A line with more closers than
    ''' openers is left as it is.
    ''' </summary>
    Private Function FixSentenceTags(OpenTag As String,
                CloseTag As String, strMarkup As String) As String
        Try
            Dim OpenCount As Integer
            Dim CloseCount As Integer
            Dim Transfer As Boolean

            'New sub so now don't rely on openings.
            '20140924 Must test that the markup contains an opening tag.
            If strMarkup.Contains(OpenTag) = True Or strMarkup.Contains(CloseTag) = True Then
                Dim Paras() As String = Split(strMarkup, vbLf, False)
                Dim Para As String
                For I = 0 To Paras.Length - 1
                    Para = Paras(I)
                    If Transfer = True Then
                        Para = OpenTag & Para
                    End If
                    OpenCount = cText.CountStringInString(Para, OpenTag, CompareMethod.Text)
                    CloseCount = cText.CountStringInString(Para, CloseTag, CompareMethod.Text)
                    ' Only one opener is carried over even when the difference is larger; the
                    ' carry stops at the first balanced line.
                    If OpenCount > CloseCount Then
                        For J = 1 To OpenCount - CloseCount
                            Para = Para & CloseTag
                        Next
                        Transfer = True
                    Else
                        Transfer = False
                    End If
                    Paras(I) = Para
                Next
                strMarkup = Join(Paras, vbLf)
            End If

            Return strMarkup
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            Throw ex
        End Try
    End Function
    Private MarkupKeywordsInitialised As Boolean = False
    Private colMarkupKeywords As New clsCollection(Of String)
    ''' <summary>
    ''' Loads the keyword list from the resource once per instance, one keyword per CRLF-separated
    ''' line, skipping empty lines. Later calls reuse the collection.
    ''' </summary>
    Private Sub Initialise()
        If MarkupKeywordsInitialised = False Then
            Dim Keywords() As String = Split(My.Resources.MarkupKeywords, vbCrLf, False)
            For Each Keyword As String In Keywords
                If Keyword.Length > 0 Then
                    colMarkupKeywords.Add(Keyword, Keyword, Nothing, Nothing)
                End If
            Next

            MarkupKeywordsInitialised = True
        End If
    End Sub
    ''' <summary>
    ''' Removes each keyword by exact, case-sensitive text anywhere in the string, then removes
    ''' highlighting markup.
    ''' </summary>
    Public Function StripMarkupFormatting(strMarkup As String) As String
        Initialise()
        Dim strNew As String = strMarkup

        For Each Keyword As String In colMarkupKeywords
            strNew = Replace(strNew, Keyword, "")
        Next

        strNew = StripMarkupHighlighting(Me, strNew)

        Return strNew

    End Function


End Class

''' <summary>
''' Returns the RTF unchanged; the clsRTF constructor installs it as the global handler.
''' </summary>
Public Class clsRtfDummyHandler
    Implements IRTF

    Public Function PassThroughRichTextBox(strRTF As String) As String _
        Implements IRTF.PassThroughRichTextBox
        Return strRTF
    End Function

End Class

''''''''''''''''''''''''''''''''''''''''''''''

Public Class clsThirdToFirst
    ''' <summary>
    ''' Replacements run in sequence, each on the result of the previous one. Patterns carry
    ''' surrounding spaces or punctuation so that only whole words match: " him." becomes " me.",
    ''' while "himself" is not touched by " him ". A word at the start of a line or after a quote
    ''' mark is not matched by the space-bounded patterns.
    ''' </summary>
    Public Function ThirdToFirst(strMarkup As String) As String
        Try
            strMarkup = SearchReplace(strMarkup, " his ", " my ", True)
            strMarkup = SearchReplace(strMarkup, " he ", " I ", True)
            strMarkup = SearchReplace(strMarkup, " he'd ", " I'd ", True)
            strMarkup = SearchReplace(strMarkup, "He'd ", "I'd ", True)
            strMarkup = SearchReplace(strMarkup, "He ", "I ", True)
            strMarkup = SearchReplace(strMarkup, "His ", "My ", True)
            strMarkup = SearchReplace(strMarkup, "said Chance", "I said", True)
            strMarkup = SearchReplace(strMarkup, "Luke Chance ", "I ", True)
            strMarkup = SearchReplace(strMarkup, "said Chance", "I said", True)
            strMarkup = SearchReplace(strMarkup, "whispered Chance", "I whispered", True)
            strMarkup = SearchReplace(strMarkup, "groaned Chance", "I groaned", True)
            strMarkup = SearchReplace(strMarkup, "muttered Chance", "I muttered", True)
            strMarkup = SearchReplace(strMarkup, "Chance ", "I ", True)
            strMarkup = SearchReplace(strMarkup, "Luke ", "I ", True)
            strMarkup = SearchReplace(strMarkup, " Chance's ", " my ", True)
            strMarkup = SearchReplace(strMarkup, " his ", " mine ", True)
            strMarkup = SearchReplace(strMarkup, " his.", " mine.", True)
            strMarkup = SearchReplace(strMarkup, " his,", " mine,", True)
            strMarkup = SearchReplace(strMarkup, " himself ", " myself ", True)
            strMarkup = SearchReplace(strMarkup, " himself.", " myself.", True)
            strMarkup = SearchReplace(strMarkup, " himself,", " myself,", True)
            strMarkup = SearchReplace(strMarkup, " him ", " me ", True)
            strMarkup = SearchReplace(strMarkup, " him.", " me.", True)
            strMarkup = SearchReplace(strMarkup, " him,", " me,", True)
            strMarkup = SearchReplace(strMarkup, " themselves ", " ourselves ", True)
            strMarkup = SearchReplace(strMarkup, " themselves.", " ourselves.", True)
            strMarkup = SearchReplace(strMarkup, " themselves,", " ourselves,", True)
            strMarkup = SearchReplace(strMarkup, "Their ", "Our ", True)
            strMarkup = SearchReplace(strMarkup, " their ", " our ", True)
            strMarkup = SearchReplace(strMarkup, " they ", " we ", True)
            strMarkup = SearchReplace(strMarkup, "They ", "We ", True)
            strMarkup = SearchReplace(strMarkup, "They'd ", "We'd ", True)
            strMarkup = SearchReplace(strMarkup, " them ", " us ", True)
            strMarkup = SearchReplace(strMarkup, " them,", " us,", True)
            strMarkup = SearchReplace(strMarkup, " them.", " us.", True)
            strMarkup = SearchReplace(strMarkup, ". He ", ". I ", True)

            Return strMarkup

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' MatchCase True compares by binary value, so case must match exactly; every call in this
    ''' class passes True.
    ''' </summary>
    Private Function SearchReplace(strMarkup As String, strFind As String,
                strReplaceWith As String, MatchCase As Boolean) As String
        If MatchCase = True Then
            strMarkup = Replace(strMarkup, strFind, strReplaceWith, 1, -1, CompareMethod.Binary)
        Else
            strMarkup = Replace(strMarkup, strFind, strReplaceWith, 1, -1, CompareMethod.Text)
        End If
        Return strMarkup
    End Function
End Class
