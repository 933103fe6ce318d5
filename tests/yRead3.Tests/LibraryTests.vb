Imports LibLorbeto
Imports LibLorbeto.Globals

''' <summary>
''' The library's rules that the jobs rest on.
''' </summary>
Public Class LibraryTests
    ''' <summary>
    ''' Round-trips a string, a number, a boolean and a date through SaveSettings into a second
    ''' clsSettings, whose own earlier value must not survive LoadSettings.
    ''' </summary>
    <Fact>
    Public Sub SettingsSurviveSaveAndLoad()
        Dim SettingsFile As String = TempFile("test.ini", "")
        Dim Saved As New clsSettings
        ' The comma and slashes in this value must come back unchanged, so the saved format must
        ' not split values on them.
        Saved.sSet("Path", "/home/reader/books, old")
        Saved.sSet("Fontsize", 21)
        Saved.sSet("Flag", True)
        Saved.sSet("UpdateCheckV2Last", New Date(2026, 3, 4))
        Assert.True(Saved.SaveSettings(SettingsFile))

        Dim Loaded As New clsSettings
        Loaded.sSet("Stale", "gone")
        Assert.True(Loaded.LoadSettings(SettingsFile))
        ' Saved as "Path" and read as "PATH", so the lookup ignores case.
        Assert.Equal("/home/reader/books, old", Loaded.sGet("PATH", ""))
        ' Saved as the integer 21 and compared as 21.0 against an integer default of 14.
        Assert.Equal(21.0, Loaded.sGet("Fontsize", 14))
        Assert.True(Loaded.sGet("Flag", False))
        Assert.Equal(New Date(2026, 3, 4), Loaded.sGet("UpdateCheckV2Last", New Date(2000, 1, 1)))
        Assert.Equal("default", Loaded.sGet("Stale", "default"))
        ' A missing file still counts as a successful load, and the set is left with no settings
        ' at all.
        Assert.True(Loaded.LoadSettings(SettingsFile & ".missing"))
        Assert.Equal(0, Loaded.SettingsCount)
    End Sub

    ''' <summary>
    ''' Queued lines reach the file only when WriteActionsToLog runs, and the queue is empty
    ''' afterwards.
    ''' </summary>
    <Fact>
    Public Sub LogLinesReachTheFileAndAreCleared()
        Dim Log As New clsLog
        Dim LogFile As String = TempFile("log.txt", "")
        ' Redirects the log before the first event, so every line below goes to the temporary
        ' file.
        Log.OverrideLogFilename(LogFile)
        Log.LogEvent("Program startup.", True)
        Log.AddAction("Second line")
        Log.WriteActionsToLog()
        Assert.Equal(0, Log.Count)
        Dim Written As String = File.ReadAllText(LogFile)
        ' The file must contain a line that names the file being logged to.
        Assert.Contains("Logging to " & LogFile, Written)
        ' Each queued line is written after a time of the form hh:mm:ss.
        Assert.Matches("\d\d:\d\d:\d\d Second line", Written)
    End Sub

    <Fact>
    Public Sub TextFilesLoadWithTheirEncoding()
        Dim Name As String = TempFile("utf8.txt", "")
        File.WriteAllText(Name, "Café au lait", New Text.UTF8Encoding(True))
        Dim Text As String = Nothing
        Assert.True(cFile.LoadTextFile(Name, Text, False))
        Assert.Equal("Café au lait", Text)
        ' As with settings, a missing file returns True, with the output text set to an empty
        ' string.
        Assert.True(cFile.LoadTextFile(Name & ".missing", Text, False))
        Assert.Equal("", Text)
    End Sub

    <Fact>
    Public Sub HtmlBecomesPlainText()
        Dim Text As String = cHTML.HTMLToPlainTextF("<html><head><title>Title</title><style>p {color: red}</style></head><body><p>Fish &amp; chips</p>Line one<br />Line two</body></html>")
        Assert.Contains("Fish & chips", Text)
        Assert.Contains("Line one" & vbCrLf & "Line two", Text)
        Assert.DoesNotContain("<", Text)
        Assert.DoesNotContain("color", Text)
        ' Input of only whitespace gives an empty string.
        Assert.Equal("", cHTML.HTMLToPlainTextF("   "))
        ' The decoded < and > stay in the output, so a decoded entity is not taken for a tag.
        Assert.Equal("1 < 2 and 3 > 2", cHTML.HTMLToPlainTextF("<p>1 &lt; 2 and 3 &gt; 2</p>"))
    End Sub

    <Fact>
    Public Sub WordsAndSentenceHelpers()
        ' A run of spaces separates words once, so "one  three" gives 2, not 3.
        Assert.Equal(3, cText.Wordcount("one two  three"))
        ' The hyphenated word counts as one word and the CRLF separates words.
        Assert.Equal(3, cText.Wordcount("well-known" & vbCrLf & "fact"))
        Assert.Equal(0, cText.Wordcount(""))
        ' A trailing line feed adds no word.
        Assert.Equal(2, cText.Wordcount("one two" & vbLf))
        ' Removes a mixed run of CRLF and LF from the start.
        Assert.Equal("Text", cText.RemoveAllCRLFFromStartF(vbCrLf & vbLf & "Text"))
    End Sub

    <Fact>
    Public Sub VersionsAreParsedFromTheUpdateFiles()
        Dim Updater As New Updater.clsUpdater
        Dim Major, MajorRevision, Minor, MinorRevision As Integer
        Dim Letter As String = "", Url As String = ""
        ' Five dot-separated parts fill the four numbers and the trailing letter.
        Assert.True(Updater.ExtractVersionFromAppVer("3.1.2.4.b", Major, MajorRevision, Minor, MinorRevision, Letter))
        Assert.Equal({3, 1, 2, 4}, {Major, MajorRevision, Minor, MinorRevision})
        Assert.Equal("b", Letter)
        ' Two parts are too few, so parsing fails.
        Assert.False(Updater.ExtractVersionFromAppVer("3.1", Major, MajorRevision, Minor, MinorRevision, Letter))

        Dim Notes As String = ""
        ' The release notes come out through the Progress event, not through an argument.
        AddHandler Updater.Progress, Sub(Message, IsError) Notes = Message
        Letter = ""
        Assert.True(Updater.ExtractVersionFromWebFile("3.1.0.0" & vbLf & "yRead3Setup@@@.exe" & vbLf & "Line one" & vbLf & "Line two", Major, MajorRevision, Minor, MinorRevision, Letter, Url))
        Assert.Equal("yRead3Setup3100.exe", Url)
        Assert.Equal("Line one" & vbCrLf & "Line two", Notes)
    End Sub

    <Fact>
    Public Sub RtfBecomesMarkupAndMarkupText()
        Dim Rtf As New clsRTF
        ' \b and \b0 become [b] and [/b], \par becomes LF, \tab becomes a tab and \emdash becomes
        ' U+2014. The font table leaves no text, and the space after each control word is
        ' swallowed.
        Dim Markup As String = Rtf.RTFToMarkup("{\rtf1\ansi{\fonttbl{\f0\fnil\fcharset0 Arial;}}\f0 Plain \b bold\b0  and \i italic\i0\par Next\tab line\emdash end}")
        Assert.Equal("Plain [b]bold[/b] and [i]italic[/i]" & vbLf & "Next" & vbTab & "line" & ChrW(8212) & "end", Markup)
        ' Every tag is removed, [u] included, and the text between tags is kept.
        Assert.Equal("Plain bold and italic", Rtf.MarkupToText("[b]Plain[/b] [u]bold[/u] and [i]italic[/i]"))
    End Sub

    <Fact>
    Public Sub UpdateLinksFollowTheUpdateSiteSetting()
        Dim Site As String = cSettings.sGet("UpdateSite", "")
        cSettings.DeleteSettingByName("UpdateSite")
        ' With no UpdateSite setting, the link points at the default site, and the non-beta link
        ' ends in Version.txt.
        Assert.Equal("http://www.updates.example/yRead3Version.txt", cWWW.GenVersionLink("yRead3", False))
        cSettings.sSet("UpdateSite", "http://127.0.0.1:8000")
        ' A set site is used as its root, with a slash added before the beta details file name.
        Assert.Equal("http://127.0.0.1:8000/yRead3BetaDetails.txt", cWWW.GenDetailsLink("yRead3", True))
        cSettings.sSet("UpdateSite", Site)
    End Sub
End Class
