' Converts a bracket-tag markup string into a .docx file through the Open XML SDK. WriteMarkup
' reads the text one character at a time and gathers plain text in a buffer. When it meets a
' recognized tag or a line feed, it writes the buffer into the current run, then opens a new run
' or paragraph and sets bold, italic, underline, strike, highlight, alignment, a page break or a
' paragraph style. IsMarkupCode decides what counts as a tag, so any other bracketed text is
' written literally. The two custom paragraph styles "chh" and "scb" go into the package before
' any body content. Every paragraph made through NewParagraph carries the ParagraphProperties
' element that the alignment helpers depend on.
Option Strict On
Option Explicit On
Imports System.Text
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing
Imports LibLorbeto.Compat

Namespace DocX
Public Class clsWriteDocX
    ''' <summary>
    ''' Set by WriteMarkup to the package being written; GetStyleIdFromStyleName and
    ''' IsStyleIdInDocument read their styles from it.
    ''' </summary>
    Private WordDoc As WordprocessingDocument
    ''' <summary>
    ''' Font name and point size stored by WriteMarkup before AddAllStyles uses them to build the
    ''' two custom styles.
    ''' </summary>
    Private DocumentFontName As String
    Private DocumentFontSize As Single

    Private Enum Formatting
        plain = 0
        bold = 1
        italics = 2
        underline = 3
        strike = 4
        highlight = 5
        alignleft = 6
        alignright = 7
        aligncenter = 8
    End Enum


    ''' <summary>
    ''' Writes with Arial at 12 points.
    ''' </summary>
    Public Function WriteMarkup(ByVal Markup As String, ByVal strDocxFilename As String) As Boolean
        Return WriteMarkup(Markup, strDocxFilename, "Arial", 12.0F)
    End Function

    ''' <summary>
    ''' Returns False for empty markup or for any exception while writing, and True once the package
    ''' has been closed. A tag's effect lasts only until the next tag or line feed, because each tag
    ''' starts a fresh run from the base properties. For example, "[b]x[i]y" makes "x" bold and "y"
    ''' italic but not bold.
    ''' </summary>
    Public Function WriteMarkup(ByVal Markup As String, ByVal strDocxFilename As String, ByVal Fontname As String, ByVal Fontsize As Single) As Boolean
        Dim Buffer As New StringBuilder
        Dim I As Integer
        Dim PosL As Integer
        Dim Code As String
        Dim DocB As Wordprocessing.Body = Nothing
        Dim DocP As Wordprocessing.Paragraph = Nothing
        Dim DocR As Wordprocessing.Run = Nothing
        Dim CurrentRPR As Wordprocessing.RunProperties
        ' Empty input writes no file.
        If Markup.Length = 0 Then Return False
        DocumentFontName = Fontname
        DocumentFontSize = Fontsize

        ' These base run properties are never attached to the document themselves; NewRun clones
        ' them into each run.
        CurrentRPR = New RunProperties(New RunFonts With {.Ascii = Fontname})
        ' Open XML font sizes are in half-points, so 12 points becomes "24" and 10.5 points
        ' becomes "21".
        CurrentRPR.FontSize = New FontSize With {.Val = CStr(Fontsize * 2.0F)}
        Try
            ' Each Windows line end becomes one LF so it yields one paragraph; a lone CR stays in
            ' the text.
            Markup = CompatStd.Replace(Markup, vbCrLf, vbLf)
            WordDoc = WordprocessingDocument.Create(strDocxFilename, WordprocessingDocumentType.Document)
            ' Disposing the package when the Using block ends saves it to strDocxFilename.
            Using WordDoc
                Dim MDP As MainDocumentPart = WordDoc.AddMainDocumentPart()
                MDP.Document = New Document
                ' The styles are added before the first paragraph that refers to "scb" is written.
                Call AddAllStyles(WordDoc)
                DocB = MDP.Document.AppendChild(New Wordprocessing.Body)
                DocP = NewParagraph(DocB, "scb")
                DocR = NewRun(DocP, CurrentRPR)
                ' The loop body runs before the first test, which is safe only because empty
                ' markup was already rejected.
                Do
                    Select Case Markup.Substring(I, 1)
                        Case "["
                            ' Only the first "]" after this "[" closes the candidate tag, so
                            ' "[b[i]" yields the code "[b[i]".
                            PosL = Markup.IndexOf("]", I)
                            ' IndexOf returns -1 when no "]" follows, and the "[" is then kept as
                            ' ordinary text.
                            If PosL <= 0 Then
                                Buffer.Append(Markup.Substring(I, 1))
                                I += 1
                            Else
                                ' Lowercasing makes tags case-insensitive, and it also means style
                                ' names reach NewParagraph in lower case.
                                Code = Markup.Substring(I, PosL - I + 1).ToLower
                                ' Only the "[" is consumed, so a real tag inside the rejected text
                                ' is still found; in "[b[i]", "[i]" is picked up at the next
                                ' bracket.
                                If IsMarkupCode(Code) = False Then
                                    Buffer.Append(Markup.Substring(I, 1))
                                    I += 1
                                Else
                                    ' Pending text goes into the run as it stood before the tag; a
                                    ' tag with nothing before it adds an empty Text element.
                                    Call AddText(DocR, Buffer.ToString)
                                    Buffer.Length = 0
                                    DocR = NewRun(DocP, CurrentRPR)
                                    Select Case Code
                                        Case "[b]" : Call BoldOn(DocR)
                                        Case "[i]" : Call ItalicsOn(DocR)
                                        Case "[s]" : Call StrikeOn(DocR)
                                        Case "[u]" : Call UnderlineOn(DocR)
                                        ' Alignment tags start a new "scb" paragraph. AlignCenter
                                        ' relies on the ParagraphProperties that NewParagraph
                                        ' always creates.
                                        Case "[c]"
                                            DocP = NewParagraph(DocB, "scb")
                                            Call AlignCenter(DocP)
                                            DocR = NewRun(DocP, CurrentRPR)

                                        Case "[r]"
                                            DocP = NewParagraph(DocB, "scb")
                                            Call AlignRight(DocP)
                                            DocR = NewRun(DocP, CurrentRPR)

                                        Case "[l]"
                                            DocP = NewParagraph(DocB, "scb")
                                            Call AlignLeft(DocP)
                                            DocR = NewRun(DocP, CurrentRPR)

                                        Case "[/b]" : Call BoldOff(DocR)
                                        Case "[/i]" : Call ItalicsOff(DocR)
                                        Case "[/s]" : Call StrikeOff(DocR)
                                        Case "[/u]" : Call UnderlineOff(DocR)
                                        ' Any closing alignment tag starts a new left-aligned
                                        ' paragraph; the justified alignment that "scb" defines is
                                        ' not restored.
                                        Case "[/l]", "[/r]", "[/c]"
                                            DocP = NewParagraph(DocB, "scb")
                                            Call AlignLeft(DocP)
                                            DocR = NewRun(DocP, CurrentRPR)
                                        Case "[pb]"
                                            ' The page break is appended as its own paragraph,
                                            ' and text after the tag goes into a new paragraph
                                            ' after the break.
                                            Call AddPageBreak(DocB)
                                            DocP = NewParagraph(DocB, "scb")
                                            DocR = NewRun(DocP, CurrentRPR)
                                        Case Else
                                            ' Only codes accepted by SecondaryCheck reach this
                                            ' point: "[h0]" to "[h9]", their closing forms, and
                                            ' "[style=name]".
                                            If Code.StartsWith("[h") Then
                                                Call HighlightOn(DocR, Code)
                                            ElseIf Code.StartsWith("[/h") Then
                                                ' The highlight ends here because this tag already
                                                ' opened a new run without it.
                                                Call HighlightOff(DocR)
                                            ElseIf Code.StartsWith("[style=") Then
                                                ' The run added here has no RunProperties, so its
                                                ' text takes font and size from the named paragraph
                                                ' style.
                                                DocP = StyleOn(DocB, Code)
                                                DocR = DocP.AppendChild(New Wordprocessing.Run)
                                            ElseIf Code.StartsWith("[/style]") Then
                                                StyleOff()
                                            End If
                                    End Select
                                    ' Scanning resumes just past the closing "]".
                                    I = PosL + 1
                                End If
                            End If
                        ' A line feed writes the pending text and starts a new "scb" paragraph, so
                        ' "a\nb" becomes two paragraphs.
                        Case vbLf
                            Call AddText(DocR, Buffer.ToString)
                            Buffer.Length = 0
                            DocP = NewParagraph(DocB, "scb")
                            DocR = NewRun(DocP, CurrentRPR)
                            I += 1
                        Case Else
                            Buffer.Append(Markup.Substring(I, 1))
                            I += 1
                    End Select
                Loop Until I >= Markup.Length
                ' Writes any text that follows the last tag or line feed.
                If Buffer.Length > 0 Then
                    Call AddText(DocR, Buffer.ToString)
                End If
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A newly created package has no style part, so one is added first. "chh" is bold, centered
    ''' and twice the document size: for 12 points that is 24 points, which AddNewStyle stores as
    ''' "48" half-points. "scb" uses the document font and size and is justified on both margins.
    ''' </summary>
    Private Sub AddAllStyles(ByVal Doc As WordprocessingDocument)
        Dim mainPart As StyleDefinitionsPart = Doc.MainDocumentPart.StyleDefinitionsPart
        If mainPart Is Nothing Then
            mainPart = AddStylesPartToPackage(Doc)
        End If
        'chh  = ChapterHeading
        'scb  = SceneBody
        Call AddNewStyle(mainPart, "chh", "ChapterHeading", Me.DocumentFontName, Me.DocumentFontSize * 2, True, False, JustificationValues.Center)
        Call AddNewStyle(mainPart, "scb", "SceneBody", Me.DocumentFontName, Me.DocumentFontSize, False, False, JustificationValues.Both)
    End Sub

    ''' <summary>
    ''' An empty Styles root is saved into the new part so that its Styles property is not Nothing
    ''' when AddNewStyle appends to it.
    ''' </summary>
    Private Function AddStylesPartToPackage(ByVal doc As WordprocessingDocument) As StyleDefinitionsPart
        Dim mainPart As StyleDefinitionsPart
        mainPart = doc.MainDocumentPart.AddNewPart(Of StyleDefinitionsPart)()
        Dim root As New Styles()
        root.Save(mainPart)
        Return mainPart
    End Function

    ''' <summary>
    ''' ParagraphProperties is prepended because it must be a paragraph's first child. An existing
    ''' element is reused, so calling this again only replaces the style ID.
    ''' </summary>
    Public Sub ApplyStyleToParagraph(ByVal StyleID As String, ByVal p As Wordprocessing.Paragraph)
        ' If the paragraph has no ParagraphProperties object, create one.
        If p.Elements(Of ParagraphProperties)().Count() = 0 Then
            p.PrependChild(New ParagraphProperties())
        End If
        ' Get the paragraph properties element of the paragraph.
        Dim pPr As ParagraphProperties = p.Elements(Of ParagraphProperties)().First()
        ' Set the style of the paragraph.
        pPr.ParagraphStyleId = New ParagraphStyleId() With {.Val = StyleID}
    End Sub

    ''' <summary>
    ''' Builds a custom paragraph style that is based on "Normal" and followed by "Normal". FontSize
    ''' is given in points and doubled into half-points, and the Italic element is added only when
    ''' Italics is True.
    ''' </summary>
    Private Sub AddNewStyle(ByVal styleDefinitionsPart As StyleDefinitionsPart,
                                     ByVal styleid As String,
                                     ByVal stylename As String,
                                     ByVal FontName As String,
                                     ByVal FontSize As Single,
                                     ByVal BoldFace As Boolean,
                                     ByVal Italics As Boolean,
                                     ByVal Alignment As JustificationValues)
        ' Create and add a paragraph properties to the style.
        Dim pPr As New ParagraphProperties()
        Dim paragraphJustification As New Justification() With {.Val = Alignment}
        pPr.Append(paragraphJustification)
        Dim styles As Styles = styleDefinitionsPart.Styles
        Dim style As New Style With {.Type = StyleValues.Paragraph, .StyleId = styleid, .CustomStyle = True}
        Dim styleName1 As New StyleName() With {.Val = stylename}
        Dim basedOn1 As New BasedOn() With {.Val = "Normal"}
        Dim nextParagraphStyle1 As New NextParagraphStyle() With {.Val = "Normal"}
        style.Append(styleName1)
        style.Append(basedOn1)
        style.Append(nextParagraphStyle1)
        style.Append(pPr)
        Dim RPR As New StyleRunProperties
        Dim Bld As New Bold
        Dim RF As RunFonts
        Dim I As Italic
        Dim FS As FontSize

        RF = New RunFonts With {.Ascii = FontName}
        I = New Italic
        FS = New FontSize With {.Val = CStr(FontSize * 2)}
        If BoldFace = True Then RPR.Append(Bld)
        RPR.Append(RF)
        RPR.Append(FS)
        If Italics = True Then RPR.Append(I)

        style.Append(RPR)
        styles.Append(style)
    End Sub

    ''' <summary>
    ''' Looks for an exact name match among paragraph styles only. When nothing matches,
    ''' FirstOrDefault gives Nothing, which CStr passes on.
    ''' </summary>
    Public Function GetStyleIdFromStyleName(styleName As String) As String
        Return CStr(WordDoc.MainDocumentPart.StyleDefinitionsPart.Styles.Descendants(Of StyleName)().Where(Function(s) s.Val.Value.Equals(styleName) AndAlso CType(s.Parent, Style).Type.Value = StyleValues.Paragraph).Select(Function(n) CType(n.Parent, Style).StyleId).FirstOrDefault())
    End Function

    ''' <summary>
    ''' Returns False when the part has no styles at all or none of paragraph type with this ID.
    ''' </summary>
    Public Function IsStyleIdInDocument(styleid As String) As Boolean
        Dim styles As Styles = WordDoc.MainDocumentPart.StyleDefinitionsPart.Styles
        If styles.Elements(Of Style)().Count() = 0 Then Return False
        If (From st As Style In styles.Elements(Of Style)() Where st.StyleId = styleid AndAlso st.Type.Value = StyleValues.Paragraph).FirstOrDefault Is Nothing Then Return False
        Return True

    End Function

    ''' <summary>
    ''' The tag's third character is its digit, so "[h3]" gives Cyan, while "[h0]", "[h8]" and
    ''' "[h9]" fall through to DarkCyan. The element is appended to RunProperties, which runs made
    ''' by NewRun always have.
    ''' </summary>
    Private Sub HighlightOn(ByVal R As Run, ByVal Tag As String)
        Dim Hi As New Highlight
        Dim C As HighlightColorValues
        Select Case Tag.Substring(2, 1)
            Case "1" : C = HighlightColorValues.Yellow
            Case "2" : C = HighlightColorValues.Green
            Case "3" : C = HighlightColorValues.Cyan
            Case "4" : C = HighlightColorValues.Magenta
            Case "5" : C = HighlightColorValues.DarkYellow
            Case "6" : C = HighlightColorValues.Red
            Case "7" : C = HighlightColorValues.LightGray
            Case Else : C = HighlightColorValues.DarkCyan
        End Select

        Hi.Val = C
        R.RunProperties.AppendChild(Of OpenXmlElement)(Hi.CloneNode(True))
    End Sub

    Private Sub HighlightOff(ByVal R As Run)

    End Sub

    ''' <summary>
    ''' "[style=" is seven characters long, so "[style=abc]" leaves "abc]" and then "abc".
    ''' </summary>
    Private Function StyleOn(ByVal DocB As Wordprocessing.Body, ByVal Tag As String) As Wordprocessing.Paragraph
        Dim StyleName As String
        StyleName = Tag.Substring(7)
        StyleName = CompatStd.Replace(StyleName, "]", "")
        Return NewParagraph(DocB, StyleName)
    End Function

    Private Sub StyleOff()

    End Sub

    ''' <summary>
    ''' Replaces any Bold already on the run; it needs RunProperties, which NewRun supplies.
    ''' </summary>
    Private Sub BoldOn(ByVal R As Run)
        R.RunProperties.Bold = _
          CType(B_On.CloneNode(True), Wordprocessing.Bold)
    End Sub
    ''' <summary>
    ''' These are template elements, and every use clones them. An Open XML element can belong to
    ''' only one tree, and attaching one that already has a parent throws.
    ''' </summary>
    Private B_On As New Wordprocessing.Bold With {.Val = True}
    Private B_Off As New Wordprocessing.Bold With {.Val = False}
    Private I_On As New Wordprocessing.Italic With {.Val = True}
    Private I_Off As New Wordprocessing.Italic With {.Val = False}
    Private S_On As New Wordprocessing.Strike With {.Val = True}
    Private S_Off As New Wordprocessing.Strike With {.Val = False}
    Private U_On As New Wordprocessing.Underline With {.Val = UnderlineValues.Single}
    Private U_Off As New Wordprocessing.Underline With {.Val = UnderlineValues.None}

    ''' <summary>
    ''' Closing tags write an explicit off value into the new run. That value also overrides bold
    ''' supplied by a paragraph style such as "chh".
    ''' </summary>
    Private Sub BoldOff(ByVal R As Run)
        Dim RP As Wordprocessing.RunProperties = R.RunProperties
        RP.Bold = CType(B_Off.CloneNode(True), Wordprocessing.Bold)
    End Sub

    Private Sub UnderlineOn(ByVal R As Run)
        R.RunProperties.Underline = _
          CType(U_On.CloneNode(True), Wordprocessing.Underline)
    End Sub

    Private Sub UnderlineOff(ByVal R As Run)
        Dim RP As Wordprocessing.RunProperties
        RP = R.RunProperties
        RP.Underline = CType(U_Off.CloneNode(True), Wordprocessing.Underline)
    End Sub

    Private Sub StrikeOn(ByVal R As Run)
        R.RunProperties.Strike = _
        CType(S_On.CloneNode(True), Wordprocessing.Strike)
    End Sub

    Private Sub StrikeOff(ByVal R As Run)
        Dim RP As Wordprocessing.RunProperties
        RP = R.RunProperties
        RP.Strike = CType(S_Off.CloneNode(True), Wordprocessing.Strike)
    End Sub

    Private Sub ItalicsOn(ByVal R As Run)
        R.RunProperties.Italic = _
        CType(I_On.CloneNode(True), Wordprocessing.Italic)
    End Sub

    Private Sub ItalicsOff(ByVal R As Run)
        Dim RP As Wordprocessing.RunProperties
        RP = R.RunProperties
        RP.Italic = CType(I_Off.CloneNode(True), Wordprocessing.Italic)
    End Sub

    ''' <summary>
    ''' Preserve keeps leading and trailing spaces, so "Plain text " keeps its final space instead
    ''' of having it trimmed.
    ''' </summary>
    Private Sub AddText(ByVal DocR As Run, ByVal strText As String)
        DocR.AppendChild(Of Wordprocessing.Text)(New Text(strText) With {.Space = SpaceProcessingModeValues.Preserve})
    End Sub

    ''' <summary>
    ''' The clone gives each run its own properties as its first child. Tag helpers therefore change
    ''' only this run, and the shared base stays detached.
    ''' </summary>
    Private Function NewRun(ByVal DocP As Wordprocessing.Paragraph, ByVal rPr As Wordprocessing.RunProperties) As Wordprocessing.Run
        Dim R As Wordprocessing.Run = DocP.AppendChild(Of Wordprocessing.Run)(New Run())
        R.AppendChild(Of OpenXmlElement)(rPr.CloneNode(True))
        Return R
    End Function

    ''' <summary>
    ''' Every paragraph the parser creates comes from here, so each one has ParagraphProperties with
    ''' a style ID, which the Align helpers assume.
    ''' </summary>
    Private Function NewParagraph(ByVal DocB As Wordprocessing.Body,
                                      Optional ByVal StyleID As String = "scb") As Wordprocessing.Paragraph
        Dim P As New Wordprocessing.Paragraph
        Call ApplyStyleToParagraph(StyleID, P)
        Return DocB.AppendChild(Of Wordprocessing.Paragraph)(P)

    End Function

    ''' <summary>
    ''' The break sits in its own unstyled paragraph with a single run.
    ''' </summary>
    Private Sub AddPageBreak(ByVal DocB As Wordprocessing.Body)
        Dim P As Wordprocessing.Paragraph = New Wordprocessing.Paragraph(
                                              New Wordprocessing.Run(
                                                  New Wordprocessing.Break() With {.Type = BreakValues.Page}))
        DocB.Append(P)

    End Sub

    ''' <summary>
    ''' Setting Justification directly on the paragraph overrides the alignment of its style.
    ''' </summary>
    Private Sub AlignCenter(ByVal P As Wordprocessing.Paragraph)
        P.ParagraphProperties.Justification = _
          New Justification() With {.Val = JustificationValues.Center}
    End Sub

    Private Sub AlignLeft(ByVal P As Wordprocessing.Paragraph)
        P.ParagraphProperties.Justification = _
          New Justification() With {.Val = JustificationValues.Left}
    End Sub

    Private Sub AlignRight(ByVal P As Wordprocessing.Paragraph)
        P.ParagraphProperties.Justification = _
          New Justification() With {.Val = JustificationValues.Right}
    End Sub

    ''' <summary>
    ''' Writes a fixed sample through the helpers, with "Palatino Linotype" as the base font. It
    ''' adds no style part, and any exception is discarded. The two NewParagraph calls in a row
    ''' leave an empty paragraph between the bold and italic lines.
    ''' </summary>
    Private Sub TestExp(ByVal strDocxFilename As String)
        Dim DocB As Wordprocessing.Body = Nothing
        Dim DocP As Wordprocessing.Paragraph = Nothing
        Dim DocR As Wordprocessing.Run = Nothing
        Dim DocRP As Wordprocessing.RunProperties = Nothing
        DocRP = New RunProperties(New RunFonts With {.Ascii = "Palatino Linotype"})
        Try
            Using Doc As WordprocessingDocument = WordprocessingDocument.Create(strDocxFilename, WordprocessingDocumentType.Document)
                Dim MDP As MainDocumentPart = Doc.AddMainDocumentPart()
                MDP.Document = New Document()
                DocB = MDP.Document.AppendChild(New Wordprocessing.Body())
                DocP = NewParagraph(DocB, "scb")
                DocR = NewRun(DocP, DocRP)
                Call AddText(DocR, "Plain text ")
                Call BoldOn(DocR)
                Call AddText(DocR, "Bold text ")
                Call BoldOff(DocR)
                Call AddText(DocR, "Plain text ")
                DocP = NewParagraph(DocB, "scb")
                DocR = NewRun(DocP, DocRP)
                DocP = NewParagraph(DocB, "scb")
                DocR = NewRun(DocP, DocRP)
                Call ItalicsOn(DocR)
                Call AddText(DocR, "Italic text ")
                Call ItalicsOff(DocR)
                Call AddText(DocR, "Plain text ")
                Call AddPageBreak(DocB)
                DocP = NewParagraph(DocB, "scb")
                DocR = NewRun(DocP, DocRP)
                Call StrikeOn(DocR)
                Call AddText(DocR, "Strikeout text ")
                Call StrikeOff(DocR)
                Call UnderlineOn(DocR)
                Call AddText(DocR, "Underline text ")
                Call UnderlineOff(DocR)
                Call AddText(DocR, "Plain text ")
            End Using
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The list is tested with Contains, which is a substring test. A code always runs from "[" to
    ''' the first "]", however, so the only substrings it can equal are whole entries: "[b]" passes
    ''' and "[x]" does not. "[]" is rejected earlier for being shorter than three characters.
    ''' </summary>
    Public Function IsMarkupCode(ByVal strCode As String) As Boolean
        If strCode.Length < 3 Then Return False
        If "[pb],[b],[u],[i],[s],[/b],[/u],[/i],[/s],[c],[/c],[l],[/l],[r],[/r],[/style]".Contains(strCode.ToLower) = True Then Return True
        If SecondaryCheck(strCode.ToLower) = True Then Return True
        Return False
    End Function

    Private Function SecondaryCheck(ByVal strCode As String) As Boolean
        ' Style names may hold only ASCII letters and digits. The second pattern accepts "[h0]" to
        ' "[h9]" and their closing forms. Both match the whole code only.
        Dim ReStyle As New System.Text.RegularExpressions.Regex("^\[style=[a-zA-Z0-9]+\]$")
        Dim m As System.Text.RegularExpressions.Match = ReStyle.Match(strCode)
        If m.Success = True Then Return True
        Dim ReHighlight As New System.Text.RegularExpressions.Regex("^\[/?h[0-9]\]$")
        m = ReHighlight.Match(strCode)
        If m.Success = True Then Return True
        Return False
    End Function

End Class
End Namespace
