Imports LibLorbeto.Globals

''' <summary>
''' HTTP downloads over WebClient. Progress reports each step with an InternetState; a failed
''' download is reported as Errored rather than thrown.
''' </summary>
Public Class clsInternet
    Public Event Progress(ByVal Msg As String, ByVal State As InternetState)

    Private WithEvents Client As Net.WebClient

    ''' <summary>
    ''' Returns the body of Url, or "" when it cannot be read. Finished is only raised for file
    ''' downloads, so that the updater takes no page for its installer.
    ''' </summary>
    Public Function DownloadToString(ByVal Url As String) As String
        Try
            RaiseEvent Progress("Connecting to " & Url, InternetState.Starting)
            Using W As New Net.WebClient
                W.Encoding = Text.Encoding.UTF8
                DownloadToString = W.DownloadString(Url)
            End Using
        Catch ex As Exception
            modGlobals.cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
            RaiseEvent Progress("Unable to download " & Url & ": " & ex.Message, InternetState.Errored)
            Return ""
        End Try
    End Function

    Public Sub DownloadFileAsync(ByVal Url As String, ByVal Filename As String)
        Cancel()
        Client = New Net.WebClient
        RaiseEvent Progress("Downloading " & Url, InternetState.Busy)
        Client.DownloadFileAsync(New Uri(Url), Filename)
    End Sub

    Public Sub Cancel()
        If Client IsNot Nothing AndAlso Client.IsBusy Then Client.CancelAsync()
    End Sub

    Private Sub Client_DownloadProgressChanged(ByVal sender As Object, ByVal e As Net.DownloadProgressChangedEventArgs) Handles Client.DownloadProgressChanged
        RaiseEvent Progress("Downloaded " & e.BytesReceived & " bytes (" & e.ProgressPercentage & "%)", InternetState.Progress)
    End Sub

    Private Sub Client_DownloadFileCompleted(ByVal sender As Object, ByVal e As ComponentModel.AsyncCompletedEventArgs) Handles Client.DownloadFileCompleted
        If e.Error IsNot Nothing AndAlso Not e.Cancelled Then
            modGlobals.cLog.AddAction(e.Error, Reflection.MethodBase.GetCurrentMethod)
            RaiseEvent Progress("Download failed: " & e.Error.Message, InternetState.Errored)
        Else
            RaiseEvent Progress("Download finished", InternetState.Finished)
        End If
    End Sub
End Class
