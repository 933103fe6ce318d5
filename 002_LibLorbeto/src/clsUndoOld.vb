Imports LibLorbeto.Globals

Public Class clsUndoOld

    Private colUndo As New clsCollection(Of String)
    Private iUndo As Integer = 0
    Private MaxUndo As Integer = 100

    Public Sub New(ByVal MaxUndoLevels As Integer)
        MaxUndo = MaxUndoLevels
    End Sub

    Public Function PushSnap(ByVal strText As String, ByVal Force As Boolean) As Boolean

        Try

            ' Truncate collection if adding at a previous point in history (assume overwriting history)
            If iUndo > 0 Then
                Do Until colUndo.Count <= iUndo
                    colUndo.Remove(colUndo.Count)
                Loop
            End If

            ' Ensure limit of MaxUndoLevels levels of undos
            If Me.colUndo.Count > MaxUndo Then
                colUndo.Remove(1)
            End If

            If Force Or (colUndo.Count = 0) Then

                ' Add if there isn't already anything
                colUndo.Add(strText, "", Nothing, Nothing)

            ElseIf Math.Abs(strText.Length - colUndo.Item(colUndo.Count).Length) > 25 Then

                ' Add if the word has gained/lost 25 chars at least ("word" will probably be a separate word now)

                ' NOTE: Not doing .LastIndexof(" ", ...) first to determine the last edit's earliest change position 
                ' as the user may be overwriting sections of text in the same place with no difference in char counts.

                colUndo.Add(strText, "", Nothing, Nothing)

            End If

            iUndo = colUndo.Count

            Return True

        Catch ex As Exception
            modGlobals.cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            Return False

        End Try

    End Function

    Public Function SnapAvailable() As Boolean
        If iUndo > 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function PopLatestSnap() As String

        Try

            If iUndo > 1 Then
                PopLatestSnap = Me.GetLatestSnap()
                iUndo -= 1
            Else
                Throw New Exception("No undo available")
            End If

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    Public Function GetLatestSnap() As String
        Try

            If iUndo > 1 Then
                Return colUndo.Item(iUndo - 1)
            Else
                Throw New Exception("No undo available")
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function RedoAvailable() As Boolean
        If iUndo < colUndo.Count Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function PopNextRedo() As String
        Try
            PopNextRedo = colUndo.Item(iUndo + 1)
            iUndo += 1

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Sub Clear()
        colUndo.Clear()
        iUndo = 0
    End Sub

End Class
