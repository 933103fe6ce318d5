Imports LibLorbeto.Compat
Imports LibLorbeto.Globals

''' <summary>
''' Checks a name and serial against a product prefix. PassedReg also sets IsTrial and TrialExpires,
''' which callers can read afterwards.
''' </summary>
Public Class clsReg
	''' <summary>
	''' These two fields are reset only when a serial passes the core checks and has a trailing
	''' section. In every other case they keep the values from an earlier call.
	''' </summary>
	Public IsTrial As Boolean = False
	Public TrialExpires As Date = Date.Now.AddDays(-1)
	Public Function PassedReg(Prefix As String, strName As String, strSerial As String) As Boolean
		Dim bFailsRedo As Boolean = False

		' The blacklist sees the untrimmed input, but FailsBlacklist trims it itself.
		If FailsBlacklist(strSerial) Then Return False

		Dim bReturn As Boolean = False
		strName = strName.Trim
		strSerial = strSerial.Trim
		strName = Globals.modGlobals.cHTML.HtmlDecode(strName)

		'in case was double-encoded:
		strName = Globals.modGlobals.cHTML.HtmlDecode(strName)
		' Every length and character-code check below uses this encoded form, so a character the
		' encoder expands counts at its encoded length.
		Dim strEncName As String = Globals.modGlobals.cHTML.HtmlEncode(strName)
		Dim intNameLen As Integer = strEncName.Length
		Dim intNameLenLen As Integer = CStr(intNameLen).Length

		'off-grid fix
		If Prefix = "YW6" Or Prefix = "YW7" Then Prefix = "YW5"

		'grandfather in FCTrial
		If Prefix = "FC" And strSerial.ToUpper.StartsWith("FCTRIAL") Then Prefix = "FCTRIAL"

		If strEncName.Length = 0 Or strSerial.Length = 0 Then
			cLog.AddAction("Name and/or Serial empty")
			Return False
		End If
		If strEncName.Length < 5 Then
			cLog.AddAction("That name is too short")
			Return False
		End If

		' Each check only sets bFailsRedo instead of returning, so every failing check gets logged
		' before the single Return False at the end. Any exception also counts as a failure.
		Try
			If strSerial.Length < 5 Then
				cLog.AddAction("That serial number is too short")
				bFailsRedo = True
			End If

			If Not strSerial.StartsWith(Prefix) Then
				cLog.AddAction("Invalid PX")
				bFailsRedo = True
			End If

			' Mid is 1-based. With prefix "FC" and a 12-character encoded name, serial characters
			' 3 and 4 must be "12", and the next check reads position 5.
			If Mid(strSerial, Prefix.Length + 1, intNameLenLen) <> CStr(intNameLen) Then
				cLog.AddAction("Invalid NL")
				bFailsRedo = True
			End If

			Dim intsLoc As Integer = Prefix.Length + 1 + intNameLenLen

			' Each Mod result is one digit, so each check compares one serial character. Reading
			' name positions 3, 5 and 1 is safe because names shorter than 5 were rejected
			' earlier.
			If Mid(strSerial, intsLoc, 1) <> CStr(AscW(Mid(strEncName, 3, 1)) Mod 9) Then
				cLog.AddAction("Invalid M1")
				bFailsRedo = True
			End If
			intsLoc += 1

			If Mid(strSerial, intsLoc, 1) <> CStr(AscW(Mid(strEncName, 5, 1)) Mod 3) Then
				cLog.AddAction("Invalid M2")
				bFailsRedo = True
			End If
			intsLoc += 1

			If Mid(strSerial, intsLoc, 1) <> CStr(AscW(Mid(strEncName, 1, 1)) Mod 7) Then
				cLog.AddAction("Invalid M3")
				bFailsRedo = True
			End If
			intsLoc += 1

			Dim intTotal As Int32 = 0
			Dim strTmpSerial As String = Nothing
			Dim intLen As Integer = Nothing
			Dim strLen As String = Nothing

			For Each c As Char In strEncName
				intTotal = intTotal + AscW(c)
			Next

			strTmpSerial = CStr(intTotal)
			intLen = strTmpSerial.Length
			strLen = strTmpSerial

			strTmpSerial = ""
			' Reverses the digits of the character-code total, so a total of 1234 must appear in
			' the serial as "4321".
			For k As Integer = 0 To intLen - 1
				strTmpSerial = strTmpSerial & Mid(strLen, intLen - k, 1)
			Next

			If Mid(strSerial, intsLoc, intLen) <> strTmpSerial Then
				cLog.AddAction("Invalid SC")
				bFailsRedo = True
			End If

			If bFailsRedo = False Then
				'check ROC:
				If strSerial.Length > (intsLoc + intLen) Then
					Dim strROC As String = Mid(strSerial, (intsLoc + intLen) + 1)
					Try
						IsTrial = False
						TrialExpires = Date.Now.AddDays(-1)
						' For a, p and z only the letter is dropped, so it joins strSerialNoName
						' in the sum below. Any other letter leaves strROC whole.
						If strROC.ToLower.StartsWith("a") Then
							strROC = Mid(strROC, 2)
						ElseIf strROC.ToLower.StartsWith("p") Then
							strROC = Mid(strROC, 2)
						ElseIf strROC.ToLower.StartsWith("z") Then
							strROC = Mid(strROC, 2)
						ElseIf strROC.ToLower.StartsWith("t") Then
							IsTrial = True
							'schema is Tmy where t is "trial" and my is datecode: 8 hex chars
							Dim strMy As String = Mid(strROC, 2, 8)

							' Month, day and year come from four hex pairs combined with fixed
							' constants. Bad hex or an impossible date throws, and the Catch below
							' treats that as an invalid section.
							Dim strm As String = Format(Convert.ToInt32(Mid(strMy, 7, 2), 16), "00")
							Dim stry As String = Format(Convert.ToInt32(Mid(strMy, 1, 2), 16), "00")
							Dim intm As Integer = 39 - Convert.ToInt32(Mid(strMy, 5, 2), 16)
							Dim intd As Integer = 72 - Convert.ToInt32(Mid(strMy, 3, 2), 16)
							Dim inty As Integer = 5544 - CInt(strm & stry)

							TrialExpires = New Date(inty, intm, intd).AddMonths(3)
							' Keeps what follows the letter and the eight datecode characters.
							' That remainder is checked against the hex sum.
							strROC = Mid(strROC, 10)

							If Date.Now.Date > TrialExpires Then bFailsRedo = True
						End If
					Catch ex As Exception
						strROC = ""
						cLog.AddAction("Invalid ROC")
						bFailsRedo = True
					End Try
					' When nothing remains after the prefix letter or datecode, no hex check is
					' made.
					If strROC <> "" Then
						'FC125632345Pd.180158790639faaaa
						'           ^                  ^
						Dim strSerialNoName As String = Left(strSerial, Len(strSerial) - Len(strROC))
						'FC125632345Pd.18015879063
						'              ^          ^
						intTotal = 0
						For Each c As Char In strSerialNoName
							intTotal = intTotal + AscW(c)
						Next
						If Not strROC.ToLower.StartsWith(Hex(intTotal).ToLower) Then
							cLog.AddAction("Invalid ROC")
							bFailsRedo = True
						End If
					End If
				End If
			End If
		Catch ex As Exception
			cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
			bFailsRedo = True
		End Try

		If bFailsRedo = True Then
			Return False
		End If

		'------------------------------
		'All tests successful - return True
		'------------------------------
		Return True
	End Function
	Private Function FailsBlacklist(strSerial As String) As Boolean
		FailsBlacklist = False
		' The comparison is made after trimming and uppercasing, so letter case and surrounding
		' spaces don't change the result.
		If strSerial.Trim.ToUpper = "FC150242341P29F" Then FailsBlacklist = True
		If FailsBlacklist Then cLog.AddAction("This serial number has been deactivated.")
		Return FailsBlacklist
	End Function
End Class
