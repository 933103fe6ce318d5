Imports LibLorbeto.SJSpeech

''' <summary>
''' clsTalker on the speech stand-in, made on the UI thread as the program makes it.
''' </summary>
Public Class SpeechTests
    ''' <summary>
    ''' Counts SpeakCompleted events with Interlocked, so an increment raised from another thread is
    ''' not lost.
    ''' </summary>
    Private Completed As Integer

    Private Function NewTalker() As clsTalker
        ' The talker is made on the UI thread, so its events and timers belong to that thread.
        Dim Talker As clsTalker = OnUI(Function() New clsTalker)
        AddHandler Talker.SpeakCompleted, Sub() Threading.Interlocked.Increment(Completed)
        Return Talker
    End Function

    <Fact>
    Public Sub QueuedSentencesAreSpokenInOrderThenCompleted()
        Dim Speech As String = NewSpeechFolder()
        Dim Talker As clsTalker = NewTalker()
        OnUI(Sub()
                 Talker.AddSentence("Hi.")
                 Talker.AddSentence("This second sentence is a good deal longer than the first one.")
                 Talker.Start()
             End Sub)
        Assert.True(WaitFor(Function() Completed = 1))
        Dim Wavs() As String = WavFiles(Speech)
        Assert.Equal(2, Wavs.Length)
        ' The short sentence gives the smaller file, so the queue is spoken in the order it was
        ' filled.
        Assert.True(New FileInfo(Wavs(0)).Length < New FileInfo(Wavs(1)).Length)
        ' Starting again with an empty queue must write no file and raise no second completion,
        ' checked after half a second.
        OnUI(Sub() Talker.Start())
        Threading.Thread.Sleep(500)
        Assert.Equal(2, WavFiles(Speech).Length)
        Assert.Equal(1, Completed)
    End Sub

    <Fact>
    Public Sub StoppingEndsSpeechWithoutCompletion()
        Dim Speech As String = NewSpeechFolder()
        Dim Talker As clsTalker = NewTalker()
        OnUI(Sub()
                 For I As Integer = 1 To 30
                     Talker.AddSentence("Sentence number " & I & " of a long queue.")
                 Next
                 Talker.Start()
             End Sub)
        ' Stops only after the first sentence has produced a file, so speech was under way.
        Assert.True(WaitFor(Function() WavFiles(Speech).Length >= 1))
        OnUI(Sub() Talker.StopSpeaking())
        Dim Spoken As Integer = WavFiles(Speech).Length
        Threading.Thread.Sleep(1500)
        ' No file appears during the next 1.5 seconds after the stop, fewer than all 30 sentences
        ' were spoken and SpeakCompleted never fired.
        Assert.Equal(Spoken, WavFiles(Speech).Length)
        Assert.True(Spoken < 30)
        Assert.Equal(0, Completed)
    End Sub

    <Fact>
    Public Sub VoiceAndPitchReachTheEngine()
        Dim Speech As String = NewSpeechFolder()
        Dim Talker As clsTalker = NewTalker()
        ' Waits until the Count-th file exists and is not empty, then pauses 300 ms so the file is
        ' complete before the next call.
        Dim SayHello = Sub(Count As Integer)
                           OnUI(Sub() Talker.Say("Hello there."))
                           Assert.True(WaitFor(Function() WavFiles(Speech).Length = Count AndAlso New FileInfo(WavFiles(Speech).Last).Length > 0))
                           Threading.Thread.Sleep(300)
                       End Sub
        SayHello(1)
        OnUI(Sub() Talker.SelectVoice("English (America)"))
        SayHello(2)
        OnUI(Sub() Talker.ChangePitch(10))
        SayHello(3)
        OnUI(Sub() Talker.ChangePitch(100))
        SayHello(4)
        Dim Wavs As Byte()() = WavFiles(Speech).Select(Function(F) File.ReadAllBytes(F)).ToArray
        ' The new voice changes the output, and pitch 10 changes it again.
        Assert.NotEqual(Wavs(0), Wavs(1))
        Assert.NotEqual(Wavs(1), Wavs(2))
        ' Pitch 100 is expected to give bytes identical to pitch 10.
        Assert.Equal(Wavs(2), Wavs(3))
        ' An unknown voice name throws ArgumentException, called here off the UI thread.
        Assert.Throws(Of ArgumentException)(Sub() Talker.SelectVoice("No such voice"))
        ' Say never raises SpeakCompleted.
        Assert.Equal(0, Completed)
    End Sub
End Class
