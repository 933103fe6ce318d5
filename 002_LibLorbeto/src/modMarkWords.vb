Imports System.Reflection
Imports System.Text.RegularExpressions
Imports LibLorbeto.Compat.CompatStd
Imports LibLorbeto.Globals.modGlobals

Public Module modMarkWords

  Public Function MarkWords(ByVal cRTF As clsRTF, ByVal RTF As String, ByVal colWords As clsCollection(Of String), ByVal MarkWithColour As System.Drawing.Color) As String

    Try
      ' Must precede GetColourIndex so the colour has an index.
      RTF = EnsureColourInRTF(cRTF, RTF, MarkWithColour)

      Dim colourIndex As Integer = GetColourIndex(cRTF, RTF, MarkWithColour)
      ' The font and colour tables come before the text, so nothing up to the end of the colour
      ' table is marked.
      Dim TextStart As Integer = RTF.IndexOf("{\colortbl")
      If TextStart >= 0 Then TextStart = RTF.IndexOf("}", TextStart)

      Dim strOpenTag As String = "\cfX "
      Dim strCloseTag As String = "\cf0 "

      ' Gives "\cf3 " for index 3; the trailing space ends the control word.
      strOpenTag = Replace(strOpenTag, "X", colourIndex)

      For Each strWord As String In colWords
        'Escape words so .NET doesn't treat them as a regular expressions
        Dim strWordEscaped As String = Regex.Escape(strWord)
        Dim strSustitute As String = strOpenTag & strWord & strCloseTag
        'Always case sensitive - force the word to find itself while matching boundaries, but never
        'as a control word after a backslash
        Dim findRegex As New Regex("(?-i)(?<!\\)(\b)(" & strWordEscaped & ")(\b)")

        'replace from bottom to top for offset
        Dim replacements As MatchCollection = findRegex.Matches(RTF)
        ' Working from the last match back keeps earlier indexes valid, since insertions only
        ' shift later text. Replace with count 1 at match.Index changes just this match.
        For i As Integer = replacements.Count - 1 To 0 Step -1
          Dim match As Match = replacements(i)

          'only replace exact matches
          If match.Value = strWord And match.Index > TextStart Then
            RTF = findRegex.Replace(RTF, strSustitute, 1, match.Index)
          End If
        Next

      Next

      'To get around possibly marking a \par with a color change, see if that condition occurs; if so,
      'unmark it at the cost of getting a trailing space, which should be fine in RTF.
      RTF = Replace(RTF, strOpenTag & "\par", strOpenTag.TrimEnd() & "\par")
      RTF = Replace(RTF, strCloseTag & " \par", strCloseTag.TrimEnd() & "\par")

    Catch ex As Exception
      cLog.AddAction(ex, MethodBase.GetCurrentMethod())
    End Try

    Return RTF
  End Function

End Module
