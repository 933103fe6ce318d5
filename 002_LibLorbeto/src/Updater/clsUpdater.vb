Imports LibLorbeto.Globals
Imports LibLorbeto.Compat

Namespace Updater
''' <summary>
''' Checks a remote version file against the running version, decides from stored settings whether a
''' check is due, and starts downloads through the shared modGlobals.cInternet object, re-raising
''' that object's progress as its own events.
''' </summary>
Public Class clsUpdater

    ''' <summary>
    ''' Raised with check-progress messages and with the update notes from the version file; IsError
    ''' is True only for failed checks or unreadable files.
    ''' </summary>
    Public Event Progress(ByVal Message As String, ByVal IsError As Boolean)
    Public Event DownloadedFile()
    ''' <summary>
    ''' The Boolean is True for the busy and errored internet states, for the cancelled-download
    ''' message and for the "is available" message, and False otherwise.
    ''' </summary>
    Public Event ShowOnStatus(ByVal StatusText As String, ByVal InGreen As Boolean)
    Public Event BringFormToFront()
    Public Event ShowOnLatest(ByVal Message As String)

    ''' <summary>
    ''' Set by CancelDownload and reset by StartDownloadAsync; it is read when the internet object
    ''' reports Finished, to choose between erasing the file and raising DownloadedFile.
    ''' </summary>
    Private Cancel As Boolean
    ''' <summary>
    ''' Destination path of the download started last, kept so a cancelled download's file can be
    ''' erased.
    ''' </summary>
    Private strCurrentFile As String

    Private mvarUpdateFileURL As String
    Private mvarDownloadURL As String
    ''' <summary>
    ''' Stays empty until NewVersionAvailable parses a version file that yields a download URL, so
    ''' callers can treat "" as "no version known".
    ''' </summary>
    Private mvarNewVersion As String = ""

    Public Sub New()
        Try
            ' Any exception from subscribing is swallowed, so the object still constructs, but
            ' then it never raises ShowOnStatus or DownloadedFile from internet activity.
            AddHandler modGlobals.cInternet.Progress, AddressOf cInternet_Progress
        Catch
            'for universal apps
        End Try
    End Sub

    ''' <summary>
    ''' Translates the shared internet object's states into this class's status events; the Starting
    ''' state and unknown states raise nothing.
    ''' </summary>
    Private Sub cInternet_Progress(ByVal Msg As String, ByVal State As InternetState)

        Select Case State

            Case InternetState.Ready
                RaiseEvent ShowOnStatus(Msg, False)

            Case InternetState.Busy
                RaiseEvent ShowOnStatus(Msg, True)

            Case InternetState.Errored
                RaiseEvent ShowOnStatus(Msg, True)

            Case InternetState.Starting

            Case InternetState.Progress
                RaiseEvent ShowOnStatus(Msg, False)

            ' A completed download and a cancelled one both arrive as Finished, so the Cancel flag
            ' is the only thing telling them apart.
            Case InternetState.Finished
                If Cancel Then
                    modGlobals.cFile.EraseFile(strCurrentFile)
                    RaiseEvent ShowOnStatus("Download cancelled", True)
                Else
                    RaiseEvent DownloadedFile()
                End If

            Case Else

        End Select

    End Sub

    Public ReadOnly Property NewVersion() As String
        Get
            Return mvarNewVersion
        End Get
    End Property

    Public ReadOnly Property DownloadURL() As String
        Get
            Return mvarDownloadURL
        End Get
    End Property

    ''' <summary>
    ''' Only stops the shared transfer and sets the flag; the partial file is erased later, when the
    ''' Finished state comes through cInternet_Progress.
    ''' </summary>
    Public Sub CancelDownload()
        modGlobals.cInternet.Cancel()
        Cancel = True
    End Sub

    ''' <summary>
    ''' Splits on dots and needs at least four parts, which Val turns into numbers, so "1.1.3.9.g"
    ''' gives 1, 1, 3, 9 and "g". With "1.2.3" it returns False and leaves every ByRef argument
    ''' untouched, and with exactly four parts RevLetter keeps its incoming value, which is why
    ''' callers set it to "" first. Parts after the fifth are ignored, and errors are logged and
    ''' give False.
    ''' </summary>
    Public Function ExtractVersionFromAppVer(ByVal DataString As String, ByRef NewMajor As Integer, ByRef NewMajorRevision As Integer, _
                                     ByRef NewMinor As Integer, ByRef NewMinorRevision As Integer, _
                                     ByRef RevLetter As String) As Boolean

        ' Takes a string like 1.1.3.9.g and extracts the version numbers and letters into seperate variables

        Dim strData() As String
        Dim bResult As Boolean

        bResult = False

        Try
            strData = CompatStd.Split(DataString, ".", False)
            If strData.Length > 3 Then
                bResult = True
                NewMajor = CInt(CompatStd.Val(strData(0)))
                NewMajorRevision = CInt(CompatStd.Val(strData(1)))
                NewMinor = CInt(CompatStd.Val(strData(2)))
                NewMinorRevision = CInt(CompatStd.Val(strData(3)))

                If strData.Length > 4 Then
                    RevLetter = strData(4)
                End If
            End If

        Catch ex As Exception
            modGlobals.cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())

        End Try

        ExtractVersionFromAppVer = bResult

    End Function

    ''' <summary>
    ''' Downloads the text at DetailsURL and returns it with normalised line breaks, or a readable
    ''' failure message (not an exception) when the response looks like an HTML 404 page; other
    ''' errors are rethrown to the caller.
    ''' </summary>
    Public Function ReadVersionInfo(ByVal DetailsURL As String) As String
        Dim strVersionData As String

        Try

            strVersionData = modGlobals.cInternet.DownloadToString(DetailsURL)

            ' Instr is 1-based and returns 0 when the text is absent, so both words must appear,
            ' in any case, for the response to count as an error page.
            If CompatStd.Instr(1, strVersionData, "404", CompatStd.CompareMethod.Text) > 0 And CompatStd.Instr(1, strVersionData, "html", CompatStd.CompareMethod.Text) > 0 Then
                'Aug 2013: Not sure what version this "404" bit would apply to (v2 or v3?)
                ReadVersionInfo = "Unable to read data from server. Please check your internet & firewall settings and try again. (This program needs to access the internet on Port 80 to check for updates.)"
                Exit Function
            End If

            ' CRLF is folded to CR first so it does not become two breaks; after LF also becomes
            ' CR, every CR turns into CRLF, so "a<LF>b<CRLF>c" ends as "a<CRLF>b<CRLF>c".
            strVersionData = CompatStd.Replace(strVersionData, modCompatGlobals.vbCrLf, modCompatGlobals.vbCr)
            strVersionData = CompatStd.Replace(strVersionData, modCompatGlobals.vbLf, modCompatGlobals.vbCr)
            ReadVersionInfo = CompatStd.Replace(strVersionData, modCompatGlobals.vbCr, modCompatGlobals.vbCrLf)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Decides from the stored frequency (0 never, 1 on startup, 2 daily, 3 weekly, 4 monthly) and
    ''' the last-check date whether NewVersionAvailable should run now. A missing last-check date
    ''' defaults to 2000-01-01, so the time-based modes check at once, and any error is logged and
    ''' gives False.
    ''' </summary>
    Public Function DoCheckNow() As Boolean
        Dim intFrequency As Integer
        Dim dtLast As Date

        Try
            intFrequency = modGlobals.cSettings.sGet("UpdateCheckV2Frequency", 0)
            dtLast = modGlobals.cSettings.sGet("UpdateCheckV2Last", New Date(2000, 1, 1))
            ' Dropping the time of day makes every comparison below count whole calendar days.
            dtLast = dtLast.Date

            modGlobals.cLog.AddAction("Update Frequency value: " & intFrequency & " (UpdateCheckV2Frequency)")
            modGlobals.cLog.AddAction("Last checked for update: " & CompatStd.Format(dtLast, "yyyy-MM-dd") & " (UpdateCheckV2Last)")

            'Assume nothing
            DoCheckNow = False

            Select Case intFrequency

                Case 0
                    modGlobals.cLog.AddAction("Update frequency = Never")
                    DoCheckNow = False

                Case 1
                    modGlobals.cLog.AddAction("Update frequency = On Startup")
                    'Do the check now, always
                    DoCheckNow = True

                Case 2

                    modGlobals.cLog.AddAction("Update frequency = Daily")
                    'Do a check each day - simply check the last time a check was run was at least 1 whole day ago
                    Dim dtCurr = CompatStd.Now.Date
                    Dim dtDayAgo = dtCurr.AddDays(-1)
                    ' On day D, a last check on day D-1 or earlier gives True and a check earlier
                    ' on day D gives False, so at most one check runs per calendar day.
                    If dtDayAgo.Date >= dtLast.Date Then
                        DoCheckNow = True
                    Else
                        modGlobals.cLog.AddAction("Not checking for update: " & dtDayAgo & " < " & dtLast.Date)
                    End If

                Case 3
                    modGlobals.cLog.AddAction("Update frequency = Weekly")

                    'Do a check each week - simply check the last time a check was run was at least 7 days ago
                    Dim dtCurr = CompatStd.Now.Date
                    Dim dtWeekAgo = dtCurr.AddDays(-7)
                    ' A last check exactly seven days back (D-7) passes, and one six days back
                    ' does not.
                    If dtLast.Date <= dtWeekAgo.Date Then
                        DoCheckNow = True
                    Else
                        modGlobals.cLog.AddAction("Not checking for update: " & dtLast & " is not <= " & dtWeekAgo)
                    End If

                Case 4
                    modGlobals.cLog.AddAction("Update frequency = Monthly")

                    'Month is different length?? Must use alternative method to "weekly"...
                    Dim dtCurr = CompatStd.Now.Date
                    ' AddMonths keeps the day number where it can and otherwise clamps it to the
                    ' month's last day, so from the 31st it lands on the 30th of a 30-day month.
                    Dim dtMonthAgo = dtCurr.AddMonths(-1)
                    If dtLast.Date <= dtMonthAgo.Date Then
                        DoCheckNow = True
                    Else
                        modGlobals.cLog.AddAction("Not checking for update: " & dtLast & " is not <= " & dtMonthAgo)
                    End If

                ' Negative values and values above 4 also fall here.
                Case Else
                    modGlobals.cLog.AddAction("Update frequency = Unknown (No update check)")
                    'Don't do the check now
                    DoCheckNow = False

            End Select

            If DoCheckNow Then
                modGlobals.cLog.AddAction("Check for update enabled now")
            End If

        Catch ex As Exception
            modGlobals.cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Reads the update file at UpdateURL, stores the advertised version and download URL in
    ''' NewVersion and DownloadURL, and returns True only when that version is newer than
    ''' CurrentVersion. The last-check date used by DoCheckNow is saved only after a download URL
    ''' has been parsed, and errors are logged and rethrown. UpdateFilename and SaveToFolder are
    ''' only logged.
    ''' </summary>
    Public Function NewVersionAvailable(ByVal SuppressForm As Boolean, ByVal UpdateURL As String, ByVal DetailsURL As String, ByVal UpdateFilename As String, ByVal SaveToFolder As String, ByVal CurrentVersion As String, ByVal CurrentAppName As String) As Boolean

        Dim bUpdateAvailable As Boolean
        Dim AppMajor As Integer
        Dim AppMajorRevision As Integer
        Dim AppMinor As Integer
        Dim AppMinorRevision As Integer
        Dim AppLetter As String
        Dim myData As String
        Dim strProgURL As String
        Dim WebMajor As Integer
        Dim WebMajorRevision As Integer
        Dim WebMinor As Integer
        Dim WebMinorRevision As Integer
        Dim WebLetter As String

        Try

            modGlobals.cLog.AddAction("Checking for update at " & UpdateURL)
            modGlobals.cLog.AddAction("Checking for details at " & DetailsURL)
            modGlobals.cLog.AddAction("Download package would be " & UpdateFilename)
            modGlobals.cLog.AddAction("Download path would be " & SaveToFolder)

            ' Extract the version
            AppLetter = ""
            ExtractVersionFromAppVer(CurrentVersion, AppMajor, AppMajorRevision, AppMinor, AppMinorRevision, AppLetter)

            If Not SuppressForm Then
                RaiseEvent BringFormToFront()
            End If

            strProgURL = ""
            ' Stops any transfer already running on the shared internet object before reusing it
            ' for the version file.
            modGlobals.cInternet.Cancel()

            mvarUpdateFileURL = UpdateURL
            mvarNewVersion = ""

            WebLetter = ""
            RaiseEvent Progress(modGlobals.cLang.GetTranslation("Checking for update"), False)
            myData = modGlobals.cInternet.DownloadToString(mvarUpdateFileURL)
            ' An empty reply or any reply containing an HTML tag is treated as a failed check, and
            ' in that case NewVersion stays "".
            If CompatStd.Trim(myData) = "" Or CompatStd.Instr(1, myData, "<HTML", CompatStd.CompareMethod.Text) <> 0 Then
                modGlobals.cLog.AddAction("Could not retrieve information from the update server.")
                modGlobals.cLog.AddAction("Please visit www.updates.example to see if an update is available.")
                RaiseEvent Progress("Update check failed. Visit www.updates.example to update this program manually.", True)
            Else
                RaiseEvent Progress("Data retrieved", False)
                modGlobals.cLog.AddAction("Data retrieved From update server")

                'Get version details from web file
                ExtractVersionFromWebFile(myData, WebMajor, WebMajorRevision, WebMinor, WebMinorRevision, WebLetter, strProgURL)

                ' Failure is judged by the empty URL rather than by the parser's Boolean, since
                ' strProgURL was preset to "" and only a successful read of the second line fills
                ' it.
                If strProgURL = "" Then
                    RaiseEvent Progress("Could Not read update status from file", True)
                Else
                    mvarNewVersion = WebMajor & "." & WebMajorRevision & "." & WebMinor & "." & WebMinorRevision & WebLetter
                    modGlobals.cLog.AddAction("Available version: " & mvarNewVersion)
                    modGlobals.cLog.AddAction("User has: " & CurrentVersion)

                    '1.2.3.5 vs 1.2.3.5
                    bUpdateAvailable = False
                    If WebMajor > AppMajor Then bUpdateAvailable = True
                    If WebMajor >= AppMajor And WebMajorRevision > AppMajorRevision Then bUpdateAvailable = True
                    If WebMajor >= AppMajor And WebMajorRevision >= AppMajorRevision And WebMinor > AppMinor Then bUpdateAvailable = True
                    If WebMajor >= AppMajor And WebMajorRevision >= AppMajorRevision And WebMinor >= AppMinor And WebMinorRevision > AppMinorRevision Then bUpdateAvailable = True
                    If WebMajor >= AppMajor And WebMajorRevision >= AppMajorRevision And WebMinor >= AppMinor And WebMinorRevision >= AppMinorRevision And WebLetter > AppLetter Then bUpdateAvailable = True

                    mvarDownloadURL = strProgURL
                    RaiseEvent ShowOnLatest(Me.NewVersion.ToUpper)

                    'Update web last check time (this was done in v2 only in CodeVB.frmMain.frmMain_Load but it only checked once per day and is now in class)
                    modGlobals.cSettings.sSet("UpdateCheckV2Last", CompatStd.Now.Date)

                    If bUpdateAvailable Then

                        RaiseEvent ShowOnStatus("Version " & Me.NewVersion.ToUpper & " Is available!", True)
                        modGlobals.cLog.AddAction("Version " & Me.NewVersion.ToUpper & " Is available!")
                        NewVersionAvailable = True
                    Else
                        RaiseEvent ShowOnStatus("Latest available version is " & Me.NewVersion.ToUpper, False)
                        modGlobals.cLog.AddAction("Latest available version is " & Me.NewVersion.ToUpper)
                    End If
                End If
            End If

        Catch ex As Exception
            modGlobals.cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            NewVersionAvailable = False
            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' The text is split into at most three parts: line one holds the version, line two the
    ''' download URL, and the rest (update notes, line breaks kept) is raised through Progress. With
    ''' one line, reading the URL throws, which is logged and gives False, leaving ProgURL as it
    ''' came in.
    ''' </summary>
    Public Function ExtractVersionFromWebFile(ByVal DataString As String, ByRef NewMajor As Integer, ByRef NewMajorRevision As Integer, _
                                     ByRef NewMinor As Integer, ByRef NewMinorRevision As Integer, _
                                     ByRef RevLetter As String, ByRef ProgURL As String) As Boolean

        Dim strData() As String
        Try

            strData = CompatStd.Split(DataString, modCompatGlobals.vbLf, 3)

            If strData.Length < 1 Then
                ExtractVersionFromWebFile = False
                NewMajor = 0
                NewMajorRevision = 0
                NewMinor = 0
                NewMinorRevision = 0
                RevLetter = ""
                ProgURL = ""
                Exit Function
            End If

            'Version required
            strData(0) = CompatStd.Replace(strData(0), modCompatGlobals.vbCr, "")
            ExtractVersionFromWebFile = ExtractVersionFromAppVer(strData(0), NewMajor, NewMajorRevision, NewMinor, NewMinorRevision, RevLetter)

            'Url to download
            ProgURL = CompatStd.Replace(strData(1), modCompatGlobals.vbCr, "")
            ProgURL = CompatStd.Replace(ProgURL, "@@@", CStr(NewMajor) & CStr(NewMajorRevision) & CStr(NewMinor) & CStr(NewMinorRevision) & RevLetter)

            If strData.Length > 2 Then
                'Update notes optional
                Dim strUpdateNotes As String = strData(2)
                ' Same line-break normalisation as ReadVersionInfo, so the notes reach the event
                ' with CRLF breaks only.
                strUpdateNotes = CompatStd.Replace(strUpdateNotes, modCompatGlobals.vbCrLf, modCompatGlobals.vbCr)
                strUpdateNotes = CompatStd.Replace(strUpdateNotes, modCompatGlobals.vbLf, modCompatGlobals.vbCr)
                strUpdateNotes = CompatStd.Replace(strUpdateNotes, modCompatGlobals.vbCr, modCompatGlobals.vbCrLf)
                RaiseEvent Progress(strUpdateNotes, False)
            End If

            ExtractVersionFromWebFile = True

        Catch ex As Exception
            modGlobals.cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            ExtractVersionFromWebFile = False

        End Try

    End Function

    ''' <summary>
    ''' Clears the cancel flag and records the destination before starting, because the Finished
    ''' handler uses both. Completion is reported only through cInternet_Progress, and errors raised
    ''' while starting are rethrown.
    ''' </summary>
    Public Sub StartDownloadAsync(ByVal DownloadURL As String, ByVal DestFile As String)
        modGlobals.cLog.AddAction("Trying to download " & DownloadURL)

        Try
            Cancel = False
            strCurrentFile = DestFile
            modGlobals.cInternet.DownloadFileAsync(DownloadURL, DestFile)

        Catch ex As Exception
            Throw ex

        End Try

    End Sub

End Class
End Namespace
