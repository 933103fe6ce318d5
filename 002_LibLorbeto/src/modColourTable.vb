Option Compare Text

Imports System.Reflection
Imports LibLorbeto.Compat.CompatStd
Imports LibLorbeto.Globals.modGlobals

Public Module modColourTable

  ''' <summary>
  ''' The index of a certain Colour in a RTF's \colortbl, if it exists. No regard for the ; placeholder.
  ''' </summary>
  ''' <param name="cRTF">an RTF object (ignored)</param>
  ''' <param name="RTF">RTF text</param>
  ''' <param name="WhichColour">a Colour value</param>
  ''' <returns>an index, 0 if not found</returns>
  Public Function GetColourIndex(ByVal cRTF As clsRTF, ByVal RTF As String, ByVal WhichColour As System.Drawing.Color) _
  As Integer

    ' Indexes are one-based because the table opens with "{\colortbl ;", whose empty entry is
    ' colour 0. In "{\colortbl ;\red255\green0\blue0;\red0\green0\blue255;}" blue is preceded by
    ' one \red, so its index is 2. Any exception also yields 0, which callers read as not found.
    Dim indx As Integer = 0

    Try
      Dim strSearchColour As String = CreateColourString(cRTF, WhichColour)
      Dim strColourTable As String = ExtractColourTable(cRTF, RTF)

      If strColourTable.Contains(strSearchColour) Then

        ' Instr is one-based, so minus 1 gives the length of the text before the match.
        Dim strSubstr As String = strColourTable.Substring(0, Instr(strColourTable, strSearchColour, CompareMethod.Text) - 1)

        'Gives 1 to n
        indx = cText.CountStringInString(strSubstr, "\red", CompareMethod.Text) + 1
      Else
        indx = 0
      End If
    Catch ex As Exception
      cLog.AddAction(ex, MethodBase.GetCurrentMethod())
    End Try

    Return indx
  End Function

  ''' <summary>
  ''' Extracts a Colour value from a colour table, based on a zero-based index
  ''' </summary>
  ''' <param name="cRTF">an RTF object (ignored)</param>
  ''' <param name="RTF">RTF text</param>
  ''' <param name="Index">A Colour index, 0 is Black.</param>
  ''' <returns>a Colour value</returns>
  Public Function GetColour(ByVal cRTF As clsRTF, ByVal RTF As String, ByVal Index As Integer) As System.Drawing.Color

    Dim FoundColour As System.Drawing.Color

    If Index = 0 Then
      FoundColour = Color.Black
    Else

      Dim strColourTable As String = ExtractColourTable(cRTF, RTF)
      ' Element 0 holds the "{\colortbl " prefix, so element n is colour n, the same numbering
      ' GetColourIndex uses.
      Dim coloursArray() As String = Split(strColourTable, ";", False)

      If Index < coloursArray.Length Then
        FoundColour = ColourFromColourString(coloursArray(Index))
      Else
        'Doesn't exist! MUST return SOMETHING - default to black
        FoundColour = Color.Black
      End If
    End If

    Return FoundColour
  End Function

  Private Function ColourFromColourString(ByVal strColour As String) As System.Drawing.Color

    If strColour.Contains("\red") Then
      ' "\red255\green0\blue0" splits into "", "red255", "green0" and "blue0".
      Dim strNumber() As String = Split(strColour, "\", False)
      strNumber(1) = Replace(strNumber(1), "red", "")
      strNumber(2) = Replace(strNumber(2), "green", "")
      strNumber(3) = Replace(strNumber(3), "blue", "")
      'Have to TRY/CATCH because text might have random \red text on it, but not a \colortbl colour,
      'and we can't assume all objects we get will be colortbl objects
      Try
        ' FromArgb throws for parts outside 0-255, and CInt throws for non-numeric text; both land
        ' in the Catch and give black.
        Return Color.FromArgb(CInt(strNumber(1)), CInt(strNumber(2)), CInt(strNumber(3)))
      Catch ex As Exception
        'Add warning - it's more likely something has gone wrong
        cLog.AddWarning(ex, MethodBase.GetCurrentMethod())
        Return System.Drawing.Color.Black
      End Try
    Else
      Return System.Drawing.Color.Black
    End If

  End Function


  ''' <summary>
  ''' Creates an RTF colour table holding a single given colour
  ''' </summary>
  ''' <param name="cRTF">an RTF object (ignored)</param>
  ''' <param name="FirstColour">a colour to base the table on</param>
  ''' <returns>string containing a \colortbl entry</returns>
  Public Function CreateColourTable(ByVal cRTF As clsRTF, ByVal FirstColour As System.Drawing.Color) As String
    ' The leading ";" reserves index 0, so the first real colour gets index 1. ExtractColourTable
    ' only finds tables that start this way.
    Return "{\colortbl ;" & CreateColourString(cRTF, FirstColour) & "}"
  End Function

  ''' <summary>
  ''' Creates a \colortbl colour entry from a Colour object
  ''' </summary>
  ''' <param name="cRTF">an RTF object (ignored)</param>
  ''' <param name="Colour">a Colour object</param>
  ''' <returns>string containing a \colortbl entry</returns>
  Public Function CreateColourString(ByVal cRTF As clsRTF, ByVal Colour As System.Drawing.Color) As String
    ' Alpha is dropped. Color.Orange gives "\red255\green165\blue0;".
    Return "\red" & Format(Colour.R) & "\green" & Format(Colour.G) & "\blue" & Format(Colour.B) & ";"
  End Function

  ''' <summary>
  ''' Returns the number of colours in a given colortbl.
  ''' </summary>
  ''' <param name="cRTF">an RTF object (ignored)</param>
  ''' <param name="ColourTable">a \colortbl, as returned by ExtractColourTable</param>
  ''' <returns>number of colours in a table</returns>
  Public Function ColoursInTable(ByVal cRTF As clsRTF, ByVal ColourTable As String) As Integer
    ' The empty entry 0 has no \red, so it is not counted.
    Return cText.CountStringInString(ColourTable, "\red", CompareMethod.Text)
  End Function

  ''' <summary>
  ''' Returns the number of colours in a given RTF's \colortbl
  ''' </summary>
  ''' <param name="cRTF">an RTF object (ignored)</param>
  ''' <param name="RTF">RTF text</param>
  ''' <returns>number of colours in an RTF's table</returns>
  Public Function ColoursInRTF(ByVal cRTF As clsRTF, ByVal RTF As String) As Integer
    Dim strTable As String = ExtractColourTable(cRTF, RTF)
    Return ColoursInTable(cRTF, strTable)
  End Function

  ''' <summary>
  ''' Adds a colour to the colour table in a RTF.
  ''' If a \colortbl doesn't exist, puts one in after the \fonttbl.
  ''' </summary>
  ''' <param name="cRTF">an RTF object (ignored)</param>
  ''' <param name="RTF">RTF text</param>
  ''' <param name="NewColour">Colour to add to the RTF's \colortbl</param>
  ''' <returns>RTF with that colour added</returns>
  Public Function AddToColourTableInRTF(ByVal cRTF As clsRTF, ByVal RTF As String, ByVal NewColour As System.Drawing.Color) As String
    Try
      Dim strNewColour As String = CreateColourString(cRTF, NewColour)

      ' Returns unchanged if the entry text occurs anywhere in the RTF, not only inside the table.
      If RTF.Contains(strNewColour) Then Return RTF

      Dim ct As String = ExtractColourTable(cRTF, RTF)

      If ct.Length = 0 Then
        Dim ft As String = ExtractFontTable(RTF)
        Dim strCreate As String = CreateColourTable(cRTF, NewColour)
        If ft.Length > 0 Then
          'Using Replace not InsertBefore, as Replace is more efficient
          RTF = Replace(RTF, ft, ft & strCreate)
        Else
          cLog.AddAction("Could not find a colortbl OR fonttbl in the rtf. Cannot mark spelling errors, characters, etc.")
          Return RTF
        End If
      Else
        ' Drops the table's closing "}" and appends the entry, so the new colour's index is the
        ' old count plus 1.
        Dim strCreate As String = ct.Substring(0, ct.Length - 1) & strNewColour & "}"

        'Using Replace not InsertBefore, as Replace is more efficient
        RTF = Replace(RTF, ct, strCreate)
      End If
    Catch ex As Exception
      cLog.AddAction(ex, MethodBase.GetCurrentMethod())
    End Try

    Return RTF
  End Function

  ''' <summary>
  ''' Extracts the colour table from a RTF
  ''' </summary>
  ''' <param name="cRTF">an RTF object (ignored)</param>
  ''' <param name="RTF">RTF text</param>
  ''' <returns>string containing the RTF's entire \colortbl</returns>
  Public Function ExtractColourTable(ByVal cRTF As clsRTF, ByVal RTF As String) As String
    ' The table is taken up to the first "}" after its start. An empty result is treated by
    ' callers as no table.
    Return cXML.ExtractWithTags(RTF, "{\colortbl ;", "}")
  End Function

  ''' <summary>
  ''' Extracts the font table from an RTF
  ''' </summary>
  ''' <param name="RTF">RTF text</param>
  ''' <returns>string containing the RTF's entire fonttbl</returns>
  Private Function ExtractFontTable(ByVal RTF As String) As String
    ' ";}}" matches the last font entry's close plus the table's own closing brace.
    Return cXML.ExtractWithTags(RTF, "{\fonttbl", ";}}")
  End Function

  ''' <summary>
  ''' Ensures that a colour exists in a given RTF, adding it if necessary.
  ''' </summary>
  ''' <param name="cRTF">an RTF object (ignored)</param>
  ''' <param name="RTF">RTF text</param>
  ''' <param name="Colour">Colour</param>
  ''' <returns>RTF that contains the given Colour in its colortbl</returns>
  Public Function EnsureColourInRTF(ByVal cRTF As clsRTF, ByVal RTF As String, ByVal Colour As System.Drawing.Color) As String
    Try
      ' Relies on GetColourIndex returning 0 for an absent colour.
      If GetColourIndex(cRTF, RTF, Colour) = 0 Then
        RTF = AddToColourTableInRTF(cRTF, RTF, Colour)
      End If
    Catch ex As Exception
      cLog.AddAction(ex, MethodBase.GetCurrentMethod())
    End Try
    Return RTF
  End Function

End Module
