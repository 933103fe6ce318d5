Namespace ZalveRix
	Public Class clsSpell
		Dim Initialised As Boolean
		Private colDicts As New clsCollection(Of clsDict)
		Private CustomDict As New clsDict
		Public DictSettingTitle As String = "SuppressDict"
		Dim CurrentPos As Integer

		''' <summary>
		''' This list is only a trigger. If the text holds none of these characters,
		''' CleanPunctuationF leaves it alone; if it holds any, every symbol except the apostrophe
		''' is blanked. UpdateInvalidChars rebuilds the same base list and DefaultPunctuationChars
		''' repeats it, so keep all three in step.
		''' </summary>
		Private strInvalid As String = "!,.:;{}[]\|~`@#$%^&*()_+-=<>?/¿¡" & ChrW(&H2018) & ChrW(&H2019) & ChrW(&H97s) & ChrW(150) & ChrW(&H202F) & modSpellConst.ExtraPunctuationChars
		Public DictAvailable As Boolean
		Private Const CustomDictFileOnly As String = "Custom.txt"
		''' <summary>
		''' Stays empty until OverridePath or InitDict sets it. InitDict fills in its default folder
		''' only while this is empty.
		''' </summary>
		Private _DictPath As String = ""
		Public ReadOnly Property DictPath As String
			Get
				Return Me._DictPath
			End Get
		End Property

		Function CustomDictFile() As String
			Return IO.Path.Combine(Me.DictPath, CustomDictFileOnly)
		End Function
		''' <summary>
		''' Call this before InitDict. Dictionaries that are already loaded are not reread from the
		''' new folder.
		''' </summary>
		Sub OverridePath(FullDictPath As String)
			Me._DictPath = FullDictPath
		End Sub

		Public ReadOnly Property DictionaryFolder As String
			Get
				Return Me.DictPath
			End Get
		End Property

		''' <summary>
		''' Find potential mistakes in a very large string.
		''' </summary>
		Function GetSpellingMistakes(strContent As String) As clsCollection(Of String)
			Dim colRet As New clsCollection(Of String)
			Dim arr As String()
			Dim strMistake As String

			'navigate around this large string
			'hunting down each word.
			'Check them if they are not in the ok list.
			strContent = Me.CleanPunctuationF(strContent)
			' Cleaning turns line breaks and tabs into spaces, so splitting on a single space
			' finds every word. Runs of spaces give empty entries, which are skipped below.
			arr = Compat.CompatStd.SplitLarge(strContent, " ", False)
			For Each word As String In arr
				word = word.Trim
				If word.Length > 0 Then
					' An exception for a word, including WordOK's error before InitDict, just
					' skips that word, so an uninitialised checker returns an empty list.
					Try
						word = Globals.cText.StripDblQuotes(word)
						word = Globals.cText.StripSingleQuotes(word)
						If Me.WordOK(word) = False Then
							strMistake = word
							' Each misspelling is listed once, with no position;
							' SpellCheckPlainText gives positions.
							If colRet.Contains(strMistake) = False Then
								colRet.Add(strMistake, strMistake, Nothing, Nothing)
							End If
						End If
					Catch ex As Exception
					End Try
				End If
			Next

			Return colRet
		End Function

		''' <summary>
		''' Returns True if the word is a number, a date or found in one of the active dictionaries.
		''' </summary>
		''' <param name="Word">Word to check</param>
		Public Function WordOK(Word As String) As Boolean
			' Checks run in this order: number, date, custom dictionary, active word lists, then
			' the same lookups with "'s" removed. Last, any word still holding an apostrophe
			' passes. The custom dictionary's Active flag is never checked.
			Dim blnRet As Boolean = False
			Dim word_without_single_quotes As String

			Try

				If Me.Initialised = False Then
					Throw New Exception("Initialise the dictionary before spell checking")
				End If

				If Compat.CompatStd.IsNumeric(Word) Then
					blnRet = True
				ElseIf Compat.CompatStd.IsDate(Word) Then
					blnRet = True
				Else
					blnRet = Me.CustomDict.WordExists(Word)
					If blnRet = False Then
						For Each Dict As clsDict In Me.colDicts
							If Dict.Active Then
								blnRet = Dict.WordExists(Word)
								If blnRet = True Then
									Exit For
								End If
							End If
						Next

						If blnRet = False Then


							'phase two, more specific
							'Return True for phrases like month's or daddy's.
							word_without_single_quotes = Globals.cText.ConvertFancyQuotes(Word)
							' This removes every "'s", not only a trailing one: "month's" becomes
							' "month" and "it's" becomes "it".
							word_without_single_quotes = word_without_single_quotes.Replace("'s", "")
							blnRet = Me.CustomDict.WordExists(word_without_single_quotes)

							If blnRet = False Then
								For Each Dict As clsDict In Me.colDicts
									If Dict.Active Then
										'wordexists does a two step
										'lookup ie the word or the word in lower case.
										blnRet = Dict.WordExists(word_without_single_quotes)
										If blnRet = True Then
											Exit For
										End If
									End If
								Next

								If blnRet = False Then
									'check for remaining quotes that couldn't be stripped.'
									'such as try our library's
									If word_without_single_quotes.Contains("'") Then
										blnRet = True
									End If
								End If
							End If

						End If
					End If
				End If
			Catch ex As Exception
				Throw ex
			End Try

			Return blnRet
		End Function

		Function InitDict(ProgramDataPath As String) As Boolean
			Dim blnRet As Boolean = False
			' Set before anything can fail, so WordOK stops throwing after any InitDict call, even
			' one that finds no folder.
			Initialised = True
			Try
				Dim flDicts As clsCollection(Of String)
				Dim strDictName As String
				Dim strDictFile As String
				Dim O As clsDict

				' Only the word lists are cleared; the custom dictionary keeps the words it
				' already holds.
				Me.colDicts.Clear()

				If Me.DictPath = "" Then
					Me._DictPath = IO.Path.Combine(ProgramDataPath, "Dict")
				End If

				If Globals.cFile.FolderExists(Me.DictPath) Then
					flDicts = New clsCollection(Of String)
					Globals.cFile.FillFilesRecursed(Me._DictPath, "*.txt", flDicts)
					For Each strDictName In flDicts
						strDictFile = IO.Path.Combine(Me.DictPath, strDictName)


						' Files whose names contain any of these are never loaded. Only the "2+2"
						' test is case-sensitive.
						If strDictName.Contains("2+2") = False AndAlso _
										strDictName.ToLower.Contains("agid") = False AndAlso _
										strDictName.ToLower.Contains("ignore") = False AndAlso _
										strDictName.ToLower.Contains("6phrase") = False AndAlso _
										strDictName.ToLower.Contains("neol2") = False Then


							If strDictName.ToLower = "custom.txt" Then
								Me.CustomDict.LoadDict(strDictFile)
								Me.CustomDict.Available = True
								Globals.cLog.AddAction("Added Custom dictionary")
							Else
								Dim strKey As String = Me.DictKey(strDictFile)
								' Keys are the file name without extension, so when two files give
								' the same key only the first one listed is loaded.
								If Me.colDicts.Contains(strKey) Then
									Globals.cLog.AddAction("Skipping duplicate dictionary file: " & strKey)
								Else
									' Dictionaries named in the DictSettingTitle setting are still
									' loaded but inactive, so switching one back on needs no
									' reload.
									O = New clsDict
									O.LoadDict(strDictFile)

									'Start setting change in Ver 1.4.60
									If Globals.cSettings.ValueInSet(Me.DictSettingTitle, Me.DictKey(strDictFile)) Then
										O.Active = False
									Else
										O.Active = True
									End If

									Me.colDicts.Add(O, strKey, Nothing, Nothing)

									Globals.cLog.AddAction("Added dictionary " & strKey & " (Active = " & O.Active.ToString & ")")
								End If
							End If
						End If
					Next

					' When no Custom.txt was found this still records its path. AddNewWord does
					' nothing without a file name, so this gives it a file to append to.
					If Me.CustomDict.Filename.Length = 0 Then
						Me.CustomDict.LoadDict(Me.CustomDictFile)
					End If

					' True whenever the folder exists, even if it held no usable dictionary files.
					Me.DictAvailable = True
					Globals.cLog.AddAction(Me.colDicts.Count & " dictionary files initialised from " & Me.DictPath)
				Else
					Me.DictAvailable = False
				End If

				' Also True when the folder is missing; only an exception gives False. Check
				' DictAvailable to learn whether the folder exists.
				blnRet = True
			Catch ex As Exception
				Globals.cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod())
				blnRet = False
			End Try
			Return blnRet
		End Function

		Function DictKey(DictFileWithPath As String) As String
			Dim strRet As String
			strRet = Globals.cFile.FileWithoutExt(DictFileWithPath)
			Return strRet
		End Function


		''' <summary>
		''' Adds the extra chars to those that should be removed.
		''' </summary>
		Sub UpdateInvalidChars(strExtraPunctuation As String)
			Dim strChar As String

			Try
				' Starts again from the base list, so repeated calls do not pile up earlier
				' extras.
				strInvalid = "!,.:;{}[]\|~`@#$%^&*()_+-=<>?/¿¡" & ChrW(&H2018) & ChrW(&H2019) & ChrW(&H97s) & ChrW(150) & ChrW(&H202F) & modSpellConst.ExtraPunctuationChars

				For i = 0 To strExtraPunctuation.Length - 1
					strChar = strExtraPunctuation.Substring(i, 1)
					If strInvalid.Contains(strChar) = False Then
						strInvalid &= strChar
					End If
				Next
			Catch ex As Exception
				Throw ex
			End Try
		End Sub

		''' <summary>
		''' Saves to disk at once. Returns True only when the word was new and the append reported
		''' success.
		''' </summary>
		Function AddWordToCustomDict(Word As String) As Boolean
			Try
				Return Me.CustomDict.AddNewWord(Word)
			Catch ex As Exception
				Throw ex
			End Try
		End Function
		''' <summary>
		''' With WithSave False the word is added in memory only, and the result is always False.
		''' </summary>
		Function AddWordToCustomDict(Word As String, WithSave As Boolean) As Boolean
			Try


				Return Me.CustomDict.AddNewWord(Word, WithSave)
			Catch ex As Exception
				Throw ex
			End Try
		End Function

		''' <summary>
		''' Provided in all cases so that variations to CustomDict may be addressed.
		''' </summary>
		Function ReloadCustomDict() As Boolean
			' LoadDict adds to the words in memory without clearing them, so words deleted from
			' the file stay loaded. Any exception gives False.
			Dim blnRet As Boolean
			Try
				blnRet = Me.CustomDict.LoadDict(Me.CustomDictFile)
			Catch ex As Exception
				blnRet = False
			End Try
			Return blnRet
		End Function

		''' <summary>
		''' Cleans the punctuation for a single word. Avoids multiple calls to BuildStringBuilder
		''' </summary>
		''' <remarks>This code appears to be tuned for speed of delivery of a 40 000 word 
		''' document with multiple lookup including repeated words.. It can process it in half a sec or so</remarks>
		Function CleanPunctuationF(StringToClean As String) As String
			Dim blnClean As Boolean
			Dim strChar As String
			Try

				' Empty or whitespace-only text comes back unchanged.
				If StringToClean.Trim.Length = 0 Then
					Return StringToClean
				End If

				Dim sb As New System.Text.StringBuilder

				StringToClean = Globals.cText.ConvertFancyQuotes(StringToClean)

				'Dont strip the single quote here or words like I'm will be changed
				For i = 0 To strInvalid.Length - 1
					strChar = strInvalid(i)
					If StringToClean.Contains(strChar) Then
						blnClean = True
						Exit For
					End If
				Next

				' If none of the listed characters is present, the text comes back with only its
				' quotes converted, even if it holds other symbols.
				If blnClean Then
					' Each character becomes exactly one character, so the pass keeps the length:
					' "don't, stop." gives "don't  stop ".
					For i = 0 To StringToClean.Length - 1
						'technically building a string char by char is heavy
						'however check blnClean a few lines up means this is not executed that often

						strChar = StringToClean(i)

						If Char.IsLetterOrDigit(CChar(strChar)) Then
							sb.Append(strChar)
						ElseIf Char.IsWhiteSpace(CChar(strChar)) Then
							sb.Append(" ")
						ElseIf Char.IsPunctuation(CChar(strChar)) Then
							If strChar = "'" Then
								sb.Append(strChar)
							Else
								'Dont know how to modify this behaviour to display cleanly avoid punctuation
								sb.Append(" ")
							End If
						Else
							sb.Append(" ")
						End If
					Next
					StringToClean = sb.ToString
				End If

				Return StringToClean
			Catch ex As Exception
				Throw ex
			End Try

		End Function

		''' <summary>
		''' Returns the loaded dictionaries.
		''' </summary>
		Function Dicts() As clsCollection(Of clsDict)
			' This is the live collection, so changing Active on an item affects the next WordOK
			' call.
			Return Me.colDicts
		End Function

	End Class
End Namespace
