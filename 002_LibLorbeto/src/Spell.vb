' Checks text for spelling against word lists loaded from .txt files under a dictionary folder.
' InitDict must run first: it fixes the folder, loads each file into a clsDict keyed by its file
' name, and makes sure a dictionary keyed "Custom" exists. GetSpellingMistakes turns every
' character in strInvalid into a space, splits the text on spaces, strips quotes and collects each
' distinct word that WordOK rejects. WordOK accepts numbers, dates and any word found in any
' loaded dictionary, then retries with "'s" removed. New words go only to the Custom dictionary,
' which can append them to its file.
Imports System.Text
Imports LibLorbeto.Compat
Imports LibLorbeto.Globals

Public Module modSpellConst

    ''' <summary>
    ''' Default set of characters treated as word breaks; UpdateInvalidChars rebuilds strInvalid
    ''' from this plus ExtraPunctuationChars.
    ''' </summary>
    Public Const DefaultPunctuationChars = "!,.:;{}[]\|~`@#$%^&*()_+-=<>?/¿¡‘’"
    'Except quote, which is done via stripdblquotes
    Public ExtraPunctuationChars As String = Chr(34) & vbCr & vbLf & vbTab & Chr(147) & Chr(148)

End Module
Public Class clsSpell
    Private Initialised As Boolean
    Private colDicts As New clsCollection(Of clsDict)
    Private CurrentPos As Integer
    ''' <summary>
    ''' Read when each clsSpell is built, so later changes to ExtraPunctuationChars only count after
    ''' UpdateInvalidChars is called.
    ''' </summary>
    Private strInvalid As String = "!,.:;{}[]\|~`@#$%^&*()_+-=<>?/¿¡‘’" & ExtraPunctuationChars

    ''' <summary>
    ''' Set by InitDict: True once the dictionary folder was found, False when it does not exist.
    ''' </summary>
    Public DictAvailable As Boolean
    Const CustomDictName As String = "Custom"
    Const CustomDictFileOnly = "Custom.txt"

    Private _DictPath As String

    ReadOnly Property DictPath() As String
        Get
            Return _DictPath
        End Get
    End Property

    ''' <summary>
    ''' Takes effect only if called before InitDict, which fills in a default path just when this
    ''' one is empty.
    ''' </summary>
    Sub OverridePath(ByVal FullDictPath As String)
        _DictPath = FullDictPath
    End Sub

    ReadOnly Property DictionaryFolder() As String
        Get
            Return DictPath
        End Get
    End Property


    ''' <summary>
    ''' Example: "Hello, world." becomes "Hello  world " after cleaning; splitting on single spaces
    ''' yields empty pieces, which the length check skips. A word whose check throws is silently
    ''' left out, and each bad word appears once, keyed by itself.
    ''' </summary>
    Public Function GetSpellingMistakes(ByVal strContent As String) As clsCollection(Of String)
        Dim colBadWords As New clsCollection(Of String)

        strContent = CleanPunctuationF(strContent)

        For Each strWord In Split(strContent, " ")
            strWord = strWord.Trim
            If strWord.Length > 0 Then
                Try
                    strWord = cText.StripDblQuotes(strWord)
                    strWord = cText.StripSingleQuotes(strWord)

                    If Not cSpell.WordOK(strWord) Then
                        If Not colBadWords.Contains(strWord) Then
                            colBadWords.Add(strWord, strWord)
                        End If
                    End If

                Catch ex As System.Exception
                End Try


            End If

        Next

        Return colBadWords
    End Function

    Public Function WordOK(ByVal Word As String) As Boolean
        Dim blnOK As Boolean

        Try
            If Not Initialised Then
                Throw New Exception("Initialise the dictionary before spell checking")
            End If

            ' Numbers and dates never need a dictionary entry.
            If IsNumeric(Word) Then
                Return True
            End If

            If IsDate(Word) Then
                Return True
            End If


            ' Stops at the first dictionary that has the word; dictionaries are searched in the
            ' order they were added.
            For Each Dict As clsDict In colDicts
                blnOK = Dict.WordExists(Word)
                If blnOK Then
                    Exit For
                End If
            Next

            If Not blnOK Then
                Word = cText.ConvertFancyQuotes(Word)

                ' Replace drops every "'s", so "John's" is looked up as "John", and through
                ' WordExists also as "john".
                If Word.Contains("'s") Then
                    Dim strNoApostrophe As String = Word.Replace("'s", "")
                    For Each Dict As clsDict In colDicts
                        blnOK = Dict.WordExists(strNoApostrophe)
                        If blnOK Then
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As System.Exception
            Throw ex
        End Try

        Return blnOK
    End Function


    Public Function InitDict(ByVal ProgramDataPath As String) As Boolean
        ' Set before anything can fail, so WordOK stops throwing even if loading ends partway.
        Initialised = True

        Dim cDict As clsDict
        Dim strFile As String

        Try

            ' Defaults to a Dict folder under ProgramDataPath unless OverridePath already set one.
            If DictPath = "" Then
                _DictPath = IO.Path.Combine(ProgramDataPath, "Dict")
            End If

            If cFile.FolderExists(DictPath) Then
                Dim colFiles As New clsCollection(Of String)

                cFile.FillFilesRecursed(_DictPath, "*.txt", colFiles)
                For Each vstrFile As String In colFiles
                    strFile = vstrFile

                    'See which dictionaries I can be bothered to fix tomorrow after work
                    ' When a dict has an error, loading the dictionaries stops altogether and the process feels dead.
                    If Not strFile.Contains("2+2") AndAlso Not strFile.ToLower.Contains("agid") _
                                AndAlso Not strFile.ToLower.Contains("ignore") AndAlso Not strFile.ToLower.Contains("6phrase") _
                                AndAlso Not strFile.ToLower.Contains("neol2") Then

                        ' Path.Combine returns the second part unchanged when it is already
                        ' rooted, so both relative and full names from FillFilesRecursed end up as
                        ' usable paths.
                        strFile = IO.Path.Combine(DictPath, strFile)

                        ' The key is the bare file name, so same-named files in different
                        ' subfolders collide and only the first one found is loaded.
                        Dim strKeyName As String = cFile.FileWithoutExt(vstrFile)

                        If colDicts.Contains(strKeyName) Then
                            cLog.AddAction("Skipping duplicate dictionary file: " & strKeyName)
                            Continue For
                        End If

                        cDict = New clsDict
                        cDict.LoadDict(strFile)

                        '0.61 added name as key
                        colDicts.Add(cDict, strKeyName)
                        cLog.AddAction("Added dictionary " & strKeyName)
                    End If
                Next

                ' If no Custom.txt was loaded, an empty Custom dictionary with no file name is
                ' added; it refuses new words until ReloadCustomDict gives it a file.
                CreateCustomIfNeeded()

                DictAvailable = True

                cLog.AddAction(colDicts.Count & " dictionary files initialised from " & DictPath)
            Else
                DictAvailable = False
            End If

            ' Returns True even when the folder is missing; callers check DictAvailable for that.
            Return True
        Catch ex As System.Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
            Return False
        End Try
    End Function

    Public Sub UpdateInvalidChars(ByVal strExtraPunctuation As String)
        Dim strOne As String

        Try
            ' Rebuilt from the defaults each time, so extras from an earlier call do not pile up;
            ' each extra character is added only once.
            strInvalid = DefaultPunctuationChars & ExtraPunctuationChars

            For Z = 0 To strExtraPunctuation.Length - 1
                strOne = strExtraPunctuation.Substring(Z, 1)
                If Not strInvalid.Contains(strOne) Then
                    strInvalid &= strOne
                End If

            Next
        Catch ex As System.Exception
            Throw ex
        End Try

    End Sub


    Public Function AddWordToCustomDict(ByVal Word As String) As Boolean

        Try
            CreateCustomIfNeeded()

            ' Any failure, such as a missing Custom entry or an error thrown while saving, yields
            ' False.
            Return colDicts.Item(CustomDictName).AddNewWord(Word)
        Catch ex As System.Exception
            Return False
        End Try


    End Function

    Public Function AddWordToCustomDict(ByVal Word As String, ByVal WithSave As Boolean) As Boolean

        Try
            CreateCustomIfNeeded()

            Return colDicts.Item(CustomDictName).AddNewWord(Word, WithSave)
        Catch ex As System.Exception
            Return False
        End Try


    End Function


    Public Function ReloadCustomDict() As Boolean

        Try
            CreateCustomIfNeeded()

            ' LoadDict records the file name before checking the file, so even when Custom.txt is
            ' missing or empty the Custom dictionary can afterwards save new words to it.
            Return colDicts.Item(CustomDictName).LoadDict(CustomDictFile)
        Catch ex As System.Exception
            Return False
        End Try

    End Function

    Private Function CreateCustomIfNeeded() As Boolean

        Try
            If Not colDicts.Contains(CustomDictName) Then
                Dim cDict As New clsDict
                colDicts.Add(cDict, CustomDictName)
            End If

            Return True
        Catch ex As System.Exception
            Return False
        End Try

    End Function

    Public Function CleanPunctuationF(ByVal StringToClean As String) As String

        Dim blnHasInvalid As Boolean
        Dim strNextChar As String

        Try

            ' Blank or whitespace-only input comes back unchanged.
            If StringToClean.Trim.Length = 0 Then Return StringToClean
            Dim strNew As New StringBuilder
            ' This first pass only detects whether any break character occurs, so strings without
            ' one skip the rebuild.
            For Z = 0 To strInvalid.Length - 1
                strNextChar = strInvalid.Chars(Z)

                If StringToClean.Contains(strNextChar) Then
                    blnHasInvalid = True
                    Exit For
                End If
            Next

            If blnHasInvalid Then
                For Z = 0 To StringToClean.Length - 1
                    strNextChar = StringToClean.Chars(Z)

                    If strInvalid.Contains(strNextChar) Then
                        ' Each break character becomes exactly one space, so the string keeps its
                        ' length.
                        strNew.Append(" ")
                    Else
                        strNew.Append(strNextChar)
                    End If
                Next

                StringToClean = strNew.ToString
            End If


            Return StringToClean
        Catch ex As System.Exception
            Throw ex
        End Try

    End Function

    Function CustomDictFile() As String
        Return IO.Path.Combine(DictPath, CustomDictFileOnly)
    End Function

