Imports System.Text.RegularExpressions

''' <summary>
''' One test a job of ../shared/JOBS.md, through frmMain as the program joins it.
''' </summary>
Public Class JobTests
    Private Shared ReadOnly Www As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "www")

    Private Shared Function Book() As String
        Return TempFile("pg90001.txt", File.ReadAllText(Path.Combine(Www, "cache/epub/90001/pg90001.txt")))
    End Function

    Private Shared Function Settings() As LibLorbeto.clsSettings
        Return LibLorbeto.Globals.cSettings
    End Function

    <Fact>
    Public Sub StartShowsLanguagesTitleAndWelcome()
        Dim Main As frmMain = StartMain()
        Assert.Equal({"English", "Français"}, OnUI(Function() Main.mnuLang.DropDownItems.Cast(Of ToolStripItem).Select(Function(I) I.Text).ToArray))
        Assert.Equal("yRead3 (Unregistered Version)", OnUI(Function() Main.Text))
        Assert.Contains("Welcome to yRead 3!", OnUI(Function() Main.RichTextBox1.Text))
        ' The program's data path is expected to be the library's version-free local application
        ' folder.
        Assert.Equal(Global.yRead3.modGlobals.DataPath, LibLorbeto.Globals.cSpecialFolders.LocalAppFolderNoVersion)
        Assert.True(Directory.Exists(Global.yRead3.modGlobals.DataPath))
    End Sub

    <Fact>
    Public Sub OpenReflowsGutenbergStripsHtmlLoadsRtfAndReloads()
        Dim Main As frmMain = StartMain()
        Dim BookFile As String = Book()
        CallPrivate(Main, "LoadFile", BookFile)
        Dim Text As String = OnUI(Function() Main.RichTextBox1.Text)
        Assert.Contains("behind his shop. Every morning", Text)
        ' After a Gutenberg text loads, the selection is expected to start where the story begins,
        ' past the leading text.
        Assert.StartsWith("The clockmaker kept", OnUI(Function() Main.RichTextBox1.Text.Substring(Main.RichTextBox1.SelectionStart).TrimStart))
        ' The status label shows the file name and a word count.
        Assert.Matches("^pg90001\.txt \(\d+ words\)$", OnUI(Function() Main.tsLabel1.Text))
        Assert.Equal("yRead3 - pg90001.txt (Unregistered Version)", OnUI(Function() Main.Text))

        CallPrivate(Main, "LoadFile", TempFile("page.html", "<html><head><title>T</title></head><body><p>Hello <b>there</b> &amp; goodbye</p></body></html>"))
        Assert.Contains("Hello there & goodbye", OnUI(Function() Main.RichTextBox1.Text))
        Assert.DoesNotContain("<", OnUI(Function() Main.RichTextBox1.Text))

        ' The RTF is loaded as formatted text, so only its plain words remain.
        CallPrivate(Main, "LoadFile", TempFile("note.rtf", "{\rtf1\ansi Plain {\b bold} text.}"))
        Assert.Equal("Plain bold text.", OnUI(Function() Main.RichTextBox1.Text.Trim))

        ' The file changes after loading and again before Reload. Reload must therefore read the
        ' current file anew; the shown text would otherwise stay "A changed file."
        File.WriteAllText(BookFile, "A changed file.")
        CallPrivate(Main, "LoadFile", BookFile)
        File.WriteAllText(BookFile, "Changed again.")
        CallPrivate(Main, "mnuReload_Click", Nothing, EventArgs.Empty)
        Assert.Equal("Changed again.", OnUI(Function() Main.RichTextBox1.Text.Trim))
    End Sub

    <Fact>
    Public Sub PlayReadsEachSentenceWithPronunciations()
        Dim Main As frmMain = StartMain()
        ' Each dictionary line pairs a written word with how it is to be spoken. "Marlowe" should
        ' reach the speech engine as "Marlo" while the text stays unchanged.
        File.WriteAllText(DataFile("yr3Dict.txt"), "Marlowe,Marlo" & vbCrLf)
        Dim Speech As String = NewSpeechFolder()
        Dim Words As List(Of String) = SpokenWords(Main)
        CallPrivate(Main, "LoadFile", TempFile("two.txt", "One fine day. Edith Marlowe smiled."))
        OnUI(Sub()
                 Main.RichTextBox1.Select(0, 0)
                 Main.tsbPlay.PerformClick()
             End Sub)
        ' Play is disabled while reading and enabled again when reading ends.
        Assert.False(OnUI(Function() Main.tsbPlay.Enabled))
        Assert.True(WaitFor(Function() Main.tsbPlay.Enabled), "reading did not end")
        ' Two sentences give two WAV files, one prompt per sentence. The last sentence read is
        ' left selected.
        Assert.Equal(2, WavFiles(Speech).Length)
        Assert.Equal("Edith Marlowe smiled.", OnUI(Function() Main.RichTextBox1.SelectedText))
        ' Words is filled as progress events arrive, so it is read under its own lock.
        SyncLock Words
            Assert.Equal({"One", "fine", "day.", "Edith", "Marlo", "smiled."}, Words.ToArray)
        End SyncLock
        Assert.False(OnUI(Function() Main.tsbStop.Enabled))
        File.Delete(DataFile("yr3Dict.txt"))
    End Sub

    <Fact>
    Public Sub PauseHoldsPlayResumesAndStopEnds()
        Dim Main As frmMain = StartMain()
        Dim Speech As String = NewSpeechFolder()
        CallPrivate(Main, "LoadFile", TempFile("long.txt", String.Join(" ", Enumerable.Range(1, 40).Select(Function(N) "This is sentence " & N & "."))))
        OnUI(Sub()
                 Main.RichTextBox1.Select(0, 0)
                 Main.tsbPlay.PerformClick()
             End Sub)
        ' At least two files show that reading is under way before the pause.
        Assert.True(WaitFor(Function() WavFiles(Speech).Length >= 2))
        OnUI(Sub() Main.tsbPause.PerformClick())
        ' While paused, Play stays off and Pause (to resume) and Stop stay on.
        Assert.True(OnUI(Function() Main.tsbPause.Enabled AndAlso Main.tsbStop.Enabled AndAlso Not Main.tsbPlay.Enabled))
        Threading.Thread.Sleep(1500)
        Dim Held As Integer = WavFiles(Speech).Length
        Threading.Thread.Sleep(1500)
        ' No new WAV file during a further 1.5 s shows the pause holds. Fewer than 40 files shows
        ' the text was not already finished.
        Assert.Equal(Held, WavFiles(Speech).Length)
        Assert.True(Held < 40)

        OnUI(Sub() Main.tsbPause.PerformClick())
        ' More than one new file after the second Pause click shows reading went on past a single
        ' sentence.
        Assert.True(WaitFor(Function() WavFiles(Speech).Length > Held + 1))
        OnUI(Sub() Main.tsbStop.PerformClick())
        Assert.True(OnUI(Function() Main.tsbPlay.Enabled AndAlso Not Main.tsbPause.Enabled AndAlso Not Main.tsbStop.Enabled))
        Threading.Thread.Sleep(1000)
        Dim Stopped As Integer = WavFiles(Speech).Length
        Threading.Thread.Sleep(1000)
        ' The count holds still after Stop, and stays below 40, so the rest of the text was
        ' dropped.
        Assert.Equal(Stopped, WavFiles(Speech).Length)
        Assert.True(Stopped < 40)
    End Sub

    <Fact>
    Public Sub FileOnTheCommandLineIsLoadedAndRead()
        Dim Speech As String = NewSpeechFolder()
        ' The folder is set before the start, because reading begins as soon as the command-line
        ' file loads.
        Dim Main As frmMain = StartMain(Book())
        Assert.Contains("The clockmaker kept a garden", OnUI(Function() Main.RichTextBox1.Text))
        Assert.True(WaitFor(Function() WavFiles(Speech).Length >= 1))
        OnUI(Sub() Main.tsbStop.PerformClick())
    End Sub

    <Fact>
    Public Sub SpeechSettingsListVoicesAndChangeTheNextSentence()
        Dim Main As frmMain = StartMain()
        Dim Speech As String = NewSpeechFolder()
        CallPrivate(Main, "LoadFile", TempFile("hello.txt", "Hello there."))
        ' Plays the whole text from its start and waits until Play is enabled again and exactly
        ' Count WAV files exist. Each call adds one file.
        Dim SayIt = Sub(Count As Integer)
                        OnUI(Sub()
                                 Main.RichTextBox1.Select(0, 0)
                                 Main.tsbPlay.PerformClick()
                             End Sub)
                        Assert.True(WaitFor(Function() Main.tsbPlay.Enabled AndAlso WavFiles(Speech).Length = Count))
                    End Sub
        SayIt(1)
        OnUI(Sub() Main.VoiceToolStripMenuItem.PerformClick())
        Dim Config As Form = Field(Main, "SpeechSettings")
        Assert.True(OnUI(Function() Config.Visible))
        Dim Voices As ComboBox = OnUI(Function() Config.Controls.OfType(Of ComboBox).Single)
        Assert.Contains("English (America)", OnUI(Function() Voices.Items.Cast(Of String).ToArray))
        OnUI(Sub() Voices.SelectedItem = "English (America)")
        ' A voice choice is saved as LastEngine at once.
        Assert.Equal("English (America)", Settings.sGet("LastEngine", ""))
        SayIt(2)
        OnUI(Sub() Config.Controls.OfType(Of TrackBar).Single.Value = 8)
        Assert.Equal(8.0, Settings.sGet("Pitch", 0))
        SayIt(3)
        Dim Wavs As Byte()() = WavFiles(Speech).Select(Function(F) File.ReadAllBytes(F)).ToArray
        ' Different bytes after the voice change and after the pitch change show that each change
        ' reached the next sentence.
        Assert.NotEqual(Wavs(0), Wavs(1))
        Assert.NotEqual(Wavs(1), Wavs(2))
        OnUI(Sub() Config.Close())
        ' Closing only hides the settings window: it is neither disposed nor visible.
        Assert.False(OnUI(Function() Config.IsDisposed OrElse Config.Visible))
    End Sub

    <Fact>
    Public Sub PronunciationsAreAddedChangedAndDeleted()
        Dim Main As frmMain = StartMain()
        If File.Exists(DataFile("yr3Dict.txt")) Then File.Delete(DataFile("yr3Dict.txt"))
        ' The pronunciation list is opened with PostToUI because it shows as a dialog. Its buttons
        ' are clicked the same way, since they open the word pair dialog.
        PostToUI(Sub() Main.mnuPron.PerformClick())
        Assert.True(WaitFor(Function() Application.OpenForms.OfType(Of frmLex).Any))
        Dim Lex As frmLex = OnUI(Function() Application.OpenForms.OfType(Of frmLex).Single)
        Dim Click = Sub(Name As String) PostToUI(Sub() DirectCast(Lex.Controls.Find(Name, True).Single, Button).PerformClick())
        Dim EditPair = Sub(Original As String, Spoken As String)
                           Assert.True(WaitFor(Function() Application.OpenForms.OfType(Of frmWordPair).Any(Function(F) F.Visible)))
                           OnUI(Sub()
                                    Dim Pair As frmWordPair = Application.OpenForms.OfType(Of frmWordPair).Single(Function(F) F.Visible)
                                    Pair.Text1.Text = Original
                                    Pair.Text2.Text = Spoken
                                    Pair.cmdOK.PerformClick()
                                End Sub)
                       End Sub
        ' A missing dictionary file counts as empty, so deleting the last entry passes whether the
        ' file is emptied or removed.
        Dim Saved = Function() If(File.Exists(DataFile("yr3Dict.txt")), File.ReadAllText(DataFile("yr3Dict.txt")).Trim, "")
        Dim Listed = Function() OnUI(Function() DirectCast(Lex.Controls.Find("lvWords", True).Single, ListView).Items.Cast(Of ListViewItem).Select(Function(I) I.Text & "=" & I.SubItems(1).Text).ToArray)

        Click("cmdAdd")
        EditPair("Marlowe", "Marlo")
        Assert.True(WaitFor(Function() Saved() = "Marlowe,Marlo"))
        Assert.Equal({"Marlowe=Marlo"}, Listed())

        ' Change and Delete act on the selected row.
        OnUI(Sub() DirectCast(Lex.Controls.Find("lvWords", True).Single, ListView).Items(0).Selected = True)
        Click("cmdChange")
        EditPair("Marlowe", "Marlow")
        Assert.True(WaitFor(Function() Saved() = "Marlowe,Marlow"))

        OnUI(Sub() DirectCast(Lex.Controls.Find("lvWords", True).Single, ListView).Items(0).Selected = True)
        Click("cmdDelete")
        Assert.True(WaitFor(Function() Saved() = ""))
        Assert.Empty(Listed())
        OnUI(Sub() Lex.Close())
        Assert.True(WaitFor(Function() Not Lex.Visible))
    End Sub

    <Fact>
    Public Sub WordPairTestButtonsSpeak()
        Dim Speech As String = NewSpeechFolder()
        Dim Pair As frmWordPair = OnUI(Function()
                                           Dim F As New frmWordPair
                                           F.Show()
                                           F.Text1.Text = "Marlowe"
                                           F.Text2.Text = "Marlo"
                                           F.cmdTestOrig.PerformClick()
                                           F.cmdTestNew.PerformClick()
                                           Return F
                                       End Function)
        ' Both test buttons spoke, one prompt each.
        Assert.True(WaitFor(Function() WavFiles(Speech).Length = 2))
        OnUI(Sub() Pair.Dispose())
        ' A dialog whose talker was never made stays open when a test button is clicked.
        CallPrivate(OnUI(Function() New frmWordPair), "cmdTestOrig_Click", Nothing, EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub FontSizeStaysBetween7And42AndIsRestored()
        Dim Main As frmMain = StartMain()
        OnUI(Sub()
                 ' Forty clicks are enough to reach the limits from any starting size: 42 points
                 ' upward and 7 downward. Each size is saved as Fontsize.
                 For I As Integer = 1 To 40
                     Main.tsbBigger.PerformClick()
                 Next
             End Sub)
        Assert.Equal(42.0F, OnUI(Function() Main.RichTextBox1.SelectionFont.SizeInPoints))
        Assert.Equal(42.0, Settings.sGet("Fontsize", 0))
        OnUI(Sub()
                 For I As Integer = 1 To 40
                     Main.DecreaseFontSizeToolStripMenuItem.PerformClick()
                 Next
             End Sub)
        Assert.Equal(7.0, Settings.sGet("Fontsize", 0))
        ' The settings are written so that the restarted window reads the last size, and the file
        ' is deleted afterwards so later tests start from defaults.
        Settings.SaveSettings(Global.yRead3.modGlobals.SETTINGS_FILE)
        Dim Restarted As frmMain = StartMain()
        Assert.Equal(7.0F, OnUI(Function() Restarted.RichTextBox1.Font.SizeInPoints))
        File.Delete(Global.yRead3.modGlobals.SETTINGS_FILE)
    End Sub
    <Fact>
    Public Sub GutenbergBookIsDownloadedLoadedAndRead()
        Dim Main As frmMain = StartMain()
        ' The mirror is set on the shared settings after start, before the catalogue first
        ' downloads anything.
        Settings.sSet("GutenbergMirror", WebServer())
        Dim Speech As String = NewSpeechFolder()
        Dim Gut As LibLorbeto.frmGutenbergCatalog = Field(Main, "GUT")
        PostToUI(Sub() Main.tsbGut.PerformClick())
        Assert.True(WaitFor(Function() Gut.Visible))
        Dim Find = Function(Name As String) OnUI(Function() Gut.Controls.Find(Name, True).Single)
        OnUI(Sub() DirectCast(Find("cmdUpdate"), Button).PerformClick())
        ' Update saves the index into the data folder as GutIndex.all.
        Assert.True(File.Exists(DataFile("GutIndex.all")))
        OnUI(Sub()
                 ' Searching "garden" makes The Clockmaker's Garden the first row.
                 Find("txtSearch").Text = "garden"
                 DirectCast(Find("lvBooks"), ListView).Items(0).Selected = True
             End Sub)
        ' Read downloads pg90001.txt into the data folder, closes the catalogue and hands the file
        ' to the main window, which loads it and starts reading.
        PostToUI(Sub() DirectCast(Find("cmdRead"), Button).PerformClick())
        Assert.True(WaitFor(Function() Main.RichTextBox1.Text.Contains("The clockmaker kept a garden")))
        Assert.True(File.Exists(DataFile("pg90001.txt")))
        Assert.True(WaitFor(Function() WavFiles(Speech).Length >= 1))
        OnUI(Sub() Main.tsbStop.PerformClick())

        PostToUI(Sub() Main.ProjectGutenbergCatalogToolStripMenuItem.PerformClick())
        Assert.True(WaitFor(Function() Gut.Visible))
        ' Closing the catalogue without choosing a book leaves FileToRead empty and the loaded
        ' text in place.
        PostToUI(Sub() Gut.Close())
        Assert.True(WaitFor(Function() Not Gut.Visible))
        Assert.Equal("", OnUI(Function() Gut.FileToRead))
        Assert.Contains("The clockmaker kept a garden", OnUI(Function() Main.RichTextBox1.Text))
    End Sub

    <Fact>
    Public Sub LanguageTranslatesTheWindowAndIsRestored()
        Dim Main As frmMain = StartMain()
        ' The second language item is French.
        Dim French As ToolStripMenuItem = OnUI(Function() Main.mnuLang.DropDownItems(1))
        OnUI(Sub() French.PerformClick())
        Assert.Equal("&Fichier", OnUI(Function() Main.mnuSettings.Text))
        Assert.Equal("Lire", OnUI(Function() Main.tsbPlay.ToolTipText))
        Assert.True(OnUI(Function() French.Checked))
        Assert.Equal("Français", Settings.sGet("LangID", ""))
        ' Saved so that the restarted window applies French on start. Choosing the first item then
        ' brings English back. The file is deleted at the end.
        Settings.SaveSettings(Global.yRead3.modGlobals.SETTINGS_FILE)

        Dim Restarted As frmMain = StartMain()
        Assert.Equal("&Fichier", OnUI(Function() Restarted.mnuSettings.Text))
        Assert.True(OnUI(Function() DirectCast(Restarted.mnuLang.DropDownItems(1), ToolStripMenuItem).Checked))
        OnUI(Sub() Restarted.mnuLang.DropDownItems(0).PerformClick())
        Assert.Equal("&File", OnUI(Function() Restarted.mnuSettings.Text))
        Assert.Equal("Play", OnUI(Function() Restarted.tsbPlay.ToolTipText))
        File.Delete(Global.yRead3.modGlobals.SETTINGS_FILE)
    End Sub

    <Fact>
    Public Sub UpdateIsAnnouncedDownloadedAndKeptForExit()
        Dim Main As frmMain = StartMain()
        Settings.sSet("UpdateSite", WebServer())
        OnUI(Sub() Main.mnuCheckForUpdate.PerformClick())
        Assert.Equal("3.1.0.0 is available. Click here for details.", OnUI(Function() Main.tsLabel1.Text))
        Dim Updater As Form = Field(Main, "Updater")
        Assert.True(OnUI(Function() Updater.Visible))
        OnUI(Sub() Updater.Controls.OfType(Of Button).Single(Function(B) B.Text = "Download").PerformClick())
        Dim Installer As String = DataFile("yRead3Upd.exe")
        ' The installer is downloaded as yRead3Upd.exe into the data folder and kept in RunOnExit,
        ' to be started when the program exits. Its contents must match the served setup file.
        Assert.True(WaitFor(Function() CStr(Field(Main, "RunOnExit")) = Installer))
        Assert.Equal(File.ReadAllText(Path.Combine(Www, "yRead3Setup3100.exe")), File.ReadAllText(Installer))
        OnUI(Sub() Updater.Close())
    End Sub

    <Fact>
    Public Sub LogManualAndWebPagesGoToTheDesktopOpener()
        Dim Main As frmMain = StartMain()
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        OnUI(Sub()
                 Main.ViewLogFileToolStripMenuItem.PerformClick()
                 Main.mnuHelp.PerformClick()
                 Main.mnuyReadPage.PerformClick()
             End Sub)
        CallPrivate(Main, "RichTextBox1_LinkClicked", Main.RichTextBox1, New LinkClickedEventArgs("http://www.lorbeto.example/"))
        Dim LogFile As String = LibLorbeto.Globals.cLog.CurrentLogFilename
        Dim Manual As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Help", "Index.htm")
        ' Checking the link followed by a line feed makes sure the clicked address was logged as a
        ' line of its own, not only as the start of the yRead3.html address.
        Assert.True(WaitFor(Function() Opened.Contains(Manual) AndAlso Opened.Contains(LogFile) AndAlso Opened.Contains("http://www.lorbeto.example/yRead3.html") AndAlso Opened.Contains("http://www.lorbeto.example/" & vbLf)))
        Assert.Contains("Startup Complete", File.ReadAllText(LogFile))
        Assert.True(File.Exists(Manual))
    End Sub

    <Fact>
    Public Sub AboutShowsVersionWithoutDonate()
        Dim Main As frmMain = StartMain()
        OnUI(Sub() Main.mnuAbout.PerformClick())
        Dim About As LibLorbeto.frmAbout = OnUI(Function() Application.OpenForms.OfType(Of LibLorbeto.frmAbout).Last)
        Assert.Equal("Version " & Reflection.Assembly.GetEntryAssembly.GetName.Version.ToString, OnUI(Function() About.Controls.Find("lblVersion", True).Single.Text))
        ' The About window's panel is expected to stay hidden.
        Assert.False(OnUI(Function() About.Controls.OfType(Of Panel).Single.Visible))
        OnUI(Sub() About.Close())
    End Sub

    <Fact>
    Public Sub RegistrationRefusesAWrongSerial()
        Dim Main As frmMain = StartMain()
        PostToUI(Sub() Main.RegisterToolStripMenuItem.PerformClick())
        Assert.True(WaitFor(Function() Application.OpenForms.OfType(Of LibLorbeto.frmReg).Any(Function(F) F.Visible)))
        Dim Reg As Form = OnUI(Function() Application.OpenForms.OfType(Of LibLorbeto.frmReg).Single(Function(F) F.Visible))
        OnUI(Sub()
                 Reg.Controls.Find("txtName", True).Single.Text = "Jane Reader"
                 Reg.Controls.Find("txtSerial", True).Single.Text = "YR312345678"
                 DirectCast(Reg.Controls.Find("cmdOK", True).Single, Button).PerformClick()
             End Sub)
        ' A refused serial stores nothing as RegSer, and the title and Registered still show an
        ' unregistered copy after the dialog closes.
        Assert.Equal("That name and serial number were not accepted.", OnUI(Function() Reg.Controls.Find("lblResult", True).Single.Text))
        Assert.Equal("", Settings.sGet("RegSer", ""))
        PostToUI(Sub() Reg.Close())
        Assert.True(WaitFor(Function() Not Reg.Visible))
        Assert.True(WaitFor(Function() Main.Text = "yRead3 (Unregistered Version)"))
        Assert.False(Global.yRead3.modGlobals.Registered)
    End Sub
End Class
