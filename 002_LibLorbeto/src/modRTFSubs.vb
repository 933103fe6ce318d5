' Helper routines for RTF text tied to a clsRTF. One logs any text a conversion did not account
' for, one wraps plain text as a minimal RTF document, and one replaces paragraph indent, spacing
' and alignment values with fixed defaults. The routines share no module state.
Imports LibLorbeto.Compat
Imports LibLorbeto.Globals

Public Module modRTFSubs

    ''' <summary>
    ''' Entry 2 of colDoNotMatch is split into sentences that are removed from entry 3. The first
    ''' four entries are then dropped by removing index 1 four times, since each removal shifts the
    ''' rest down.
    ''' </summary>
    Public Sub RTFDebugUnused(ByVal cRTF As LibLorbeto.clsRTF)
        'can use this to find out what text hasn't been converted
        If cRTF.colDoNotMatch.Count > 0 Then
            Try
                Dim debugtext As String
                Dim untestedtext As String
                debugtext = cRTF.colDoNotMatch.Item(2)
                untestedtext = cRTF.colDoNotMatch.Item(3)
                Dim I As Integer
                'make sure collection has correct number of entries in first
                For I = 1 To 4
                    cRTF.colDoNotMatch.Remove(1)
                Next

                Dim lines As String()
                Dim line As String
                ' With entry 2 "Ab.Cd" and entry 3 "Ab.Cd.Ef", "Ab." is removed and then "Cd",
                ' leaving ".Ef" to be logged. Any exception, such as from too few entries, is
                ' swallowed.
                lines = CompatStd.Split(debugtext, ".")

                For I = 0 To lines.Count - 1
                    line = lines(I)
                    If I < lines.Count - 1 Then
                        untestedtext = CompatStd.Replace(untestedtext, line & ".", "")
                    Else
                        untestedtext = CompatStd.Replace(untestedtext, line, "")
                    End If
                Next
                If untestedtext.Length > 0 Then
                    cLog.AddDebug("Incorrect RTF conversion: " & untestedtext)
                End If
            Catch ex As Exception

            End Try
        End If

    End Sub

    Public Function PlainTextToRTF(ByVal cRTF As LibLorbeto.clsRTF, ByVal Plaintext As String) As String
        If String.IsNullOrEmpty(Plaintext) Then Return ""

        Try

            Dim newstring As String = Plaintext
            ' Backslashes are escaped before braces so the backslashes added for \{ and \} are not
            ' doubled.
            newstring = CompatStd.Replace(newstring, "\", "\\")
            newstring = CompatStd.Replace(newstring, "{", "\{")
            newstring = CompatStd.Replace(newstring, "}", "\}")
            newstring = "{\rtf1" & newstring

            newstring = CompatStd.Replace(newstring, vbTab, "\tab ")

            ' CRLF is folded into LF before lone CR, so one line break gives one \par; "a{b",
            ' CRLF, "c" becomes "{\rtf1a\{b\par c}".
            newstring = CompatStd.Replace(newstring, vbCrLf, vbLf)
            newstring = CompatStd.Replace(newstring, vbCr, vbLf)
            newstring = CompatStd.Replace(newstring, vbLf, "\par ")


            newstring = newstring & "}"

            ' Input that is only a single line break gives an empty string rather than an empty
            ' document.
            If newstring = "{\rtf1\par }" Or newstring = "{\rtf1}" Then
                newstring = ""
            End If

            Return newstring

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' the indents and margins are frowned upon by our flex docs so this replaces them with our defaults
    ''' </summary>
    Public Function ReformatRTFParaF(ByVal cRTF As LibLorbeto.clsRTF, ByVal RTFText As String) As String
        ' Each Contains test only guards its regex. First-line indents followed by a backslash
        ' become 80, every "\pard\" gains \qj, and left indents followed by a backslash or space
        ' become 0. Space-after values followed by a backslash become 20. Only unsigned numbers
        ' match, so "\fi-360\" is left as it is.
        If RTFText.Contains("\fi") Then
            Dim re As New System.Text.RegularExpressions.Regex("\\fi[0-9]+\\")
            RTFText = re.Replace(RTFText, "\fi80\")
        End If
        If RTFText.Contains("\pard\") Then
            Dim re As New System.Text.RegularExpressions.Regex("\\pard\\")
            RTFText = re.Replace(RTFText, "\pard\qj\")
        End If

        If RTFText.Contains("\li") Then
            Dim re As New System.Text.RegularExpressions.Regex("\\li[0-9]+\\")
            RTFText = re.Replace(RTFText, "\li0\")
        End If

        If RTFText.Contains("\li") Then
            Dim re As New System.Text.RegularExpressions.Regex("\\li[0-9]+[ ]")
            RTFText = re.Replace(RTFText, "\li0 ")
        End If

        If RTFText.Contains("\sa") Then
            Dim re As New System.Text.RegularExpressions.Regex("\\sa[0-9]+\\")
            RTFText = re.Replace(RTFText, "\sa20\")
        End If

        Return RTFText

    End Function

End Module
