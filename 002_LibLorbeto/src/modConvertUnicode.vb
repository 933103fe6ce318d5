Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions
Imports LibLorbeto.Compat.CompatStd

Public Module modConvertUnicode

  ''' <summary>
  ''' Encode non-ASCII (usually unicode) characters to RTF markup
  ''' </summary>
  ''' <param name="cRTF">an RTF object (ignored)</param>
  ''' <param name="strRTF">a String of RTF</param>
  ''' <returns>the RTF with those characters encoded</returns>
  Public Function EncodeUnicode(ByVal cRTF As clsRTF, ByVal strRTF As String) As String

    'This regex finds stretches of non-ASCII text
    Dim noASCIIReg As New Regex("[^\x00-\x7F]+")

    'take the first character of each found stretch, set the \uNNNN? code for it
    'and replace every occurrence, until no stretch is left

    Dim m As Match = noASCIIReg.Match(strRTF)
    If Not m.Success Then Return strRTF

    Dim iCurrent As Integer
    Dim strRTFCode As String = ""
    While m.Success

      ' Only the run's first character is handled per pass. Replace converts all its occurrences,
      ' so there is one pass per distinct character.
      Dim cCurrent As Char = CChar(m.ToString)
      iCurrent = AscW(cCurrent)

      Try
        If (iCurrent > 127) Then
          If (iCurrent > 32767) Then iCurrent -= 65536
          strRTFCode = "\u" & Format(iCurrent, "0000") & "?"
          strRTF = Replace(strRTF, cCurrent, strRTFCode, 1, -1, CompareMethod.Binary)
        End If
      Catch ex As Exception
      End Try

      m = noASCIIReg.Match(strRTF)
    End While

    Return strRTF
  End Function

End Module
