' Holds word pairs and rewrites text by swapping each original word for its replacement. Pairs are
' read from and written to a file under DataPath with one comma-separated pair per line, and can
' be added or deleted in memory between those calls. TranslateText and WordCount read Words
' directly, so LoadWords or AddWordPair must create it first.
Imports LibLorbeto.Globals.modGlobals

Class clsDict

    ''' <summary>
    ''' One-based Collection of clsWordPair items; it is Nothing until AddWordPair or LoadWords
    ''' creates it, and ClearWords sets it back to Nothing.
    ''' </summary>
    Public Words As Collection
    'typ(clsWordPair)

    Public ReadOnly Property WordCount() As Int16
        Get
            WordCount = Words.Count
        End Get
    End Property

    Public Function TranslateText(ByVal Sentence As String) As String
        ' dsin = "ELQUEME dije este oso no ha bebido bastante"
        ' dsout = "ELQUEME dije este tipeye no ha bebido bastante"
        'new word den oso = tipeye
        Dim i, j, k As Short
        Dim AdjustedSentence As String
        Dim Puncts() As String

        ' There are eleven delimiters: comma, period, apostrophe, question mark, exclamation mark,
        ' hyphen, colon, semicolon, space, double quote and CRLF. A word is replaced only with one
        ' of them on each side.
        Puncts = Split(",/./'/?/!/-/:/;/ /""/" & vbCrLf, "/")
        ' The leading space lets a word at the very start match with a space delimiter, and it
        ' stays in the returned text.
        Sentence = " " & Sentence

        With Words
            For i = 1 To .Count
                ' This case-insensitive presence test runs before the 121 delimiter pairs are
                ' tried. For example, the pair oso=tipeye turns " oso no" into " tipeye no"
                ' through the space/space pair.
                If InStr(1, Sentence, .Item(i).OriginalWord, CompareMethod.Text) <> 0 Then
                    'now replace matching word+punct combos
                    For j = 0 To UBound(Puncts)
                        For k = 0 To UBound(Puncts)
                            AdjustedSentence = Puncts(k) & .Item(i).OriginalWord & Puncts(j)
                            If InStr(1, Sentence, AdjustedSentence, CompareMethod.Text) Then
                                Sentence = Replace(Sentence, AdjustedSentence, Puncts(k) & .Item(i).NewWord & Puncts(j), 1, -1, CompareMethod.Text)
                            End If
                        Next k
                    Next j
                End If
            Next i
        End With

        TranslateText = Sentence
    End Function

    Public Sub AddWordPair(ByVal WordPair As clsWordPair)
        If Words Is Nothing Then Words = New Collection
        Words.Add(WordPair)
    End Sub

    Public Sub DeleteWordPair(ByVal Original As String)
        Dim i As Short

        With Words
            For i = 1 To .Count
                ' Only the first matching pair is removed, so a duplicate original stays.
                If cText.StringsEqual(.Item(i).OriginalWord, Original) Then
                    .Remove(i)
                    Exit For
                End If
            Next i
        End With
    End Sub

    Public Sub LoadWords()
        On Error GoTo ErrorHandler
        Dim sLine As String
        Dim f As Short

        ' Existing pairs are discarded, so a missing file leaves an empty collection.
        ClearWords()
        Dim WordPair As clsWordPair
        Words = New Collection

        Dim DataFile As String
        DataFile = IO.Path.Combine(DataPath, DictFile)
        If cFile.FileExists(DataFile) = False Then Exit Sub

        f = FreeFile()
        FileOpen(f, DataFile, OpenMode.Input)

        Do While EOF(f) = False
            sLine = LineInput(f)
            If InStr(sLine, ",") Then
                WordPair = New clsWordPair
                ' The line is split at its first comma, so a,b,c gives original a and new word
                ' b,c. Lines without a comma are skipped.
                WordPair.OriginalWord = Left$(sLine, InStr(sLine, ",") - 1)
                WordPair.NewWord = Mid$(sLine, InStr(sLine, ",") + 1)
                Words.Add(WordPair)
            End If
        Loop
        FileClose(f)

        Exit Sub
ErrorHandler:
        FileClose(f)
    End Sub

    Public Sub SaveWords()
        On Error GoTo ErrorHandler

        Dim i As Short
        Dim F As Short

        F = FreeFile()
        Dim DataFile As String
        DataFile = IO.Path.Combine(DataPath, DictFile)
        ' OpenMode.Output overwrites the file, and each line is written trimmed in the same form
        ' that LoadWords parses.
        FileOpen(F, DataFile, OpenMode.Output)

        With Words
            For i = 1 To .Count
                PrintLine(F, (Trim(.Item(i).OriginalWord)) & "," & (Trim(.Item(i).NewWord)))
            Next i
        End With
        FileClose(F)
        Exit Sub

ErrorHandler:
        FileClose(F)
        cLog.AddAction(Err.Description & " (" & CStr(Err.Number) & ")", System.Reflection.MethodBase.GetCurrentMethod())
    End Sub

    Public Sub ClearWords()
        On Error Resume Next
        If Words Is Nothing Then Exit Sub
        While Words.Count > 0
            Words.Remove(1)
        End While
        Words = Nothing
    End Sub
End Class
