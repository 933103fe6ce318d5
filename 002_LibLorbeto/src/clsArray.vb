' Sorts arrays in place with Array.Sort: strings through clsCompareStrings and integers through
' clsCompareInts. Any exception is logged through cLog instead of being raised, leaving the array
' as the sort left it.
Imports LibLorbeto.Globals.modGlobals

Public Class clsArray

    Public Sub SortStrings(ByRef sArr As String())
        Try
            Dim cStringCompare As New LibLorbeto.clsCompareStrings()
            Array.Sort(sArr, cStringCompare)
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
    End Sub

    Public Sub SortNumbers(ByRef sArr As Integer())
        Try
            Dim cIntCompare As New LibLorbeto.clsCompareInts()
            Array.Sort(sArr, cIntCompare)
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
    End Sub


End Class

Public Class clsCompareInts
    Implements System.Collections.IComparer
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        'x, y, return either -1, 0 (equal), 1
        Dim a As Integer = x
        ' Arguments arrive as Objects and are converted to Integer, then mapped to -1, 0 or 1;
        ' comparing 3 with 7 gives -1.
        Dim b As Integer = y
        If a < b Then
            Return -1
        ElseIf a = b Then
            Return 0
        Else
            Return 1
        End If
    End Function
End Class