End Class

Public Class clsDict
    Private colDict As New clsCollection(Of String)
    ''' <summary>
    ''' Number of words in the list after the last load; reset to zero by Clear.
    ''' </summary>
    Private LastWord As Integer
    ''' <summary>
    ''' True after a load that held words; left unchanged when a non-empty file yields no words.
    ''' </summary>
    Public Available As Boolean
    Private DictFilename As String = ""

    Public Sub Clear()
        colDict.Clear()
        LastWord = 0
    End Sub

    Public ReadOnly Property Filename() As String
        Get
            Return DictFilename
        End Get
    End Property

    Public Function AddNewWord(ByVal Word As String) As Boolean
        Return AddNewWord(Word, True)
    End Function

    Public Function AddNewWord(ByVal Word As String, ByVal WithSave As Boolean) As Boolean

        ' Without a file name set by LoadDict, no word is accepted, not even in memory.
        If DictFilename = "" Then
            Return False
        End If

        Word = Word.Trim

        If WordExists(Word) Then
            Return False 'already exists

        Else
            ' The word is stored in memory before the save, so a failed append returns False but
            ' the word still counts as known.
            colDict.Add(Word, Word)
            If WithSave Then
                Return cFile.AppendToUnicodeFile(DictFilename, Word)
            End If
            Return True
        End If

    End Function

    Public Function LoadDict(ByVal Filename As String) As Boolean

        Dim strContent As String = "", lstWords() As String

        ' Stored first so that AddNewWord can write to this file even when it does not exist yet.
        DictFilename = Filename

        If Not cFile.FileExists(Filename) Then
            cLog.AddAction("Could not find " & Filename)
            Available = False
            Return False
        ElseIf cFile.Filesize(Filename) = 0 Then
            cLog.AddAction(Filename & " is empty")
            Available = False
            Return False
        End If

        cFile.ReadUnicodeForced(Filename, strContent)

        ' Entries are split on CRLF; blank lines and repeated entries are skipped below.
        lstWords = Split(strContent, vbCrLf)

        For Each strWord In lstWords
            If strWord.Length > 0 Then
                If Not colDict.Contains(strWord) Then
                    colDict.Add(strWord, strWord)
                End If
            End If
        Next

        ' Words are added to whatever an earlier load left, since the list is not cleared here, so
        ' the count covers both.
        LastWord = colDict.Count

        If LastWord > 0 Then
            cLog.AddAction("Loaded dictionary '" & Filename & "' with " & LastWord & " words.")
            Available = True
        End If

        Return Available

    End Function

    Public Function WordExists(ByVal Word As String) As Boolean
        Dim blnOK As Boolean

        ' Tries the word as given, then lowercased, so a capitalised word at the start of a
        ' sentence matches a lowercase entry.
        blnOK = colDict.Contains(Word)
        If Not blnOK Then
            Word = Word.ToLower
            blnOK = colDict.Contains(Word)
        End If

        Return blnOK
    End Function

End Class
