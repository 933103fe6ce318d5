Imports ICSharpCode.SharpZipLib.Zip
Imports LibLorbeto
Imports LibLorbeto.Globals
Imports LibLorbeto.XMLClasses

''' <summary>
''' The library's rules for collections, records, settings, searches, files and mail.
''' </summary>
Public Class DataRuleTests
    ''' <summary>
    ''' Exercises LibLorbeto's collections, record base classes, XML and settings helpers, find,
    ''' undo, number and date formatting, zip reading, folder copying, mail accounts and the
    ''' bookshop search directly, without windows. Each test builds its own objects; only the file
    ''' and mail tests touch temporary folders, and the search test reads the desktop opener's log.
    ''' </summary>
    Public Class Named
        Public Property Name As String
    End Class

    ''' <summary>
    ''' Gives the tests a concrete type derived from clsBase.
    ''' </summary>
    Public Class Record
        Inherits clsBase
    End Class

    <Fact>
    Public Sub CollectionsFindInsertAndSort()
        Dim Letters As New clsCollection(Of String)
        Letters.Add("a") : Letters.Add("b")
        ' clsCollection counts from one, so "b", added second, is at 2.
        Assert.Equal(2, Letters.IndexOfItem("b"))
        Dim ZeroBased As New clsCollectionZB(Of String)
        ZeroBased.Add("a") : ZeroBased.Add("c")
        ' The assertion expects "b" to land at index 1, between "a" and "c", when 0 is the fourth
        ' argument.
        ZeroBased.Add("b", "", Nothing, 0)
        Assert.Equal("b", ZeroBased(1))

        Dim People As New List(Of Named) From {New Named With {.Name = "b"}, New Named, New Named With {.Name = "a"}}
        ' The sort goes by the property named Name, and the item with no name is expected to come
        ' first.
        People.Sort(New GenericSortComponent.clsComparer(Of Named)("Name", GenericSortComponent.clsComparer(Of Named).SortOrder.Ascending))
        Assert.Equal({Nothing, "a", "b"}, People.Select(Function(P) P.Name))
    End Sub

    <Fact>
    Public Sub RecordsKeepSortOrderValuesAndPositions()
        Dim Sorted As New Record With {.SortOrder = 5}
        Dim Loaded As New Record
        ' Round trip through XML, which must carry SortOrder.
        Assert.True(Loaded.BaseCreateFromXML(Sorted.BaseDataAsXML))
        Assert.Equal(5, Loaded.SortOrder)
        Dim Fields As New clsFields
        For Each Tag As String In {"a", "b", "c"}
            Fields.AddToCollection("Tags", Tag)
        Next
        Fields.RemoveFromCollection("Tags", "b")
        Fields.AddToCollection("Tags", "a")
        Dim Tags As clsCollection(Of String) = Fields.Collection("Tags")
        ' Tags go a,b,c, then a,c after removing b. Adding "a" again is expected to give c,a with
        ' a count of 2, so an existing value moves to the end rather than appearing twice.
        Assert.Equal({"c", "a"}, {Tags(1), Tags(2)})
        Assert.Equal(2, Tags.Count)

        Dim Records As New clsGenericBase(Of Record)
        For Each Title As String In {"one", "two", "three"}
            Records.Added(New Record With {.Title = Title})
        Next
        ' One-based, so index 3 removes "three".
        Records.RemoveByIndex(3)
        Assert.Equal(2, Records.Count)
        ' Inserting after position 0 makes the new record the first.
        Assert.True(Records.InsertedAfter(New Record With {.Title = "first"}, 0))
        Assert.Equal("first", Records.ByIndex(1).Title)
        ' The assertion expects only "two" and "one" to remain, in that order. The IDs 98 and 99
        ' match nothing, and the record inserted as "first" is not kept.
        Records.SortByID(New clsCollection(Of Integer) From {2, 98, 99, 1})
        Assert.Equal({"two", "one"}, Records.Cast(Of Record).Select(Function(R) R.Title))
    End Sub

    <Fact>
    Public Sub XmlPiecesAndSettingSets()
        Dim Pieces(0) As String
        ' Pieces starts with one slot, and the second piece is read at index 1, so the call must
        ' grow the array.
        Assert.True(cXML.ExtractXMLArray("<L><A>1</A><A>2</A></L>", "<L>", "</L>", "</A>", Pieces))
        Assert.StartsWith("<A>2", Pieces(1))
        Dim Stripped As String = "a-b-c"
        cXML.RemoveChar(Stripped, "-")
        Assert.Equal("abc", Stripped)
        ' The trailing "?=" of a MIME encoded word is expected to be dropped before decoding.
        Assert.Equal("Hello", Text.Encoding.ASCII.GetString(cXML.DecodeMime64String("SGVsbG8=?=")))

        Dim Settings As New clsSettings
        ' The set keeps its count in SET_INDEX and its values in SET_n, here with no SET_2. After
        ' "d" is deleted, "c" must still be found past the gap.
        Settings.sSet("SET_INDEX", 4)
        Settings.sSet("SET_1", "a") : Settings.sSet("SET_3", "c") : Settings.sSet("SET_4", "d")
        Settings.DeleteFromSetByValue("SET", "d")
        Assert.True(Settings.ValueInSet("SET", "c"))
    End Sub

    <Fact>
    Public Sub FindStepsThroughMatchesBothWays()
        Dim Finder As New SelleRa.clsFind
        Finder.SetText("abab xa")
        Finder.SetupSearch(New SelleRa.FindOptions With {.EnteredSearchString = "ab", .Direction = SelleRa.SearchDirection.Forwards}, True)
        ' In "abab xa", "ab" starts at 0 and 2. Find(True) begins the search, Find(False) goes on,
        ' and -1 means no further match. For "a" the matches are 0, 2 and 6.
        Assert.Equal({0, 2, -1}, {Finder.Find(True), Finder.Find(False), Finder.Find(False)})
        Finder.SetupSearch(New SelleRa.FindOptions With {.EnteredSearchString = "a", .Direction = SelleRa.SearchDirection.Forwards}, True)
        Assert.Equal({0, 2, 6, -1}, {Finder.Find(True), Finder.Find(False), Finder.Find(False), Finder.Find(False)})
        Finder.SetupSearch(New SelleRa.FindOptions With {.EnteredSearchString = "ab", .Direction = SelleRa.SearchDirection.Backwards}, True)
        Assert.Equal({2, 0}, {Finder.Find(True), Finder.Find(False)})
    End Sub

    <Fact>
    Public Sub UndoRedoAndFormats()
        Dim Undo As New clsUndoOld(10)
        Undo.PushSnap("one", True)
        ' One snapshot alone gives nothing to undo to. After a second push, undo yields the
        ' earlier one and redo the later one.
        Assert.False(Undo.SnapAvailable)
        Undo.PushSnap("two", True)
        Assert.Equal("one", Undo.PopLatestSnap)
        Assert.Equal("two", Undo.PopNextRedo)
        Assert.Equal("3.14", cMath.fFormat(3.14159, 2))
        ' 2.6 with no decimals rounds up to "3".
        Assert.Equal("3", cMath.fFormat(2.6, 0))

        Dim Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Dim Separator As String = New clsDateSubs().DateSeparator
        ' The culture is restored before the assertion, so a failing check cannot leave de-DE on
        ' the shared thread.
        Threading.Thread.CurrentThread.CurrentCulture = Culture
        Assert.Equal(".", Separator)
    End Sub

    <Fact>
    Public Sub ZipEntriesAreReadWholeAndFromTheirPlace()
        Dim Name As String = TempFile("two.zip", "")
        ' A two-byte UTF-8 character follows 2048 one-byte ones. The whole entry must therefore be
        ' read past its first 2048 bytes and decoded as UTF-8.
        Dim Long1 As String = New String("x"c, 2048) & "é end"
        Using Zip As New ZipOutputStream(File.Create(Name))
            For Each Entry As String In {"a.txt", "b.txt"}
                Zip.PutNextEntry(New ZipEntry(Entry))
                Dim Bytes As Byte() = Text.Encoding.UTF8.GetBytes(If(Entry = "a.txt", Long1, "second"))
                Zip.Write(Bytes, 0, Bytes.Length)
            Next
        End Using
        Dim Offset As Long
        Using Zip As New ZipFile(Name)
            ' SharpZipLib's offset of the second entry's local header. MoveToLocation to it must
            ' make NextEntry return b.txt.
            Offset = Zip.GetEntry("b.txt").Offset
        End Using
        Dim Reader As New clsStream, Contents As String = ""
        Assert.True(Reader.OpenZipForRead(Name))
        Reader.NextEntry()
        Assert.True(Reader.ReadNextEntryToString(Contents, True))
        Assert.Equal(Long1, Contents)
        Assert.True(Reader.MoveToLocation(Offset))
        Assert.Equal("b.txt", Reader.NextEntry().Name)
        Reader.CloseZip()
    End Sub

    <Fact>
    Public Sub FoldersAccountsServersAndMail()
        Dim Source As String = Path.GetDirectoryName(TempFile("old.txt", "old"))
        File.WriteAllText(Path.Combine(Source, "new.txt"), "new")
        File.SetLastWriteTime(Path.Combine(Source, "old.txt"), New Date(2001, 1, 1))
        Dim Target As String = Source & "copy"
        ' Only files written after 2010 are to be copied. old.txt, dated 2001, is left out.
        Assert.True(cFile.CopyFolder(Source, Target, "", New Date(2010, 1, 1)))
        Assert.Equal({"new.txt"}, Directory.GetFiles(Target).Select(Function(F) Path.GetFileName(F)))

        Dim Accounts As New TaldeFen.clsAccounts(Source)
        Accounts.AddReplace(New TaldeFen.clsAccount With {.Title = "Home"})
        Accounts.SaveAccounts()
        Assert.True(New TaldeFen.clsAccounts(Source).LoadAccounts)
        Dim Servers As New TaldeFen.clsServers(Path.Combine(Source, "SMTP.xml"))
        Servers.AddReplace(New TaldeFen.clsServer("mail.example", 25))
        Servers.SaveServers()
        Assert.True(New TaldeFen.clsServers(Path.Combine(Source, "SMTP.xml")).LoadServers)

        Dim Attachment As String = Path.Combine(Source, "new.txt")
        Assert.ThrowsAny(Of Exception)(Function() New TaldeFen.clsSendMailDotNet().SendMail("127.0.0.1", "9", False, "", "", "", "me@example.com", "", "you@example.com", "", "Hi", New clsCollection(Of String) From {Attachment}))
        ' Opening the attachment with FileShare.None succeeds only if the failed send left no
        ' handle on it.
        File.Open(Attachment, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
    End Sub

    <Fact>
    Public Sub BookSearchKeepsWholeWordsAndEscapes()
        Call New clsAmazon().SeekOnAmazon("Busby Rock&Roll by Nobody", True, "tag")
        ' The expected query drops "by", encodes spaces as %20 and the ampersand as %26, and keeps
        ' "Rock&Roll" as one word.
        Assert.True(WaitFor(Function() Opened().Contains("keywords=Busby%20Rock%26Roll%20Nobody")), Opened())
    End Sub
End Class
