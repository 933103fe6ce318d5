' Cleans a free-text or ISBN search string into Amazon book-search keywords and passes the
' finished URL, with the associates tag, to cWWW.WebSiteVisit. Punctuation and the word "by"
' become spaces, and for non-ISBN searches short words and words with digits are dropped. Any
' exception is logged through cLog, not raised to the caller.
Imports LibLorbeto.Compat
Imports LibLorbeto.Globals.modGlobals
Public Class clsAmazon
    '*************************************************************************************
    Public Sub SeekOnAmazon(ByVal SearchString As String, ByVal IsNotISBN As Boolean, ByVal AssociatesID As String)
	Try
	    SearchString = CompatStd.Replace(SearchString, "[", " ")
	    SearchString = CompatStd.Replace(SearchString, "]", " ")
	    SearchString = CompatStd.Replace(SearchString, "-", " ")
	    SearchString = CompatStd.Replace(SearchString, ",", " ")
	    SearchString = CompatStd.Replace(SearchString, ConstPublic.ascii_DblQuote, " ")
	    ' Only the word "by" goes, not the letters inside another word.
	    SearchString = Text.RegularExpressions.Regex.Replace(SearchString, "\bby\b", " ", Text.RegularExpressions.RegexOptions.IgnoreCase)
	    ' Repeats until no double space is left, since one pass turns a run of three spaces into
	    ' two.
	    While CompatStd.Instr(SearchString, "  ", CompatStd.CompareMethod.Text) > 0
		SearchString = CompatStd.Replace(SearchString, "  ", " ")
	    End While
	    SearchString = CompatStd.Trim(SearchString)

	    If IsNotISBN = True Then
		Dim i As Integer
		Dim x As Integer
		Dim SearchArray() As String = CompatStd.Split(SearchString, " ", False)

		' Example: "Dune, by Frank Herbert 1965" arrives here as Dune Frank Herbert 1965; Dune
		' survives at four letters and 1965 is blanked for its digits, giving Dune Frank Herbert.
		For x = 0 To SearchArray.Length - 1
		    If CompatStd.Len(SearchArray(x)) <= 3 Then SearchArray(x) = ""
		    If SearchArray(x) <> "" Then
			For i = 0 To 9
			    If CompatStd.Instr(SearchArray(x), CStr(i), CompatStd.CompareMethod.Text) > 0 Then
				SearchArray(x) = ""
				Exit For
			    End If
			Next
		    End If
		Next
		SearchString = CompatStd.Join(SearchArray, " ")
	    End If

	    ' Blanked words leave adjacent separators after the join, so spaces are collapsed again.
	    While CompatStd.Instr(SearchString, "  ", CompatStd.CompareMethod.Text) > 0
		SearchString = CompatStd.Replace(SearchString, "  ", " ")
	    End While

	    ' Spaces and characters such as & and # are escaped, so they stay part of the keywords.
	    SearchString = Uri.EscapeDataString(SearchString)

	    cWWW.WebSiteVisit("http://www.amazon.com/gp/search?ie=UTF8&keywords=" & SearchString & "&tag=" & AssociatesID & "&index=books&linkCode=ur2&camp=1789&creative=9325")
	Catch ex As Exception
	    cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
	End Try
    End Sub
End Class
