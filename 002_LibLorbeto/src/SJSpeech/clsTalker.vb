Imports System.Speech.Synthesis

Namespace SJSpeech
    ''' <summary>
    ''' Reads text aloud through the .NET speech engine. Sentences are queued with AddSentence and
    ''' spoken one after another by Start; SpeakCompleted is raised when the last of them has been
    ''' spoken, and not for speech that was stopped.
    ''' </summary>
    Public Class clsTalker
        ''' <summary>
        ''' Start hands each queued sentence to SpeakAsync and keeps only the prompt of the last one
        ''' in LastQueued. Synth_SpeakCompleted raises SpeakCompleted only when that exact prompt
        ''' ends without being cancelled, so earlier sentences, Say and stopped speech raise
        ''' nothing. Pitch is stored here and written into each prompt as SSML when the prompt is
        ''' made, so ChangePitch affects only prompts made after the call. Paused follows the
        ''' engine's state so that StopSpeaking can resume it.
        ''' </summary>
        Public Const MinPitch As Short = -10
        Public Const MaxPitch As Short = 10

        Public Event SpeakCompleted()
        Public Event SpeakingWord(ByVal pos As Integer, ByVal Length As Integer, ByVal Word As String)

        Private WithEvents Synth As SpeechSynthesizer
        Private ReadOnly Queue As New List(Of String)
        Private LastQueued As Prompt
        Private Pitch As Short
        Private Paused As Boolean

        Public Sub New()
            Synth = New SpeechSynthesizer
        End Sub

        Public Sub AddSentence(ByVal Sentence As String)
            Queue.Add(Sentence)
        End Sub

        Public Sub Start()
            For Each Sentence As String In Queue
                ' Only the final sentence's prompt is kept; with an empty queue LastQueued keeps
                ' its old value.
                LastQueued = Synth.SpeakAsync(MakePrompt(Sentence))
            Next
            ' The queue is emptied once it has been handed over, so a second Start with no new
            ' sentences speaks nothing.
            Queue.Clear()
        End Sub

        Public Sub Say(ByVal Text As String)
            ' Say bypasses both the queue and LastQueued, so it never raises SpeakCompleted.
            Synth.SpeakAsync(MakePrompt(Text))
        End Sub

        Public Sub Clear()
            Queue.Clear()
        End Sub

        Public Sub StopSpeaking()
            ' LastQueued is cleared before the cancel, so none of the cancelled prompts can match
            ' in Synth_SpeakCompleted.
            LastQueued = Nothing
            Synth.SpeakAsyncCancelAll()
            ' A paused engine is resumed after the cancel, so that later speech is not held in the
            ' pause.
            If Paused Then Cont()
        End Sub

        Public Sub Pause()
            Paused = True
            Synth.Pause()
        End Sub

        Public Sub Cont()
            Paused = False
            Synth.Resume()
        End Sub

        Public Sub SelectVoice(ByVal VoiceName As String)
            Synth.SelectVoice(VoiceName)
        End Sub

        Public Sub ChangePitch(ByVal NewPitch As Short)
            ' The value is clamped to -10..10; for example, 14 becomes 10 and -12 becomes -10.
            Pitch = Math.Max(MinPitch, Math.Min(MaxPitch, NewPitch))
        End Sub

        ''' <summary>
        ''' Each pitch step moves the voice by 5 percent.
        ''' </summary>
        Private Function MakePrompt(ByVal Text As String) As Prompt
            ' Pitch times 5 is written with a sign: pitch 3 gives "+15%", -2 gives "-10%", and 0
            ' falls to the third format section, "+0%". SecurityElement.Escape turns characters
            ' such as < and & into entities, so the text cannot break the SSML.
            Return New Prompt("<speak version=""1.0"" xmlns=""http://www.w3.org/2001/10/synthesis"" xml:lang=""en-US"">" &
                              "<prosody pitch=""" & (Pitch * 5).ToString("+0;-0;+0") & "%"">" & Security.SecurityElement.Escape(Text) &
                              "</prosody></speak>", SynthesisTextFormat.Ssml)
        End Function

        Private Sub Synth_SpeakCompleted(ByVal sender As Object, ByVal e As SpeakCompletedEventArgs) Handles Synth.SpeakCompleted
            ' The test is by reference against LastQueued, and e.Cancelled filters out the prompts
            ' that SpeakAsyncCancelAll ended.
            If e.Prompt Is LastQueued AndAlso Not e.Cancelled Then
                LastQueued = Nothing
                RaiseEvent SpeakCompleted()
            End If
        End Sub

        Private Sub Synth_SpeakProgress(ByVal sender As Object, ByVal e As SpeakProgressEventArgs) Handles Synth.SpeakProgress
            RaiseEvent SpeakingWord(e.CharacterPosition, e.CharacterCount, e.Text)
        End Sub
    End Class
End Namespace
