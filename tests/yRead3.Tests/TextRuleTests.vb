Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing
Imports LibLorbeto
Imports LibLorbeto.Compat
Imports LibLorbeto.Globals

''' <summary>
''' The library's text, markup, RTF, HTML and .docx rules.
''' </summary>
Public Class TextRuleTests
    <Fact>
    Public Sub SplittingAndCaseConversion()
        ' Two separators back to back give an empty piece between them.
        Assert.Equal({"a", "", "b"}, CompatStd.Split("a----b", "--"))
        ' A leading separator gives a leading empty piece.
        Assert.Equal({"", "a", "b"}, CompatStd.SplitLarge("--a--b", "--"))
        Assert.Equal("HELLO WORLD", CompatStd.StrConv("hello world", CompatStd.VbStrConv.Uppercase))
        ' PathWithSlash is the current directory with one separator appended.
        Assert.Equal(Environment.CurrentDirectory & IO.Path.DirectorySeparatorChar, App.PathWithSlash)
    End Sub

    <Fact>
    Public Sub SearchingAndCuttingText()
        Dim Words As New clsCollection(Of String)
        Words.Add("dog")
        ' With False, "dog" and "DOG" both match, giving 2.
        Assert.Equal(2, cText.GetWordLocations("The dog and the DOG", Words, False).Count)
        ' Matches ignore case, do not overlap, are 1-based and end with a 0: "aaAA" matches at 1
        ' and 3 but not at 2.
        Assert.Equal({1, 3, 0}, cText.FindEvery("aaAA", "aa"))
        ' Returns the text after the first ": ".
        Assert.Equal("Hi", cText.StripToFirstMatch("Subject: Hi", ": "))
        ' With False, "b/" matches "B/", so only the text after it is kept.
        Assert.Equal("c", cText.KeepStringAfter("a/B/c", "b/", False))
        ' Letters and digits stay, as do the listed extra characters "-" and "]", while "!" goes.
        Assert.Equal("a-b]cz", cText.RemoveNonAlphaNumericF("a-b]c!z", "-]"))
        Dim Markup As String = "x[b]a-b[b]c-d[/b]"
        ' Only the dash in "c-d" changes, because the block runs from the last [b] before [/b].
        ' The call returns True when a replacement was made.
        Assert.True(cText.ReplaceWithinBlocks(Markup, "[b]", "[/b]", "-", "+"))
        Assert.Equal("x[b]a-b[b]c+d[/b]", Markup)
    End Sub

    <Fact>
    Public Sub HtmlBecomesMarkup()
        Dim Rtf As New clsRTF
        ' A line feed inside a paragraph becomes a space, while paragraph ends and br become CRLF,
        ' with none left at the end.
        Assert.Equal("wrapped over lines" & vbCrLf & "next" & vbCrLf & "line", Rtf.HTMLToMarkupNew("<html><body><p>wrapped" & vbLf & "over lines</p><p>next<br>line</p></body></html>"))
    End Sub

    <Fact>
    Public Sub RtfFieldsAlignmentAndUnicode()
        Const Header As String = "{\rtf1\ansi{\fonttbl{\f0\fnil\fcharset0 Arial;}}\f0 "
        ' Of a field, only the visible result text is kept, not its instruction.
        Assert.Equal("See here now", New clsRTF().RTFToMarkup(Header & "See {\field{\*\fldinst HYPERLINK x}{\fldrslt here}} now}").Trim)
        ' \qc makes the paragraph centred, marked with [c].
        Assert.EndsWith("[c]Centred[/c]", New clsRTF().RTFToMarkup(Header & "\qc Centred}").Trim)
        Assert.Equal("Smile " & Char.ConvertFromUtf32(&H1F600), New clsRTF().RTFToMarkup(Header & "Smile \u-10179?\u-8704?}").Trim)
        Assert.Equal(ChrW(20013) & ChrW(25991), New clsRTF().RTFToMarkup("{\rtf1\ansi{\fonttbl{\f0\fnil\fcharset134 SimSun;}}\f0 \u20013?\u25991?}").Trim)
    End Sub

    <Fact>
    Public Sub MarkupBecomesRtf()
        ' Heading tags [h1] to [h8] produce \highlight in the RTF.
        Dim Rtf As String = New clsRTF().MarkupToRTF("[h1]one[/h1] [h8]two[/h8]")
        Assert.Contains("\highlight", Rtf)
        ' Colours the words "Arial" and "par" in red.
        Dim Marked As String = MarkWords(New clsRTF, "{\rtf1\ansi{\fonttbl{\f0\fnil Arial;}}{\colortbl ;\red0\green0\blue0;}\f0 Arial par\par}", New clsCollection(Of String) From {"Arial", "par"}, System.Drawing.Color.Red)
        Assert.Contains("{\f0\fnil Arial;}", Marked)
        Assert.Contains("\par}", Marked)
        Assert.Matches("\\cf\d+ Arial\\cf0", Marked)
    End Sub

    <Fact>
    Public Sub DictionaryWordsAndLanguageFiles()
        Dim Dictionary As New LibLorbeto.clsDict
        Dictionary.LoadDict(TempFile("words.dic", "one" & vbCrLf))
        ' A word not in the loaded dictionary is added and reported as True.
        Assert.True(Dictionary.AddNewWord("two", False))

        ' A language file is read from a Languages folder under the folder passed to Init.
        Dim German As String = TempFile("Deutsch.txt", "Deutsch" & vbCrLf & "Hello||Hallo" & vbCrLf)
        Dim Folder As String = IO.Path.GetDirectoryName(German)
        Directory.CreateDirectory(IO.Path.Combine(Folder, "Languages"))
        File.Move(German, IO.Path.Combine(Folder, "Languages", "Deutsch.txt"))
        Dim Languages As New clsLang
        Languages.Init(Folder)
        Languages.ForceConformLanguageFiles()
        ' An already conforming file is left with exactly the same text.
        Assert.Equal("Deutsch" & vbCrLf & "Hello||Hallo" & vbCrLf, File.ReadAllText(IO.Path.Combine(Folder, "Languages", "Deutsch.txt")))
    End Sub

    <Fact>
    Public Sub DocxKeepsFormattingBreaksAndTags()
        Dim Name As String = TempFile("out.docx", "")
        ' The markup mixes a centred title, a stray "[" that is not a tag, a highlight, bold, a
        ' [pb] page break and an [i] that is never closed.
        Assert.True(New DocX.clsWriteDocX().WriteMarkup("[c]Title[/c]" & vbLf & "a [ b [h1]lit[/h1] [b]bold[/b] plain[pb]Next [i]tail text", Name))
        Using Doc As WordprocessingDocument = WordprocessingDocument.Open(Name, False)
            ' The written package must pass Open XML validation with no errors.
            Assert.Empty(New DocumentFormat.OpenXml.Validation.OpenXmlValidator().Validate(Doc.MainDocumentPart))
        End Using
        Dim Markup As String = New DocX.clsReadDocX().ReadFileToMarkup(Name)
        ' The stray "[" and the highlight survive the round trip as written.
        Assert.Contains("a [ b [h1]lit[/h1]", Markup)
        Assert.Matches("plain\s+Next ", Markup)
        ' The unclosed [i] comes back closed at the end.
        Assert.EndsWith("[i]tail text[/i]", Markup)

        Using Doc As WordprocessingDocument = WordprocessingDocument.Create(Name, DocumentFormat.OpenXml.WordprocessingDocumentType.Document)
            ' A Break inside one run must read back as Environment.NewLine between the two texts.
            Doc.AddMainDocumentPart().Document = New Document(New Body(New Paragraph(New Run(New Text("one"), New Break(), New Text("two")))))
        End Using
        Assert.Equal("one" & Environment.NewLine & "two", New DocX.clsReadDocX().ReadFileToMarkup(Name).Trim)
    End Sub
End Class
