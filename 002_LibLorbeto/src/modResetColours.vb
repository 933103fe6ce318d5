Imports System.Reflection
Imports System.Text.RegularExpressions
Imports LibLorbeto.Compat.CompatStd
Imports LibLorbeto.Globals.modGlobals

Public Module modResetColours


  Public Function ResetSpecificTextColour(ByVal cRTF As clsRTF, ByVal RTF As String, _
          ByVal FindColour As System.Drawing.Color) As String

    'NOTE: RTFs in reality can have a number of \cf# values for the same color in the \colortbl.
    'This will cause the below code to not always catch everything in terms of resetting colors.

    'Check to see if \colortbl exists in document if not do not bother doing anything
    If Not RTF.Contains("\colortbl ") Then Return RTF

    ' EnsureColourInRTF adds the colour if missing, so the RTF can change even when no text used
    ' that colour.
    Try
      'Make sure the color is in the colortbl in this document
      RTF = EnsureColourInRTF(cRTF, RTF, FindColour)

      Dim colourIndex As Integer = GetColourIndex(cRTF, RTF, FindColour)

      Dim strOpenTag As String = "\cf" & colourIndex.ToString
      Dim strRegExTag As String = "\cf\d+"
      Dim strRegExOpenTagSpace As New Regex("\" & strOpenTag & "[ |\\]")
      Dim strRegExOpenTagSlash As New Regex("\" & strRegExTag & "[ |\\]")

      ' Matching with the delimiter stops "\cf5" from touching "\cf51". The backslash form keeps
      ' the next control word intact.
      RTF = Replace(RTF, strOpenTag & " ", "\cf0 ", 1, -1, CompareMethod.Binary)
      RTF = Replace(RTF, strOpenTag & "\", "\cf0\", 1, -1, CompareMethod.Binary)

    Catch ex As Exception
      cLog.AddAction(ex, MethodBase.GetCurrentMethod())
    End Try
    Return RTF
  End Function

  Public Function ResetAllTextColours(ByVal cRTF As clsRTF, ByVal RTF As String, _
           ByVal FGColour As System.Drawing.Color) As String

    'Removes all text colour changes from a blurb

    Dim strRegex As New Regex("\\cf[0-9]+ ")
    ' Removes "\cfN " with its space, \cf0 included. Below, "\cfN\" keeps its backslash for the
    ' next control word.
    RTF = strRegex.Replace(RTF, "")

    Dim strRegex2 As New Regex("\\cf[0-9]+\\")
    RTF = strRegex2.Replace(RTF, "\")

    Return RTF

  End Function

End Module
