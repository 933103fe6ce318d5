' Converts RTF text to plain text and can rewrite bold, italic, underline, strike, alignment and
' highlight keywords as bracketed markup such as [b] and [/b]. Init loads three lookup tables from
' resources into module-level collections once, on the first call of StripRichTextFormat.
' StripRichTextFormat walks the input token by token with one regular expression. It keeps a brace
' stack of skip count and ignorable state, and switches the module-wide ISO encoding to the
' current font's code page. ExtractUnicode pairs bytes for double-byte charsets, and open-tag
' state lives on the caller's clsRTF so tags can be closed at the end.
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports LibLorbeto.Compat
Imports LibLorbeto.Globals

Namespace VALRIRA
Public Module modStripRTF

    Private Const DoDebug As Boolean = False

    ''' <summary>
    ''' Encoding used to decode hex-escaped bytes. Init sets it to code page 1252, then each font
    ''' switch replaces it. Being module-wide, the last code page chosen stays in effect for later
    ''' calls until another font switch changes it.
    ''' </summary>
    Private ISO As Encoding
    ''' <summary>
    ''' Set only once all three tables load without an exception, so a failed load is retried on the
    ''' next conversion.
    ''' </summary>
    Private Initialised As Boolean = False
    ''' <summary>
    ''' Keywords whose destination text is dropped, keyed by the keyword itself.
    ''' </summary>
    Private colKeywords As New clsCollection(Of String)
    ''' <summary>
    ''' Maps a keyword name to the replacement text appended in its place.
    ''' </summary>
    Private colSpecialChar As New clsCollection(Of String)
    ''' <summary>
    ''' Keywords that may become markup tags when ConvertFormatting is set.
    ''' </summary>
    Private colFormatting As New clsCollection(Of String)
    ''' <summary>
    ''' Target encoding for converted bytes; each result is decoded straight back into a String with
    ''' GetString.
    ''' </summary>
    Private UTF As Encoding = Encoding.Unicode
    Private UTF8 As Encoding = Encoding.UTF8

    ''' <summary>
    ''' Initialise the globals for RichText Conversion
    ''' </summary>
    Private Sub Init()
        If Not Initialised Then
            Try
                ' If code page 1252 cannot be obtained, ISO stays Nothing and StripRichTextFormat
                ' returns Nothing for every input.
                ISO = Encoding.GetEncoding(1252)
            Catch ex As Exception
                ISO = Nothing
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
            End Try

            Try

                ' Clearing first lets a retry after a partial load start from empty tables.
                colKeywords.Clear()
                colSpecialChar.Clear()
                colFormatting.Clear()

                ' Resource text is split into lines after CRLF is turned into LF, so either line
                ' ending works; empty lines are skipped.
                For Each keyword In CompatStd.Replace(My.Resources.RTFKeywords, vbCrLf, vbLf).Split(vbLf)
                    If keyword.Length > 0 Then
                        If Not colKeywords.Contains(keyword) Then
                            colKeywords.Add(keyword, keyword, Nothing, Nothing)
                        End If

                    End If
                Next

                For Each specialchar In CompatStd.Replace(My.Resources.RTFSpecialChar, vbCrLf, vbLf).Split(vbLf)
                    Dim result() As String
                    If specialchar.Trim.Length > 0 Then
                        ' Each line is a key followed by one to three decimal code units joined
                        ' into the replacement, so a line "x,65,66" maps keyword x to "AB". A line
                        ' with no comma makes result(1) fail, which aborts the whole load.
                        result = specialchar.Split(","c)
                        If result.Length = 4 Then
                            colSpecialChar.Add(ChrW(CInt(result(1))) & ChrW(CInt(result(2))) & ChrW(CInt(result(3))), result(0), Nothing, Nothing)
                        ElseIf result.Length = 3 Then
                            colSpecialChar.Add(ChrW(CInt(result(1))) & ChrW(CInt(result(2))), result(0), Nothing, Nothing)
                        Else
                            colSpecialChar.Add(ChrW(CInt(result(1))), result(0), Nothing, Nothing)
                        End If
                    End If
                Next

                For Each formattingtag In CompatStd.Replace(My.Resources.RTFFormattingTags, vbCrLf, vbLf).Split(vbLf)
                    If formattingtag.Trim.Length > 0 Then
                        ' Unlike keywords, formatting tags are added without a duplicate check.
                        colFormatting.Add(formattingtag, formattingtag, Nothing, Nothing)

                    End If
                Next

                Initialised = True

            Catch ex As Exception
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)

            End Try
        End If
    End Sub


    ''' <summary>
    ''' Strip out RTF cruft from the text: Use CnvRTF to convert an RTF file to plain text. 
    ''' RTF formatting tags will be changed to valid Lorbeto equivalent tags unless ConverFormatting is false.
    ''' </summary>
    Public Function StripRichTextFormat(ByVal cRTF As LibLorbeto.clsRTF, ByVal inputRtf As String, ByVal ConvertFormatting As Boolean) As String
        Dim CurrentCharset As Integer
        Dim CodePage As Integer
        Dim LastEncoding As Integer = -1
        Dim Unicode As Boolean = False

        ' Remove RTF <Style Sheet> data - starts with "{\stylesheet" and ends with a double <cr><lf>
        If Not Initialised Then Init()

        ' Returns Nothing for Nothing input or when Init could not set ISO.
        If inputRtf Is Nothing Then
            Return Nothing
        ElseIf ISO Is Nothing Then
            cLog.AddAction("ISO is not defined in StripRichTextFormat, which indicates an error setting up the codepage.")
            Return Nothing
        End If

        ' Called once with a CRLF and once with an LF terminator, so stylesheet blocks go before
        ' parsing whichever line ending the input uses.
        inputRtf = cXML.StripBetweenTagsF(inputRtf, "{\stylesheet", ";}}" & vbCrLf)
        inputRtf = cXML.StripBetweenTagsF(inputRtf, "{\stylesheet", ";}}" & vbLf)

        Try
            Dim HighlightStack As New Stack(Of Integer) 'used to track highlighting tags
            Dim DoubleByteStack As New Stack(Of Integer) 'used to track current double-byte hex character
            ' Each { pushes the enclosing ucskip and ignorable, and the matching } restores them.
            ' So ignorable, once set inside a group, lasts only until that group closes.
            Dim stack As New Stack(Of StackEntry)
            Dim ignorable As Boolean = False             ' Whether the current stack member is ignorable.
            Dim ucskip As Integer = 1                    ' Default skip count.
            Dim curskip As Integer = 0                   ' Number of chars currently being skipped.
            Dim m As Match = _rtfRegex.Match(inputRtf)   ' Start RegEx matching process.
            Dim result As New StringBuilder(inputRtf.Length)
            Dim CurrentFontCharset As Integer = 0

            ' Only an empty input fails the first match, since the last alternative matches any
            ' single character and line breaks have an alternative of their own.
            If Not m.Success Then
                ' Didn't match anything - avoid running into RegEx crashes in .NET 2.0.
                Return inputRtf
            End If

            ' Parse rtf contents with a RegEx.
            Dim Charsets As clsCollection(Of Integer) = modCharsets.ExtractCharsets(cRTF, inputRtf)
            Dim OutText As String
            Dim foundFprq2 As Boolean = False

            While m.Success
                If m.Value = "\fprq2" Then foundFprq2 = True

                ' Get Match groups.
                Dim word As String = m.Groups(1).Value
                Dim param As String = m.Groups(2).Value
                Dim hex As String = m.Groups(3).Value
                Dim symbolChar As String = m.Groups(4).Value
                Dim grpBrace As String = m.Groups(5).Value
                Dim tchar As String = m.Groups(6).Value
                Dim ToHex As Integer
                Dim intVal As Integer

                ' The branches test the regex groups in order and the first non-empty one decides.
                ' A line break in the source matches no group, so it adds nothing to the output.
                If Not String.IsNullOrEmpty(grpBrace) Then
                    curskip = 0
                    ' Matched a brace.
                    If grpBrace = "{" Then
                        ' Push state.
                        stack.Push(New StackEntry(ucskip, ignorable))
                    ElseIf grpBrace = "}" Then
                        ' Pop state.
                        If stack.Count > 0 Then
                            Dim se As StackEntry = stack.Pop()
                            ucskip = se.NumberOfCharactersToSkip
                            ignorable = se.Ignorable
                        Else
                            ' An unmatched } only logs; the current skip and ignorable state are
                            ' kept.
                            cLog.AddAction("Stack was empty in RTF converter")
                        End If
                    End If

                ElseIf Not String.IsNullOrEmpty(symbolChar) Then
                    ' \~ becomes a non-breaking space (char 160) and \{, \} and \\ give the
                    ' literal character. \* marks the rest of the group ignorable, and any other
                    ' control symbol adds nothing.
                    curskip = 0
                    ' Matched a symbol char.
                    If symbolChar = "~" Then
                        If Not ignorable Then
                            result.Append(ChrW(160)) 'hard space
                        End If

                    ElseIf "{}\".Contains(symbolChar) Then
                        If Not ignorable Then
                            result.Append(symbolChar)
                        End If
                    ElseIf symbolChar = "*" Then
                        ignorable = True
                    Else
                        DebugPrint(symbolChar)
                    End If

                ElseIf Not String.IsNullOrEmpty(word) Then
                    ' Matched an RTF keyword.
                    curskip = 0


                    ' Listed keywords start destinations whose text is dropped. For fldrslt, the
                    ' text after the keyword up to the next backslash or closing brace is copied
                    ' without its opening brace, e.g. "\fldrslt{Link\..." and "\fldrslt Link}" give
                    ' "Link".
                    If colKeywords.Contains(word) Then
                        If (word = "fldrslt") Then
                            'change the formatting so this appears
                            Dim ResultEnd As Integer = inputRtf.IndexOfAny({"\"c, "}"c}, m.Index + m.Length)
                            ' With no later backslash or brace, the copy runs to the end of the
                            ' input.
                            If ResultEnd < 0 Then ResultEnd = inputRtf.Length
                            OutText = inputRtf.Substring(m.Index + m.Length, ResultEnd - m.Index - m.Length)
                            OutText = CompatStd.Replace(OutText, "{", "")
                            result.Append(OutText)
                        End If
                        ' Every listed keyword, fldrslt included, makes the rest of its group
                        ' ignorable, so only the copied text reaches the output.
                        ignorable = True
                    Else

                        If word = "f" Then

                            DebugPrint(m.Value)
                            ' Substring(2) drops the backslash and f, so "\f2 " gives font number
                            ' 2 because Val stops at the space. Charsets is looked up by that
                            ' number as text to get the font's charset, which MapCharSet turns
                            ' into a code page.
                            CurrentFontCharset = CInt(CompatStd.Val(m.Value.Substring(2)))
                            If Charsets.Contains(CurrentFontCharset.ToString) Then
                                CurrentCharset = Charsets.ByKey(CurrentFontCharset.ToString)
                                CodePage = modCharsets.MapCharSet(cRTF, CurrentCharset)

                                ' ISO and Unicode change only when the code page differs from the
                                ' last one applied, so consecutive fonts sharing a code page keep
                                ' the mode set by the first.
                                If CodePage <> LastEncoding Then
                                    ISO = Encoding.GetEncoding(CodePage)
                                    LastEncoding = CodePage

                                    'System Name	Default ANSI Code Page
                                    'Hebrew-II	    1450
                                    'Eastern Europe	1250
                                    'Vietnamese	    1258
                                    'Russian	    1251
                                    'Greek	        1253
                                    'For characters  128..255
                                    Select Case CurrentCharset
                                        Case 128, 129, 130, 134, 136
                                            Unicode = True
                                        Case Else
                                            Unicode = False
                                    End Select

                                End If
                            End If

                        ElseIf colSpecialChar.Contains(word) Then
                            ' The replacement is appended whether or not the current group is
                            ' ignorable.
                            result.Append(colSpecialChar.Item(word))
                        ElseIf (ConvertFormatting And colFormatting.Contains(word)) Then
                            If m.Value.StartsWith("\highlight") Then
                                DebugPrint("Highlighting")
                                Dim WordVal As Integer = CInt(CompatStd.Val(CompatStd.Replace(m.Value, "\highlight", "")))
                                ' \highlight0 closes the open highlight. Any other value closes
                                ' the open one before opening its own, so HighlightStack never
                                ' holds more than one entry.
                                If WordVal = 0 Then
                                    If HighlightStack.Count > 0 Then
                                        result.Append("[/h" & HighlightStack.Pop & "]")
                                    End If
                                Else
                                    If HighlightStack.Count > 0 Then
                                        result.Append("[/h" & HighlightStack.Pop & "]")
                                    End If
                                    Dim highlightcolor As Color = modColourTable.GetColour(cRTF, inputRtf, WordVal)
                                    ' "\highlight3" gives WordVal 3, and GetColour returns the
                                    ' colour for 3. The markup index is one above
                                    ' GetMarkupColorIndex's result, so if that returns 4, "[h5]"
                                    ' is appended and 5 pushed, and the next \highlight0 writes
                                    ' "[/h5]".
                                    Dim highlightindex As Integer = modMarkupRoutines.GetMarkupColorIndex(cRTF, highlightcolor) + 1
                                    result.Append("[h" & highlightindex & "]")
                                    HighlightStack.Push(highlightindex)
                                End If
                            Else
                                ' Trim removes the space the regex may take after a keyword, so
                                ' "\b0 " matches Case "\b0". Keywords in colFormatting with no
                                ' case here add nothing. The flags set on cRTF are not reset in
                                ' this function; the block after the loop reads them to close tags
                                ' still open.
                                Select Case m.Value.Trim
                                    Case "\b"
                                        cRTF.lBold = True
                                        result.Append("[b]")
                                    Case "\b0"
                                        cRTF.lBold = False
                                        result.Append("[/b]")
                                    Case "\i"
                                        cRTF.lItalic = True
                                        result.Append("[i]")
                                    Case "\i0"
                                        cRTF.lItalic = False
                                        result.Append("[/i]")
                                    Case "\ul"
                                        cRTF.lUnderline = True
                                        result.Append("[u]")
                                    Case "\ulnone"
                                        cRTF.lUnderline = False
                                        result.Append("[/u]")
                                    Case "\strike"
                                        cRTF.lStrikeThru = True
                                        result.Append("[s]")
                                    Case "\strike0"
                                        cRTF.lStrikeThru = False
                                        result.Append("[/s]")
                                    Case "\ql"
                                        cRTF.lAlignLeft = True
                                        result.Append("[l]")
                                    Case "\qr"
                                        cRTF.lAlignRight = True
                                        result.Append("[r]")
                                    Case "\qc"
                                        cRTF.lAlignCenter = True
                                        result.Append("[c]")
                                    Case Else
                                End Select

                            End If
                        Else
                            ' \pard closes whichever alignment tags are open and clears their
                            ' flags. An alignment opened by \ql, \qr or \qc therefore lasts until
                            ' the next \pard.
                            If ConvertFormatting And word = "pard" Then
                                If cRTF.lAlignLeft Then
                                    result.Append("[/l]")
                                    cRTF.lAlignLeft = False
                                End If
                                If cRTF.lAlignRight Then
                                    result.Append("[/r]")
                                    cRTF.lAlignRight = False
                                End If
                                If cRTF.lAlignCenter Then
                                    result.Append("[/c]")
                                    cRTF.lAlignCenter = False
                                End If

                            End If
                            If word = "uc" Then
                                ucskip = Int32.Parse(param)
                            ElseIf word = "u" Then
                                'Unicode character.
                                intVal = Int32.Parse(param)
                                If intVal < 0 Then
                                    intVal += 65536
                                End If
                                ' Only a byte value can be part of a double-byte character; a larger
                                ' value is the character itself.
                                If Unicode And intVal < 256 Then
                                    ExtractUnicode(DoubleByteStack, CurrentCharset, intVal, result)
                                Else
                                    Try
                                        ' Each half of a surrogate pair comes as its own \u and is appended as it is.
                                        result.Append(If(intVal >= &HD800 And intVal <= &HDFFF, CStr(ChrW(intVal)), Char.ConvertFromUtf32(intVal))) 'this function handles up to 2^21 which is all the unicodes
                                    Catch ex As Exception
                                        Throw
                                    End Try

                                End If
                                curskip = ucskip

                            Else
                                'ignore any other key words but don't actually know if this is correct from MS spec.
                                If ignorable Then
                                    ' Unknown keyword and ignorable - do nothing.
                                Else
                                    ' Unknown keyword - if we couldn't convert it 
                                    ' maybe we should leave it?
                                End If
                            End If
                        End If
                    End If

                ElseIf Not String.IsNullOrEmpty(hex) Then
                    ' Matched a hex char.
                    If curskip > 0 Then
                        ' A hex byte counts as one skipped fallback character.
                        curskip -= 1
                    ElseIf Not ignorable Then
                        'RichText stores characters as hex, but will store unicode in hex if character is greater than 128
                        'Need to test this rule


                        ToHex = Convert.ToInt32(CompatStd.Mid(m.Value, 3), 16)
                        If Unicode Then
                            ' Match a upper unicode character
                            ExtractUnicode(DoubleByteStack, CurrentCharset, ToHex, result)
                        Else
                            DebugPrint("Converting " & m.Value & " using charset " & CurrentCharset & " and encoding " & CodePage)

                            ' A single byte is decoded through the current font's encoding into
                            ' UTF-16.
                            Dim MySource As Byte() = {CByte(ToHex)}
                            Dim MyHexArray As Byte()
                            Dim charText As String

                            Try
                                MyHexArray = Encoding.Convert(ISO, UTF, MySource)
                                charText = UTF.GetString(MyHexArray)
                                result.Append(charText)

                            Catch ex As Exception

                                Throw
                            End Try

                        End If
                    End If

                ElseIf Not String.IsNullOrEmpty(tchar) Then
                    If curskip > 0 Then
                        curskip -= 1
                    ElseIf Not ignorable Then
                        ' Matched a regular character.
                        result.Append(tchar)
                    End If
                End If

                m = m.NextMatch()
            End While

            OutText = result.ToString()
            ' Tags still open at the end are closed after trailing line breaks are removed from
            ' the text, in the fixed order b, i, u, s, l, r, c, then any highlight, followed by
            ' one LF. For example, "[b]Hi" with only lBold still set becomes "[b]Hi[/b]" plus LF.
            If cRTF.lBold Or cRTF.lItalic Or cRTF.lUnderline Or cRTF.lStrikeThru Or HighlightStack.Count > 0 Or cRTF.lAlignLeft Or cRTF.lAlignRight Or cRTF.lAlignCenter Then
                OutText = cText.RemoveCRLFFromEndF(OutText)
                If cRTF.lBold Then
                    OutText = OutText & "[/b]"
                End If
                If cRTF.lItalic Then
                    OutText = OutText & "[/i]"
                End If
                If cRTF.lUnderline Then
                    OutText = OutText & "[/u]"
                End If
                If cRTF.lStrikeThru Then
                    OutText = OutText & "[/s]"
                End If

                If cRTF.lAlignLeft Then
                    OutText = OutText & "[/l]"
                End If
                If cRTF.lAlignRight Then
                    OutText = OutText & "[/r]"
                End If
                If cRTF.lAlignCenter Then
                    OutText = OutText & "[/c]"
                End If

                Do While HighlightStack.Count > 0
                    OutText = OutText & "[/h" & HighlightStack.Pop & "]"
                Loop
                OutText &= vbLf

            End If
            Return OutText


        Catch ex As Exception
            Throw ex

        End Try

    End Function


    Private Class StackEntry
        Public Sub New(ByVal numberOfCharactersToSkip As Integer, ByVal ignorable As Boolean)
            Me.NumberOfCharactersToSkip = numberOfCharactersToSkip
            Me.Ignorable = ignorable
        End Sub

        Public Property NumberOfCharactersToSkip As Integer
        Public Property Ignorable As Boolean
    End Class

    ''' <summary>
    ''' A value above 128 with nothing pending is pushed onto DBStack as a lead byte. The next call
    ''' pops it and converts both bytes together through ISO, so 130 then 160 are decoded as the
    ''' pair {130, 160}. A value of 128 or less with no pending lead is decoded alone. A failed
    ''' conversion is swallowed and appends nothing, and a popped lead byte is then lost.
    ''' </summary>
    Private Sub ExtractUnicode(ByRef DBStack As Stack(Of Integer), ByVal CurrentCharset As Integer, ByVal Intval As Integer, ByVal SB As StringBuilder)
        Dim charText As String = ""

        Try
            Dim CharacterArray As Byte()
            Dim result As Byte()

            If DBStack.Count > 0 Then
                Dim val As Integer = DBStack.Pop
                CharacterArray = {CByte(val), CByte(Intval)}

                Try
                    result = Encoding.Convert(ISO, UTF, CharacterArray)
                    charText = UTF.GetString(result)

                    SB.Append(charText)
                    Exit Sub
                Catch ex As Exception
                End Try

            ElseIf Intval <= 128 Then
                'Not a double byte difference charset so get a getstring value
                CharacterArray = {CByte(Intval)}
                Try

                    result = Encoding.Convert(ISO, UTF, CharacterArray)
                    charText = UTF.GetString(result)

                    SB.Append(charText)
                    Exit Sub


                Catch ex As Exception
                End Try

            Else


                DBStack.Push(Intval)
            End If

        Catch ex As Exception
            Throw

        End Try

    End Sub

    Private Sub DebugPrint(ByVal Text As String)
    End Sub

    ''' <summary>
    ''' Group 1 is a keyword of up to 32 letters and group 2 its optional signed number; one
    ''' trailing space is consumed with them. Group 3 holds the two hex digits after \' and group 4
    ''' a non-letter control symbol. Group 5 is a brace, and group 6 any other single character.
    ''' Runs of CR and LF match with no group. IgnoreCase lets keywords and hex digits match in
    ''' either case.
    ''' </summary>
    Private ReadOnly _rtfRegex As New Regex("\\([a-z]{1,32})(-?\d{1,10})?[ ]?|\\'([0-9a-f]{2})|\\([^a-z])|([{}])|[\r\n]+|(.)", RegexOptions.[IgnoreCase] Or RegexOptions.Multiline)

End Module
End Namespace
