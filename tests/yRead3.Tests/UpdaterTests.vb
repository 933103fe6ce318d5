Imports LibLorbeto
Imports LibLorbeto.Globals

''' <summary>
''' frmUpdater and clsUpdater against the update site's stand-in.
''' </summary>
Public Class UpdaterTests
    ''' <summary>
    ''' These record what frmUpdater reports through its events, for the asserts.
    ''' </summary>
    Private Found As New List(Of String)
    Private Statuses As New List(Of String)
    Private Installs As Integer

    Private Function NewUpdater() As frmUpdater
        Dim Updater As frmUpdater = OnUI(Function() New frmUpdater(False))
        AddHandler Updater.NewVersionAvailable, Sub(Version) Found.Add(Version)
        AddHandler Updater.Status, Sub(Message) Statuses.Add(Message)
        AddHandler Updater.InstallFile, Sub(Folder, Name) Installs += 1
        Return Updater
    End Function

    Private Sub Check(ByVal Updater As frmUpdater, ByVal Beta As Boolean, ByVal CurrentVersion As String)
        ' Builds the links through cWWW, so the UpdateSite setting decides which server is asked.
        OnUI(Sub() Updater.CheckForUpdate(True, cWWW.GenVersionLink("yRead3", Beta), cWWW.GenDetailsLink("yRead3", Beta), "Upd.exe", Path.GetTempPath, CurrentVersion, "yRead3"))
    End Sub

    <Fact>
    Public Sub OnlyANewerVersionIsAnnouncedAndShown()
        cSettings.sSet("UpdateSite", WebServer())
        Dim Updater As frmUpdater = NewUpdater()
        ' The current version equals the latest release, so nothing is announced, the form stays
        ' hidden and the status names the latest version.
        Check(Updater, False, "3.1.0.0")
        Assert.Empty(Found)
        Assert.False(OnUI(Function() Updater.Visible))
        Assert.Contains("Latest available version is 3.1.0.0", Statuses)

        Check(Updater, True, "3.1.0.0")
        Assert.Equal({"3.2.0.0"}, Found)
        Assert.True(OnUI(Function() Updater.Visible))
        Assert.Contains("3.2.0.0 beta", OnUI(Function() Updater.Controls.OfType(Of TextBox).Single.Text))
        Assert.Equal(0, Installs)
        OnUI(Sub() Updater.Close())
    End Sub

    <Fact>
    Public Sub AServerThatDoesNotAnswerGivesAnErrorStatus()
        ' No update server answers at this address.
        cSettings.sSet("UpdateSite", "http://127.0.0.1:9/")
        Dim Updater As frmUpdater = NewUpdater()
        Check(Updater, False, "3.0.0.0")
        Assert.Empty(Found)
        ' The failure becomes a status message only, with no announcement and a hidden form.
        Assert.Contains("Update check failed. Visit www.updates.example to update this program manually.", Statuses)
        Assert.False(OnUI(Function() Updater.Visible))
    End Sub

    <Fact>
    Public Sub TheScheduleFollowsFrequencyAndLastCheck()
        Dim Updater As New Updater.clsUpdater
        cSettings.sSet("UpdateCheckV2Frequency", 0)
        ' Frequency 0 gives no check and frequency 1 gives a check.
        Assert.False(Updater.DoCheckNow)
        cSettings.sSet("UpdateCheckV2Frequency", 1)
        Assert.True(Updater.DoCheckNow)
        cSettings.sSet("UpdateCheckV2Frequency", 2)
        cSettings.sSet("UpdateCheckV2Last", Date.Now.AddDays(-2))
        ' With the last check two days back, frequency 2 checks and frequency 3 does not.
        Assert.True(Updater.DoCheckNow)
        cSettings.sSet("UpdateCheckV2Frequency", 3)
        Assert.False(Updater.DoCheckNow)

        ' A check counts as the last check, whether it finds a newer version or not.
        cSettings.sSet("UpdateCheckV2Frequency", 2)
        cSettings.sSet("UpdateSite", WebServer())
        Assert.False(Updater.NewVersionAvailable(True, cWWW.GenVersionLink("yRead3", False), cWWW.GenDetailsLink("yRead3", False), "Upd.exe", Path.GetTempPath, "3.1.0.0", "yRead3"))
        Assert.False(Updater.DoCheckNow)
        cSettings.sSet("UpdateCheckV2Last", Date.Now.AddDays(-2))
        ' An older current version makes this return True, and again the check time is recorded.
        Assert.True(Updater.NewVersionAvailable(True, cWWW.GenVersionLink("yRead3", False), cWWW.GenDetailsLink("yRead3", False), "Upd.exe", Path.GetTempPath, "3.0.0.0", "yRead3"))
        Assert.False(Updater.DoCheckNow)
        ' Deletes both schedule settings so that other tests start without them.
        cSettings.DeleteSettingByName("UpdateCheckV2Frequency")
        cSettings.DeleteSettingByName("UpdateCheckV2Last")
    End Sub
End Class
