' Provides a generic ordered, keyed list by wrapping each value with its string key in clsItem and
' storing it in clsCol, a KeyedCollection indexed by that key. Public positions become internal
' zero-based ones by subtracting ZBOffset, which is 1 unless ZeroBased is set (as clsCollectionZB
' does). Add gives a numeric string key through GenKey when none is supplied. ByID, KeyFromID and
' Contains(Integer) look items up by the key text of an integer, not by position.
Option Explicit On
Option Strict On

Public Class clsCollection(Of T)
    Protected Friend cCol As New clsCol
    Private Property ZBOffset As Integer = 1
    Protected Friend Property ZeroBased As Boolean
        Set(value As Boolean)
            mvarZeroBased = value
            If value = True Then
                ZBOffset = 0
            Else
                ZBOffset = 1
            End If
        End Set
        Get
            Return mvarZeroBased
        End Get
    End Property
    Private mvarZeroBased As Boolean

    Public Class clsItem
        Public Key As String
        Public Item As T
    End Class

    Protected Friend Class clsCol
        Inherits System.Collections.ObjectModel.KeyedCollection(Of String, clsItem)

        Protected Overrides Function GetKeyForItem(Item As clsItem) As String
            Return Item.Key
        End Function
        Public Function GetKey(Item As clsItem) As String
            Return Item.Key
        End Function
    End Class

    ''' <summary>
    ''' Returns False instead of throwing when anything inside fails: a duplicate key rejected by
    ''' the KeyedCollection, an insert position out of range, or an anchor that cannot be converted
    ''' to T. An Integer Before or After is a public position, and any other non-Nothing value is an
    ''' item found with Equals. Before wins when both are given.
    ''' </summary>
    Public Function Add(ByVal Item As T, Optional ByVal Key As String = "", Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing) As Boolean
        Dim cNewItem As New clsItem With {.Item = Item, .Key = Key}
        Try
            If cNewItem.Key = "" Then
                cNewItem.Key = GenKey()
            End If
            If Before IsNot Nothing Then
                If TypeOf (Before) Is Integer Then
                    If cCol.Count = 0 Then
                        cCol.Add(cNewItem)
                    Else
                        ' In one-based mode Before:=3 inserts at internal index 2, so the new item
                        ' becomes position 3 and the old position 3 moves to 4. On an empty list
                        ' the position is ignored.
                        cCol.Insert(CInt(Before) - ZBOffset, cNewItem)
                    End If
                    Return True
                Else
                    'Item required if we get here
                    Dim Anchor As T = CType(Before, T)
                    Dim iFoundPos As Boolean
                    For i = 0 To cCol.Count - 1
                        If cCol(i).Item.Equals(Anchor) Then
                            cCol.Insert(i, cNewItem)
                            iFoundPos = True
                            Exit For
                        End If
                    Next
                    'If we didnt find the Before point, then just add
                    If iFoundPos = False Then cCol.Add(cNewItem)
                    Return True
                End If
            ElseIf After IsNot Nothing Then
                If TypeOf (After) Is Integer Then
                    If cCol.Count = 0 Then
                        cCol.Add(cNewItem)
                    Else
                        ' After:=i places the item directly after public position i, in either
                        ' mode.
                        cCol.Insert(CInt(After) + 1 - ZBOffset, cNewItem)
                    End If
                    Return True
                Else
                    'Item required if we get here
                    Dim Anchor As T = CType(After, T)
                    Dim iFoundPos As Boolean
                    For i = 0 To cCol.Count - 1
                        If cCol(i).Item.Equals(Anchor) Then
                            cCol.Insert(i + 1, cNewItem)
                            iFoundPos = True
                            Exit For
                        End If
                    Next
                    'If we didnt find the After point, then just add
                    If iFoundPos = False Then cCol.Add(cNewItem)
                    Return True
                End If

            Else
                cCol.Add(cNewItem)
            End If
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Starts from Count + 1 and steps up until the key is unused, so existing numeric keys are
    ''' skipped. With keys 1, 2 and 4 present the count is 3, so 4 is tried, found taken, and 5 is
    ''' returned.
    ''' </summary>
    Private Function GenKey() As String
        Dim i As Integer = cCol.Count + 1
        While cCol.Contains(i.ToString)
            i += 1
        End While
        Return i.ToString
    End Function


    ''' <summary>
    ''' Returns the internal zero-based index without ZBOffset, unlike IndexOfItem, and -1 when the
    ''' key is absent. The Contains check avoids scanning for missing keys.
    ''' </summary>
    Public Function IndexOfKey(Key As String) As Integer
        If cCol.Contains(Key) = True Then
            For i = 0 To cCol.Count - 1
                If cCol(i).Key = Key Then
                    Return i
                End If
            Next
        End If
        Return -1
    End Function

    'Use contains key instead
    Public Function Contains(Key As Integer) As Boolean
        Return cCol.Contains(CStr(Key))
    End Function

    ''' <summary>
    ''' Looks up by the key text of ID, not by position, and returns an empty string instead of
    ''' throwing when no such key exists.
    ''' </summary>
    Public Function KeyFromID(ID As Integer) As String
        Try
            Return cCol.Item(ID.ToString).Key
        Catch
            Return ""
        End Try
    End Function

    Public Function KeyFromIndex(Index As Integer) As String
        Try
            Return cCol.Item(Index - ZBOffset).Key
        Catch
            Return ""
        End Try
    End Function

    'Retrieve by key deprecated
    Public Function Contains(Key As String) As Boolean
        ' Nothing is answered here because KeyedCollection.Contains throws ArgumentNullException
        ' for a null key; ContainsKey below passes it straight through.
        If Key Is Nothing Then Return False
        Return cCol.Contains(Key)
    End Function

    Public Function ContainsKey(Key As String) As Boolean
        Return cCol.Contains(Key)
    End Function

    Public Function Count() As Integer
        Return cCol.Count
    End Function

    Public Sub Clear()
        cCol.Clear()
    End Sub

    ''' <summary>
    ''' Default property, so col(1) reads by public position. Any failure is rethrown with the index
    ''' in the message and the original as inner exception.
    ''' </summary>
    Default ReadOnly Property ByIndex(Index As Integer) As T
        Get
            Try
                Return cCol.Item(Index - ZBOffset).Item
            Catch ex As Exception
                Throw New Exception("Index '" & Index & "' out of bounds", ex)
            End Try
        End Get
    End Property

    ReadOnly Property ByID(ID As Integer) As T
        Get
            Try
                Return cCol.Item(ID.ToString).Item
            Catch ex As Exception
                Throw New Exception("ID " & ID & " not present", ex)
            End Try
        End Get
    End Property

    ReadOnly Property ByKey(Key As String) As T
        Get
            Try
                Return cCol.Item(Key).Item
            Catch ex As Exception
                Throw New Exception("Key '" & Key & "' not present", ex)
            End Try
        End Get
    End Property

    ReadOnly Property Item(Index As Integer) As T
        Get
            Try
                Return cCol.Item(Index - ZBOffset).Item
            Catch ex As Exception
                Throw New Exception("Index '" & Index & "' out of bounds", ex)
            End Try
        End Get
    End Property

    Public Function IndexOfItem(cItem As T) As Integer
        For i = 0 To Count() - 1
            ' Adds ZBOffset back, so the result is the public position of the first equal item, or
            ' -1 if none matches.
            If cCol.Item(i).Item.Equals(cItem) Then Return i + ZBOffset
        Next
        Return -1
    End Function

    ReadOnly Property Item(Key As String) As T
        Get
            Try
                Return cCol.Item(Key).Item
            Catch ex As Exception
                Throw New Exception("Key '" & Key & "' not present", ex)
            End Try
        End Get
    End Property

    Public Sub Remove(Index As Integer)
        Try
            cCol.RemoveAt(Index - ZBOffset)
        Catch ex As Exception
            Throw New Exception("Index '" & Index & "' out of bounds", ex)
        End Try
    End Sub

    Public Sub Remove(Key As String)
        Try
            ' A missing key makes KeyedCollection.Remove return False without throwing, so it is
            ' silently ignored. Only a Nothing key reaches the Catch.
            cCol.Remove(Key)
        Catch ex As Exception
            Throw New Exception("Key '" & Key & "' not present", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lets For Each run over the values. They are copied into a new list first, so the collection
    ''' can be changed inside the loop without disturbing the enumeration.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator
        Dim colGenericList As New System.Collections.ObjectModel.Collection(Of T)
        For Each cItem As clsItem In cCol
            colGenericList.Add(cItem.Item)
        Next
        Return colGenericList.GetEnumerator()
    End Function

    Public Function GetEnumerable() As System.Collections.IEnumerable
        Dim colGenericList As New System.Collections.ObjectModel.Collection(Of T)
        For Each cItem As clsItem In cCol
            colGenericList.Add(cItem.Item)
        Next
        Return colGenericList
    End Function

End Class
