' Converts a Word .docx file into a string of bracket-tag markup. ReadFileToMarkup opens the
' package read-only and walks its paragraphs in document order. ProcessAlignment picks an
' alignment tag pair for each paragraph, and Convert turns each of that paragraph's runs into text
' wrapped in style tags. The joined string is then tidied and returned. Any failure while reading
' gives an empty string instead of an exception.
Imports System.Text
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing
Imports LibLorbeto.Globals

Namespace DocX

Public Class clsReadDocX

 Sub New()
	
 End Sub

 Public Function ReadFileToMarkup(ByVal strDocXFilename As String) As String

  Dim sb As New StringBuilder()
  ' These are reused across paragraphs, but ProcessAlignment clears both on every call, so a
  ' paragraph with no recognised alignment gets no tags rather than the previous paragraph's.
  Dim strStartJustify As String = ""
  Dim strEndJustify As String = ""

  Try

   Dim strText As String

   Using wordDoc As WordprocessingDocument = WordprocessingDocument.Open(strDocXFilename, False)

    Dim body As DocumentFormat.OpenXml.Wordprocessing.Document = wordDoc.MainDocumentPart.Document

    For Each oPara As Paragraph In body.MainDocumentPart.RootElement.Descendants(Of Paragraph)()
     sb.AppendLine("")

     ProcessAlignment(oPara, strStartJustify, strEndJustify)
     sb.Append(strStartJustify)

     ' Elements(Of Run) returns only direct children, so runs nested inside other paragraph
     ' children are not read.
     For Each oRun As Run In oPara.Elements(Of Run)()
      strText = Convert(oRun)
      sb.Append(strText) 'Don't trim leading and trailing here as whitespace is significant
     Next

     sb.Append(strEndJustify)
    Next

   End Using

   ' An empty left-aligned paragraph contributes "[l][/l]" at this point, which the next step
   ' removes, leaving only its line break.
   Dim strMarkup As String = sb.ToString

   'Strip out any erroneous double-tagging
   strMarkup = strMarkup.Replace("[l][/l]", "")

   'Remove double line breaks caused by Word's terrible formatting, but preserve hard CRLF
   strMarkup = cText.RemoveDoubleLineFeeds(strMarkup)

   'Word adds an extra TWO line breaks at the end of the file, so strip it down a bit
   strMarkup = strMarkup.TrimEnd()
   Return strMarkup

  Catch ex As Exception
   ' A missing, locked or non-docx file also ends here, so callers cannot tell a failed read from
   ' an empty document.
   Return ""
  End Try

 End Function

 ''' <summary>
 ''' Center, left and right justification map to [c], [l] and [r]. No properties, no justification,
 ''' or any other value such as both-sides justification leaves both tags empty.
 ''' </summary>
 Private Sub ProcessAlignment(ByVal para As Paragraph, ByRef OpenTag As String, ByRef CloseTag As String)

  OpenTag = ""
  CloseTag = ""

  If para.ParagraphProperties IsNot Nothing AndAlso
   para.ParagraphProperties.Justification IsNot Nothing Then

   If para.ParagraphProperties.Justification.Val.Equals(JustificationValues.Center) Then
    OpenTag = "[c]"
    CloseTag = "[/c]"
   ElseIf para.ParagraphProperties.Justification.Val.Equals(JustificationValues.Left) Then
    OpenTag = "[l]"
    CloseTag = "[/l]"
   ElseIf para.ParagraphProperties.Justification.Val.Equals(JustificationValues.Right) Then
    OpenTag = "[r]"
    CloseTag = "[/r]"
   End If

  End If

 End Sub

 ''' <summary>
 ''' Formatting found in a RunProperties child is held in flags until the next Text child, which is
 ''' wrapped; the flags are then cleared. The nesting is fixed, from highlight innermost to
 ''' strikethrough outermost, so bold italic "Hi" becomes "[i][b]Hi[/b][/i]".
 ''' </summary>
 Private Function Convert(ByVal Run As DocumentFormat.OpenXml.Wordprocessing.Run) As String

  Dim sb As New StringBuilder()
  Dim rPr As RunProperties
  Dim strText As String = ""

  Dim bIsBold, bIsItalic, bIsStrikethrough, bIsUnderline As Boolean
  Dim strBold As String = "[b]"
  Dim strItalic As String = "[i]"
  Dim strStrike As String = "[s]"
  Dim strUnderline As String = "[u]"
  Dim strCloseBold As String = "[/b]"
  Dim strCloseItalic As String = "[/i]"
  Dim strCloseStrike As String = "[/s]"
  Dim strCloseUnderline As String = "[/u]"

  Dim bIsHighlight As Boolean
  Dim strStartHighlight As String = ""
  Dim strCloseHighlight As String = ""

  For Each oElement In Run.Elements

   If TypeOf oElement Is RunProperties Then

    rPr = DirectCast(oElement, RunProperties)

    ' Get the run's properties.

    For Each dbChild In rPr.ChildElements

     ' Font and size entries are passed over. An Italic, Bold or Strike element with no Val
     ' attribute is the on form and sets its flag here, while an explicit true value is handled
     ' after the loop.
     If Not TypeOf dbChild Is RunFonts AndAlso
    Not TypeOf dbChild Is FontSize Then

      If TypeOf dbChild Is Italic Then
       Dim itl As Italic = CType(dbChild, Italic)

       If itl.Val Is Nothing Then bIsItalic = True

      ElseIf TypeOf dbChild Is Bold Then
       Dim bld As Bold = CType(dbChild, Bold)

       If bld.Val Is Nothing Then bIsBold = True
      ElseIf TypeOf dbChild Is Strike Then
       Dim sk As Strike = CType(dbChild, Strike)

       If sk.Val Is Nothing Then bIsStrikethrough = True
      End If
     End If
    Next

    If rPr.Bold IsNot Nothing AndAlso rPr.Bold.Val IsNot Nothing AndAlso rPr.Bold.Val.Equals(True) Then
     bIsBold = True
    End If

    If rPr.Italic IsNot Nothing AndAlso rPr.Italic.Val IsNot Nothing AndAlso rPr.Italic.Val.Equals(True) Then
     bIsItalic = True
    End If

    If rPr.Strike IsNot Nothing AndAlso rPr.Strike.Val IsNot Nothing AndAlso rPr.Strike.Val.Equals(True) Then
     bIsStrikethrough = True
    End If

    ' Any Underline element marks the run as underlined, whatever its style value.
    If rPr.Underline IsNot Nothing Then
     bIsUnderline = True
    End If

    ' Seven highlight colours map to [h1] through [h7], and any other colour falls back to the
    ' yellow pair [h1].
    If rPr.Highlight IsNot Nothing Then
     If rPr.Highlight.Val.Equals(HighlightColorValues.Yellow) Then
      bIsHighlight = True
      strStartHighlight = "[h1]"
      strCloseHighlight = "[/h1]"
     ElseIf rPr.Highlight.Val.Equals(HighlightColorValues.Green) Then
      bIsHighlight = True
      strStartHighlight = "[h2]"
      strCloseHighlight = "[/h2]"
     ElseIf rPr.Highlight.Val.Equals(HighlightColorValues.Cyan) Then
      bIsHighlight = True
      strStartHighlight = "[h3]"
      strCloseHighlight = "[/h3]"
     ElseIf rPr.Highlight.Val.Equals(HighlightColorValues.Magenta) Then
      bIsHighlight = True
      strStartHighlight = "[h4]"
      strCloseHighlight = "[/h4]"
     ElseIf rPr.Highlight.Val.Equals(HighlightColorValues.DarkYellow) Then
      bIsHighlight = True
      strStartHighlight = "[h5]"
      strCloseHighlight = "[/h5]"
     ElseIf rPr.Highlight.Val.Equals(HighlightColorValues.Red) Then
      bIsHighlight = True
      strStartHighlight = "[h6]"
      strCloseHighlight = "[/h6]"
     ElseIf rPr.Highlight.Val.Equals(HighlightColorValues.LightGray) Then
      bIsHighlight = True
      strStartHighlight = "[h7]"
      strCloseHighlight = "[/h7]"

     Else 'Catchall for none-standards
      bIsHighlight = True
      strStartHighlight = "[h1]"
      strCloseHighlight = "[/h1]"
     End If
    End If
   ElseIf TypeOf oElement Is Text Then
    strText = CType(oElement, Text).InnerText

    If bIsHighlight Then strText = strStartHighlight & strText & strCloseHighlight : bIsHighlight = False

    If bIsBold Then
     strText = strBold & strText & strCloseBold
     bIsBold = False
    End If

    If bIsItalic Then
     strText = strItalic & strText & strCloseItalic
     bIsItalic = False
    End If

    If bIsUnderline Then
     strText = strUnderline & strText & strCloseUnderline
     bIsUnderline = False
    End If

    If bIsStrikethrough Then
     strText = strStrike & strText & strCloseStrike
     bIsStrikethrough = False
    End If

    ' Empty text with no flags set adds nothing, but with a flag set it still adds the bare tag
    ' pair, e.g. "[b][/b]".
    If strText.Length > 0 Then sb.Append(strText)

    strText = ""
   ElseIf TypeOf oElement Is Break Then
    ' A break with no type is an ordinary line break. Only untyped breaks and page breaks add a
    ' line ending; every other typed break is skipped.
    If CType(oElement, Break).Type IsNot Nothing AndAlso Not CType(oElement, Break).Type.Equals(BreakValues.Page) Then
     Continue For
    End If
    ' A line break or page break ends the line.
    sb.AppendLine("")
   End If
  Next

  Return sb.ToString

 End Function

End Class
End Namespace
