' Splits text into sentences and hands them out one at a time through a cursor. StoreInSentences
' must run first, because it rebuilds Sentences and resets the cursor; each later read of
' NextSentence advances that cursor.
Imports LibLorbeto.Globals.modGlobals

Friend Class clsStore

    Public Sentences As Collection
    ''' <summary>
    ''' One-based index of the last sentence returned; 0 means none has been returned yet.
    ''' </summary>
    Private CurrentSentence As Integer

    Public ReadOnly Property NextSentence() As String
        Get
            'returns the next sentence

            Dim ThisSentence As String

            On Error Resume Next
            ' Each read of the property consumes a sentence. Past the end it returns an empty
            ' string.
            CurrentSentence = CurrentSentence + 1
            If CurrentSentence > Sentences.Count Then
                ThisSentence = ""
            Else
                ThisSentence = Trim$(Sentences.Item(CurrentSentence))
                ThisSentence = cText.EatJunkFromStartF(ThisSentence)
                ThisSentence = cText.EatJunkFromEndF(ThisSentence)
            End If
            NextSentence = ThisSentence
        End Get
    End Property

    Public Sub StoreInSentences(ByRef FullText As String)
        'stores FullText in sentence array

        Dim Ch As String
        Dim i As Integer
        Dim Start As Integer
        Dim SentenceText As String

        On Error Resume Next

        Sentences = New Collection
        If FullText <> "" Then
            Start = 1
            For i = 1 To Len(FullText)
                Ch = Mid$(FullText, i, 1)
                If InStr(".?!", Ch) Then
                    ' A terminator directly after the previous one is skipped, so Hi... gives the
                    ' single sentence Hi.
                    If i = Start Then
                        Start = Start + 1
                    Else
                        SentenceText = Mid$(FullText, Start, i - Start + 1)
                        Start = i + 1
                        Sentences.Add(SentenceText)
                    End If
                End If
            Next i

            If Right$(FullText, 1) <> "." Then
                If Start = 1 Then
                    SentenceText = FullText
                Else
                    ' Start+1 skips the character after the last terminator, usually a space, so
                    ' Hi. Yo gives Hi. and Yo.
                    SentenceText = Mid$(FullText, Start + 1)
                End If
                Sentences.Add(SentenceText)
            End If
        End If

        'start at the first sentence
        CurrentSentence = 0
    End Sub
End Class
