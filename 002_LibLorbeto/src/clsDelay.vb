''' <summary>
''' Waits while raising DoEventNow so a handler can run during the wait. Delay sleeps in 100 ms
''' slices and raises the event after each, so 1.5 seconds gives 15 slices. Sleep hands waits over
''' 1000 ms to Delay and ignores zero or less. RegularDoEvents raises the event only once 300 ms
''' have passed since it last fired.
''' </summary>
Public Class clsDelay
    Event DoEventNow()
    Private NextEventAt As Single

    Public Sub Delay(ByVal sSeconds As Single)
        Try
            Dim i As Integer = sSeconds * 1000
            For j As Integer = 1 To i Step 100
                Threading.Thread.Sleep(100)
                RaiseEvent DoEventNow()
            Next j
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Sleep(ByVal ms As Integer)
        If ms > 1000 Then
            Delay(ms / 1000)
            Return
        End If
        If ms <= 0 Then
            Return
        End If
        Threading.Thread.Sleep(ms)
    End Sub

    Public Sub DoEventsForced()
        RaiseEvent DoEventNow()
    End Sub

    Public Sub DoEvents()
        RaiseEvent DoEventNow()
    End Sub
    Public Sub RegularDoEvents()
        Dim i As Double = Date.Now.TimeOfDay.TotalMilliseconds
        ' A time of day before the last event means the clock passed midnight.
        If i > NextEventAt Or i + 300 < NextEventAt Then
            RaiseEvent DoEventNow()
            NextEventAt = i + 300
        End If
    End Sub


End Class
