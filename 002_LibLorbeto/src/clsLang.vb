' Translates user-interface text between English and the languages held as text files in a
' Languages folder under the application path. Init scans that folder for each file's display
' name. SetLanguage loads one file into a dictionary from English to translation, plus a reverse
' dictionary from translation to English. GetTranslation and the form walkers use both
' dictionaries, so text already in any loaded language is mapped back to English before it is
' looked up again. RevertToEnglish flips the loaded dictionary instead of clearing it, and
' ForceConformLanguageFiles rewrites every language file to follow Template.txt.
Imports System.IO
Imports System.Reflection
Imports LibLorbeto.Globals
Imports LibLorbeto.Compat

Public Class clsLang
    Private Initialised As Boolean
    ''' <summary>
    ''' Filenames of the language files, combined with LanguagesFolder when opened; index n here and
    ''' in colLanguages refers to the same file, and the code counts from 1.
    ''' </summary>
    Protected colLanguageFiles As New clsCollection(Of String)
    ''' <summary>
    ''' Display name for each language file, taken from its first line that is neither blank nor a
    ''' comment, or "Language n" when the file has no such line.
    ''' </summary>
    Protected colLanguages As New clsCollection(Of String)
    ''' <summary>
    ''' English text to translated text for the loaded language; after RevertToEnglish the pairs are
    ''' flipped, so the keys are translations.
    ''' </summary>
    Protected colLoadedLanguage As New Generic.Dictionary(Of String, String)
    ''' <summary>
    ''' Translated text back to its English key; it is only added to in this class, so text from a
    ''' language loaded earlier still maps to English.
    ''' </summary>
    Friend colBackToEnglish As New Generic.Dictionary(Of String, String)
    ''' <summary>
    ''' Holds the name line of the loaded file, or "English"; SetLanguage and RevertToEnglish
    ''' compare against it to skip work.
    ''' </summary>
    Protected LoadedLanguageName As String = ""
    Private mvarLanguagesFolder As String = ""


    ''' <summary>
    ''' Must run before the other members. It fixes the folder, marks English as current and lists
    ''' the languages, but loads no translations, so GetTranslation returns its input unchanged
    ''' until SetLanguage is called.
    ''' </summary>
    Public Sub Init(ApplicationPath As String)
        mvarLanguagesFolder = Path.Combine(ApplicationPath, "Languages")
        LoadedLanguageName = "English"
        ScanLanguageFiles()
    End Sub

    Public ReadOnly Property CurrentLanguage As String
        Get
            Return LoadedLanguageName
        End Get
    End Property

    Public ReadOnly Property LanguagesFolder As String
        Get
            Return mvarLanguagesFolder
        End Get
    End Property

    ReadOnly Property LanguageCount As Integer
        Get
            Return colLanguages.Count
        End Get
    End Property

    ''' <summary>
    ''' Display name for a language number, using the same numbering as SetLanguage(Integer) and
    ''' LanguageCount.
    ''' </summary>
    Default ReadOnly Property LanguageTitle(Index As Integer) As String
        Get
            Return colLanguages.Item(Index)
        End Get
    End Property

    ''' <summary>
    ''' The suffix is added after translating, so it never takes part in the lookup.
    ''' </summary>
    Public Function GetTranslation(WordToTranslate As String, AppendtoResult As String) As String
        Return GetTranslation(WordToTranslate) & AppendtoResult
    End Function

    ''' <summary>
    ''' Text holding a web address is returned as is. CRLF becomes the marker ^m, because the files
    ''' are split on CRLF and keep multi-line text on one line. Trailing spaces are trimmed and a
    ''' single space is put back. Text already in a loaded language is mapped back to English, then
    ''' the English is looked up, and anything not found is returned unchanged. With "Close||Fermer"
    ''' loaded, "Close  " becomes "Fermer " and "Fermer" stays "Fermer".
    ''' </summary>
    Public Function GetTranslation(WordToTranslate As String) As String
        Try
            If colLoadedLanguage.Count = 0 Then Return WordToTranslate
        Catch ex As Exception
            cLog.AddAction(ex, MethodBase.GetCurrentMethod)
        End Try

        Try
            ' A Nothing argument throws here; the exception is logged, and the empty-string check
            ' below then returns "", since VB treats Nothing as equal to "".
            If WordToTranslate.ToLower.Contains("www.") _
            Or WordToTranslate.ToLower.Contains("http:") _
            Or WordToTranslate.ToLower.Contains("https:") _
            Or WordToTranslate.ToLower.Contains("lorbeto.com") Then
                Return WordToTranslate
            End If
        Catch ex As Exception
            cLog.AddAction(ex, MethodBase.GetCurrentMethod)
        End Try

        ' If a later step throws, the caller gets whatever had been assigned by then, starting
        ' from this empty string.
        GetTranslation = ""

        Dim blnTrailingSpace As Boolean
        Try
            If WordToTranslate = "" Then Return ""

            If WordToTranslate.Contains(vbCrLf) Then WordToTranslate = CompatStd.Replace(WordToTranslate, vbCrLf, "^m")

            If WordToTranslate.EndsWith(" ") Then
                blnTrailingSpace = True
                WordToTranslate = WordToTranslate.TrimEnd
            End If

            'Check whether we actually need to fetch a translation
            If colBackToEnglish.ContainsKey(WordToTranslate) Then WordToTranslate = colBackToEnglish(WordToTranslate)

            If colLoadedLanguage.ContainsKey(WordToTranslate) Then
                GetTranslation = colLoadedLanguage.Item(WordToTranslate)
            Else
                'Don't translate - it's probably somebody's name, home address or serial number
                GetTranslation = WordToTranslate
            End If
            ' Turns the marker back into CRLF, so a translation in the file can also use ^m to
            ' produce line breaks.
            If GetTranslation.Contains("^m") Then GetTranslation = CompatStd.Replace(GetTranslation, "^m", vbCrLf)
            If blnTrailingSpace Then GetTranslation &= " "
        Catch ex As Exception
            cLog.AddAction(ex, MethodBase.GetCurrentMethod)
        End Try
    End Function

    ''' <summary>
    ''' Puts the form's title and the text of each control, menu item and tool button through
    ''' GetTranslation. Text boxes hold the user's text and are left alone.
    ''' </summary>
    Public Sub TranslateForm(Form As Windows.Forms.Form)
        Form.Text = GetTranslation(Form.Text)
        ' Because GetTranslation maps text of any loaded language back to English first, a form
        ' can be translated again after a language change.
        TranslateControls(Form.Controls)
    End Sub

    ''' <summary>
    ''' Walks the control tree depth first. A ToolStrip's own Text is not translated, only its
    ''' items, and text boxes are skipped but their child controls are still visited.
    ''' </summary>
    Private Sub TranslateControls(Controls As Windows.Forms.Control.ControlCollection)
        For Each Ctl As Windows.Forms.Control In Controls
            If TypeOf Ctl Is Windows.Forms.ToolStrip Then
                TranslateItems(DirectCast(Ctl, Windows.Forms.ToolStrip).Items)
            ElseIf Not TypeOf Ctl Is Windows.Forms.TextBoxBase Then
                Ctl.Text = GetTranslation(Ctl.Text)
            End If
            TranslateControls(Ctl.Controls)
        Next
    End Sub

    ''' <summary>
    ''' Recurses into drop-down items, so nested menus at any depth are translated; tooltips are
    ''' translated only when set.
    ''' </summary>
    Private Sub TranslateItems(Items As Windows.Forms.ToolStripItemCollection)
        For Each Item As Windows.Forms.ToolStripItem In Items
            Item.Text = GetTranslation(Item.Text)
            If Item.ToolTipText <> "" Then Item.ToolTipText = GetTranslation(Item.ToolTipText)
            If TypeOf Item Is Windows.Forms.ToolStripDropDownItem Then TranslateItems(DirectCast(Item, Windows.Forms.ToolStripDropDownItem).DropDownItems)
        Next
    End Sub

    ''' <summary>
    ''' Finds the first language whose display name matches and loads it by number; an unknown name
    ''' leaves the current language in place.
    ''' </summary>
    Public Sub SetLanguage(LanguageName As String)
        For I As Integer = 1 To LanguageCount
            If colLanguages.Item(I) = LanguageName Then
                SetLanguage(I)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' A number of 0 or below returns to English, and 0 does nothing when English is already
    ''' current. A number whose display name is already current also does nothing. Otherwise the
    ''' translation dictionary is emptied and refilled from that file.
    ''' </summary>
    Public Sub SetLanguage(LanguageNum As Integer)
        Try
            If LoadedLanguageName = "English" And LanguageNum = 0 Then Exit Sub
            If LanguageNum < 1 Then
                RevertToEnglish()
                Exit Sub
            End If

            If LoadedLanguageName = colLanguages.Item(LanguageNum) Then Exit Sub

            Dim strLanguageFile As String = Path.Combine(LanguagesFolder, colLanguageFiles.Item(LanguageNum))

            colLoadedLanguage.Clear()
            ' LoadedLanguageName is passed ByRef, so it becomes this file's name line;
            ' colBackToEnglish is not cleared first, so entries already in it win over duplicates
            ' from this file.
            LoadLanguagefile(strLanguageFile, LoadedLanguageName, colLoadedLanguage, colBackToEnglish)

        Catch ex As Exception
            cLog.AddAction(ex, MethodBase.GetCurrentMethod)
        End Try
    End Sub

    ''' <summary>
    ''' Tabs are removed anywhere in a line, and blank lines and lines starting with # are skipped.
    ''' The first remaining line is the language name, and each later line is key||value. A line
    ''' missing either side is ignored. For a repeated key, or a repeated value in the reverse map,
    ''' the first one read wins. "Close||Fermer" adds Close→Fermer and Fermer→Close.
    ''' </summary>
    Private Sub LoadLanguagefile(LanguageFilename As String, ByRef LanguageName As String, ByRef colLang As Generic.Dictionary(Of String, String), ByRef colEng As Generic.Dictionary(Of String, String))
        Dim HaveAbbr As Boolean
        Dim strThisline As String
        Dim strKey, strValue As String
        Dim strTextLines As String = ""

        Try
            If cFile.IsUnicodeFile(LanguageFilename) = True Then
                cFile.ReadUnicodeForced(LanguageFilename, strTextLines)
            Else
                cFile.ReadAsciiForced(LanguageFilename, strTextLines)
            End If

            For Each strThisline In CompatStd.Split(strTextLines, vbCrLf, False)
                strThisline = strThisline.Trim
                strThisline = CompatStd.Replace(strThisline, vbTab, "")
                If strThisline = "" Then Continue For
                If strThisline.StartsWith("#") Then Continue For

                If Not HaveAbbr Then
                    LanguageName = strThisline
                    HaveAbbr = True
                Else
                    strValue = AfterBreak(strThisline)
                    strKey = BeforeBreak(strThisline)
                    If strValue <> "" And strKey <> "" Then
                        If colLang.ContainsKey(strKey) = False Then colLang.Add(strKey, strValue)
                        If colEng.ContainsKey(strValue) = False Then colEng.Add(strValue, strKey)
                    End If
                End If
            Next
        Catch ex As Exception
            cLog.AddAction(ex, MethodBase.GetCurrentMethod)
        End Try
    End Sub

    ''' <summary>
    ''' Load the names of the fles, and the labels to be displayed,;  but do not load the actual translation files
    ''' </summary>
    Private Sub ScanLanguageFiles()
        ' Both lists are rebuilt together, so a language number keeps pointing at the same file in
        ' each.
        colLanguageFiles.Clear()
        colLanguages.Clear()

        cFile.FillFiles(LanguagesFolder, "*.txt", colLanguageFiles)
        If colLanguageFiles.Count = 0 Then
            cLog.AddWarning("No translation files found in " & LanguagesFolder, MethodBase.GetCurrentMethod)
            Exit Sub
        End If

        Dim colEnglish As New clsCollection(Of String)
        Dim iLangFile As Integer
        Dim tsTextFile As StreamReader
        Dim strThisline As String
        Dim HasName As Boolean
        Dim LanguageFile As String

        Try
            ' The template is not a language, so it is dropped before numbering; errors from the
            ' removal are ignored.
            If colLanguageFiles.Contains("template.txt") Then colLanguageFiles.Remove("template.txt")
        Catch ex As Exception
        End Try

        Try
            ' Each file is read only up to its first line that is neither blank nor a comment, and
            ' that line becomes the display name.
            For iLangFile = 1 To colLanguageFiles.Count
                LanguageFile = Path.Combine(LanguagesFolder, colLanguageFiles.Item(iLangFile))
                tsTextFile = cFile.OpenExistingFileAuto(LanguageFile)
                HasName = False
                ' Continue Do jumps to the Loop Until test, so skipped lines still end the loop
                ' once the stream is exhausted.
                Do
                    ' An empty file gives Nothing, read as a blank line.
                    strThisline = If(tsTextFile.ReadLine, "")
                    strThisline = strThisline.Trim
                    strThisline = CompatStd.Replace(strThisline, vbTab, "")
                    If strThisline = "" Then Continue Do
                    If CompatStd.Left(strThisline, 1) = "#" Then Continue Do
                    colLanguages.Add(strThisline, "", Nothing, Nothing)
                    colEnglish.Add(strThisline, "", Nothing, Nothing)
                    HasName = True
                    Exit Do
                Loop Until tsTextFile.EndOfStream = True
                tsTextFile.Close()
                ' Keeps the two lists the same length; a third file holding only comments is
                ' listed as "Language 3".
                If HasName = False Then
                    strThisline = "Language " & iLangFile
                    colLanguages.Add(strThisline, "", Nothing, Nothing)
                End If
            Next
        Catch ex As Exception
            cLog.AddAction(ex, MethodBase.GetCurrentMethod)
        End Try
    End Sub

    ''' <summary>
    ''' Instr is 1-based and returns 0 when there is no "||". For "Save || Enregistrer" it returns
    ''' 6, so the left five characters "Save " are trimmed to "Save". Only the first "||" splits the
    ''' line.
    ''' </summary>
    Private Function BeforeBreak(LineOfData As String) As String
        Dim iPipePos As Integer
        iPipePos = CompatStd.Instr(LineOfData, "||", CompatStd.CompareMethod.Text)
        If iPipePos > 0 Then
            Return CompatStd.Left(LineOfData, iPipePos - 1).Trim
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' For the same line, the text from position 8 is " Enregistrer", which is trimmed to
    ''' "Enregistrer"; any later "||" stays in the value.
    ''' </summary>
    Private Function AfterBreak(LineOfData As String) As String
        Dim iPipePos As Integer
        iPipePos = CompatStd.Instr(LineOfData, "||", CompatStd.CompareMethod.Text)
        If iPipePos > 0 Then
            Return CompatStd.Trim(CompatStd.Mid(LineOfData, iPipePos + 2))
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Flips each English→translation pair to translation→English instead of clearing.
    ''' GetTranslation then turns translated text back into English: "Fermer" maps to "Close"
    ''' through colBackToEnglish, and "Close" is no longer a key, so "Close" is returned. The name
    ''' check stops the flip from running twice.
    ''' </summary>
    Public Sub RevertToEnglish()
        'Reverse the translation dictionary
        Dim strEnglish As String
        Dim strTranslation As String
        Try
            If LoadedLanguageName = "English" Then Exit Sub
            LoadedLanguageName = "English"
            If colLoadedLanguage.Count = 0 Then Exit Sub

            For Each strEnglish In colBackToEnglish.Values
                Try
                    If colLoadedLanguage.ContainsKey(strEnglish) Then
                        strTranslation = colLoadedLanguage.Item(strEnglish)
                        colLoadedLanguage.Remove(strEnglish)
                        ' Removing a key equal to the translation first keeps Add from failing on
                        ' a duplicate; a pair whose translation equals its English ends up
                        ' unchanged.
                        If colLoadedLanguage.ContainsKey(strTranslation) Then colLoadedLanguage.Remove(strTranslation)
                        colLoadedLanguage.Add(strTranslation, strEnglish)
                    End If
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
            cLog.AddAction(ex, MethodBase.GetCurrentMethod)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" for text that contains any of the listed substrings, compared without regard to
    ''' case, or that parses as a number; otherwise it returns the input, which is also returned if
    ''' anything throws.
    ''' </summary>
    Protected Function FilterString(ByVal Str As String) As String
        Try
            If CompatStd.Instr(Str, "(c)", CompatStd.CompareMethod.Text) > 0 Then
                Return ""
            ElseIf CompatStd.Instr(Str, "lorbeto", CompatStd.CompareMethod.Text) > 0 Then
                Return ""
            ElseIf CompatStd.Instr(Str, "www.", CompatStd.CompareMethod.Text) > 0 Then
                Return ""
            ElseIf CompatStd.Instr(Str, "iinet", CompatStd.CompareMethod.Text) > 0 Then
                Return ""
            ElseIf CompatStd.Instr(Str, "\", CompatStd.CompareMethod.Text) > 0 Then
                Return ""
            ElseIf CompatStd.Instr(Str, "Lordelia", CompatStd.CompareMethod.Text) > 0 Then
                Return ""
            ElseIf Double.TryParse(Str, Nothing) = True Then
                Return ""
            Else
                Return Str
            End If
        Catch ex As Exception
            cLog.AddAction(ex, MethodBase.GetCurrentMethod)
            Return Str
        End Try
    End Function

    Public Sub AddStringToTemplate(strResource As String, TemplateFile As String)
        ' Writes the entry with nothing after "||", and LoadLanguagefile ignores such a line until
        ' a translation is filled in.
        cFile.AppendToTextFile(TemplateFile, strResource & "||", False)
    End Sub

    Public Sub AddCommentToTemplate(strComment As String, TemplateFile As String)
        ' Lines starting with "#" are skipped by every reader in this class.
        cFile.AppendToTextFile(TemplateFile, "# " & strComment, False)
    End Sub

    Public Sub ForceConformLanguageFiles()
        'Forces all loaded language files comply with the Template file, leaving any unique
        'strings intact, but keeping them together at the bottom of the newly-conformed file - by Section
        'Also forces at least one blank line between sections

        Dim i As Integer
        ' Built for one language file at a time: blank and comment lines under Key_<line number>,
        ' and each key||value pair with its first value.
        Dim colSegregator As New Generic.Dictionary(Of String, String)
        ' Built from Template.txt: each line without || under Key_<line number>, holding the line
        ' itself, and each template key mapped to itself, so the values are template lines or
        ' English keys.
        Dim colTranslator As New Generic.Dictionary(Of String, String)
        Dim colUsefulness As New clsCollection(Of String)
        Dim strFileContents As String = ""
        Dim strThisline As String = ""

        Dim strEnglishString As String
        Dim strTranslation As String
        Dim strKey, strValue As String
        Dim lineno As Integer

        Dim HasLanguageName As Boolean
        Dim LanguageName As String = ""

        Dim IsUnicode As Boolean
        Try
            Dim strTemplatefilename As String = Path.Combine(LanguagesFolder, "Template.txt")
            ' The template is always read as Unicode, whatever its encoding. Without it every
            ' language file would lose its translations, so nothing is conformed.
            If Not cFile.ReadUnicodeForced(strTemplatefilename, strFileContents) Then Exit Sub
            Dim astrContent As String() = cText.TextStringToArray(strFileContents)

            lineno = 0
            For Each strThisline In astrContent
                lineno += 1
                strThisline = strThisline.Trim
                strThisline = CompatStd.Replace(strThisline, vbTab, "")
                If CompatStd.Instr(strThisline, "||", CompatStd.CompareMethod.Text) = 0 Then
                    ' Line numbers give each blank, comment and name line a distinct key, so
                    ' repeated blank lines are all kept; any exception in this pass is logged and
                    ' no file is rewritten.
                    colTranslator.Add("Key_" & lineno, strThisline)
                Else
                    strKey = BeforeBreak(strThisline)
                    If colTranslator.ContainsKey(strKey) = False Then colTranslator.Add(strKey, strKey)
                End If
            Next
        Catch ex As Exception
            cLog.AddAction(ex, MethodBase.GetCurrentMethod)
            Exit Sub
        End Try

        Try
            ' Each file is read with the encoding detected for it and written back the same way,
            ' replacing its contents.
            For i = 1 To LanguageCount
                Dim fstreamLanguageFile As String = Path.Combine(LanguagesFolder, colLanguageFiles.Item(i))
                HasLanguageName = False
                colSegregator.Clear()

                colUsefulness.Clear()
                If cFile.IsUnicodeFile(fstreamLanguageFile) = True Then
                    cFile.ReadUnicodeForced(fstreamLanguageFile, strFileContents)
                    IsUnicode = True
                Else
                    cFile.ReadAsciiForced(fstreamLanguageFile, strFileContents)
                    IsUnicode = False
                End If

                Dim astrContent As String() = cText.TextStringToArray(strFileContents)
                lineno = 0
                For Each strThisline In astrContent

                    lineno += 1
                    strThisline = strThisline.Trim
                    strThisline = strThisline.Replace(vbTab, "")
                    If strThisline Is Nothing Then
                        colSegregator.Add("Key_" & lineno, "")
                    ElseIf strThisline.StartsWith("#") Then
                        colSegregator.Add("Key_" & lineno, strThisline)
                    ElseIf strThisline = "" Then
                        colSegregator.Add("Key_" & lineno, strThisline)
                    Else
                        ' As in LoadLanguagefile, the first line that is neither blank nor a
                        ' comment is taken as the language name.
                        If HasLanguageName = False Then
                            HasLanguageName = True
                            LanguageName = strThisline
                        Else
                            strValue = AfterBreak(strThisline)
                            strKey = BeforeBreak(strThisline)
                            If strKey <> "" And strValue <> "" Then
                                If colSegregator.ContainsKey(strKey) = False Then colSegregator.Add(strKey, strValue)
                            End If
                        End If
                    End If
                Next

                'Reconstitute the translator dict entries where they can be found, and if they have a value
                HasLanguageName = False
                ' Blank and comment template lines are copied. The first other template line
                ' stands for the name line and becomes this file's language name. Each later
                ' English key is written with this file's translation.
                For Each strEnglishString In colTranslator.Values
                    If strEnglishString Is Nothing Then
                        colUsefulness.Add("", "", Nothing, Nothing)
                    ElseIf (strEnglishString.StartsWith("#")) Or (strEnglishString = "") Then
                        colUsefulness.Add(strEnglishString, "", Nothing, Nothing)
                    ElseIf HasLanguageName = False Then
                        HasLanguageName = True
                        colUsefulness.Add(LanguageName, "", Nothing, Nothing)
                    Else
                        ' A template key missing from this file is written as a commented
                        ' English||English line, so the file still lists every template key.
                        If colSegregator.ContainsKey(strEnglishString) Then
                            strTranslation = colSegregator.Item(strEnglishString)
                            If colUsefulness.Contains(strTranslation) = False Then
                                ' A translation equal to its English is written commented out, so
                                ' it is kept but skipped on load; "OK||OK" becomes "# OK||OK".
                                If strEnglishString = strTranslation Then
                                    colUsefulness.Add("# " & strEnglishString & "||" & strTranslation, "", Nothing, Nothing)
                                Else
                                    colUsefulness.Add(strEnglishString & "||" & strTranslation, strTranslation, Nothing, Nothing)
                                End If
                            End If
                        Else
                            'Oh dear!
                            colUsefulness.Add("# " & strEnglishString & "||" & strEnglishString, "", Nothing, Nothing)
                        End If
                    End If
                Next
                ' AppendLine after vbCrLf yields a blank line, which separates the sections.
                colUsefulness.Add(vbCrLf, "", Nothing, Nothing)
                colUsefulness.Add("# Unknown translation strings - - - - - - - - -", "", Nothing, Nothing)
                colUsefulness.Add(vbCrLf, "", Nothing, Nothing)
                'Now add any untranslateables to the bottom of the lang file. These should be added to the Template
                For Each strKey In colSegregator.Keys
                    ' Entries not written above go to the bottom, commented out. Blank values and
                    ' comment lines, whose values start with #, are skipped, as are values
                    ' colUsefulness already contains.
                    strValue = colSegregator.Item(strKey)
                    If strValue = "" Then Continue For
                    If colUsefulness.Contains(strValue) Then Continue For
                    If strValue.StartsWith("#") Then Continue For
                    colUsefulness.Add("# " & strKey & "||" & strValue, "", Nothing, Nothing)
                Next
                colUsefulness.Add(vbCrLf, "", Nothing, Nothing)
                colUsefulness.Add("# - - - - - - - - - - - - - - - - - - - - - -", "", Nothing, Nothing)

                Dim objSB As New Text.StringBuilder
                For Each strThisline In colUsefulness
                    objSB.AppendLine(strThisline)
                Next
                If IsUnicode Then
                    cFile.WriteUnicodeForced(fstreamLanguageFile, objSB.ToString)
                Else
                    cFile.WriteAsciiForced(fstreamLanguageFile, objSB.ToString)
                End If
            Next
        Catch ex As Exception
            cLog.AddAction(ex, MethodBase.GetCurrentMethod)
        End Try
    End Sub
End Class
