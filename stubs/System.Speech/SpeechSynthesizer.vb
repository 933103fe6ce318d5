' Stand-in for the .NET speech engine (System.Speech.Synthesis), which Mono lacks. Only the members
' that LibLorbeto's clsTalker calls. Each prompt is handed to espeak-ng (SSML input, the selected
' voice); when SPEECH_OUT_DIR names a folder, each prompt is written there as a numbered WAV file
' instead of being played.
Imports System.Collections.ObjectModel
Imports System.Text.RegularExpressions
Imports System.Threading

Namespace System.Speech.Synthesis

    ''' <summary>
    ''' Imitates the speech engine's asynchronous queue. SpeakAsync queues prompts for one
    ''' background worker, which starts espeak-ng for each prompt, sends it the text, and waits for
    ''' it to exit. Events reach the caller through the creating thread's SynchronizationContext.
    ''' Pause and Resume stop and continue the running process with signals, and cancelling kills
    ''' that process.
    ''' </summary>
    Public Enum SynthesisTextFormat
        Text
        Ssml
    End Enum

    Public Class Prompt
        Friend ReadOnly Body As String
        Friend ReadOnly Format As SynthesisTextFormat

        Public Sub New(ByVal TextToSpeak As String, ByVal Format As SynthesisTextFormat)
            Body = TextToSpeak
            Me.Format = Format
        End Sub
    End Class

    Public Class VoiceInfo
        Public ReadOnly Property Name As String
        Friend ReadOnly File As String

        Friend Sub New(ByVal Name As String, ByVal File As String)
            Me.Name = Name
            Me.File = File
        End Sub
    End Class

    Public Class InstalledVoice
        Public ReadOnly Property VoiceInfo As VoiceInfo

        Friend Sub New(ByVal Info As VoiceInfo)
            VoiceInfo = Info
        End Sub
    End Class

    Public Class SpeakProgressEventArgs
        Inherits EventArgs
        Public ReadOnly Property CharacterPosition As Integer
        Public ReadOnly Property CharacterCount As Integer
        Public ReadOnly Property Text As String

        Friend Sub New(ByVal Position As Integer, ByVal Count As Integer, ByVal Word As String)
            CharacterPosition = Position
            CharacterCount = Count
            Text = Word
        End Sub
    End Class

    Public Class SpeakCompletedEventArgs
        Inherits ComponentModel.AsyncCompletedEventArgs
        Public ReadOnly Property Prompt As Prompt

        Friend Sub New(ByVal Spoken As Prompt, ByVal Cancelled As Boolean, ByVal [Error] As Exception)
            MyBase.New([Error], Cancelled, Nothing)
            Prompt = Spoken
        End Sub
    End Class

    Public Class SpeechSynthesizer
        Implements IDisposable

        Public Event SpeakProgress As EventHandler(Of SpeakProgressEventArgs)
        Public Event SpeakCompleted As EventHandler(Of SpeakCompletedEventArgs)

        Private Shared ReadOnly WavLock As New Object
        Private ReadOnly Context As SynchronizationContext = SynchronizationContext.Current
        Private ReadOnly Pending As New Queue(Of Prompt)
        Private ReadOnly Gate As New Object
        Private Voice As VoiceInfo
        Private Speaking As Process
        Private Paused As Boolean
        Private CancelCurrent As Boolean
        Private Worker As Thread

        Public Function GetInstalledVoices() As ReadOnlyCollection(Of InstalledVoice)
            Dim Voices As New List(Of InstalledVoice)
            Dim Lines() As String = Run("--voices").Split(New Char() {vbLf}, StringSplitOptions.RemoveEmptyEntries)
            For Each Line As String In Lines.Skip(1)
                Dim Columns() As String = Line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                ' Voice names here come from espeak-ng's voice list: the fourth column, with
                ' underscores turned into spaces. The fifth column is later passed to -v. So the
                ' names differ from those the real engine lists.
                If Columns.Length >= 5 Then Voices.Add(New InstalledVoice(New VoiceInfo(Columns(3).Replace("_", " "), Columns(4))))
            Next
            Return Voices.AsReadOnly
        End Function

        Public Sub SelectVoice(ByVal Name As String)
            Dim Found As InstalledVoice = GetInstalledVoices.FirstOrDefault(Function(V) V.VoiceInfo.Name = Name)
            If Found Is Nothing Then Throw New ArgumentException("Cannot set voice. No matching voice is installed or the voice was disabled.")
            Voice = Found.VoiceInfo
        End Sub

        Public Function SpeakAsync(ByVal Prompt As Prompt) As Prompt
            SyncLock Gate
                Pending.Enqueue(Prompt)
                If Worker Is Nothing Then
                    Worker = New Thread(AddressOf SpeakQueue) With {.IsBackground = True}
                    Worker.Start()
                End If
                Monitor.PulseAll(Gate)
            End SyncLock
            Return Prompt
        End Function

        Public Sub SpeakAsyncCancelAll()
            Dim Cancelled As New List(Of Prompt)
            SyncLock Gate
                Cancelled.AddRange(Pending)
                Pending.Clear()
                CancelCurrent = True
                If Speaking IsNot Nothing Then
                    Signal("CONT")
                    Try
                        Speaking.Kill()
                    Catch
                    End Try
                End If
            End SyncLock
            For Each P As Prompt In Cancelled
                Raise(Sub() RaiseEvent SpeakCompleted(Me, New SpeakCompletedEventArgs(P, True, Nothing)))
            Next
        End Sub

        Public Sub Pause()
            SyncLock Gate
                Paused = True
                Signal("STOP")
            End SyncLock
        End Sub

        Public Sub [Resume]()
            SyncLock Gate
                Paused = False
                Signal("CONT")
                Monitor.PulseAll(Gate)
            End SyncLock
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            SpeakAsyncCancelAll()
        End Sub

        Private Sub SpeakQueue()
            Do
                Dim Current As Prompt
                SyncLock Gate
                    While Pending.Count = 0 OrElse Paused
                        Monitor.Wait(Gate)
                    End While
                    Current = Pending.Dequeue
                    CancelCurrent = False
                    Speaking = StartEspeak(Current)
                End SyncLock
                Dim Failure As Exception = Nothing
                Try
                    ' The selected voice rules, as with the real engine: espeak-ng would switch voices on xml:lang.
                    Speaking.StandardInput.Write(If(Current.Format = SynthesisTextFormat.Ssml, Regex.Replace(Current.Body, "\sxml:lang=""[^""]*""", ""), Current.Body))
                    Speaking.StandardInput.Close()
                    Dim Plain As String = If(Current.Format = SynthesisTextFormat.Ssml, Net.WebUtility.HtmlDecode(Regex.Replace(Current.Body, "<[^>]*>", "")), Current.Body)
                    ' Progress for every word is raised as soon as the text has been sent, before
                    ' espeak-ng finishes. The real engine raises it as each word is spoken.
                    For Each Word As Match In Regex.Matches(Plain, "\S+")
                        Dim W As Match = Word
                        Raise(Sub() RaiseEvent SpeakProgress(Me, New SpeakProgressEventArgs(W.Index, W.Length, W.Value)))
                    Next
                    Speaking.WaitForExit()
                Catch ex As Exception
                    Failure = ex
                End Try
                Dim WasCancelled As Boolean
                SyncLock Gate
                    WasCancelled = CancelCurrent
                    Speaking = Nothing
                End SyncLock
                Raise(Sub() RaiseEvent SpeakCompleted(Me, New SpeakCompletedEventArgs(Current, WasCancelled, If(WasCancelled, Nothing, Failure))))
            Loop
        End Sub

        Private Function StartEspeak(ByVal Current As Prompt) As Process
            Dim Args As String = "--stdin"
            If Voice IsNot Nothing Then Args &= " -v " & Voice.File
            If Current.Format = SynthesisTextFormat.Ssml Then Args &= " -m"
            Dim OutDir As String = Environment.GetEnvironmentVariable("SPEECH_OUT_DIR")
            If Not String.IsNullOrEmpty(OutDir) Then
                SyncLock WavLock
                    IO.Directory.CreateDirectory(OutDir)
                    Dim WavFile As String = IO.Path.Combine(OutDir, "speech" & (IO.Directory.GetFiles(OutDir, "speech*.wav").Length + 1).ToString("0000") & ".wav")
                    ' Made now, so that the next prompt takes the next number.
                    IO.File.WriteAllBytes(WavFile, New Byte() {})
                    Args &= " -w """ & WavFile & """"
                End SyncLock
            End If
            Return Process.Start(New ProcessStartInfo("espeak-ng", Args) With {.UseShellExecute = False, .RedirectStandardInput = True})
        End Function

        Private Sub Signal(ByVal Name As String)
            If Speaking Is Nothing OrElse Speaking.HasExited Then Exit Sub
            Try
                Process.Start(New ProcessStartInfo("kill", "-" & Name & " " & Speaking.Id) With {.UseShellExecute = False, .RedirectStandardError = True}).WaitForExit()
            Catch
            End Try
        End Sub

        Private Function Run(ByVal Args As String) As String
            Dim Info As New ProcessStartInfo("espeak-ng", Args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
            Using P As Process = Process.Start(Info)
                Run = P.StandardOutput.ReadToEnd
                P.WaitForExit()
            End Using
        End Function

        ''' <summary>
        ''' Events reach the thread that made the synthesizer, as with the real engine.
        ''' </summary>
        Private Sub Raise(ByVal RaiseIt As Action)
            If Context Is Nothing Then RaiseIt() Else Context.Post(Sub(S) RaiseIt(), Nothing)
        End Sub
    End Class
End Namespace
