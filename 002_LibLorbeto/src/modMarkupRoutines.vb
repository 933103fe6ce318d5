' Converts bracket markup such as [r], [h1] or [b] into RTF control words or HTML elements, and
' strips such markup again. Highlight conversion calls EnsureColourInRTF before GetColourIndex, so
' the index is read only after the colour's entry exists, and the markup must already hold a
' \colortbl or \fonttbl for a new colour to be added. HighlightsUsed is module-wide state that
' each MarkupHighlightToRTF call resets and recounts. Option Compare Text makes the Replace calls
' that give no compare method case-insensitive.
Option Compare Text

Imports System.Reflection
Imports System.Text.RegularExpressions
Imports LibLorbeto.Compat.CompatStd
Imports LibLorbeto.Compat.modCompatGlobals
Imports LibLorbeto.Globals.modGlobals

Public Module modMarkupRoutines

#Region " Convert Markup to RTF"

  ''' <summary>
  ''' Tag [hN] takes its colour from position N-1, so this order fixes which colour each tag number
  ''' gets.
  ''' </summary>
  Public HighlightColors() As System.Drawing.Color = New System.Drawing.Color() {System.Drawing.Color.Yellow,
  System.Drawing.Color.LightGreen, System.Drawing.Color.Turquoise, System.Drawing.Color.Pink,
  System.Drawing.Color.PaleGoldenrod, System.Drawing.Color.LightSalmon, System.Drawing.Color.LightSkyBlue}

  ''' <summary>
  ''' Must not exceed the length of HighlightColors, or the lookup at N-1 runs past the array.
  ''' </summary>
  Const MaxHighlightCount As Integer = 7
  Private HighlightsUsed As Integer = 0

  ''' <summary>
  ''' Returns the index of a given colour in the highlight colour set.
  ''' </summary>
  ''' <param name="cRTF">An instance of an RTF class</param>
  ''' <param name="Colour">A system.drawing.color</param>
  ''' <returns>integer of the index, 0 if not found</returns>
  ''' <remarks></remarks>
  Public Function GetMarkupColorIndex(ByVal cRTF As clsRTF, ByVal Colour As System.Drawing.Color) As Integer
    For i As Integer = 0 To HighlightColors.Length - 1
      If HighlightColors(i).ToArgb = Colour.ToArgb Then
        Return i
      End If
    Next
    Return 0
  End Function


  ''' <summary>
  ''' Each tag followed by a backslash is replaced before the bare tag, so [c]\b x[/c] becomes
  ''' {\qc\b x\pard} with no space before \b. Reversing the pairs would leave {\qc \b instead.
  ''' </summary>
  Friend Function MarkupAlignmentToRTF(ByVal cRTF As clsRTF, ByVal strMarkup As String) As String
    strMarkup = Replace(strMarkup, "[r]\", "{\qr\")
    strMarkup = Replace(strMarkup, "[r]", "{\qr ")
    strMarkup = Replace(strMarkup, "[l]\", "{\ql\")
    strMarkup = Replace(strMarkup, "[l]", "{\ql ")
    strMarkup = Replace(strMarkup, "[c]\", "{\qc\")
    strMarkup = Replace(strMarkup, "[c]", "{\qc ")
    strMarkup = Replace(strMarkup, "[/r]\", "\pard}\")
    strMarkup = Replace(strMarkup, "[/r]", "\pard} ")
    strMarkup = Replace(strMarkup, "[/l]\", "\pard}\")
    strMarkup = Replace(strMarkup, "[/l]", "\pard} ")
    strMarkup = Replace(strMarkup, "[/c]\", "\pard}\")
    strMarkup = Replace(strMarkup, "[/c]", "\pard} ")


    Return strMarkup
  End Function

  Friend Function MarkupHighlightToRTF(ByVal cRTF As clsRTF, ByVal strMarkup As String) As String

    'Reset global HighlightsUsed to zero
    HighlightsUsed = 0

    Dim strOpenTag As String
    Dim strCloseTag As String
    Dim strOpenRTF As String
    Dim strCloseRTF As String
    Dim clrHighlight As Color
    Dim colourIndex As Integer

    ' For example, with [h2] present and a table holding one colour, LightGreen is appended as the
    ' second entry and GetColourIndex gives 2. The text between [h2] and [/h2] then sits between
    ' \highlight2 and \highlight0.
    For iCurrentTagNumber As Integer = 1 To MaxHighlightCount
      strOpenTag = "[h" & iCurrentTagNumber & "]"
      strCloseTag = "[/h" & iCurrentTagNumber & "]"

      If strMarkup.IndexOf(strOpenTag, IgnoreCase) >= 0 Then
        clrHighlight = HighlightColors(iCurrentTagNumber - 1)

        strMarkup = EnsureColourInRTF(cRTF, strMarkup, clrHighlight)

        colourIndex = GetColourIndex(cRTF, strMarkup, clrHighlight)

        strOpenRTF = "\highlight" & colourIndex & " "
        strCloseRTF = "\highlight0 "

        HighlightsUsed += 1

        'Replace Open Tag
        strMarkup = Replace(strMarkup, strOpenTag, strOpenRTF, 1, -1, CompareMethod.Text)

        'Replace Close Tag
        strMarkup = Replace(strMarkup, strCloseTag, strCloseRTF, 1, -1, CompareMethod.Text)
      End If
    Next

    Return strMarkup

  End Function

  Friend Function MarkupFontToRTF(ByVal cRTF As clsRTF, ByVal strMarkup As String, ByVal TagText As String) As String
    Return MarkupFontToRTF(cRTF, strMarkup, TagText, TagText, TagText & "0")
  End Function

  Friend Function MarkupFontToRTF(ByVal cRTF As clsRTF, ByVal strMarkup As String, ByVal TagText As String, _
          ByVal RTFCode As String) As String
    Return MarkupFontToRTF(cRTF, strMarkup, TagText, RTFCode, RTFCode & "0")
  End Function


  Friend Function MarkupFontToRTF(ByVal cRTF As clsRTF, ByVal strMarkup As String, ByVal TagText As String, _
          ByVal RTFOpenCode As String, ByVal RTFCloseCode As String) As String
    'RTF has an open and close code that turns a format on and off. The close
    'usually is the open code with "0" after it.

    Dim strOpenMU As String = "[" & TagText & "]"
    Dim strCloseMU As String = "[/" & TagText & "]"
    ' If the markup tag was already followed by a backslash, the cleanup below merges the two, so
    ' [b]\i x goes to \b\ \i x and then to \b\i x.
    Dim strOpenRTF As String = "\" & RTFOpenCode & "\ "
    Dim strCloseRTF As String = "\" & RTFCloseCode & "\ "

    ' Either the open or the close tag passes this test, and trailing unmatched open tags are
    ' removed before any replacement.
    If strMarkup.IndexOf(TagText & "]", IgnoreCase) >= 0 Then

      strMarkup = RemoveOpenTagsFromEnd(cRTF, strMarkup, strOpenMU, strCloseMU)

      'Replace Open Tag
      strMarkup = Replace(strMarkup, strOpenMU, strOpenRTF)

      'Replace Close Tag
      strMarkup = Replace(strMarkup, strCloseMU, strCloseRTF)

      'Clean the extra space added after it when \ added already
      strMarkup = Replace(strMarkup, strOpenRTF & "\", strOpenRTF.Trim())
      strMarkup = Replace(strMarkup, strCloseRTF & "\", strCloseRTF.Trim())

    End If
    Return strMarkup
  End Function

  Friend Function RemoveOpenTagsFromEnd(ByVal cRTF As clsRTF, ByVal strMarkup As String, ByVal OpenTag As String, ByVal CloseTag As String) As String
    'Done to get around unbalance of last open tag in Markup:
    'removes open tags from the end while the last open tag comes after the last close tag.

    Dim iItterate As Integer = 0

    ' LastIndexOf here is case-sensitive, unlike the Replace calls. [b]a[/b]x[b] loses only its
    ' final [b], and with no close tag LastIndexOf gives -1, so open tags are removed from the end
    ' one by one.
    While strMarkup.LastIndexOf(OpenTag) > strMarkup.LastIndexOf(CloseTag)
      iItterate += 1
      Try
        Dim iLastIndex As Integer = strMarkup.LastIndexOf(OpenTag)
        strMarkup = strMarkup.Substring(0, iLastIndex) & strMarkup.Substring(iLastIndex + OpenTag.Length)
      Catch ex As Exception
        cLog.AddAction(ex, MethodBase.GetCurrentMethod())
      End Try
      ' Stops after the sixth removal, so at most six open tags are dropped per call.
      If iItterate > 5 Then
        'This should never happen - but did when there was a bug.
        Exit While
      End If
    End While

    Return strMarkup

  End Function

  ''' <summary>
  ''' After converting, any element left empty or holding only a CRLF is removed, so [u][/u] yields
  ''' nothing.
  ''' </summary>
  Friend Function ReplaceMarkupTags(ByVal cRTF As clsRTF, ByVal strMarkup As String, ByVal TagLetterOnly As String, _
                                    ByVal HTMLEquivString As String) As String
    Dim strOMU As String = strMarkup
    strOMU = Replace(strOMU, "[" & TagLetterOnly & "]", "<" & HTMLEquivString & ">", 1, -1, CompareMethod.Text)
    strOMU = Replace(strOMU, "[/" & TagLetterOnly & "]", "</" & HTMLEquivString & ">", 1, -1, CompareMethod.Text)
    strOMU = Replace(strOMU, "<" & HTMLEquivString & "></" & HTMLEquivString & ">", "", 1, -1, CompareMethod.Text)
    strOMU = Replace(strOMU, "<" & HTMLEquivString & ">" & vbCrLf & "</" & HTMLEquivString & ">", "", 1, -1, CompareMethod.Text)

    Return strOMU
  End Function

  Friend Function ReplaceMarkupTags(ByVal cRTF As clsRTF, ByVal strMarkup As String, ByVal TagLetterOnly As String, ByVal HTMLOpenTag As String, ByVal HTMLCloseTag As String) As String
    Dim strOMU As String = strMarkup
    strOMU = Replace(strOMU, "[" & TagLetterOnly & "]", "<" & HTMLOpenTag & ">", 1, -1, CompareMethod.Text)
    strOMU = Replace(strOMU, "[/" & TagLetterOnly & "]", "</" & HTMLCloseTag & ">", 1, -1, CompareMethod.Text)
    strOMU = Replace(strOMU, "<" & HTMLOpenTag & "></" & HTMLCloseTag & ">", "", 1, -1, CompareMethod.Text)
    strOMU = Replace(strOMU, "<" & HTMLOpenTag & ">" & vbCrLf & "</" & HTMLCloseTag & ">", "", 1, -1, CompareMethod.Text)

    Return strOMU
  End Function

  Public Function TidyMarkupTagFormatting(ByVal cRTF As clsRTF, ByVal NewStr As String, ByVal Tag As String) As String
    Dim count As Integer = 0
    ' Moves the tag ahead of the line feed before it. Each pass handles one level, so a line feed
    ' followed by [/b][/b] needs two passes, and at most five passes are made.
    While NewStr.Contains(vbLf & Tag)
      NewStr = Replace(NewStr, vbLf & Tag, Tag & vbLf)
      count += 1
      If count >= 5 Then
        Exit While
      End If
    End While

    Return NewStr
  End Function

#End Region

  Public Function StripMarkupHighlighting(ByVal cRTF As clsRTF, ByVal strMarkup As String) As String
    Return Regex.Replace(strMarkup, "\[\/*h[0-9]+\]", "")
  End Function

  Public Function StripMarkupAlignment(ByVal cRTF As clsRTF, ByVal strMarkup As String) As String
    Return Regex.Replace(strMarkup, "\[\/*[r|c|l]\]", "")
  End Function

  Public Function StripTags(ByVal cRTF As clsRTF, ByVal strMarkup As String, _
                            ByVal OpenTag As String, ByVal CloseTag As String) As String
    strMarkup = Replace(strMarkup, OpenTag, "")
    strMarkup = Replace(strMarkup, CloseTag, "")
    Return strMarkup
  End Function

End Module
