Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program's windows on one UI thread with its own message loop, as the program does,
''' and serves stubs/www through python3's http.server on 127.0.0.1.
''' </summary>
Friend Module Harness
    Private Host As Form
    Private Server As Process
    Private ServerAddress As String

    ''' <summary>
    ''' Runs Action on the UI thread and returns its result; exceptions reach the caller.
    ''' </summary>
    Function OnUI(Of T)(ByVal Action As Func(Of T)) As T
        SyncLock GetType(Harness)
            If Host Is Nothing Then
                Dim Ready As New ManualResetEvent(False)
                Dim UIThread As New Thread(Sub()
                                               Host = New Form
                                               Dim Handle = Host.Handle
                                               Ready.Set()
                                               Application.Run()
                                           End Sub) With {.IsBackground = True}
                UIThread.SetApartmentState(ApartmentState.STA)
                UIThread.Start()
                Ready.WaitOne()
            End If
        End SyncLock
        Return DirectCast(Host.Invoke(Action), T)
    End Function

    Sub OnUI(ByVal Action As Action)
        OnUI(Function()
                 Action()
                 Return True
             End Function)
    End Sub

    ''' <summary>
    ''' Starts Action on the UI thread without waiting, for a window that shows a modal dialog.
    ''' </summary>
    Sub PostToUI(ByVal Action As Action)
        OnUI(Sub() Host.BeginInvoke(Action))
    End Sub

    ''' <summary>
    ''' Polls Condition on the UI thread until it holds or Seconds pass.
    ''' </summary>
    Function WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Integer = 20) As Boolean
        Dim Until As Date = Date.Now.AddSeconds(Seconds)
        Do
            If OnUI(Condition) Then Return True
            Thread.Sleep(100)
        Loop While Date.Now < Until
        Return False
    End Function

    ''' <summary>
    ''' A fresh folder for the speech stand-in's WAV files.
    ''' </summary>
    Function NewSpeechFolder() As String
        Dim Folder As String = Path.Combine(Path.GetTempPath, "yRead3Speech" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder)
        Environment.SetEnvironmentVariable("SPEECH_OUT_DIR", Folder)
        Return Folder
    End Function

    Function WavFiles(ByVal Folder As String) As String()
        Return Directory.GetFiles(Folder, "speech*.wav").OrderBy(Function(F) F).ToArray
    End Function

    ''' <summary>
    ''' The address of the stand-in web server over stubs/www, started on first use.
    ''' </summary>
    Function WebServer() As String
        SyncLock GetType(Harness)
            If Server Is Nothing Then
                Dim Port As Integer = New Random().Next(20000, 60000)
                Server = Process.Start(New ProcessStartInfo("python3", "-m http.server --bind 127.0.0.1 " & Port) With {
                    .WorkingDirectory = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "www"), .UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True})
                AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() Server.Kill()
                ServerAddress = "http://127.0.0.1:" & Port & "/"
                Dim Until As Date = Date.Now.AddSeconds(10)
                Do Until New LibLorbeto.clsInternet().DownloadToString(ServerAddress & "yRead3Version.txt") <> "" OrElse Date.Now > Until
                    Thread.Sleep(200)
                Loop
            End If
        End SyncLock
        Return ServerAddress
    End Function

    ''' <summary>
    ''' Lines the desktop opener's stand-in (stubs/bin/xdg-open) recorded.
    ''' </summary>
    Function Opened() As String
        Dim Log As String = Environment.GetEnvironmentVariable("XDG_OPEN_LOG")
        Return If(File.Exists(Log), File.ReadAllText(Log), "")
    End Function

    Function TempFile(ByVal Name As String, ByVal Contents As String) As String
        Dim Folder As String = Path.Combine(Path.GetTempPath, "yRead3Files" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder)
        File.WriteAllText(Path.Combine(Folder, Name), Contents)
        Return Path.Combine(Folder, Name)
    End Function
End Module
