' Turns HTML text into a plain layout where formatting tags become single characters from 128 up.
' HtmlToYBOOK1Text changes the caller's string in place through cHTML helpers, calling
' ConvertToyBook1Formatting before tag stripping, then folds doubled line-break characters into
' CRLF. ConvertToyBook1Formatting can also be called alone.
Imports LibLorbeto.Compat
Imports LibLorbeto.Globals.modGlobals
Public Class clsyBook
	'***************************************************************************************************
	Public Sub HtmlToYBOOK1Text(ByRef StringToConvert As String)
		' Whitespace-only input is left as it is; because the string is ByRef, an exception part
		' way leaves the caller with the steps finished so far.
		If CompatStd.Trim(StringToConvert) = "" Then Return
		Try
			StringToConvert = cHTML.TrimHeadTagsF(StringToConvert)
			StringToConvert = cHTML.ConvertBRF(StringToConvert)
			StringToConvert = cHTML.HTMLToCharF(StringToConvert)
			StringToConvert = cHTML.HTMLConstToCharF(StringToConvert)
			' Runs before StripHTMLF, so the tags it recognises are already characters when
			' stripping sees the text.
			StringToConvert = ConvertToyBook1Formatting(StringToConvert)
			StringToConvert = cHTML.StripHTMLF(StringToConvert)
			StringToConvert = CompatStd.Replace(StringToConvert, vbCr & vbCr, vbCrLf)
			' Replacement goes left to right without overlap, so three LFs in a row become CR, LF,
			' LF.
			StringToConvert = CompatStd.Replace(StringToConvert, vbLf & vbLf, vbCrLf)
		Catch ex As Exception
			cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
		End Try
	End Sub
	'***************************************************************************************************
	Public Function ConvertToyBook1Formatting(LoadedString As String) As String
		' Text with no < at all is returned untouched, so a [pb] in such text stays as it is.
		If CompatStd.Trim(LoadedString) = "" Then
			Return ""
		ElseIf CompatStd.Instr(LoadedString, "<", CompatStd.CompareMethod.Text) = 0 Then
			Return LoadedString
		End If

		LoadedString = CompatStd.Replace(LoadedString, "[pb]", vbCrLf & "[pb]", , , CompatStd.CompareMethod.Text)
		LoadedString = CompatStd.Replace(LoadedString, "<b>", CompatStd.Chr(128), , , CompatStd.CompareMethod.Text)
		LoadedString = CompatStd.Replace(LoadedString, "</b>", CompatStd.Chr(129), , , CompatStd.CompareMethod.Text)
		LoadedString = CompatStd.Replace(LoadedString, "<i>", CompatStd.Chr(130), , , CompatStd.CompareMethod.Text)
		LoadedString = CompatStd.Replace(LoadedString, "</i>", CompatStd.Chr(131), , , CompatStd.CompareMethod.Text)
		LoadedString = CompatStd.Replace(LoadedString, "<u>", CompatStd.Chr(135), , , CompatStd.CompareMethod.Text)
		LoadedString = CompatStd.Replace(LoadedString, "</u>", CompatStd.Chr(136), , , CompatStd.CompareMethod.Text)

		' VB strings have no escapes, so \n is a literal backslash and n; paragraph tags match
		' only with exactly this LF pattern around them.
		LoadedString = CompatStd.Replace(LoadedString, vbLf & "<P>" & vbLf & vbLf, " \n ", , , CompatStd.CompareMethod.Text)
		LoadedString = CompatStd.Replace(LoadedString, vbLf & "</P>" & vbLf & vbLf, " \n ", , , CompatStd.CompareMethod.Text)

		LoadedString = CompatStd.Replace(LoadedString, "<BR>", " \n ", , , CompatStd.CompareMethod.Text)
		LoadedString = CompatStd.Replace(LoadedString, "</BR>", " \n ", , , CompatStd.CompareMethod.Text)
		LoadedString = CompatStd.Replace(LoadedString, "<BR />", " \n ", , , CompatStd.CompareMethod.Text)
		LoadedString = CompatStd.Replace(LoadedString, "</ BR>", " \n ", , , CompatStd.CompareMethod.Text)

		LoadedString = CompatStd.Replace(LoadedString, "[pb]", CompatStd.Chr(134))
		LoadedString = CompatStd.Replace(LoadedString, "<P ALIGN=""CENTER"">", CompatStd.Chr(132), , , CompatStd.CompareMethod.Text)
		LoadedString = CompatStd.Replace(LoadedString, "<P ALIGN='CENTER'>", CompatStd.Chr(132), , , CompatStd.CompareMethod.Text)
		LoadedString = CompatStd.Replace(LoadedString, "<P ALIGN=CENTER>", CompatStd.Chr(132), , , CompatStd.CompareMethod.Text)
		' Full forms come first; this line and the next catch tags with more attributes, and
		' coming last they cannot cut a full form short.
		LoadedString = CompatStd.Replace(LoadedString, "<P ALIGN=""CENTER"" ", CompatStd.Chr(132), , , CompatStd.CompareMethod.Text)
		LoadedString = CompatStd.Replace(LoadedString, "<P ALIGN=CENTER", CompatStd.Chr(132), , , CompatStd.CompareMethod.Text)

		' A title gets 132, as <center> does, plus the 128 opener used for <b>, and closes with
		' 129.
		LoadedString = CompatStd.Replace(LoadedString, "<title>", CompatStd.Chr(132) & CompatStd.Chr(128), , , CompatStd.CompareMethod.Text)
		LoadedString = CompatStd.Replace(LoadedString, "</title>", CompatStd.Chr(129), , , CompatStd.CompareMethod.Text)

		LoadedString = CompatStd.Replace(LoadedString, "<c>", CompatStd.Chr(132), , , CompatStd.CompareMethod.Text)
		LoadedString = CompatStd.Replace(LoadedString, "<center>", CompatStd.Chr(132), , , CompatStd.CompareMethod.Text)

		' Runs last, so the LF of each CRLF added for [pb] is tripled too: CRLF becomes CR and
		' three LFs.
		LoadedString = CompatStd.Replace(LoadedString, CompatStd.Chr(10), CompatStd.Chr(10) & CompatStd.Chr(10) & CompatStd.Chr(10), , , CompatStd.CompareMethod.Text)

		Return LoadedString

	End Function
End Class
