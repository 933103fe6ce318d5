' Reads a loaded text, RTF or HTML file aloud one sentence at a time through clsTalker,
' highlighting each sentence in RichTextBox1 as it is queued. StartTalking queues the sentence at
' the caret with AddSentence, which finds its end with EndOfSentence and records SpeakStartPos and
' SpeakEndPos. Each SpeakCompleted event then queues the next sentence from SpeakEndPos, until
' AddSentence returns False or Stopped is set. The Paused and Stopped flags, shared by the toolbar
' handlers, PauseUnpause and the completion handler, decide whether Play resumes or restarts.
' frmMain_Load must run first, because it sets DataPath and SETTINGS_FILE, loads settings and
' creates the Talker, SpeechSettings, GUT and Updater objects that handlers such as StartTalking
' and TimerUpdate_Tick use directly.
Imports LibLorbeto
Imports LibLorbeto.Globals
Friend Class frmMain
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Created in frmMain_Load. Its NewVersionAvailable event writes to the status label, and its
    ''' InstallFile event fills RunOnExit.
    ''' </summary>
    Private WithEvents Updater As LibLorbeto.frmUpdater
    Private Const ProgName As String = "yRead3"
    ''' <summary>
    ''' Empty until Updater_InstallFile stores a path. ShutDown runs it only after the settings have
    ''' been saved.
    ''' </summary>
    Private RunOnExit As String
    ''' <summary>
    ''' The font handlers only step while the size is strictly inside these bounds. For example, at
    ''' 8 points a decrease gives 7, and further decreases then do nothing.
    ''' </summary>
    Private Const MinFontSize As Short = 7
    Private Const MaxFontSize As Short = 42
    Private WithEvents Talker As LibLorbeto.SJSpeech.clsTalker
    Private WithEvents SpeechSettings As LibLorbeto.SJSpeech.frmConfig
    Private GUT As LibLorbeto.frmGutenbergCatalog
    ''' <summary>
    ''' True from a pause until the next resume. StartTalking checks it so that Play resumes the
    ''' current sentence instead of restarting from the caret.
    ''' </summary>
    Private Paused As Boolean
    ''' <summary>
    ''' Set by StopTalking and cleared by StartTalking just before the first sentence is queued.
    ''' Talker_SpeakCompleted checks it to end the reading chain.
    ''' </summary>
    Private Stopped As Boolean
    ''' <summary>
    ''' Zero-based character offsets into RichTextBox1.Text for the queued sentence, with the end
    ''' exclusive. The next sentence is searched from SpeakEndPos.
    ''' </summary>
    Private SpeakStartPos As Integer
    Private SpeakEndPos As Integer
    Private CurrentPos As Integer

    Private Sub SpeechSettings_ChangedVoice(ByVal NewVoice As String) Handles SpeechSettings.ChangedVoice
        Try
            ' The voice is saved before it is applied, so frmMain_Load restores it on the next
            ' start even if Talker is Nothing now.
            cSettings.sSet("LASTENGINE", NewVoice)
            If Talker IsNot Nothing Then
                Talker.SelectVoice(NewVoice)
            End If
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try
    End Sub

    Private Sub SpeechSettings_ChangedPitch(ByVal NewPitch As Short) Handles SpeechSettings.ChangedPitch
        Try
            ' The pitch is persisted first, for the same reason as the voice; frmMain_Load reads
            ' it back under the same key.
            cSettings.sSet("Pitch", NewPitch)
            If Talker IsNot Nothing Then
                Talker.ChangePitch(NewPitch)
            End If
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try
    End Sub

    Private Sub mnuQuit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuQuit.Click
        ShutDown()
    End Sub

    Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        cDict = New clsDict
        mnuReload.Enabled = False

        ' DataPath must exist before the log is redirected, before ConvertBackwardsCompat moves
        ' old files into it, and before SETTINGS_FILE is built from it.
        DataPath = cSpecialFolders.LocalAppFolderNoVersion
        cFile.MkMissingDir(DataPath)
        cLog.OverrideLogFilename(IO.Path.Combine(DataPath, "log.txt"))
        cLog.LogEvent("Program startup. " & My.Application.Info.AssemblyName & " " & cSubs.AppVersion, True)


        SETTINGS_FILE = IO.Path.Combine(DataPath, "yRead3.ini")
        ' This must precede LoadSettings, so that an ini left in the program folder is moved into
        ' DataPath and then read.
        ConvertBackwardsCompat()
        cSettings.LoadSettings(SETTINGS_FILE)

        Dim splash As New frmSplash
        splash.Show()

        'Language files
        splash.lblTitle.Text = "Loading language files"
        ' Loading runs on the UI thread, so DoEvents is needed for the splash label to repaint
        ' between stages.
        Application.DoEvents()
        Try
            cLang.Init(My.Application.Info.DirectoryPath)
            mnuLang.DropDownItems.Clear()
            ' English gets Tag 0 and each translated language gets its index 1..LanguageCount;
            ' LanguageChange passes the Tag to cLang.SetLanguage.
            Dim NewCtl As New ToolStripMenuItem
            NewCtl.Text = "English"
            NewCtl.Tag = 0
            mnuLang.DropDownItems.Add(NewCtl)
            AddHandler NewCtl.Click, AddressOf LanguageChange
            For iCtr As Short = 1 To cLang.LanguageCount
                NewCtl = New ToolStripMenuItem
                NewCtl.Text = cLang.LanguageTitle(iCtr)
                NewCtl.Tag = iCtr
                mnuLang.DropDownItems.Add(NewCtl)
                AddHandler NewCtl.Click, AddressOf LanguageChange
                ' The saved langID is compared with the menu text, which matches what
                ' LanguageChange stores, namely the clicked item's Text.
                If NewCtl.Text = cSettings.sGet("langID", "English") Then NewCtl.Checked = True
            Next
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try
        'set the language
        Try
            cLang.SetLanguage(cSettings.sGet("langID", "English"))
            cLang.TranslateForm(Me)
        Catch
            cLog.AddAction("Unable to set chosen language")
        End Try


        cLog.LogEvent("Initialising Talker")

        splash.lblTitle.Text = "Initialising Talker"
        Application.DoEvents()
        ' If the speech objects cannot be created, the program shows a message and ends
        ' immediately with End. No settings are saved in that case.
        Try
            Talker = New LibLorbeto.SJSpeech.clsTalker
        Catch ex As Exception
            MsgBox(".Net runtime 3.0 or later required for the speech engine.")
            cLog.LogEvent(".Net runtime 3.0 or later required for the speech engine.")
            splash.Hide()
            End
        End Try
        Try
            SpeechSettings = New LibLorbeto.SJSpeech.frmConfig
        Catch ex As Exception
            MsgBox(".Net runtime 3.0 or later required for the speech engine.")
            cLog.LogEvent(".Net runtime 3.0 or later required for the speech engine.")
            splash.Hide()
            End
        End Try

        splash.lblTitle.Text = "Initialising Speech Engine"
        Application.DoEvents()


        Dim LastEngine As String
        Dim Pitch As Short

        Try
            LastEngine = cSettings.sGet("LastEngine", "")
            ' An empty saved voice leaves the engine's default voice in place.
            If LastEngine <> "" Then
                Talker.SelectVoice(LastEngine)
            End If
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try
        Try
            Pitch = cSettings.sGet("Pitch", 0)
            Talker.ChangePitch(Pitch)
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try


        'user interface
        Try
            ' If the saved size cannot be used, the font set in the designer is kept. The default
            ' size is 14.
            RichTextBox1.Font = New Drawing.Font(RichTextBox1.Font.Name, cSettings.sGet("Fontsize", 14))
        Catch ex As Exception
            'do nothing
        End Try


        ' A file given on the command line is loaded and read at once. The saved window layout and
        ' the welcome text are applied only when no argument is given.
        If My.Application.CommandLineArgs.Count > 0 Then
            cLog.LogEvent("Command line set: loading " & My.Application.CommandLineArgs(0))
            LoadFile(My.Application.CommandLineArgs(0))
            cLog.LogEvent("Starting to read " & My.Application.CommandLineArgs(0))
            StartTalking()
        Else
            cSettingsW.ReadWindowSettings("Main", Me, True)
            RichTextBox1.Text = vbCrLf & "Welcome to yRead 3!" & vbCrLf & vbCrLf & _
            "Keen to get started? Load a file and click Play to start reading, or use the Gutenberg Catalogue option under the Tools menu to find free reading material." & vbCrLf & vbCrLf & _
            "Remember to visit the Lorbeto Software home page: http://www.lorbeto.example"
        End If

        splash.lblTitle.Text = "Loading PG Catalogue"
        Application.DoEvents()

        ' The catalogue data lives in DataPath and is loaded here, before any ShowDialog call from
        ' the Gutenberg menu handler.
        GUT = New LibLorbeto.frmGutenbergCatalog(DataPath, "YOUR-ASSOCIATE-TAG")
        GUT.LoadCat()

        Updater = New LibLorbeto.frmUpdater(False)
        ' The first tick disables the timer, so the automatic update check runs at most once per
        ' start.
        TimerUpdate.Enabled = True

        ' This sets the Registered flag and rebuilds the title, which also shows the loaded file
        ' name.
        CheckReg()

        splash.Hide()
        Application.DoEvents()

        cLog.LogEvent("Startup Complete")

    End Sub

    ''' <summary>
    ''' Stops speech, saves the window layout and settings, runs any downloaded update, flushes the
    ''' log and then ends the process with End. An exception in the first block skips the remaining
    ''' steps in it; for example, a failed settings save means RunOnExit is not started. The log is
    ''' still written.
    ''' </summary>
    Private Sub ShutDown()
        Try
            StopTalking()
            cSettingsW.StoreWindowSettings("Main", Me)
            cSettings.SaveSettings(SETTINGS_FILE)
            If RunOnExit <> "" Then cFile.RunFileNow(RunOnExit)
        Catch ex As Exception
            cLog.WriteActionsToLog()
        End Try
        Try
            cLog.WriteActionsToLog()
        Catch ex As Exception
        End Try
        End
    End Sub

    Private Sub StopTalking()
        ' Stopped is set before the talker is stopped, so a SpeakCompleted that arrives afterwards
        ' clears the queue instead of queuing the next sentence. The Finally block resets the
        ' buttons even if the talker throws.
        Stopped = True
        Paused = False
        Try
            Talker.StopSpeaking()
            Talker.Clear()
        Catch ex As Exception
            cLog.WriteActionsToLog()
        Finally
            ShowStoppedIcons()
        End Try
        cSubs.NormalMouse()
    End Sub

    ''' <summary>
    ''' If reading is paused, Play resumes; otherwise any current reading is stopped and restarted
    ''' from the caret. A caret within 5 characters of the end wraps to the start. For example, with
    ''' text length 100, a caret at 96 gives 96 &gt;= 95, so reading starts at 0.
    ''' </summary>
    Private Sub StartTalking()
        Try
            If Paused = True Then
                'try to unpause it
                PauseUnpause()
                Exit Sub
            End If
            StopTalking()
        Catch ex As Exception
            cLog.WriteActionsToLog()
        End Try
        Try
            If RichTextBox1.SelectionStart >= RichTextBox1.TextLength - 5 Then
                'if the cursor is within 5 characters of the end then
                RichTextBox1.Select(0, 0)
            Else
                RichTextBox1.Select(RichTextBox1.SelectionStart, 0)
            End If
        Catch ex As Exception
            cLog.WriteActionsToLog()
        End Try

        ' Stopped is cleared only after StopTalking has run, so the completion chain can continue.
        Stopped = False
        Try
            cSubs.BusyBGmouse()
            ' The pronunciation list is reloaded on every Play, so SetPronunciation uses the
            ' current list.
            cDict.LoadWords()
            'speak the current sentence 
            Dim iPos As Integer = RichTextBox1.SelectionStart
            Talker.Clear()
            ' The buttons switch to the playing state only when a sentence was queued. They are
            ' set even if Start throws.
            If AddSentence(iPos) Then
                Try
                    Talker.Start()
                Catch ex As Exception
                    'maybe this isn't supported
                Finally
                    tsbPause.Enabled = True
                    tsbStop.Enabled = True
                    tsbPlay.Enabled = False
                End Try
            End If
        Catch ex As Exception
            cLog.WriteActionsToLog()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the exclusive zero-based end of the sentence starting at StartLoc. InStr(StartLoc +
    ''' 1, ...) begins at zero-based index StartLoc and reports one-based positions, so the break
    ''' character itself is included. For example, in "Hi. Yo." with StartLoc 0, the period at index
    ''' 2 gives 3, so the sentence is "Hi."; from 3 the next period gives 7, so the sentence is "
    ''' Yo.".
    ''' </summary>
    Private Function EndOfSentence(TextToCheck As String, ByVal StartLoc As Integer) As Integer
        'return the position of the end of the sentence
        Try
            Dim Original As String = TextToCheck
            Dim OriginalLen As Integer = TextToCheck.Length

            'trim out CRLF at start
            TextToCheck = LTrim(TextToCheck)
            TextToCheck = cText.RemoveAllCRLFFromStartF(TextToCheck)
            TextToCheck = LTrim(TextToCheck)
            ' iVarOffset is the count of leading spaces and line breaks that were trimmed. A break
            ' found in the trimmed text is shifted back by this count to point into the original
            ' text.
            Dim iVarOffset As Integer = OriginalLen - TextToCheck.Length

            If InStr(StartLoc + 1, TextToCheck, ".", CompareMethod.Text) > 0 Then EndOfSentence = InStr(StartLoc + 1, TextToCheck, ".")
            If InStr(StartLoc + 1, TextToCheck, ":", CompareMethod.Text) > 0 Then EndOfSentence = cMath.SetToMin(InStr(StartLoc + 1, TextToCheck, ":"), EndOfSentence)
            If InStr(StartLoc + 1, TextToCheck, "!", CompareMethod.Text) > 0 Then EndOfSentence = cMath.SetToMin(InStr(StartLoc + 1, TextToCheck, "!"), EndOfSentence)
            If InStr(StartLoc + 1, TextToCheck, "?", CompareMethod.Text) > 0 Then EndOfSentence = cMath.SetToMin(InStr(StartLoc + 1, TextToCheck, "?"), EndOfSentence)
            ' The search for line breaks starts two characters later than the search for
            ' punctuation, so a break right at the start of the sentence does not end it at once.
            If InStr(StartLoc + 3, TextToCheck, Chr(13), CompareMethod.Text) > 0 Then EndOfSentence = cMath.SetToMin(InStr(StartLoc + 3, TextToCheck, Chr(13)), EndOfSentence)
            If InStr(StartLoc + 3, TextToCheck, Chr(10), CompareMethod.Text) > 0 Then EndOfSentence = cMath.SetToMin(InStr(StartLoc + 3, TextToCheck, Chr(10)), EndOfSentence)

            'now if it is immediately followed by a ' then need to skip it.
            If InStr(StartLoc + 1, TextToCheck, Chr(151) & "'", CompareMethod.Text) > 0 Then EndOfSentence = cMath.SetToMin(InStr(StartLoc + 1, TextToCheck, Chr(151) & "'"), EndOfSentence)
            ' A dash character followed by a quote mark also counts as a break; the end falls just
            ' after the dash.
            If InStr(StartLoc + 1, TextToCheck, Chr(150) & "'", CompareMethod.Text) > 0 Then EndOfSentence = cMath.SetToMin(InStr(StartLoc + 1, TextToCheck, Chr(150) & "'"), EndOfSentence)
            If InStr(StartLoc + 1, TextToCheck, Chr(151) & Chr(34), CompareMethod.Text) > 0 Then EndOfSentence = cMath.SetToMin(InStr(StartLoc + 1, TextToCheck, Chr(151) & Chr(34)), EndOfSentence)
            If InStr(StartLoc + 1, TextToCheck, Chr(150) & Chr(34), CompareMethod.Text) > 0 Then EndOfSentence = cMath.SetToMin(InStr(StartLoc + 1, TextToCheck, Chr(150) & Chr(34)), EndOfSentence)


            ' When no break is found, the sentence runs to the end of the original text. If an
            ' exception occurs, the value reached so far is returned.
            If EndOfSentence = 0 Then EndOfSentence = Len(Original) Else EndOfSentence = EndOfSentence + iVarOffset
        Catch ex As Exception
            cLog.WriteActionsToLog()
        End Try
    End Function

    Private Function AddSentence(ByVal StartingFrom As Integer) As Boolean
        'returns true if there is a sentence to be added
        'and sets up for the start of this sentence
        'adds the sentence to the queue.
        'adds to the talker to ensure reading without delays
        'doesn't start the talker.

        Try
            Dim ThisSentence As String

            AddSentence = False
            SpeakStartPos = StartingFrom
            SpeakEndPos = EndOfSentence(RichTextBox1.Text, SpeakStartPos)

            ' If EndOfSentence gives an end at or before the start, nothing is queued and False is
            ' returned, which ends the reading chain.
            If SpeakEndPos > SpeakStartPos Then
                Dim SkipToStart As Boolean

                Do
                    SkipToStart = False
                    ' The loop moves the start past leading quotes, CR, LF and spaces, so both the
                    ' highlight and the speech begin at the first real character. Mid returns an
                    ' empty string past the end, which stops the loop.
                    If Mid(RichTextBox1.Text, SpeakStartPos + 1, 1) = Chr(34) Then SpeakStartPos = SpeakStartPos + 1 : SkipToStart = True
                    If Mid(RichTextBox1.Text, SpeakStartPos + 1, 1) = Chr(39) Then SpeakStartPos = SpeakStartPos + 1 : SkipToStart = True
                    If Mid(RichTextBox1.Text, SpeakStartPos + 1, 1) = vbCr Then SpeakStartPos = SpeakStartPos + 1 : SkipToStart = True
                    If Mid(RichTextBox1.Text, SpeakStartPos + 1, 1) = vbLf Then SpeakStartPos = SpeakStartPos + 1 : SkipToStart = True
                    If Mid(RichTextBox1.Text, SpeakStartPos + 1, 1) = " " Then SpeakStartPos = SpeakStartPos + 1 : SkipToStart = True
                Loop Until SkipToStart = False

                ' The highlighted selection is the sentence being queued.
                RichTextBox1.SelectionStart = SpeakStartPos
                RichTextBox1.SelectionLength = SpeakEndPos - SpeakStartPos


                Try
                    ' The replacements below change only the spoken string, not the displayed
                    ' text. The brand-name replacements ignore case, and the scheme is dropped so
                    ' that URLs are spoken without it.
                    ThisSentence = RichTextBox1.Text.Substring(SpeakStartPos, SpeakEndPos - SpeakStartPos)
                    ThisSentence = Replace(ThisSentence, "yRead", "y reed", , , CompareMethod.Text)
                    ThisSentence = Replace(ThisSentence, "http:", " ")
                    ThisSentence = Replace(ThisSentence, "//www", "www")
                    ThisSentence = Replace(ThisSentence, "lorbeto", "space jock", , , CompareMethod.Text)


                    ' The user dictionary is applied after the built-in replacements, so its
                    ' entries see the already modified text.
                    ThisSentence = SetPronunciation(ThisSentence)

                    If ThisSentence Is Nothing Then Exit Function
                    ' Only one sentence is queued at a time; each Start speaks just this sentence,
                    ' and SpeakCompleted queues the next.
                    Talker.Clear()
                    ' A sentence that ends with a line break, such as a heading "Chapter 1"
                    ' followed by CR, has a period appended after that break.
                    If ThisSentence.EndsWith(vbCr) Or ThisSentence.EndsWith(vbLf) Then ThisSentence = ThisSentence & "."



                    'speak the sentence
                    Talker.AddSentence(ThisSentence)
                    AddSentence = True
                Catch ex As Exception
                    cLog.WriteActionsToLog()
                End Try
            End If
        Catch ex As Exception
            cLog.WriteActionsToLog()
        End Try
    End Function

    ''' <summary>
    ''' Both branches leave Pause and Stop enabled and Play disabled, so the Pause button toggles
    ''' between pausing and resuming. StartTalking also calls this when Paused is set.
    ''' </summary>
    Private Sub PauseUnpause()
        'if paused, unpause it.
        'if playing pause it.
        If Paused = False Then
            Paused = True
            Try
                Talker.Pause()
            Catch ex As Exception
                cLog.WriteActionsToLog()
            Finally
                tsbPause.Enabled = True
                tsbStop.Enabled = True
                tsbPlay.Enabled = False
            End Try
        Else
            'unpause
            Paused = False
            Try
                Talker.Cont()
            Catch ex As Exception
                cLog.WriteActionsToLog()
            Finally
                tsbPause.Enabled = True
                tsbStop.Enabled = True
                tsbPlay.Enabled = False
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Replaces each OriginalWord with its NewWord, taking pairs in order 1..WordCount, so later
    ''' pairs see the output of earlier ones. Replace matches substrings: a pair "read" to "reed"
    ''' also turns "bread" into "breed". On an exception, the sentence is returned unchanged because
    ''' the result is assigned only after the loop.
    ''' </summary>
    Private Function SetPronunciation(ByVal Sentence As String) As String
        SetPronunciation = Sentence
        Try
            For iCtr As Integer = 1 To cDict.WordCount
                Dim sWP As clsWordPair = cDict.Words(iCtr)
                Sentence = Replace(Sentence, sWP.OriginalWord, sWP.NewWord)
            Next
            SetPronunciation = Sentence
        Catch ex As Exception
            cLog.WriteActionsToLog()
        End Try
    End Function

    Private Sub frmMain_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user or a Windows shutdown runs ShutDown. Because ShutDown ends the
        ' process with End, the normal close does not continue after it.
        If eventArgs.CloseReason = CloseReason.UserClosing Or eventArgs.CloseReason = CloseReason.WindowsShutDown Then
            ShutDown()
        End If
    End Sub

    ''' <summary>
    ''' Holds the name as passed in, before quotes are stripped. mnuReload and UpdateWindowTitle use
    ''' it.
    ''' </summary>
    Private LoadedFilename As String = ""
    Private Sub LoadFile(ByVal Filename As String)
        Try
            ' A placeholder is shown and painted first, because formatting a large file can take a
            ' while.
            RichTextBox1.Text = "Formatting text. Please wait..."
            Application.DoEvents()
            LoadedFilename = Filename
            Dim T As String = ""
            cSubs.BusyMouse()
            Filename = Replace(Filename, Chr(34), "")
            ' The test is a case-insensitive check that the name ends in "rtf"; a dot is not
            ' required.
            If Filename.ToUpper.EndsWith("RTF") Then
                Try
                    ' If the control rejects the RTF, the raw file text is shown instead.
                    cFile.LoadTextFile(Filename, T, False) 'load as ASCII contents
                    RichTextBox1.Rtf = T
                Catch ex As Exception
                    'if it fails, just load the text and ignore formatting
                    RichTextBox1.Text = T
                End Try
            Else
                cFile.LoadTextFile(Filename, T, False)

                ' Hard-wrapped lines are reflowed into paragraphs. "a\r\nb\r\n\r\nc" becomes
                ' "a\r\nb\nc", then "a b\nc", then "a b\r\n\r\nc". Runs of spaces are then
                ' collapsed to one space.
                If T.Contains("Project Gutenberg") Then
                    T = T.Replace(vbCrLf + vbCrLf, vbLf)
                    T = T.Replace(vbCrLf, " ")
                    T = T.Replace(vbLf, vbCrLf + vbCrLf)
                    While T.Contains("  ")
                        T = T.Replace("  ", " ")
                    End While
                End If


                'strip html if necessary
                Try
                    ' HTML stripping is tried on every non-RTF file, and errors are ignored,
                    ' leaving T as it was.
                    T = cHtml.HTMLToPlainTextF(T)
                Catch
                End Try

                'convert some special characters
                T = Replace(T, "--", " " & Chr(151))
                T = Replace(T, "-", Chr(150))
                ' The sentence search expects LF line breaks, which the Windows control keeps;
                ' Mono's control would keep CRLF.
                T = Replace(T, vbCrLf, vbLf)

                ' Any backslash is taken as a sign of RTF. If the control rejects the text as RTF,
                ' it is shown as plain text.
                If InStr(T, "\") > 0 Then
                    'assume rich text?
                    Try
                        RichTextBox1.Rtf = T
                    Catch ex As Exception
                        RichTextBox1.Text = T
                    End Try
                Else
                    RichTextBox1.Text = T
                End If
            End If
            ' The caret is placed after any Gutenberg header, so Play starts at the body of the
            ' book.
            MoveToBeginning()
            UpdateWindowTitle()
            ' The status label shows the file name and the word count.
            tsLabel1.Text = cFile.FileOnly(Filename) & " (" & cHtml.CalcWordCount(RichTextBox1.Text) & " words)"
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try
        cSubs.NormalMouse()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Looks for the last "* START OF"; if it is missing, looks just after the last "*END*"; if
    ''' that is missing too, looks for the third marker. InStrRev(...) + 5 gives 5 when "*END*" is
    ''' absent, which is why loc &lt;= 5 is used as the test. The caret then moves 6 characters past
    ''' the next "***". For example, a marker at 101 and "***" at 130 give loc 136 and Select(135,
    ''' 0). When nothing matches, the caret stays at 0.
    ''' </summary>
    Private Sub MoveToBeginning()
        Try
            RichTextBox1.Select(0, 0)
            'scan for * START OF or
            Dim loc As Long = InStrRev(RichTextBox1.Text, "* START OF")
            If loc = 0 Then
                'try for *END* then skip to after next *
                loc = InStrRev(RichTextBox1.Text, "*END*") + 5
            End If
            If loc <= 5 Then loc = InStrRev(RichTextBox1.Text, "A Project Gutenberg of Australia")

            If loc > 0 Then
                Dim loc2 As Long = InStr(CInt(loc), RichTextBox1.Text, "***", CompareMethod.Text)
                If loc2 > 0 Then loc = loc2 + 6
            End If

            If loc > 0 Then RichTextBox1.Select(loc - 1, 0)
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try
    End Sub



    Sub mnuCheckForUpdate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuCheckForUpdate.Click
        ' The timer is disabled so that a pending automatic check does not also run.
        TimerUpdate.Enabled = False
        CheckForUpdate(False, False)
    End Sub

    ''' <summary>
    ''' The sender is accessed late-bound. Its Tag holds the language index, and its Text is stored
    ''' as LangID, which frmMain_Load compares with the menu text. All items are unchecked before
    ''' the clicked one is checked.
    ''' </summary>
    Public Sub LanguageChange(ByVal eventSender As Object, ByVal eventArgs As EventArgs)
        'if one of the language menu options is chosen, this routine is called
        Try
            cLang.SetLanguage(CInt(eventSender.tag))
            cSettings.sSet("LangID", eventSender.Text)
            cLang.TranslateForm(Me)
            For Each M As ToolStripMenuItem In mnuLang.DropDownItems
                M.Checked = False
            Next
            eventSender.checked = True
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try
    End Sub

    Private Sub Talker_SpeakCompleted() Handles Talker.SpeakCompleted
        'if stopped do nothing
        'else speak next sentence
        If Stopped = True Then
            Talker.Clear()
            Exit Sub
        End If

        CurrentPos = SpeakEndPos
        If AddSentence(CurrentPos) = True Then
            'set up for next sentence
            Try
                Talker.Start()
            Catch ex As Exception
                cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        Else

            'no more sentences
            Try
                Talker.Clear()
            Catch ex As Exception
                cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
            ShowStoppedIcons()
        End If
    End Sub

    Private Sub Talker_SpeakingWord(ByVal pos As Integer, ByVal Length As Integer, ByVal Word As String) Handles Talker.SpeakingWord
    End Sub

    Private Sub TimerUpdate_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TimerUpdate.Tick
        ' The timer disables itself, so each enable gives at most one check. The automatic check
        ' runs only when auto-checking is allowed and DoCheckNow agrees, and it suppresses the
        ' form.
        TimerUpdate.Enabled = False
        If Updater.NoAutoCheck = False Then
            If Updater.DoCheckNow Then
                CheckForUpdate(True, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the saved voice and pitch, reapplies the pitch to Talker and preloads the settings
    ''' window, which is shown without blocking. Changes come back through ChangedVoice and
    ''' ChangedPitch.
    ''' </summary>
    Private Sub VoiceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VoiceToolStripMenuItem.Click, tsbVoiceSettings.Click
        Dim CurrentVoice As String = ""
        Dim CurrentPitch As Short = 0
        Try
            CurrentVoice = cSettings.sGet("LastEngine", "")
            If CurrentVoice <> "" Then SpeechSettings.SetToVoice(CurrentVoice)
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try
        Try
            CurrentPitch = cSettings.sGet("Pitch", 0)
            Talker.ChangePitch(CurrentPitch)
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try
        Try
            SpeechSettings.SetToPitch(CurrentPitch)
            SpeechSettings.SetToVoice(CurrentVoice)
            SpeechSettings.Show()
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try
    End Sub

    Private Sub tsbPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbPause.Click
        PauseUnpause()
    End Sub

    Private Sub tsbPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbPlay.Click
        StartTalking()
    End Sub

    Private Sub tsbStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbStop.Click
        StopTalking()
    End Sub

    Private Sub ShowStoppedIcons()
        tsbPause.Enabled = False
        tsbStop.Enabled = False
        tsbPlay.Enabled = True
        cDelay.DoEvents()
    End Sub

    Private Sub OpenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click, tsbOpen.Click
        Dim NewFile As String

        ' Reading is stopped before the dialog opens. Cancelling returns an empty name, which
        ' skips loading; otherwise the folder is remembered and Reload is enabled.
        StopTalking()
        NewFile = cFileSel.AskForFilename("Please select a file to open.", cSettings.sGet("Path", CurDir), "*.txt;*.text;*.html;*.htm;*.rtf")
        If NewFile <> "" Then
            cSubs.BusyMouse()
            cSettings.sSet("Path", cFile.PathOnly(NewFile))
            LoadFile(NewFile)
            mnuReload.Enabled = True
        End If
        cSubs.NormalMouse()
    End Sub

    Private Sub mnuReload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuReload.Click
        ' The file is reloaded from LoadedFilename and the caret is moved back to the start of the
        ' body; reading is not restarted.
        If LoadedFilename <> "" Then
            StopTalking()
            LoadFile(LoadedFilename)
            cSubs.NormalMouse()
        End If
    End Sub

    Private Sub mnuPron_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPron.Click
        Dim F As New frmLex
        F.ShowDialog()
    End Sub

    Private Sub DecreaseFontSize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbSmaller.Click, DecreaseFontSizeToolStripMenuItem.Click
        Try
            'decrease font size
            RichTextBox1.SuspendLayout()
            ' All text is selected so that the font change applies to the whole document. The new
            ' size is saved as Fontsize, which frmMain_Load reads back. For example, 14 becomes
            ' 13. Afterwards the caret sits at position 0.
            RichTextBox1.SelectionStart = 0
            RichTextBox1.SelectionLength = Len(RichTextBox1.Text)
            If RichTextBox1.SelectionFont.SizeInPoints > MinFontSize Then
                RichTextBox1.SelectionFont = New Drawing.Font(RichTextBox1.SelectionFont.Name, RichTextBox1.SelectionFont.SizeInPoints - 1)
                cSettings.sSet("Fontsize", RichTextBox1.SelectionFont.SizeInPoints)
            End If

        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        Finally
            RichTextBox1.SelectionLength = 0
            RichTextBox1.ResumeLayout()
        End Try
    End Sub

    Private Sub IncreaseFontSize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbBigger.Click, IncreaseFontSizeToolStripMenuItem.Click
        Try
            'increase font size
            RichTextBox1.SuspendLayout()
            ' The same whole-document selection is used here, with the size capped by MaxFontSize.
            ' For example, 41 becomes 42, and further increases do nothing.
            RichTextBox1.SelectionStart = 0
            RichTextBox1.SelectionLength = Len(RichTextBox1.Text)
            If RichTextBox1.SelectionFont.SizeInPoints < MaxFontSize Then
                RichTextBox1.SelectionFont = New Drawing.Font(RichTextBox1.SelectionFont.Name, RichTextBox1.SelectionFont.SizeInPoints + 1)
                cSettings.sSet("Fontsize", RichTextBox1.SelectionFont.SizeInPoints)
            End If

        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        Finally
            RichTextBox1.SelectionLength = 0
            RichTextBox1.ResumeLayout()
        End Try
    End Sub

    Private Sub mnuyReadPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuyReadPage.Click
        cWWW.WebSiteVisit("http://www.lorbeto.example/yRead3.html")
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        cHelp.ShowHelpFile(App.Path & "\Help\Index.htm")
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        Dim F As New LibLorbeto.frmAbout
        F.HideDonate()
        F.Show()
    End Sub

    Private Sub ProjectGutenbergCatalogToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProjectGutenbergCatalogToolStripMenuItem.Click, tsbGut.Click
        cSubs.BusyMouse()
        cDelay.DoEvents()
        ' The catalogue opens as a modal dialog. A non-empty FileToRead means a book was chosen;
        ' it is loaded and read at once.
        GUT.ShowDialog()
        Application.DoEvents()
        If GUT.FileToRead <> "" Then
            LoadFile(GUT.FileToRead)
            StartTalking()
        End If
    End Sub

    Private Sub RichTextBox1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles RichTextBox1.LinkClicked
        cWWW.WebSiteVisit(e.LinkText)
        Application.DoEvents()
    End Sub

    Private Sub RichTextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RichTextBox1.TextChanged

    End Sub

    Private Sub CheckForUpdate(ByVal SuppressForm As Boolean, ByVal Beta As Boolean)
        ' The version link, details link and installer name all depend on whether the stable or
        ' the beta channel is checked.
        Dim VS As String = cWWW.GenVersionLink(ProgName, Beta)
        Dim DS As String = cWWW.GenDetailsLink(ProgName, Beta)
        Dim Target As String
        If Beta Then Target = "yRead3BetaUpd.exe" Else Target = "yRead3Upd.exe"
        Updater.CheckForUpdate(SuppressForm, VS, DS, Target, DataPath, My.Application.Info.Version.ToString, My.Application.Info.ProductName)
    End Sub

    Private Sub Updater_NewVersionAvailable(ByVal VersionString As String) Handles Updater.NewVersionAvailable
        ' Clicking this label runs a manual check through tsLabel1_Click.
        tsLabel1.Text = VersionString & " is available. Click here for details."
    End Sub
    Public Sub Updater_Finished() Handles Updater.Finished
        cLog.LogEvent("Updater has finished.")
    End Sub
    Public Sub Updater_Status(ByVal Message As String) Handles Updater.Status
    End Sub

    Public Sub Updater_InstallFile(ByVal SaveToFolder As String, ByVal UpdateFilename As String) Handles Updater.InstallFile
        ' The installer is not started here; ShutDown runs it after the settings are saved.
        RunOnExit = IO.Path.Combine(SaveToFolder, UpdateFilename)
    End Sub

    Private Sub tsLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsLabel1.Click
        CheckForUpdate(False, False)
    End Sub

    ''' <summary>
    ''' Moves each listed file from the program folder into DataPath. It must run before
    ''' LoadSettings and the catalogue load, which read from DataPath.
    ''' </summary>
    Private Sub ConvertBackwardsCompat()
        cFile.MoveIfMissingAndDelete(My.Application.Info.DirectoryPath, "yRead3.ini", DataPath)
        cFile.MoveIfMissingAndDelete(My.Application.Info.DirectoryPath, "GutFiles.txt", DataPath)
        cFile.MoveIfMissingAndDelete(My.Application.Info.DirectoryPath, "GutIndex.all", DataPath)
        cFile.MoveIfMissingAndDelete(My.Application.Info.DirectoryPath, "GutIndex.txt", DataPath)
        cFile.MoveIfMissingAndDelete(My.Application.Info.DirectoryPath, "Catalogue.txt", DataPath)
        cFile.MoveIfMissingAndDelete(My.Application.Info.DirectoryPath, "ls-R", DataPath)
        cFile.MoveIfMissingAndDelete(My.Application.Info.DirectoryPath, "log.txt", DataPath)
        cFile.MoveIfMissingAndDelete(My.Application.Info.DirectoryPath, DictFile, DataPath)
    End Sub

    Private Sub CheckForBetaVersionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckForBetaVersionToolStripMenuItem.Click
        TimerUpdate.Enabled = False
        CheckForUpdate(False, True)
    End Sub

    Private Sub ViewLogFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewLogFileToolStripMenuItem.Click
        ' Pending actions are flushed first, so the opened log is up to date.
        cLog.WriteActionsToLog()
        cFile.RunFile(cLog.CurrentLogFilename)
    End Sub

    Private Sub mnuLang_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLang.Click

    End Sub

    Private Sub RegisterToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RegisterToolStripMenuItem.Click
        Dim F As New frmReg("YR3", ProgName)
        F.ShowDialog()
        ' CheckReg re-reads the name and serial from settings, so the result of the dialog takes
        ' effect at once and the title is updated.
        CheckReg()
        If Registered = True Then
            cLog.LogEvent("Registered to " & RegName)
        End If
    End Sub

    Private Sub CheckReg()
        ' The globals are reset first, so any failure below leaves the program unregistered. Each
        ' step is wrapped in its own Try.
        RegName = ""
        RegSerial = ""
        Registered = False
        Try
            RegName = cDecrypt.DecryptWithUnwrapW(cSettings.sGet("RegName", ""))
            RegSerial = cDecrypt.DecryptWithUnwrapW(cSettings.sGet("RegSer", ""))
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try
        Try
            If cReg.PassedReg("YR3", RegName, RegSerial) Then Registered = True
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try
        UpdateWindowTitle()
    End Sub

    ''' <summary>
    ''' Builds the title from the program name, the loaded file and the registration state. For
    ''' example: "yRead3 - book.txt (Unregistered Version)".
    ''' </summary>
    Private Sub UpdateWindowTitle()
        Me.Text = ProgName
        If LoadedFilename <> "" Then
            Me.Text = Me.Text & " - " & cFile.FileOnly(LoadedFilename)
        End If
        If Registered Then
            Me.Text = Me.Text & " (Registered Version)"
        Else
            Me.Text = Me.Text & " (Unregistered Version)"
        End If
    End Sub
End Class
