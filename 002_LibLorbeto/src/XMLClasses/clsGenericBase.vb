' Stores items of type t in one inner collection, each keyed by its integer ID written as a string
' and reached either by that ID or by a 1-based position. Items added with an ID of zero or less
' get the highest existing ID plus one. Lookups that miss return a fresh item titled "N/A" instead
' of Nothing. The sort methods swap neighbours by removing one item and inserting it again, then
' renumber SortOrder 1..Count in collection order. Most failures are logged through cLog and
' reported as -1 or False.
Imports LibLorbeto.Globals

Namespace XMLClasses
Public Class clsGenericBase(Of t As {New, clsBaseIface})
    Implements System.Collections.IEnumerable

    ''' <summary>
    ''' The only store: keys are ID.ToString, and positions passed to ByIndex, Remove and Add are
    ''' 1-based.
    ''' </summary>
    Private colData As New clsCollection(Of t)

    Public Function IDByTitle(Title As String, CaseSensitive As Boolean) As Integer
        For Each item As t In colData
            ' An item matches on exact equality, or on equal lowercase forms when CaseSensitive is
            ' False. For example, "abc" finds a stored "ABC" only when CaseSensitive is False. The
            ' first match in collection order wins.
            If item.Title = Title Or (Not CaseSensitive And item.Title.ToLower = Title.ToLower) Then
                Return item.ID
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' As the Default property, Me(ID) resolves here, which ChangeSortOrder relies on.
    ''' </summary>
    Default Public ReadOnly Property ByID(ID As Integer) As t
        Get
            If Contains(ID) Then
                Return colData.ByID(ID.ToString)
            End If
            ' A missing ID gives a new blank item, not Nothing, and changes made to that blank are
            ' never stored.
            Return cBlank
        End Get
    End Property

    Public ReadOnly Property ByIndex(Index As Integer) As t
        Get
            ' Valid positions run 1..Count, so 0 or Count+1 also give the blank item.
            If Index < 1 Or Index > Count() Then
                Return cBlank
            End If
            Return colData.ByIndex(Index)
        End Get
    End Property

    ReadOnly Property Count As Integer
        Get
            If colData Is Nothing Then Return 0
            Return colData.Count()
        End Get
    End Property

    Public Function IDUsed(ID As Integer) As Boolean
        Return Contains(ID)
    End Function

    Public Function IDFromIndex(Index As Integer) As Integer
        ' Out-of-range positions give -1 rather than a blank item's ID.
        If Index > 0 And Index <= colData.Count() Then
            Return colData.ByIndex(Index).ID
        End If
        Return -1
    End Function

    Public Function Contains(ID As Integer) As Boolean
        Return (colData.Contains(ID.ToString))
    End Function

    Public Function IndexFromID(ID As Integer) As Integer
        Try
            Dim c As Integer = colData.Count()
            ' Linear scan by position. -1 means not found, and it is also returned after a logged
            ' exception.
            For i = 1 To c
                If colData.ByIndex(i).ID = ID Then
                    Return i
                End If
            Next
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try
        Return -1
    End Function

    Public Sub Clear()
        Try
            For Each item As t In colData
                item.BaseClear()
            Next
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try
        colData.Clear()
    End Sub

    Public Sub RemoveByID(ID As Integer)
        Try
            Dim _key As String = ID.ToString
            If colData.Contains(_key) Then
                colData.Remove(_key)
            End If
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try
    End Sub

    Public Sub RemoveByIndex(Index As Integer)
        If Index > 0 And Index <= colData.Count() Then
            colData.Remove(Index)
        End If
    End Sub

    Public Function Added(cObject As t) As Boolean
        Try
            ' The ID is fixed before the key is built, so the key always matches the ID the item
            ' ends with.
            If cObject.ID <= 0 Then
                cObject.ID = GenerateID()
            End If
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try
        Dim _key As String = cObject.ID.ToString
        Try
            ' An existing entry with the same ID is removed first, so Added replaces rather than
            ' duplicates.
            If colData.Contains(_key) Then
                colData.Remove(_key)
            End If
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try
        Try
            colData.Add(cObject, _key)
            Return True
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
            Return False
        End Try
    End Function

    Public Function Inserted(cObject As t, BeforeIndex As Integer) As Boolean
        ' Unlike Added, there is no duplicate-key check here. Any failure from colData.Add is
        ' logged and gives False.
        If cObject.ID <= 0 Then
            cObject.ID = GenerateID()
        End If
        Dim _count As Integer = colData.Count()
        Dim _key As String = cObject.ID.ToString
        Try
            If _count = 0 Then
                colData.Add(cObject, _key)
                Return True
            End If
            ' With 3 items, BeforeIndex 5 appends, while BeforeIndex 2 places the item before the
            ' current second item.
            If BeforeIndex > _count Then
                colData.Add(cObject, _key)
            ElseIf BeforeIndex <= _count Then
                colData.Add(cObject, _key, BeforeIndex)
            End If
            Return True
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
            Return False
        End Try
    End Function

    Public Function InsertedAfter(cObject As t, AfterIndex As Integer) As Boolean
        If cObject.ID <= 0 Then
            cObject.ID = GenerateID()
        End If
        Dim _count As Integer = colData.Count()
        Dim _key As String = cObject.ID.ToString
        Try
            If _count = 0 Then
                colData.Add(cObject, _key)
                Return True
            End If
            ' With 4 items, AfterIndex 4 appends, AfterIndex 2 goes after the second item, and 0
            ' or less goes to position 1.
            If AfterIndex >= _count Then
                colData.Add(cObject, _key)
            ElseIf AfterIndex > 0 Then
                colData.Add(cObject, _key, , AfterIndex)
            Else
                ' After position 0 is the start.
                colData.Add(cObject, _key, 1)
            End If
            Return True
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
            Return False
        End Try
    End Function

    Private ReadOnly Property cBlank() As t
        Get
            ' A new blank is built on every read, so two blanks are never the same object.
            Dim _blank As t = New t
            _blank.Title = "N/A"
            Return _blank
        End Get
    End Property

    Private Function GenerateID() As Integer
        ' _highest starts at 0, so an empty store gives 1. IDs 3, 7 and 5 give 8, and gaps are
        ' never reused.
        Dim _highest As Integer
        For Each item As t In colData
            Dim _id As Integer = item.ID
            If _id > _highest Then
                _highest = _id
            End If
        Next
        Return _highest + 1
    End Function

    ''' <summary>
    ''' Works like a bubble sort. When the second of two neighbours has the lower SortOrder, it is
    ''' removed and inserted before the first, which swaps them. Passes repeat until one makes no
    ''' move. For example, SortOrders 2,1 become 1,2 after one swap.
    ''' </summary>
    Public Function ResortUsingSortOrder() As Boolean 'try not to do this too often - slow
        Try
            Dim _complete As Boolean
            Dim index As Integer
            Do
                _complete = True
                For index = 1 To Count() - 1
                    Dim item1 As t = ByIndex(index)
                    Dim item2 As t = ByIndex(index + 1)
                    If item2.SortOrder < item1.SortOrder Then
                        _complete = False
                        RemoveByID(item2.ID)
                        ' If reinsertion fails, Added puts the item back at the end so it is not
                        ' lost, and sorting stops with False.
                        If Not Inserted(item2, index) Then
                            Added(item2)
                            cLog.AddAction("Error while sorting - could not put " + item2.Title + " back.")
                            Return False
                        End If
                    End If
                Next
            Loop While Not _complete
            ' Renumbering makes SortOrder equal to position, so items that had equal or gapped
            ' values end with distinct values 1..Count.
            index = 0
            For Each item As t In colData
                index += 1
                item.SortOrder = index
            Next
            Return True
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same swap-until-stable method as ResortUsingSortOrder, but ordered by Title with Visual
    ''' Basic's string &lt; comparison. It also finishes by renumbering SortOrder.
    ''' </summary>
    Public Function AlphaSort() As Boolean 'try not to do this too often - slow
        Dim item1 As t
        Dim _return As Boolean = False
        Try
            Dim _complete As Boolean
            Dim index As Integer
            Do
                _complete = True
                For index = 1 To Count() - 1
                    item1 = ByIndex(index)
                    Dim item2 As t = ByIndex(index + 1)
                    If item2.Title < item1.Title Then
                        _complete = False
                        RemoveByID(item2.ID)
                        If Not Inserted(item2, index) Then
                            Added(item2)
                            cLog.AddAction("Error while sorting - could not put " + item2.Title + " back.")
                            Return _return
                        End If
                    End If
                Next
            Loop While Not _complete
            index = 0
            For Each item As t In colData
                index += 1
                item.SortOrder = index
            Next
            _return = True
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try
        Return _return
    End Function

    Public Sub SortByID(colIDs As clsCollection(Of Integer))
        'It's quite possible that the sorted collection won't contain all the items in the original
        Dim colSorted As New clsCollection(Of t)
        ' The store is rebuilt in colIDs order, so items whose IDs are not listed in colIDs are
        ' dropped.
        For Each i As Integer In colIDs
            ' An ID that is not here gives no blank record.
            If Contains(i) Then colSorted.Add(ByID(i.ToString))
        Next
        colData.Clear()
        For Each i As t In colSorted
            ' Items are keyed again by ID, because colSorted was filled without keys.
            colData.Add(i, i.ID.ToString)
        Next
    End Sub

    ''' <summary>
    ''' Both SortOrders are read first, then every item positioned after the destination is bumped
    ''' by 1. With orders 1..4, moving order 1 onto order 3 makes the last item 5 and the source 4,
    ''' so after resorting the source sits just after the destination. Moving order 4 onto order 2
    ''' gives the source 2 and the destination 3, so the source lands just before it.
    ''' </summary>
    Public Function ChangeSortOrder(SourceID As Integer, DestID As Integer) As Boolean
        Try
            Dim cSource As t = colData.ByID(SourceID)
            Dim xSourceSort As Integer = cSource.SortOrder
            cSource = colData.ByID(DestID)
            Dim xDestSort As Integer = cSource.SortOrder
            Dim _passed As Boolean
            For index = 1 To colData.Count()
                cSource = colData.ByIndex(index)
                If cSource.ID = DestID Then
                    _passed = True
                Else
                    If _passed Then
                        cSource.SortOrder = cSource.SortOrder + 1
                    End If
                End If
            Next
            If Me(SourceID).SortOrder < Me(DestID).SortOrder Then
                Me(SourceID).SortOrder = xDestSort + 1
            ElseIf Me(SourceID).SortOrder > Me(DestID).SortOrder Then
                Me(SourceID).SortOrder = xDestSort
                Me(DestID).SortOrder = xDestSort + 1
            End If
            ResortUsingSortOrder()
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' Enumeration walks the inner collection directly, in position order.
        Return (colData.GetEnumerator())
    End Function

    ReadOnly Property colObjects As clsCollection(Of t)
        Get
            ' Returns the live inner collection rather than a copy, so changes made through it
            ' skip the ID generation and key handling above.
            Return colData
        End Get
    End Property

End Class
End Namespace
