Imports LibLorbeto.Globals

''' <summary>
''' The update window, built on Updater.clsUpdater: it shows the status, the latest version and its
''' details, downloads the new installer into SaveToFolder (then InstallFile is raised) and keeps
''' how often the program checks (UpdateCheckV2Frequency).
''' </summary>
Public Class frmUpdater
    Inherits Form

    ''' <summary>
    ''' CheckForUpdate stores the links and file names and asks clsUpdater whether a newer version
    ''' exists. When one does, it fills in the details, enables Download and shows the window.
    ''' Finished is raised at the end of every check and again after a download ends. cUpdater's
    ''' status messages are shown on the label and passed on through Status. The Downloading flag
    ''' ties the later DownloadedFile event to a click on Download, and any close cancels a download
    ''' that is still running.
    ''' </summary>
    Public Event NewVersionAvailable(ByVal VersionString As String)
    Public Event Status(ByVal Message As String)
    Public Event Finished()
    Public Event InstallFile(ByVal SaveToFolder As String, ByVal UpdateFilename As String)

    Public NoAutoCheck As Boolean

    Private WithEvents cUpdater As New Updater.clsUpdater
    Private lblStatus As New Label With {.Location = New Drawing.Point(12, 12), .Size = New Drawing.Size(456, 36)}
    Private lblLatest As New Label With {.Location = New Drawing.Point(12, 52), .AutoSize = True}
    Private txtDetails As New TextBox With {.Location = New Drawing.Point(12, 76), .Size = New Drawing.Size(456, 150), .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical}
    Private WithEvents cboFrequency As New ComboBox With {.Location = New Drawing.Point(140, 236), .Width = 150, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private WithEvents cmdDownload As New Button With {.Text = "Download", .Location = New Drawing.Point(300, 272), .Enabled = False}
    Private WithEvents cmdClose As New Button With {.Text = "Close", .Location = New Drawing.Point(393, 272)}
    ''' <summary>
    ''' These are set by CheckForUpdate and read when Download is clicked.
    ''' </summary>
    Private VersionLink, UpdateFilename, SaveToFolder As String
    Private Downloading As Boolean

    Public Sub New(ByVal NoAutoCheck As Boolean)
        Me.NoAutoCheck = NoAutoCheck
        Text = "Check for update"
        FormBorderStyle = FormBorderStyle.FixedDialog
        ClientSize = New Drawing.Size(480, 308)
        ' The index of each choice is the UpdateCheckV2Frequency value that DoCheckNow reads.
        cboFrequency.Items.AddRange(New Object() {"Never", "On startup", "Daily", "Weekly", "Monthly"})
        ' The stored value is clamped to 0..4, so an out-of-range setting cannot throw on
        ' SelectedIndex; for example, 7 selects Monthly. Setting the index here already fires
        ' cboFrequency_SelectedIndexChanged, which writes the clamped value back.
        cboFrequency.SelectedIndex = Math.Max(0, Math.Min(4, CInt(modGlobals.cSettings.sGet("UpdateCheckV2Frequency", 0))))
        Controls.Add(New Label With {.Text = "Check for updates", .Location = New Drawing.Point(12, 239), .AutoSize = True})
        Controls.AddRange(New Control() {lblStatus, lblLatest, txtDetails, cboFrequency, cmdDownload, cmdClose})
    End Sub

    Public Function DoCheckNow() As Boolean
        Return cUpdater.DoCheckNow
    End Function

    ''' <summary>
    ''' With SuppressForm the window appears only when a newer version is found.
    ''' </summary>
    Public Sub CheckForUpdate(ByVal SuppressForm As Boolean, ByVal VersionLink As String, ByVal DetailsLink As String, ByVal UpdateFilename As String, ByVal SaveToFolder As String, ByVal CurrentVersion As String, ByVal ProductName As String)
        Me.VersionLink = VersionLink
        Me.UpdateFilename = UpdateFilename
        Me.SaveToFolder = SaveToFolder
        ' The controls are reset first, so a previous check's version and details do not remain
        ' when this check finds nothing or fails.
        cmdDownload.Enabled = False
        lblLatest.Text = ""
        txtDetails.Text = ""
        Try
            ' Exceptions from the check, from reading the details or from handlers of
            ' NewVersionAvailable all end in the status line rather than reaching the caller.
            If cUpdater.NewVersionAvailable(SuppressForm, VersionLink, DetailsLink, UpdateFilename, SaveToFolder, CurrentVersion, ProductName) Then
                cmdDownload.Enabled = True
                txtDetails.Text = cUpdater.ReadVersionInfo(DetailsLink)
                RaiseEvent NewVersionAvailable(cUpdater.NewVersion)
                Show()
            End If
        Catch ex As Exception
            ShowStatus("Update check failed: " & ex.Message)
        End Try
        ' Finished is raised after a success, after a check that finds no update and after a
        ' failure alike, so the caller always learns that the check is over.
        RaiseEvent Finished()
    End Sub

    Private Sub ShowStatus(ByVal Message As String)
        lblStatus.Text = Message
        RaiseEvent Status(Message)
    End Sub

    Private Sub cUpdater_ShowOnStatus(ByVal StatusText As String, ByVal InGreen As Boolean) Handles cUpdater.ShowOnStatus
        ShowStatus(StatusText)
    End Sub

    Private Sub cUpdater_Progress(ByVal Message As String, ByVal IsError As Boolean) Handles cUpdater.Progress
        ShowStatus(Message)
    End Sub

    Private Sub cUpdater_ShowOnLatest(ByVal Message As String) Handles cUpdater.ShowOnLatest
        lblLatest.Text = "Latest version: " & Message
    End Sub

    Private Sub cUpdater_BringFormToFront() Handles cUpdater.BringFormToFront
        Show()
        BringToFront()
    End Sub

    Private Sub cUpdater_DownloadedFile() Handles cUpdater.DownloadedFile
        ' cInternet is shared, so only the download started here counts.
        If Not Downloading Then Exit Sub
        ' The flag is cleared before InstallFile is raised, so a repeated DownloadedFile cannot
        ' start the install twice.
        Downloading = False
        ShowStatus("Downloaded. The new version will be installed when the program closes.")
        RaiseEvent InstallFile(SaveToFolder, UpdateFilename)
        RaiseEvent Finished()
    End Sub

    Private Sub cmdDownload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDownload.Click
        ' Disabled so that a second click cannot start a second download.
        cmdDownload.Enabled = False
        Downloading = True
        ' A relative address in the version file is taken from the folder of the version file.
        cUpdater.StartDownloadAsync(New Uri(New Uri(VersionLink), cUpdater.DownloadURL).ToString, IO.Path.Combine(SaveToFolder, UpdateFilename))
    End Sub

    Private Sub cboFrequency_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboFrequency.SelectedIndexChanged
        ' The setting is saved on every change, including the one the constructor makes.
        modGlobals.cSettings.sSet("UpdateCheckV2Frequency", cboFrequency.SelectedIndex)
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Close()
    End Sub

    Private Sub frmUpdater_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Any close cancels a running download, and that includes a close by the user that only
        ' hides the window.
        If Downloading Then
            Downloading = False
            cUpdater.CancelDownload()
        End If
        ' Only a close by the user becomes Hide, so the same window can be shown again for later
        ' checks.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
    End Sub
End Class
