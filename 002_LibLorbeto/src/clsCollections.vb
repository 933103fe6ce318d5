Imports LibLorbeto.Globals

Public Class clsCollections

    Sub New()

    End Sub

    ''' <summary>
    ''' Cocktail bubble sort into descending order, done in place. Every move removes an item
    ''' and adds it back without a key, so each moved item gets a generated key. Positions run 1
    ''' to Count, so the collection must be 1-based. An empty or single-item collection passes
    ''' straight through.
    ''' </summary>
    Public Sub SortSimpleCollectionReverse_DeletesKeys(colUnsorted As clsCollection(Of String))
        'Exchange or bubble sort to obtain alphabetical order
        'This one tries to go from bottom up first
        Dim noSorted As Boolean
        Dim tmpString As Object
        Dim i As Integer
        Dim Startpos As Integer = 1
        Dim Endpos As Integer = colUnsorted.Count
        Try
            Do
                noSorted = True
                For i = Startpos To Endpos - 1
                    If colUnsorted.Item(i) < colUnsorted.Item(i + 1) Then
                        'If items not in order, exchange positions
                        noSorted = False
                        ' Remove at i, then Add After:=i (internal i, public i+1), moves the
                        ' item down one place. [b,a] becomes [a,b].
                        tmpString = colUnsorted.Item(i)
                        colUnsorted.Remove(i)
                        colUnsorted.Add(CStr(tmpString), After:=i)
                    End If
                Next i

                'Reduce the set of items required to sort by 1, ignoring
                'the last element of the collection since it is now sorted
                Startpos = Startpos + 1

                'Now work backwards from the end to the start of the collection
                For i = Endpos To Startpos Step -1
                    If colUnsorted.Item(i) > colUnsorted.Item(i - 1) Then

                        'If items not in order, exchange positions
                        noSorted = False
                        ' Remove at i, then Add Before:=i-1 (internal i-2), moves the item up
                        ' one place.
                        tmpString = colUnsorted.Item(i)
                        colUnsorted.Remove(i)
                        colUnsorted.Add(CStr(tmpString), Before:=i - 1)
                    End If
                Next i

                'Reduce the set of items required to sort by 1, ignoring
                'the first element of the collection since it is now sorted
                Endpos = Endpos - 1
            Loop Until noSorted = True
        Catch ex As Exception
            ' After an error the collection is left partly sorted, and keys of moved items are
            ' already replaced.
            LibLorbeto.Globals.modGlobals.cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
    End Sub

    ''' <summary>
    ''' Same scheme as the reverse sort, but ascending by ToString, with the same key loss and
    ''' 1-based precondition.
    ''' </summary>
    Public Sub SortSimpleCollection_DeletesKeys(colUnsorted As clsCollection(Of String))
        'Exchange or bubble sort to obtain alphabetical order
        'This one tries to go from bottom up first
        Dim noSorted As Boolean
        Dim tmpString As Object
        Dim i As Integer
        Dim Startpos As Integer = 1
        Dim Endpos As Integer = colUnsorted.Count
        Try
            Do
                noSorted = True
                For i = Startpos To Endpos - 1
                    If colUnsorted.Item(i).ToString > colUnsorted.Item(i + 1).ToString Then
                        'If items not in order, exchange positions
                        noSorted = False
                        tmpString = colUnsorted.Item(i)
                        colUnsorted.Remove(i)
                        colUnsorted.Add(CStr(tmpString), After:=i)
                    End If
                Next i

                'Reduce the set of items required to sort by 1, ignoring
                'the last element of the collection since it is now sorted
                Startpos = Startpos + 1

                'Now work backwards from the end to the start of the collection
                For i = Endpos To Startpos Step -1
                    If colUnsorted.Item(i).ToString < colUnsorted.Item(i - 1).ToString Then

                        'If items not in order, exchange positions
                        noSorted = False
                        tmpString = colUnsorted.Item(i)
                        colUnsorted.Remove(i)
                        colUnsorted.Add(CStr(tmpString), Before:=i - 1)
                    End If
                Next i

                'Reduce the set of items required to sort by 1, ignoring
                'the first element of the collection since it is now sorted
                Endpos = Endpos - 1
            Loop Until noSorted = True
        Catch ex As Exception
            LibLorbeto.Globals.modGlobals.cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
    End Sub

    ''' <summary>
    ''' Items get generated keys "1" to "n" in array order. A Nothing array throws.
    ''' </summary>
    Public Function ArrayToCollection(Arr() As Object) As clsCollection(Of Object)
        Dim colReturn As New clsCollection(Of Object)
        For Each o As Object In Arr
            colReturn.Add(o)
        Next
        Return colReturn
    End Function

    Public Function ArrayToCollection(Arr() As String) As clsCollection(Of String)
        Dim colReturn As New clsCollection(Of String)
        For Each o As Object In Arr
            colReturn.Add(CStr(o))
        Next
        Return colReturn
    End Function

End Class

''' <summary>
''' Only ZeroBased differs, so public indexes start at 0.
''' </summary>
Public Class clsCollectionZB(Of T)
    Inherits clsCollection(Of T)

    Sub New()
        Me.ZeroBased = True
    End Sub
End Class
