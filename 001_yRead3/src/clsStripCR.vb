' Normalizes line breaks and quote characters in the given string in place. Every CRLF, LF and CR
' ends up as a line feed with a space on each side, so no CR remains. Spaces between a quote and a
' break are dropped, and blank lines are collapsed first.
Imports LibLorbeto.Globals.modGlobals

Friend Class clsStripCR
    Private Const Modulename As String = "clsStripCR"

    Public Sub ReplaceKnownChar(ByRef TXTstring As String)
        On Error GoTo ErrorHandler

        Dim Count As Integer

        ' CRLF is replaced first so that it becomes one CR rather than two.
        TXTstring = Replace(TXTstring, vbCrLf, vbCr)
        TXTstring = Replace(TXTstring, vbLf, vbCr)

        If InStr(TXTstring, vbTab) Then
            TXTstring = Replace(TXTstring, vbTab, " ")
        End If

        TXTstring = Replace(TXTstring, "`", "'")
        TXTstring = Replace(TXTstring, Chr(145), "'")  '‘
        TXTstring = Replace(TXTstring, Chr(146), "'")  '’
        TXTstring = Replace(TXTstring, Chr(147), """")  '“
        TXTstring = Replace(TXTstring, Chr(148), """")  '”

        ' ''' = "
        If InStr(TXTstring, "''") <> 0 Then
            TXTstring = cHtml.MyReplaceF(TXTstring, "''", """", False)
        End If

        'keep these close together
        'problems with quotes and single quotes eos and Cr
        For Count = 0 To 5
            ' Up to five spaces between a quote and a break are absorbed. With Count 0, the third
            ' replacement also splits two adjacent double quotes with a line feed.
            If InStr(TXTstring, """" & Space(Count) & vbCr) Then
                TXTstring = cHtml.MyReplaceF(TXTstring, """" & Space(Count) & vbCr, """ " & vbLf & " ", False)
            End If
            If InStr(TXTstring, "'" & Space(Count) & vbCr) Then
                TXTstring = cHtml.MyReplaceF(TXTstring, "'" & Space(Count) & vbCr, "' " & vbLf & " ", False)
            End If
            TXTstring = cHtml.MyReplaceF(TXTstring, """" & Space(Count) & """", """ " & vbLf & " """, False)
        Next Count

        If InStr(TXTstring, "." & vbCr) Then
            ' For example, end. followed by CRLF becomes end. then a space, a line feed and a
            ' space.
            TXTstring = cHtml.MyReplaceF(TXTstring, "." & vbCr, ". " & vbLf & " ", False)
        End If

        If InStr(TXTstring, "!" & vbCr) Then
            TXTstring = cHtml.MyReplaceF(TXTstring, "!" & vbCr, "! " & vbLf & " ", False)
        End If

        If InStr(TXTstring, "?" & vbCr) Then
            TXTstring = cHtml.MyReplaceF(TXTstring, "?" & vbCr, "? " & vbLf & " ", False)
        End If

        For Count = 1 To 5
            ' A blank line holding one to five spaces collapses with its neighbouring break into
            ' one padded line feed.
            If InStr(TXTstring, vbCr & Space(Count) & vbCr) Then
                TXTstring = cHtml.MyReplaceF(TXTstring, vbCr & Space(Count) & vbCr, " " & vbLf & " ", False)
            End If
        Next Count

        'turn other cr to lf cr
        If InStr(TXTstring, vbCr) Then
            TXTstring = cHtml.MyReplaceF(TXTstring, vbCr, " " & vbLf & " ", False)
        End If

        Exit Sub

ErrorHandler:
        ' After the error is logged, processing continues with the next step instead of stopping.
        cLog.AddAction(Err.Number & "-" & Err.Description, System.Reflection.MethodBase.GetCurrentMethod())
        Resume Next
    End Sub
End Class
