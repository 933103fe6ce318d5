' Provides a set of string utilities on one class: trimming and stripping of line breaks, quotes,
' punctuation and chosen characters; searching, counting and splitting; regex word matching and
' filtering; line-ending conversion; and an MD5 hex digest. Most searches go through
' CompatStd.Instr and InstrRev with CompareMethod.Text, so they ignore case and report 1-based
' positions, with 0 meaning no match. The methods share no state beyond two private fields that
' they only read. Many methods call each other: ReplaceFirst uses SubstringLocation, Wordcount
' uses StripBetweenTagsF, and the double line-break removers use KeepReplacing. Several methods
' catch exceptions, log them with cLog.AddAction and return the input or a default, while
' ReplaceAlternatingMarkers and ReplaceWithinBlocks log and then rethrow.
Imports LibLorbeto.Compat
Imports LibLorbeto.Compat.CompatStd
Imports LibLorbeto.Compat.modCompatGlobals
Imports LibLorbeto.Globals.modGlobals
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography

Public Class clsText

  ''' <summary>
  ''' Plain double-quote character used by the quote helpers and by StripDblQuotes as both an
  ''' opening and a closing quote.
  ''' </summary>
  Private DblQuote As Char = ConstPublic.ascii_DblQuote
  ''' <summary>
  ''' New Char(0) {} has one element, holding the null character, so TrimNull strips trailing null
  ''' characters only.
  ''' </summary>
  Private NullCharArr As Char() = New Char(0) {}


  ''' <summary>
  ''' Returns every regex match of each word in the text as a clsTextMatch with a 0-based Loc, its
  ''' length and the matched text. Results are grouped by word in collection order, not sorted by
  ''' position.
  ''' </summary>
  Public Function GetWordLocations(strText As String, colWords As clsCollection(Of String), MatchCase As Boolean) As clsCollection(Of clsTextMatch)


    Dim colResult As New clsCollection(Of clsTextMatch)
    Dim strWord As String
    Dim col As MatchCollection
    Dim objMatch As Match
    Dim opts As RegexOptions

    If MatchCase = False Then opts = opts Or RegexOptions.IgnoreCase

    'get all matches for all words:
    For Each strWord In colWords
      'Escape the word:
      strWord = Regex.Escape(strWord)
      ' The optional apostrophe plus one letter or digit after the word lets "cat" also match
      ' "cat's" or "cats" as a whole token, and the \b boundaries stop it from matching inside
      ' "concat". The word is escaped first, so regex characters in it are matched literally.
      col = New Regex("(\b)" & strWord & "('?[A-Za-z0-9]?)(\b)", opts).Matches(strText)
      For Each objMatch In col
        Dim objTM As New clsTextMatch
        objTM.Loc = objMatch.Index
        objTM.Len = objMatch.Length
        objTM.strMatch = objMatch.Value
        colResult.Add(objTM)
      Next
    Next

    Return colResult

  End Function

  Public Function Split(strBody As String, SplitOn As String, CaseSensitive As Boolean) As String()
     Return CompatStd.Split(strBody, SplitOn, CaseSensitive)
  End Function

  Public Function JoinStrings(str1 As String, str2 As String) As String
    Dim strResult As String = ""
    Try
      strResult = str1 + str2
    Catch ex As Exception
      cLog.AddAction(ex, MethodBase.GetCurrentMethod())
    End Try
    Return strResult
  End Function

  ''' <summary>
  ''' Replaces only the first case-insensitive occurrence. For "Hello World", "world" and "there",
  ''' li is 7, Substring(0, 6) keeps "Hello ", Substring(7 + 5 - 1) keeps the empty rest, and the
  ''' result is "Hello there". With no match, the body is returned unchanged.
  ''' </summary>
  Public Function ReplaceFirst(strBody As String, Lookfor As String, ReplaceWith As String) As String

    Dim li As Integer = Me.SubstringLocation(strBody, Lookfor, 1)

    If li > 0 Then
      Dim sb As StringBuilder = New StringBuilder()
      ' li is 1-based, so li - 1 is both the 0-based start of the match and the length of the text
      ' before it.
      sb.Append(strBody.Substring(0, li - 1))
      sb.Append(ReplaceWith)
      sb.Append(strBody.Substring(li + Len(Lookfor) - 1))
      Return sb.ToString()
    End If
    Return strBody

  End Function

  Public Function ToUpper(strSrc As String) As String
    Return strSrc.ToUpper()
  End Function

  Public Function ToLower(strSrc As String) As String
    Return strSrc.ToLower()
  End Function

  Public Function AddDoubleQuotes(BareString As String) As String
    Return Me.DblQuote & BareString & Me.DblQuote
  End Function
  Public Function AddQuotes(BareString As String) As String
    Return Me.DblQuote & BareString & Me.DblQuote
  End Function
  Public Function RemoveQuotes(StringWithQuotes As String) As String
    Return CompatStd.Replace(StringWithQuotes, Me.DblQuote, "")
  End Function
  Public Function AddSingleQuotes(BareString As String) As String
    Return "'" & BareString & "'"
  End Function

  ''' <summary>
  ''' Compares after trimming both sides and ignores case with an ordinal comparison. A null
  ''' argument makes Trim throw, which is logged and gives False.
  ''' </summary>
  Public Function StringsEqual(First As String, Second As String) As Boolean
    Dim bln As Boolean = False
    Try
      First = First.Trim()
      Second = Second.Trim()
      If First.Equals(Second, StringComparison.OrdinalIgnoreCase) Then bln = True
    Catch ex As Exception
      'didn't work
      bln = False
      cLog.AddAction(ex, MethodBase.GetCurrentMethod())
    End Try
    Return bln
  End Function

  ''' <summary>
  ''' Lowercases both strings before the search, so the test ignores case. A null argument is logged
  ''' and gives False.
  ''' </summary>
  Public Function StringContains(Parent As String, Child As String) As Boolean
    Dim bln As Boolean = False
    Try
      bln = Parent.ToLower().Contains(Child.ToLower())
    Catch ex As Exception
      cLog.AddAction(ex, MethodBase.GetCurrentMethod())
    End Try
    Return bln
  End Function

  Public Function MyInstr(Parent As String, Child As String) As Long
    ' Case-insensitive 1-based position of Child in Parent, or 0 when it is absent.
    MyInstr = CompatStd.Instr(1, Parent, Child, CompareMethod.Text)
  End Function

  Public Function SubstringLocation(Parent As String, Child As String, Optional StartPos As Integer = 1) As Integer
    SubstringLocation = CompatStd.Instr(StartPos, Parent, Child, CompareMethod.Text)
  End Function

  ''' <summary>
  ''' A StartPos of 0 or less means searching backwards from the last character of Parent.
  ''' </summary>
  Public Function SubstringLocationRev(Parent As String, Child As String, Optional ByVal StartPos As Integer = 0) As Integer
    If StartPos <= 0 Then StartPos = Len(Parent)
    SubstringLocationRev = CompatStd.InstrRev(Parent, Child, StartPos, CompareMethod.Text)
  End Function

  Public Function TrimCommasAndSpaces(TextString As String) As String
		TrimCommasAndSpaces = TextString.Trim(" "c, ","c)
	End Function

	''' <summary>
	''' New [Char](Chars.Length) {} has one slot more than Chars, and that slot stays the null
	''' character, so null characters are also trimmed from both ends along with the given
	''' characters.
	''' </summary>
	Public Function TrimChars(TextString As String, Chars As String) As String
		Dim chArr = New [Char](Chars.Length) {}
		For i = 0 To Chars.Length - 1
			chArr(i) = Chars(i)
		Next
		TrimChars = TextString.Trim(chArr)
	End Function

	''' <summary>
	''' Replaces each listed word only as a whole word, ignoring case, so "Shit" becomes "beep" and
	''' "fucking" becomes "beeping". The \b boundaries keep "fuck" from eating the start of
	''' "fucker", which its own entry replaces. Null gives "", and whitespace-only text is returned
	''' unchanged.
	''' </summary>
	Public Function RemoveSwearing(TextString As String) As String

    If CompatStd.IsNullOrWhiteSpace(TextString) = True Then Return If(TextString, "")

    Dim opts As RegexOptions = RegexOptions.IgnoreCase

    Dim arrSwear As String() = {"fuck", "piss", "shit", "cunt", "fucker", "fucking", "motherfucker"}
    Dim ThisSwear As String

    For Each ThisSwear In arrSwear
      If ThisSwear.EndsWith("ing") Then
        TextString = Regex.Replace(TextString, "\b" & Regex.Escape(ThisSwear) & "\b", "beeping", opts)
      Else
        TextString = Regex.Replace(TextString, "\b" & Regex.Escape(ThisSwear) & "\b", "beep", opts)
      End If
    Next

    RemoveSwearing = TextString

  End Function

  ''' <summary>
  ''' Null gives "" and whitespace-only text is returned unchanged. When MakeRestLower is True,
  ''' "hELLO" becomes "Hello"; when it is False, it becomes "HELLO".
  ''' </summary>
  Public Function FirstLetterUpperCase(TextString As String, MakeRestLower As Boolean) As String

		If CompatStd.IsNullOrWhiteSpace(TextString) = True Then Return If(TextString, "")

		If TextString.Length = 1 Then Return TextString.ToUpper

		Dim rest As String = TextString.Substring(1)
		If MakeRestLower Then rest = rest.ToLower()
		Return TextString.Substring(0, 1).ToUpper() & rest

	End Function

	Public Function EatFromEnd(Content As String, Chars As String) As String

    If Chars.Length > 0 Then
			' As in TrimChars, the extra slot adds the null character to the set trimmed from the
			' end. An empty Chars skips trimming entirely.
			Dim chArr = New [Char](Chars.Length) {}
			For i = 0 To Chars.Length - 1
				chArr(i) = Chars(i)
			Next
			EatFromEnd = Content.TrimEnd(chArr)
		Else
			EatFromEnd = Content
		End If

  End Function

  Public Function EatJunkFromEndF(Content As String) As String
	  ' The junk set is space, LF, CR and hyphen, so "Title -- \r\n" becomes "Title".
	  Dim chArr As Char() = {" "c, vbLf, vbCr, "-"c}
      EatJunkFromEndF = Content.TrimEnd(chArr)
  End Function

  Public Function EatJunkFromStartF(Content As String) As String
      Dim chArr As Char() = {" "c, vbLf, vbCr, "-"c}
		EatJunkFromStartF = Content.TrimStart(chArr)
  End Function

	Public Function EatJunkFromBothEnds(Content As String) As String

    ' Null or empty input gives "" before Trim can be called on it.
    If String.IsNullOrEmpty(Content) Then Return ""

		Dim chArr As Char() = {" "c, vbLf, vbCr, "-"c}
		EatJunkFromBothEnds = Content.Trim(chArr)

  End Function

	Public Function Contains(StringToSearch As String, StringToLookFor As String) As Boolean
		If Me.StringContains(StringToSearch, StringToLookFor) Then Return True
		Return False
	End Function

  Public Function TrimNull(sStringToTrim As String) As String
    ' Removes only trailing null characters, such as the padding left in a fixed-size buffer.
    TrimNull = sStringToTrim.TrimEnd(Me.NullCharArr)
  End Function

  Public Function cTrim(StringToTrim As String) As String

    cTrim = Me.TrimNull(StringToTrim)

  End Function

  Public Function RemoveCRLFFromBothEndsF(BodyText As String) As String
    ' Trims any mix of LF and CR characters from both ends, but keeps spaces.
    Return BodyText.Trim(vbLf, vbCr)
  End Function

  Public Function RemoveLFFromBothEndsF(BodyText As String) As String
    Return BodyText.Trim(vbLf)
  End Function

  Public Function RemoveCRLFFromEndF(BodyText As String) As String
    Return If(BodyText.TrimEnd(vbLf, vbCr), "")
  End Function

  Public Function RemoveCRLFFromStartF(BodyText As String) As String
    Return If(BodyText.TrimStart(vbLf, vbCr), "")
  End Function

  Public Function RemoveAllCRLFFromStartF(BodyText As String) As String
    Return If(BodyText.TrimStart(vbLf, vbCr), "")
  End Function

	Public Function RemoveCRFromStartF(BodyText As String) As String
		Return If(BodyText.TrimStart(vbCr), "")
	End Function

	Public Function StripToFirstCRLF(BodyText As String) As String

    ' Instr gives the 1-based position of the CR. Substring(li + 1) then starts just after the LF:
    ' for "Subj\r\nBody", li is 5 and Substring(6) is "Body". Text without CRLF is returned whole.
    Dim li As Integer = Instr(BodyText, vbCrLf, CompareMethod.Text)
    If li > 0 Then
      'get body - trim off subject line:
      BodyText = BodyText.Substring(li + 1)

    End If
    StripToFirstCRLF = BodyText

  End Function

  Public Function StripToFirstMatch(BodyText As String, StringToFind As String) As String

    ' Keeps the text after the first case-insensitive match. For "key=value" and "=", li is 4 and
    ' Substring(4 - 1 + 1) is "value".
    Dim li As Integer = Instr(BodyText, StringToFind, CompareMethod.Text)
    If li > 0 Then
      'get body - trim off subject line:
      BodyText = BodyText.Substring(li - 1 + Len(StringToFind))
    End If
    StripToFirstMatch = BodyText

  End Function

  Public Function KeepStringAfter(ByVal BodyText As String, ByVal StringToFind As String, MatchCase As Boolean) As String
    Dim Comp As StringComparison
    If MatchCase Then
      Comp = StringComparison.Ordinal
    Else
      Comp = StringComparison.InvariantCultureIgnoreCase
    End If

    Try
      ' Text that ends with the search string has nothing after its last occurrence, so it gives
      ' "". Any exception, such as one from null input, is swallowed and BodyText is returned as
      ' it stands.
      If BodyText.EndsWith(StringToFind, Comp) Then
        Return ""
      Else
        ' Searches backwards from the end, matching case only with MatchCase. For "a/b/c" and
        ' "/", li = 4 and Substring(4) gives "c".
        Dim li As Integer = InstrRev(BodyText, StringToFind, -1, If(MatchCase, CompareMethod.Binary, CompareMethod.Text))
        If li > 0 Then
          'get body - keep last string:
          BodyText = BodyText.Substring(li + StringToFind.Length - 1)
        End If
      End If
    Catch ex As Exception
      'Do nothing
    End Try

    Return BodyText

  End Function

  Public Function RemoveLFFromStartF(BodyText As String) As String
    Return If(BodyText.TrimStart(vbLf), "")
  End Function

  Public Function StripCRLFFromStart(BodyText As String) As String
    Return If(BodyText.TrimStart(vbLf, vbCr), "")
  End Function

  Public Function StripCRLFFromEnd(BodyText As String) As String
    Return If(BodyText.TrimEnd(vbLf, vbCr), "")
  End Function

  ''' <summary>
  ''' Uppercases only the first character and leaves the rest as it is. Unlike FirstLetterUpperCase,
  ''' null and whitespace-only input are returned unchanged.
  ''' </summary>
  Public Function SentenceCase(TextString As String) As String

    Try

      If CompatStd.IsNullOrWhiteSpace(TextString) = True Then Return TextString

      If TextString.Length = 1 Then Return TextString.ToUpper

      TextString = TextString.Substring(0, 1).ToUpper() & TextString.Substring(1)
      Return TextString

    Catch  ex As Exception
      Return TextString
    End Try

  End Function

  Public Function TextInstr(MainString As String, LookFor As String) As Integer
    Return Instr(1, MainString, LookFor, CompareMethod.Text)
  End Function

  Public Function RemoveNonAlphaNumericF(StringToClean As String, AlsoRetain As String) As String
    Try

      Dim sb As StringBuilder = New StringBuilder()
      ' The class starts with a space, so spaces are always kept. Every character outside the
      ' class is dropped by collecting only the matches.
      Dim sAnalyse As String = " A-Za-z0-9"
      If AlsoRetain.Length > 0 Then
        ' Escape leaves "-" and "]", which mean a range or the end inside a class.
        sAnalyse = sAnalyse & Regex.Escape(AlsoRetain).Replace("-", "\-").Replace("]", "\]")
      End If
      Dim m As MatchCollection
      Dim mn As Match
      ' For "a-b!c" with AlsoRetain "-", the class becomes [ A-Za-z0-9\-] and the result is
      ' "a-bc". If the regex cannot be built, the input is returned unchanged.
      m = New Regex("[" & sAnalyse & "]").Matches(StringToClean)
      For Each mn In m
        sb.Append(mn.Value)
      Next
      Return sb.ToString()

    Catch ex As Exception
      Return StringToClean
    End Try

  End Function

  ''' <summary>
  ''' Keeps ASCII letters, digits and spaces, and also keeps underscores when RetainUnderScore is
  ''' True; then it trims the result. "Hello, world_1!" gives "Hello world1" without underscores.
  ''' Empty or null input gives "".
  ''' </summary>
  Public Function RemoveNonAlphaNumericF(StringToClean As String, RetainUnderScore As Boolean) As String

    If Len(StringToClean) = 0 Then Return ""

    Try
      Dim sb As StringBuilder = New StringBuilder()

      Dim strChar As String
      Dim i As Integer

      For i = 0 To Len(StringToClean) - 1
        strChar = StringToClean(i)
        Select Case strChar
          Case "A" To "Z", "a" To "z", "0" To "9", " "
            sb.Append(strChar)
          Case "_"
            If RetainUnderScore Then sb.Append(strChar)
        End Select
      Next

      Return TrimNull(sb.ToString()).Trim()

    Catch ex As Exception
      cLog.AddAction(ex, MethodBase.GetCurrentMethod())
      Return StringToClean
    End Try

  End Function

  ''' <summary>
  ''' Drops characters only until the first letter, digit or space, then keeps everything after it.
  ''' "**Note: x" gives "Note: x", and the final Trim removes a leading space that started the copy.
  ''' </summary>
  Public Function RemoveNonAlphaFromStart(StringToClean As String) As String

    ' Check for empty string:
    If Len(StringToClean) = 0 Then Return ""

    Try
      Dim sb As StringBuilder = New StringBuilder()

      Dim strChar As String
      Dim i As Integer
      Dim bGo As Boolean = False

      For i = 0 To Len(StringToClean) - 1
        strChar = StringToClean(i)
        Select Case strChar
          Case "A" To "Z", "a" To "z", "0" To "9", " "
            bGo = True
            sb.Append(strChar)
          Case Else
            If bGo Then sb.Append(strChar)
        End Select
      Next

      Return TrimNull(sb.ToString()).Trim()

    Catch ex As Exception
      cLog.AddAction(ex, MethodBase.GetCurrentMethod())
      Return StringToClean
    End Try

  End Function

  Public Function RemoveDblSpaces(StringToAlter As String) As String
    Try
      Dim strResult As String
      strResult = System.Text.RegularExpressions.Regex.Replace(StringToAlter, " +", " ")
      Return strResult
    Catch ex As Exception
      'do nothing
      Return StringToAlter
    End Try
  End Function

	Public Function RemoveDoubleLineFeeds(StringToAlter As String) As String
		StringToAlter = Me.KeepReplacing(StringToAlter, vbCrLf + vbCrLf, vbCrLf)
		StringToAlter = Me.KeepReplacing(StringToAlter, vbLf + vbLf, vbLf)
		Return StringToAlter
	End Function

  Public Function RemoveDblCRLF(StringToAlter As String) As String
    RemoveDblCRLF = Me.KeepReplacing(StringToAlter, vbCrLf + vbCrLf, vbCrLf)
  End Function

  Public Function RemoveDblLF(StringToAlter As String) As String
    RemoveDblLF = Me.KeepReplacing(StringToAlter, vbLf + vbLf, vbLf)
  End Function

  Public Function KeepReplacing(StringToAlter As String, Find As String, Replacewith As String) As String

    ' Whitespace-only input, including a run of bare line breaks, is returned unchanged, and null
    ' becomes "".
    If CompatStd.IsNullOrWhiteSpace(StringToAlter) = True Then Return If(StringToAlter, "")

    Try
      Dim body As String = StringToAlter
      ' One Replace pass only halves a run, so the loop repeats until none is left. Five LFs
      ' become three, then two, then one.
      While body.Contains(Find)
        body = body.Replace(Find, Replacewith)
      End While
      Return body
    Catch ex As Exception
      'do nothing
      Return StringToAlter
    End Try

  End Function

  ''' <summary>
  ''' Each CR and each LF becomes its own space, so a CRLF turns into two spaces and the length is
  ''' unchanged. CleanCRLFF uses this method.
  ''' </summary>
  Public Function CRLFToSpaces(StringToAlter As String) As String

    Dim strTemp As New Text.StringBuilder
    Dim strChar As Char
    Dim strDiscard As String = vbCr & vbLf
    Dim strKeep As String = " "

    Try
      For Each strChar In StringToAlter
        If strDiscard.Contains(strChar) Then
          strTemp.Append(strKeep)
        Else
          strTemp.Append(strChar)
        End If
      Next
      Return strTemp.ToString()

    Catch ex As Exception
      Return StringToAlter
    End Try

  End Function

	Public Function StripDblQuotes(StringToStrip As String) As String

		If String.IsNullOrEmpty(StringToStrip) Then Return ""

		Dim strDecentChars As String
		' The opening set holds left fancy double quotes and the plain quote; the closing set
		' holds right fancy ones and the plain quote. Only one character is removed from each end.
		strDecentChars = ConstPublic.ascii_FancyLeftQuoteDbl & ConstPublic.unicode_FancyLeftQuoteDbl & Me.DblQuote
		Dim strNastyChars As String
		strNastyChars = ConstPublic.ascii_FancyRightQuoteDbl & ConstPublic.unicode_FancyRightQuoteDbl & Me.DblQuote

		Try
			Dim ch As Char
			ch = StringToStrip.Substring(0, 1)
			If strDecentChars.Contains(ch) Then
				StringToStrip = StringToStrip.Substring(1)
			End If
			' A string that was only an opening quote is now empty, and Substring on it below
			' would throw.
			If String.IsNullOrEmpty(StringToStrip) Then Return ""

			ch = StringToStrip.Substring(StringToStrip.Length - 1, 1)
			If strNastyChars.Contains(ch) Then
				StringToStrip = StringToStrip.Substring(0, StringToStrip.Length - 1)
			End If

			Return StringToStrip

		Catch ex As Exception
			cLog.AddAction(ex, MethodBase.GetCurrentMethod())
			Return StringToStrip
		End Try

	End Function

	Public Function StripSingleQuotes(StringToStrip As String) As String

		If String.IsNullOrEmpty(StringToStrip) Then Return ""

		Dim strDecentChars As String
		' Same steps as StripDblQuotes, using single fancy quotes and the apostrophe.
		strDecentChars = ConstPublic.ascii_FancyLeftQuote & ConstPublic.unicode_FancyLeftQuote & "'"
		Dim strNastyChars As String
		strNastyChars = ConstPublic.ascii_FancyRightQuote & ConstPublic.unicode_FancyRightQuote & "'"

		Try
			Dim ch As Char
			ch = StringToStrip.Substring(0, 1)
			If strDecentChars.Contains(ch) Then
				StringToStrip = StringToStrip.Substring(1)
			End If
			If String.IsNullOrEmpty(StringToStrip) Then Return ""

			ch = StringToStrip.Substring(StringToStrip.Length - 1, 1)
			If strNastyChars.Contains(ch) Then
				StringToStrip = StringToStrip.Substring(0, StringToStrip.Length - 1)
			End If

			Return StringToStrip

		Catch ex As Exception
			cLog.AddAction(ex, MethodBase.GetCurrentMethod())
			Return StringToStrip
		End Try

	End Function

	Public Function ConvertFancyQuotes(strText As String) As String

        'Nasty chars are looked up in one string,
        'the decent char at the same position in the parallel string replaces them

        Dim strTrg As New StringBuilder
        Dim strNastyChars As String
        ' The two strings are parallel: positions 0–1 and 4–5 map single fancy quotes to an
        ' apostrophe, and positions 2–3 and 6–7 map double ones to a plain quote. The alignment
        ' holds only while each constant is one character.
        strNastyChars = ConstPublic.ascii_FancyLeftQuote & ConstPublic.ascii_FancyRightQuote & ConstPublic.ascii_FancyLeftQuoteDbl & ConstPublic.ascii_FancyRightQuoteDbl & ConstPublic.unicode_FancyLeftQuote & ConstPublic.unicode_FancyRightQuote & ConstPublic.unicode_FancyLeftQuoteDbl & ConstPublic.unicode_FancyRightQuoteDbl
        Dim strDecentChars As String
        strDecentChars = "''" & ConstPublic.ascii_DblQuote & ConstPublic.ascii_DblQuote & "''" & ConstPublic.ascii_DblQuote & ConstPublic.ascii_DblQuote

        Try
            Dim li As Integer
            Dim ch As Char
            Dim chNew As Char
            For Each ch In strText
                li = strNastyChars.IndexOf(ch)
                If li >= 0 Then
                    chNew = strDecentChars.Substring(li, 1)
                    strTrg.Append(chNew)
                Else
                    strTrg.Append(ch)
                End If
            Next
            Return strTrg.ToString()

        Catch ex As Exception
            Return strText
        End Try

    End Function

	Public Function RemovePunctuationFOLD(StringToClean As String) As String
		Return Me.RemoveAllPunctuationOLD(StringToClean)
	End Function

	''' <summary>
	''' Removes the listed characters (, ! : . ? - ') and plain double quotes anywhere in the text,
	''' then trims. Other punctuation, such as ; or (, is kept.
	''' </summary>
	Public Function RemoveAllPunctuationOLD(StringToClean As String) As String

		Dim sTemp As String
		sTemp = StringToClean

		Try
			sTemp = sTemp.Replace(",", "")
			sTemp = sTemp.Replace("!", "")
			sTemp = sTemp.Replace(":", "")
			sTemp = sTemp.Replace(".", "")
			sTemp = sTemp.Replace("?", "")
			sTemp = sTemp.Replace("-", "")
			sTemp = sTemp.Replace("--", "")
			sTemp = sTemp.Replace("'", "")
			sTemp = CompatStd.Replace(sTemp, Me.DblQuote, "")
			sTemp = sTemp.Trim()
		    Return sTemp
        Catch ex As Exception
            cLog.AddAction(ex, MethodBase.GetCurrentMethod())
            Return StringToClean
        End Try

    End Function

  ''' <summary>
  ''' Drops every character that .NET classes as punctuation or a symbol, unless it appears in
  ''' Preserve. "C++ &amp; C#!" with Preserve "+#" gives "C++  C#", keeping both spaces around the
  ''' removed ampersand.
  ''' </summary>
  Public Function RemoveAllPunctuationNEW(StringToClean As String, Preserve As String) As String

    Dim sbTemp As New StringBuilder()
    Dim chCurrentChar As Char

    Try
      For Each chCurrentChar In StringToClean
        If Preserve.Contains(chCurrentChar) Then
          sbTemp.Append(chCurrentChar)
        Else
          If Not Char.IsPunctuation(chCurrentChar) AndAlso Not Char.IsSymbol(chCurrentChar) Then sbTemp.Append(chCurrentChar)
        End If
      Next

			Return sbTemp.ToString()

		Catch ex As Exception
      Return StringToClean
		End Try

	End Function

  Public Function RemoveAllPunctuationNEW(StringToClean As String) As String

    Dim sbTemp As New StringBuilder()
    Dim chCurrentChar As Char

    Try
      For Each chCurrentChar In StringToClean
        If Not Char.IsPunctuation(chCurrentChar) AndAlso Not Char.IsSymbol(chCurrentChar) Then sbTemp.Append(chCurrentChar)
      Next
      Return sbTemp.ToString()

    Catch ex As Exception
      Return StringToClean
    End Try

  End Function

	Public Function CleanCRLFF(StringToClean As String) As String
		Return Me.CRLFToSpaces(StringToClean)
	End Function

	''' <summary>
	''' Removes every CR and LF with nothing in their place, so "a\r\nb" becomes "ab".
	''' </summary>
	Public Function StripCRLF(ByVal StringToClean As String) As String

		Dim sbTemp As New StringBuilder()
		Dim strChar As Char
		Dim strDiscard As String = vbCr & vbLf

		Try
			For Each strChar In StringToClean
				If Not strDiscard.Contains(strChar) Then
					sbTemp.Append(strChar)
				End If
			Next
			Return sbTemp.ToString()

		Catch ex As Exception
			Return StringToClean
		End Try

	End Function

  ''' <summary>
  ''' Each search restarts one character after the previous match, so overlapping occurrences are
  ''' counted: "aaa" contains "aa" twice. Errors are logged and give 0.
  ''' </summary>
  Public Function CountStringInString(BigString As String, ToFind As String, Optional CompareMethod As CompatStd.CompareMethod = CompatStd.CompareMethod.Text) As Integer

    Try
      Dim i As Integer
      Dim li As Integer
      
      li = Instr(BigString, ToFind, CompareMethod)
      i = 0
      If li > 0 Then
        Do
          i = i + 1
          li = Instr(li + 1, BigString, ToFind, CompareMethod)
        Loop Until li = 0
      End If
      Return i

    Catch ex As Exception
      cLog.AddAction(ex, MethodBase.GetCurrentMethod())
      Return 0
    End Try

  End Function

  Public Function Wordcount(StringToCheck As String) As Integer
    Wordcount = Wordcount(StringToCheck, False)
  End Function

  Public Function Wordcount(StringToCheck As String, ExcludeComments As Boolean) As Integer

    Try
      If ExcludeComments Then
        StringToCheck = StripBetweenTagsF(StringToCheck, "/*", "*/")
      End If

      Wordcount = 0
      ' A null string throws here, which is logged and gives 0.
      If StringToCheck.Length = 0 Then
        Wordcount = 0
        Exit Function
      End If

      Dim i As Integer
      Dim ch As Char
      Dim chPrev As Char
      Dim chDash As Char = "-"
      Dim chNDash As Char = Chr(150)
      Dim chMDash As Char = Chr(151)

      Dim charray As Char() = StringToCheck.ToCharArray

      i = 0
      chPrev = " "
      For Each ch In charray
        If ch = " " Then
          If chPrev <> " " Then
            i = i + 1
          End If
        ElseIf ch = vbCr Or ch = vbLf Or ch = chDash Or ch = chNDash Or ch = chMDash Then
          ' Setting ch to a space before chPrev takes it means a CRLF pair or a dash followed by a
          ' space counts as one break, not two.
          ch = " "
          If chPrev <> " " Then
            i = i + 1
          End If
        End If
        chPrev = ch
      Next
      ' A separator at the end closes no further word.
      If chPrev = " " And i > 0 Then i = i - 1
      ' Any non-empty text counts at least one word. "one two" gives one break plus one, which is
      ' 2; "one two " has two breaks, the trailing one is dropped, and the result is also 2.
      If i = 0 Then
        i = 1
      Else
        i = i + 1  'number of words = number of spaces + 1
      End If
      Wordcount = i

    Catch ex As Exception
      cLog.AddAction(ex, MethodBase.GetCurrentMethod())
      Wordcount = 0
    End Try

  End Function

  Public Function StripBetweenTagsF(StringToAlter As String, StartTag As String, EndTag As String) As String

    Try

      If StringToAlter Is Nothing Then Return ""
      If StartTag = "" Or EndTag = "" Then Return StringToAlter
      ' Whitespace-only text gives "" rather than being returned as it is.
      If StringToAlter.Trim().Length = 0 Then Return ""

      Dim lngStartTagLen As Integer = Len(StartTag)
      Dim lngEndTagLen As Integer = Len(EndTag)
      Dim i As Integer
      Dim j As Integer
      Dim strBit As String
      Do
        i = Instr(1, StringToAlter, StartTag, CompareMethod.Text)
        If i > 0 Then
          j = Instr(i + 1, StringToAlter, EndTag, CompareMethod.Text)
          If j > 0 Then
            strBit = Mid(StringToAlter, i, (j + lngEndTagLen) - i)
            ' Replace removes every identical copy of the span in one pass, not just the one
            ' found.
            StringToAlter = Replace(StringToAlter, strBit, "")
          End If
        End If
      Loop Until (i = 0) Or (j = 0)
      Return StringToAlter

    Catch ex As Exception
      Return StringToAlter
    End Try

  End Function

  Public Function TrimcTrim(StringToTrim As String) As String
    TrimcTrim = TrimNull(StringToTrim).Trim()
  End Function

  ''' <summary>
  ''' Splits text into lines. If any CRLF is present, CRLFs become CR and the split is on CR.
  ''' Otherwise the split is on LF if there is one, or else on CR. With mixed endings such as
  ''' "a\r\nb\nc", the bare LF stays inside the second line.
  ''' </summary>
  Public Function TextStringToArray(strText As String) As String()
    Dim sSplitChar As String = vbCr
    If CompatStd.Instr(strText, vbCrLf, CompareMethod.Text) > 0 Then
      strText = CompatStd.Replace(strText, vbCrLf, vbCr)
    ElseIf CompatStd.Instr(strText, vbLf, CompareMethod.Text) > 0 Then
      sSplitChar = vbLf
    End If
    If strText.Contains(sSplitChar) Then
      Return Me.Split(strText, sSplitChar, False)
    Else
      ' Text with no line break gives a one-element array rather than a split result.
      Return New String() {strText}
    End If
  End Function

  Public Function TextStringToArray(strText As String, Delimiter As String, CaseSensitive As Boolean) As String()
    Return Me.Split(strText, Delimiter, CaseSensitive)
  End Function

  Public Function CRLF2CR(strText As String) As String

    'replaces CRLF or LF with CR in text string
    If CompatStd.Instr(strText, vbCrLf, CompareMethod.Text) > 0 Then
      strText = CompatStd.Replace(strText, vbCrLf, vbCr)
    ElseIf CompatStd.Instr(strText, vbLf, CompareMethod.Text) > 0 Then
      strText = CompatStd.Replace(strText, vbLf, vbCr)
    End If

    CRLF2CR = strText

  End Function

  Public Function CRLF2LF(strText As String) As String

    'replaces CRLF or CR with LF in text string
    If CompatStd.Instr(strText, vbCrLf, CompareMethod.Text) > 0 Then
      strText = CompatStd.Replace(strText, vbCrLf, vbLf)
    ElseIf CompatStd.Instr(strText, vbCr, CompareMethod.Text) > 0 Then
      strText = CompatStd.Replace(strText, vbCr, vbLf)
    End If

    CRLF2LF = strText

  End Function

  ''' <summary>
  ''' Replaces successive markers alternately with OpenReplace and CloseReplace. For "a*b*c" with
  ''' "*", "&lt;i&gt;" and "&lt;/i&gt;": the first pass finds loc2 2, appends "a" and "&lt;i&gt;";
  ''' the second finds 4, appends "b" and "&lt;/i&gt;"; the third finds 0, and the tail from loc1 4
  ''' appends "c", giving "a&lt;i&gt;b&lt;/i&gt;c".
  ''' </summary>
  Public Function ReplaceAlternatingMarkers(txtString As String, Marker As String, OpenReplace As String, CloseReplace As String) As String
    If CompatStd.Instr(txtString, Marker, CompareMethod.Text) = 0 Then Return txtString
    Try
      Dim loc1 As Integer
      Dim loc2 As Integer
      Dim result As New StringBuilder
      Dim resultStart As Integer = 0
      Dim closeBracket As Boolean = False
      Try
        Do
          loc1 = loc2
          loc2 = CompatStd.Instr(loc2 + 1, txtString, Marker, CompareMethod.Text)
          If loc1 = 0 Then
            ' Set loc1 for last block
            loc1 = loc2
          End If
          If loc2 > 0 Then
            ' loc2 is 1-based, so loc2 - resultStart - 1 copies up to just before the marker.
            ' resultStart = loc2, used as a 0-based start, then skips the one-character marker.
            result.Append(txtString.Substring(resultStart, loc2 - resultStart - 1))
            resultStart = loc2
            If closeBracket Then
              result.Append(CloseReplace)
              closeBracket = False
            Else
              result.Append(OpenReplace)
              closeBracket = True
            End If
          End If
        Loop Until loc2 = 0
        ' Once the loop ends, loc1 holds the last marker position, so Substring(loc1) adds the
        ' text after it.
        If loc1 > 0 Then result.Append(txtString.Substring(loc1))
      Catch ex As Exception
        cLog.AddAction(ex, MethodBase.GetCurrentMethod())
      End Try
      Return result.ToString
    Catch ex As Exception
      cLog.AddAction(ex, MethodBase.GetCurrentMethod())
      Throw ex
    End Try
  End Function

  ''' <summary>
  ''' Changes Lookfor to ReplaceWith only between each OpenBlock and its next CloseBlock, and writes
  ''' the result back through ByRef Markup. For "x&lt;b&gt;a a&lt;/b&gt; a" with "&lt;b&gt;",
  ''' "&lt;/b&gt;", " " and "_", Markup becomes "x&lt;b&gt;a_a&lt;/b&gt; a". It returns False and
  ''' leaves Markup untouched when OpenBlock is absent.
  ''' </summary>
  Public Function ReplaceWithinBlocks(ByRef Markup As String, OpenBlock As String, CloseBlock As String, Lookfor As String, ReplaceWith As String) As Boolean

    Dim bResult As Boolean = True

    Try

      'Split on open block:
      Dim arrMarkup As String() = Me.Split(Markup, OpenBlock, False)
      Dim sbMarkup As New StringBuilder()

      If arrMarkup.Length > 1 Then
        Dim strBlock As String
        ' The text before the first OpenBlock is kept as it is.
        Dim IsFirst As Boolean = True
        For Each strBlock In arrMarkup
          If IsFirst Then
            IsFirst = False
          ElseIf strBlock.Contains(CloseBlock) Then
            Dim li As Integer
            Dim strBefore As String
            Dim strAfter As String
            'now split on close block again:
            li = CompatStd.Instr(strBlock, CloseBlock, CompareMethod.Text)
            strBefore = CompatStd.Left(strBlock, li - 1)
            ' Mid is 1-based, so strAfter starts with CloseBlock itself, which keeps the closing
            ' tag in the rebuilt block.
            strAfter = CompatStd.Mid(strBlock, li)
            'alter text within initial section:
            strBefore = CompatStd.Replace(strBefore, Lookfor, ReplaceWith)
            'and add bits together to make whole again:
            strBlock = OpenBlock & strBefore & strAfter
          Else
            ' A block with no CloseBlock keeps its OpenBlock unchanged.
            strBlock = OpenBlock & strBlock
          End If
          sbMarkup.Append(strBlock)
        Next
        Markup = sbMarkup.ToString()
      Else
        'no change - did not encounter open block
        bResult = False
      End If

    Catch ex As Exception
      'error - highly unlikely!
      bResult = False
      cLog.AddAction(ex, MethodBase.GetCurrentMethod())
      Throw ex
    End Try

    Return bResult

  End Function

	''' <summary>
	''' Returns the smallest case-insensitive 1-based position of any character from strChars, or -1
	''' when none occurs. For "a,b;c" and ";," the positions are 4 and 2, so it returns 2.
	''' </summary>
	Public Function FindFirst(StringToSearch As String, strChars As String) As Integer

		Dim li As Integer
		Dim liFirst As Integer

		liFirst = -1
		For i = 0 To strChars.Length - 1
			li = Instr(StringToSearch, strChars(i), CompareMethod.Text)
			If li > 0 Then
				If liFirst <= 0 Then
					liFirst = li
				Else
					If li < liFirst Then
						liFirst = li
					End If
				End If
			End If
		Next
		Return liFirst

	End Function

  Public Function CalculateMD5Hash(strInput As String) As String

    ' step 1, calculate MD5 hash from input
    Dim objMD5 As MD5 = System.Security.Cryptography.MD5.Create()
    ' ASCII encoding turns each non-ASCII character into '?', so different non-ASCII inputs can
    ' hash the same way.
    Dim inputBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(strInput)
    Dim hash As Byte() = objMD5.ComputeHash(inputBytes)

    ' step 2, convert byte array to hex string
    Dim sb As New StringBuilder()
    For i As Integer = 0 To hash.Length - 1
      ' "X2" writes each byte as two uppercase hex digits, giving a 32-character string for the
      ' 16-byte MD5 hash.
      sb.Append(hash(i).ToString("X2"))
    Next
    Return sb.ToString()

  End Function

	''' <summary>
	''' Returns the 1-based positions of the non-overlapping, case-insensitive matches, because each
	''' search restarts after the whole match. Empty input throws.
	''' </summary>
	Public Function FindEvery(strToSearch As String, strToFind As String) As Integer()
		If strToFind.Length = 0 Or strToSearch.Length = 0 Then
			Throw New Exception("Both strings must contain something")
		End If
		' The array is sized from the non-overlapping count in any case plus one spare slot, and
		' unused slots stay 0. For example, "abcAb" with "ab" gives lenDiff 1, (5 - 1) / 2 + 1 = 3,
		' and the result {1, 4, 0}.
		Dim lenDiff As Integer = CompatStd.Replace(strToSearch, strToFind, "").Length
		Dim arrCount As Integer = CInt((strToSearch.Length - lenDiff) / strToFind.Length) + 1
		Dim arrResult = New Integer(arrCount - 1) {}
		Dim li As Integer = Instr(strToSearch, strToFind, CompareMethod.Text)
		Dim i As Integer = 0
		Do While li > 0
			arrResult(i) = li
			i = i + 1
			li = Instr(li + strToFind.Length, strToSearch, strToFind, CompareMethod.Text)
		Loop
		Return arrResult
	End Function

  ''' <summary>
  ''' Trims each item and joins them with bare commas, so " a ", "b" gives "a,b". An empty
  ''' collection gives "".
  ''' </summary>
  Public Function CollectionToCommaDelimitedString(col As clsCollection(Of String)) As String
    Dim result As String = ""
    For Each s As String In col
      result &= (s.Trim & ",")
    Next
    If result.EndsWith(",") Then result = result.Substring(0, result.Length - 1)
    Return result
  End Function

  ''' <summary>
  ''' Moves the last space-separated part to the front: "First Middle Last" gives "Last, First
  ''' Middle". A name without a space is returned unchanged, and errors return the input.
  ''' </summary>
  Public Function NameToSurnameFirst(strAuthor As String) As String
    'Converts format 'First Last' to 'Last, First'
    Try
      If strAuthor.Contains(" ") Then
        Dim strParts As String()
        strParts = Me.Split(strAuthor, " ", False)
        strAuthor = strParts(strParts.Length - 1)
        strAuthor &= ", "
        For i = 0 To strParts.Length - 2
          strAuthor &= strParts(i) & " "
        Next
        Return strAuthor.Trim()
      Else
        Return strAuthor
      End If
    Catch ex As Exception
      Return strAuthor
    End Try
  End Function

End Class
