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
        Assert.StartsWith("The clockmaker kept", OnUI(Function() Main.RichTextBox1.Text.Substring(Main.RichTextBox1.SelectionStart).TrimStart))
        Assert.Matches("^pg90001\.txt \(\d+ words\)$", OnUI(Function() Main.tsLabel1.Text))
        Assert.Equal("yRead3 - pg90001.txt (Unregistered Version)", OnUI(Function() Main.Text))

        CallPrivate(Main, "LoadFile", TempFile("page.html", "<html><head><title>T</title></head><body><p>Hello <b>there</b> &amp; goodbye</p></body></html>"))
        Assert.Contains("Hello there & goodbye", OnUI(Function() Main.RichTextBox1.Text))
        Assert.DoesNotContain("<", OnUI(Function() Main.RichTextBox1.Text))

        CallPrivate(Main, "LoadFile", TempFile("note.rtf", "{\rtf1\ansi Plain {\b bold} text.}"))
        Assert.Equal("Plain bold text.", OnUI(Function() Main.RichTextBox1.Text.Trim))

        File.WriteAllText(BookFile, "A changed file.")
        CallPrivate(Main, "LoadFile", BookFile)
        File.WriteAllText(BookFile, "Changed again.")
        CallPrivate(Main, "mnuReload_Click", Nothing, EventArgs.Empty)
        Assert.Equal("Changed again.", OnUI(Function() Main.RichTextBox1.Text.Trim))
    End Sub

    <Fact>
    Public Sub PlayReadsEachSentenceWithPronunciations()
        Dim Main As frmMain = StartMain()
        File.WriteAllText(DataFile("yr3Dict.txt"), "Marlowe,Marlo" & vbCrLf)
        Dim Speech As String = NewSpeechFolder()
        Dim Words As List(Of String) = SpokenWords(Main)
        CallPrivate(Main, "LoadFile", TempFile("two.txt", "One fine day. Edith Marlowe smiled."))
        OnUI(Sub()
                 Main.RichTextBox1.Select(0, 0)
                 Main.tsbPlay.PerformClick()
             End Sub)
        Assert.False(OnUI(Function() Main.tsbPlay.Enabled))
        Assert.True(WaitFor(Function() Main.tsbPlay.Enabled), "reading did not end")
        Assert.Equal(2, WavFiles(Speech).Length)
        Assert.Equal("Edith Marlowe smiled.", OnUI(Function() Main.RichTextBox1.SelectedText))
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
        Assert.True(WaitFor(Function() WavFiles(Speech).Length >= 2))
        OnUI(Sub() Main.tsbPause.PerformClick())
        Assert.True(OnUI(Function() Main.tsbPause.Enabled AndAlso Main.tsbStop.Enabled AndAlso Not Main.tsbPlay.Enabled))
        Threading.Thread.Sleep(1500)
        Dim Held As Integer = WavFiles(Speech).Length
        Threading.Thread.Sleep(1500)
        Assert.Equal(Held, WavFiles(Speech).Length)
        Assert.True(Held < 40)

        OnUI(Sub() Main.tsbPause.PerformClick())
        Assert.True(WaitFor(Function() WavFiles(Speech).Length > Held + 1))
        OnUI(Sub() Main.tsbStop.PerformClick())
        Assert.True(OnUI(Function() Main.tsbPlay.Enabled AndAlso Not Main.tsbPause.Enabled AndAlso Not Main.tsbStop.Enabled))
        Threading.Thread.Sleep(1000)
        Dim Stopped As Integer = WavFiles(Speech).Length
        Threading.Thread.Sleep(1000)
        Assert.Equal(Stopped, WavFiles(Speech).Length)
        Assert.True(Stopped < 40)
    End Sub

    <Fact>
    Public Sub FileOnTheCommandLineIsLoadedAndRead()
        Dim Speech As String = NewSpeechFolder()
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
        Assert.Equal("English (America)", Settings.sGet("LastEngine", ""))
        SayIt(2)
        OnUI(Sub() Config.Controls.OfType(Of TrackBar).Single.Value = 8)
        Assert.Equal(8.0, Settings.sGet("Pitch", 0))
        SayIt(3)
        Dim Wavs As Byte()() = WavFiles(Speech).Select(Function(F) File.ReadAllBytes(F)).ToArray
        Assert.NotEqual(Wavs(0), Wavs(1))
        Assert.NotEqual(Wavs(1), Wavs(2))
        OnUI(Sub() Config.Close())
        Assert.False(OnUI(Function() Config.IsDisposed OrElse Config.Visible))
    End Sub

    <Fact>
    Public Sub PronunciationsAreAddedChangedAndDeleted()
        Dim Main As frmMain = StartMain()
        If File.Exists(DataFile("yr3Dict.txt")) Then File.Delete(DataFile("yr3Dict.txt"))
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
        Dim Saved = Function() If(File.Exists(DataFile("yr3Dict.txt")), File.ReadAllText(DataFile("yr3Dict.txt")).Trim, "")
        Dim Listed = Function() OnUI(Function() DirectCast(Lex.Controls.Find("lvWords", True).Single, ListView).Items.Cast(Of ListViewItem).Select(Function(I) I.Text & "=" & I.SubItems(1).Text).ToArray)

        Click("cmdAdd")
        EditPair("Marlowe", "Marlo")
        Assert.True(WaitFor(Function() Saved() = "Marlowe,Marlo"))
        Assert.Equal({"Marlowe=Marlo"}, Listed())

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
        Assert.True(WaitFor(Function() WavFiles(Speech).Length = 2))
        OnUI(Sub() Pair.Dispose())
    End Sub

    <Fact>
    Public Sub FontSizeStaysBetween7And42AndIsRestored()
        Dim Main As frmMain = StartMain()
        OnUI(Sub()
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
        Settings.SaveSettings(Global.yRead3.modGlobals.SETTINGS_FILE)
        Dim Restarted As frmMain = StartMain()
        Assert.Equal(7.0F, OnUI(Function() Restarted.RichTextBox1.Font.SizeInPoints))
        File.Delete(Global.yRead3.modGlobals.SETTINGS_FILE)
    End Sub
End Class
