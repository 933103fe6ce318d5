Imports System.Reflection

Namespace GenericSortComponent
''' <summary>
''' Orders T values by the public property named in SortColumn. Descending swaps the operands
''' instead of negating the result.
''' </summary>
Public NotInheritable Class clsComparer(Of T)
    Implements IComparer(Of T)

    Private mvarSortColumn As String = ""
    Private mvarSortOrder As SortOrder = SortOrder.Ascending

    Public Enum SortOrder As Integer
        Ascending = 0
        Descending = 1
    End Enum

    ' Pass in the property name and the sort order as arguments
    Public Sub New(ByVal SortCol As String, ByVal SortingOrder As SortOrder)
        mvarSortColumn = SortCol
        mvarSortOrder = SortingOrder
    End Sub

    Public ReadOnly Property SortColumn() As String
        Get
            Return mvarSortColumn
        End Get
    End Property

    Public ReadOnly Property SortingOrder() As SortOrder
        Get
            Return mvarSortOrder
        End Get
    End Property

    ' Method that implements IComparer(Of T).Compare.
    Public Function Compare(ByVal x As T, ByVal y As T) As Integer Implements System.Collections.Generic.IComparer(Of T).Compare
        ' Get type of T.
        ' Get PropertyInfo for property named mvarSortColumn.
        Dim p As PropertyInfo = GetType(T).GetProperty(mvarSortColumn)
        ' Get primitive values.
        Dim primx As IComparable = DirectCast(p.GetValue(x, Nothing), IComparable)
        Dim primy As IComparable = DirectCast(p.GetValue(y, Nothing), IComparable)
        ' Compare values. Nothing sorts before any value.
        If mvarSortOrder = SortOrder.Ascending Then
            Return System.Collections.Comparer.Default.Compare(primx, primy)
        Else
            Return System.Collections.Comparer.Default.Compare(primy, primx)
        End If
    End Function

End Class
End Namespace
