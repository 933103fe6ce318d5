' Stand-in for the TextConverter package's plain-text-to-RTF converter, which no registry here
' serves. Only the member that LibLorbeto calls.
Namespace TextConverter.RTF
    Public Class TextToRtf
        ''' <summary>
        ''' Wraps the text in an RTF group: \, { and } are escaped, tabs become \tab, each line break
        ''' becomes \par and characters past ASCII become \uN?.
        ''' </summary>
        Public Shared Function ConvertPlainTextToRtf(ByVal PlainText As String) As String
            If String.IsNullOrEmpty(PlainText) Then Return ""
            Dim Rtf As New Text.StringBuilder("{\rtf1")
            Dim Text As String = PlainText.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
            For Each C As Char In Text
                Select Case C
                    Case "\"c, "{"c, "}"c
                        Rtf.Append("\"c).Append(C)
                    Case vbTab
                        Rtf.Append("\tab ")
                    Case vbLf
                        Rtf.Append("\par ")
                    Case Else
                        If AscW(C) > 127 Then
                            Rtf.Append("\u").Append(CShort(AscW(C) - If(AscW(C) > 32767, 65536, 0))).Append("?"c)
                        Else
                            Rtf.Append(C)
                        End If
                End Select
            Next
            Return Rtf.Append("}"c).ToString
        End Function
    End Class
End Namespace
