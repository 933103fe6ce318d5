Option Compare Text

Imports System.Reflection
Imports System.Text.RegularExpressions
Imports LibLorbeto.Compat.CompatStd
Imports LibLorbeto.Compat.modCompatGlobals
Imports LibLorbeto.Globals.modGlobals

Public Module modMarkSentences

  'Closes open sentence tags in each RTF group, placing the close tag
  'before the last \par of the group where there is one
  Public Function MarkAllSentencesNEW(ByVal cRTF As clsRTF, ByVal OpenTag As String, ByVal CloseTag As String, _
                                      ByVal strRTF As String) As String

    ' When there is no open tag anywhere, all close tags are removed. Replace is case-insensitive
    ' under Option Compare Text.
    If (strRTF.IndexOf(OpenTag, IgnoreCase) < 0) And (strRTF.IndexOf(CloseTag, IgnoreCase) >= 0) Then
      strRTF = Replace(strRTF, CloseTag, "")
      Return strRTF
    End If

    If (strRTF.IndexOf(OpenTag, IgnoreCase) >= 0) Or (strRTF.IndexOf(CloseTag, IgnoreCase) >= 0) Then

      ' Each piece after the first starts one group; the Join below puts the "{\" back. Piece 0 is
      ' the text before the first group.
      Dim strArray() As String = Split(strRTF, "{\", False)
      Dim EndCount As Integer
      Dim strCR As String

      For i As Integer = 0 To strArray.Length - 1
        strCR = strArray(i)
        If strCR.Length > 0 Then
          Dim StartCount As Integer = cText.CountStringInString(strCR, OpenTag, CompareMethod.Text)
          EndCount = cText.CountStringInString(strCR, CloseTag, CompareMethod.Text)

          ' Only one close tag is added, however many opens are unmatched.
          If StartCount > EndCount Then

            ' A \cf0 after the last open tag becomes the close. Every "\cf0 " and "\cf0\" in the
            ' piece is replaced, keeping the backslash so the next control word survives.
            If (InStrRev(strCR, "\cf0", -1, CompareMethod.Binary) > InStrRev(strCR, OpenTag, -1, CompareMethod.Binary)) Then

              strCR = Replace(strCR, "\cf0 ", CloseTag)
              strCR = Replace(strCR, "\cf0\", CloseTag & "\")

            ElseIf (strCR.EndsWith("}") Or strCR.EndsWith("}" & vbCrLf)) Then

              Dim intLastPar As Integer = InStrRev(strCR, "\par", -1, CompareMethod.Binary)

              If intLastPar > 0 Then

                ' InStrRev is one-based, so minus 1 puts the tag just before "\par".
                strCR = strCR.Substring(0, intLastPar - 1) & CloseTag & strCR.Substring(intLastPar - 1)

                If (strCR.EndsWith(vbCrLf & "}" & vbCrLf)) Then strCR = Replace(strCR, vbCrLf & "}" & vbCrLf, "}" & _
                vbCrLf, strCR.Length - 8, -1, CompareMethod.Binary)

              ElseIf strCR.EndsWith("}") Then
                strCR = strCR.Substring(0, strCR.Length - 1) & CloseTag & "}"
              Else
                ' Here the piece ends with "}" and CRLF, which is three characters.
                strCR = strCR.Substring(0, strCR.Length - 3) & CloseTag & "}" & vbCrLf
              End If

            Else
              'stick the close tag on the end - it's not marking anything but at least
              'it will not remain dangling if \par is added in that's not accounted for.
              strCR &= CloseTag
            End If
          End If
          strArray(i) = strCR
        End If
      Next

      strRTF = Join(strArray, "{\")
    End If

    Return strRTF
  End Function


End Module
