' Orders two values with VB's string operators and returns -1, 0 or 1 for clsArray.SortStrings;
' Nothing compares equal to an empty string.
Imports LibLorbeto.Globals.modGlobals

Public Class clsCompareStrings
    Implements System.Collections.IComparer
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        'x, y, return either -1, 0 (equal), 1
        Dim a As String = x
        Dim b As String = y
        If a < b Then
            Return -1
        ElseIf a = b Then
            Return 0
        Else
            Return 1
        End If
    End Function


End Class
