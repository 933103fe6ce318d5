' Finds misspelled words in RTF or plain text and reports each as a match holding its offset,
' length and text. RTF is first turned into plain text, then the plain-text scan cleans
' punctuation, splits on spaces, trims surrounding quotes and asks the shared spell checker about
' each word. The spell checker must be initialised first, or WordOK throws.
Imports LibLorbeto.Compat
Imports LibLorbeto.Globals

Namespace ZalveRix
	Public Module modSpellCheckRTF
		Function SpellCheckRRTF(RTF As String) As clsCollection(Of clsTextMatch)

			'make plaintext selection
			Dim strPlain As String
			' Without dictionaries an empty collection comes back instead of every word being
			' flagged.
			If cSpell.DictAvailable = False Then
				cLog.Add("No dictionaries found. Can't spell check")
				Return New clsCollection(Of clsTextMatch)
			End If
			Try

				strPlain = cRTF.RtfToPlainText(RTF, False)
				Return SpellCheckPlainText(strPlain)
			Catch ex As Exception
				Throw ex
			End Try

		End Function

		''' <summary>
		''' Return a collection of clsTextMatch objects. Move to dictionary library 
		''' <paramref name="strText">Text to be checked</paramref>
		''' </summary>
		Function SpellCheckPlainText(strText As String) As clsCollection(Of clsTextMatch)
			Dim colMatches As New clsCollection(Of clsTextMatch)
			Dim oMatch As clsTextMatch
			Dim strWord As String
			Dim blnOK As Boolean
			Dim intWordLen As Integer
			Dim intNextSpaceChar As Integer
			Dim intLastLoc As Integer

			strText = cSpell.CleanPunctuationF(strText)  'Careful this does not remove important punctiuation
			' The trailing space gives the last word a terminating space, so the loop handles it
			' before IndexOf returns -1; for "ab cd " the words are "ab" at 0 and "cd" at 3.
			strText &= " "

			intLastLoc = 0
			intNextSpaceChar = strText.IndexOf(" ")

			Try
				Do
					If intNextSpaceChar < 0 Then
						strWord = strText.Substring(intLastLoc)
					Else
						strWord = strText.Substring(intLastLoc, intNextSpaceChar - intLastLoc)
					End If

					intWordLen = strWord.Length
					If intWordLen > 0 Then

						'Special dash replacement
						strWord = cText.ConvertFancyQuotes(strWord)

						'Trim single quotes
						While strWord.StartsWith("'") Or strWord.StartsWith(ascii_DblQuote)
							' Each leading quote moves Loc forward so the match starts at the
							' first letter: "'abc" at 10 gives Loc 11, Len 3.
							strWord = strWord.Substring(1)
							intLastLoc += 1
							intWordLen -= 1
						End While

						While strWord.EndsWith("'") Or strWord.EndsWith(ascii_DblQuote)
							strWord = strWord.Substring(0, strWord.Length - 1)
							intWordLen -= 1 'could have been length - 1
						End While

						If strWord.Length > 0 Then
							blnOK = cSpell.WordOK(strWord)
							If blnOK = False Then
								oMatch = New clsTextMatch
								oMatch.Loc = intLastLoc
								oMatch.Len = intWordLen
								oMatch.strMatch = strWord
								colMatches.Add(oMatch, "", Nothing, Nothing)
							End If
						End If
					End If

					' Consecutive spaces give empty words, which are skipped.
					intLastLoc = intNextSpaceChar + 1
					intNextSpaceChar = strText.IndexOf(" ", intLastLoc)
				Loop While intNextSpaceChar >= 0

				Return colMatches

			Catch ex As Exception
				Throw ex
			End Try

		End Function

	End Module
End Namespace
Public Class clsTextMatch
	Public Loc As Integer
	Public Len As Integer
	Public strMatch As String
End Class
