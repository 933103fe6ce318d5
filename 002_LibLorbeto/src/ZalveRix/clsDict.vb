Imports LibLorbeto.Globals

Namespace ZalveRix
	''' <summary>
	''' Class to handle one dictionary file.
	''' </summary>
	''' <remarks>Since dict_Initials
	''' have . it follows that the full stop doesnt necessarily signify end of sentence.</remarks>
	Public Class clsDict
		''' <summary>
		''' Each word is stored as its own key.
		''' </summary>
		Private colDict As New clsCollection(Of String)
		Private LastWord As Integer
		Public Available As Boolean
		Public Active As Boolean = True
		Private mvarDictFilename As String = ""

		Sub Clear()
			Me.colDict.Clear()
			Me.LastWord = 0
		End Sub

		ReadOnly Property Filename As String
			Get
				Return Me.mvarDictFilename
			End Get
		End Property

		''' <summary>
		''' Adds a new word to the dictionary.
		''' </summary>
		''' <param name="Word">Word to add</param>
		''' <returns>Boolean</returns>
		Function AddNewWord(Word As String) As Boolean
			Return AddNewWord(Word, True)
		End Function


		''' <summary>
		''' Note that this calss as designed in Delphi did not see repeated add IO. Here we
		''' add a facility to turn off the save facility which is used in mass insert
		''' operations</summary>
		''' <param name="WithSave">True of immediate save to disk required</param>
		Function AddNewWord(Word As String, WithSave As Boolean) As Boolean
			Dim blnRet = False
			' Without a file name nothing is added and the result is False.
			If mvarDictFilename.Length > 0 Then
				Word = Word.Trim
				' WordExists also tries lower case, so "Paris" is not added when "paris" is
				' present.
				If Me.WordExists(Word) = False Then
					Me.colDict.Add(Word, Word, Nothing, Nothing)

					' True only when the word is written to the file; an add made only in memory
					' returns False.
					If WithSave Then
						blnRet = Globals.cFile.AppendToUnicodeFile(mvarDictFilename, Word)
					End If
				End If
			End If
			Return blnRet
		End Function

		''' <summary>
		''' Watch out. Do not call this multiple times. 1.4.59
		''' </summary>
		Function LoadDict(Filename As String) As Boolean
			Dim strWord As String
			Dim fmText As String = ""
			Dim blnInvalidPhraseChar As Boolean
			' Stored before the checks, so a missing file still gives AddNewWord a path to append
			' to.
			Me.mvarDictFilename = Filename

			If Globals.cFile.FileExists(Filename) = False Then
				Globals.cLog.AddAction("Could not find " & Filename)
				Available = False
			ElseIf Globals.cFile.Filesize(Filename) = 0 Then
				Globals.cLog.AddAction(Filename & " is empty")
				Available = False
			Else
				Globals.cFile.ReadTextAuto(Filename, fmText, False)

				'Hidden characters tripping up functionality.
				fmText = fmText.Replace("^", "")
				' These characters, and the "^" above, are removed inside words too, so a line
				' "a&b" is stored as "ab".
				fmText = fmText.Replace(">", "")
				fmText = fmText.Replace("&", "")
				fmText = fmText.Replace("$", "")
				fmText = fmText.Replace("%", "")
				fmText = fmText.Replace("!", "")
				fmText = fmText.Replace(vbCrLf, vbLf)


				' Lines are not trimmed, so trailing spaces stay part of the entry and it will not
				' match.
				Dim arr = Compat.CompatStd.SplitLarge(fmText, vbLf, False)
				For Each s In arr

					blnInvalidPhraseChar = False
					strWord = s

					If strWord.Length > 0 Then

						'6phrase in previous versions. 1.4.59
						If strWord.EndsWith(";") Then
							blnInvalidPhraseChar = True
						ElseIf strWord.EndsWith("+") Then
							blnInvalidPhraseChar = True
						End If

						If blnInvalidPhraseChar = False Then
							' Words are added to any already held and nothing is cleared, so a
							' second call merges both files.
							If colDict.Contains(strWord) = False Then
								colDict.Add(strWord, strWord, Nothing, Nothing)
							End If
						End If

					End If
				Next s

				' When no line is usable, Available keeps whatever value it had before.
				Me.LastWord = Me.colDict.Count
				If Me.LastWord > 0 Then
					cLog.AddAction("Loaded dictionary '" & Filename & "' with " & LastWord & " words.")
					Available = True
				End If

			End If

			Return Me.Available
		End Function

		''' <remarks>Checks the word as given, then in lower case</remarks>
		Function WordExists(Word As String) As Boolean
			Dim blnRet As Boolean
			Dim strWordL As String
			blnRet = Me.colDict.Contains(Word)
			If blnRet = False Then
				' An entry "paris" accepts "Paris" and "PARIS", but an entry "Paris" does not
				' accept "paris".
				strWordL = Word.ToLower
				blnRet = Me.colDict.Contains(strWordL)
			End If
			Return blnRet
		End Function

	End Class

End Namespace
