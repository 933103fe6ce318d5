' Reads the \fonttbl group of an RTF string into a collection that maps each font number to the
' \fcharset value declared after it. MapCharSet separately turns such a charset number into a code
' page number. The two functions share no state, so a caller can take a charset from
' ExtractCharsets and pass it to MapCharSet. Option Compare Text makes the Replace calls here
' case-insensitive, as the Instr calls already are through CompareMethod.Text.
Option Compare Text

Imports System.Reflection
Imports System.Text.RegularExpressions
Imports LibLorbeto.Compat.CompatStd
Imports LibLorbeto.Globals.modGlobals

Public Module modCharsets

  Public Function ExtractCharsets(ByVal cRTF As clsRTF, ByVal strRTF As String) As clsCollection(Of Integer)

    Dim colCharsets As New clsCollection(Of Integer)
    Dim fontTable As String = cXML.ExtractWithTags(strRTF, "{\fonttbl", ";}}")
    Dim strCS As String
    Dim fontstart As Integer
    Dim spnext As Integer
    ' Matches a font number control word directly followed by another backslash, such as \f0\ or
    ' \f12\, so a three-digit number or one followed by a space is not matched.
    Dim FoundOne As New Regex("\\f[0-9]{1,2}\\")
    Dim fontnum As String
    Dim allFonts As MatchCollection

    Try
      If fontTable.Length > 0 Then
        allFonts = FoundOne.Matches(fontTable)

        fontstart = 0
        spnext = 0
        strCS = ""
        fontnum = ""

        For Each fontMatch As Match In allFonts
          ' Match.Index is zero-based while Instr is one-based, so adding 1 starts the search at
          ' the match itself. For \f1\fswiss\fcharset204 Name; the slice up to the next space is
          ' \fcharset204, which Val turns into 204 and which is stored under key 1.
          fontstart = Instr(fontMatch.Index + 1, fontTable, "\fcharset", CompareMethod.Text)
          spnext = Instr(fontstart, fontTable, " ", CompareMethod.Text)

          If fontstart > 0 Then
            strCS = Mid(fontTable, fontstart, spnext - fontstart)
            strCS = Replace(strCS, "\fcharset", "")
            strCS = Val(strCS).ToString()

            fontnum = Replace(fontMatch.Value, "\f", "")
            fontnum = Replace(fontnum, "\", "")

            'Don't add if there's already an entry for this font
            If Not colCharsets.Contains(fontnum) Then colCharsets.Add(CInt(strCS), fontnum, Nothing, Nothing)
          End If
        Next
      End If
    Catch ex As Exception
      cLog.AddAction(ex, MethodBase.GetCurrentMethod())
    End Try

    Return colCharsets
  End Function

  ''' <summary>
  ''' maps a charset info to a windows code page (that .NET can use)
  ''' </summary>
  ''' <param name="cRTF">an RTF object (ignored)</param>
  ''' <param name="RTFCharSet">a charset from the RTF header, like 0</param>
  ''' <returns>a .NET codepage code, like 1252. can return 0 if unknown or no change.</returns>
  ''' <remarks></remarks>
  Public Function MapCharSet(ByVal cRTF As clsRTF, ByVal RTFCharSet As Integer) As Integer
    ' A result of 0 means no mapping, and it covers both Case Else and the listed inputs that also
    ' return 0.
    Select Case RTFCharSet
      Case 0
        Return 0
      Case 1
        Return 0
      Case 2
        Return 1252
      Case 3
        Return 0
      Case 77
        Return 2
      Case 128
        Return 932
      Case 129
        Return 949
      Case 130
        Return 1361
      Case 134
        Return 936
      Case 136
        Return 950
      Case 161
        Return 1253
      Case 162
        Return 1254
      Case 163
        Return 1258
      Case 177
        Return 1255
      Case 178
        Return 1256
      Case 179
        Return 1256
      Case 180
        Return 1256
      Case 181
        Return 1255
      Case 186
        Return 1257
      Case 204
        Return 1251
      Case 222
        Return 874
      Case 238
        Return 1250
      Case 254
        Return 437
      Case 255
        Return 437
      Case Else
        Return 0
    End Select

  End Function

End Module
