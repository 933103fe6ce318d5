Imports System.Speech.Synthesis

Namespace SJSpeech
    ''' <summary>
    ''' Speech settings: the installed voices and the pitch. A change by the user is raised as
    ''' ChangedVoice or ChangedPitch; closing the window only hides it.
    ''' </summary>
    Public Class frmConfig
        Inherits Form

        ''' <summary>
        ''' The voice list is filled once, from the installed voices, when the window is made.
        ''' SetToVoice and SetToPitch let the owner show its current settings. The Setting flag is
        ''' raised around each of those calls, so the control events they trigger are not passed
        ''' back out as ChangedVoice or ChangedPitch, and only the user's own edits reach the owner.
        ''' </summary>
        Public Event ChangedVoice(ByVal NewVoice As String)
        Public Event ChangedPitch(ByVal NewPitch As Short)

        Private WithEvents cboVoice As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Drawing.Point(80, 12), .Width = 260}
        ''' <summary>
        ''' The track bar uses clsTalker's pitch range, so each value it raises is one that
        ''' ChangePitch accepts without clamping.
        ''' </summary>
        Private WithEvents trkPitch As New TrackBar With {.Minimum = clsTalker.MinPitch, .Maximum = clsTalker.MaxPitch, .Location = New Drawing.Point(80, 48), .Width = 260}
        Private WithEvents cmdClose As New Button With {.Text = "Close", .Location = New Drawing.Point(265, 100)}
        ''' <summary>
        ''' True only while SetToVoice or SetToPitch is changing a control.
        ''' </summary>
        Private Setting As Boolean

        Public Sub New()
            Text = "Speech Settings"
            FormBorderStyle = FormBorderStyle.FixedDialog
            ClientSize = New Drawing.Size(360, 136)
            Controls.Add(New Label With {.Text = "Voice", .Location = New Drawing.Point(12, 15), .AutoSize = True})
            Controls.Add(New Label With {.Text = "Pitch", .Location = New Drawing.Point(12, 52), .AutoSize = True})
            Controls.AddRange(New Control() {cboVoice, trkPitch, cmdClose})
            ' A short-lived synthesizer is used only to list the voices, and it is disposed right
            ' after.
            Using Synth As New SpeechSynthesizer
                For Each Voice As InstalledVoice In Synth.GetInstalledVoices
                    cboVoice.Items.Add(Voice.VoiceInfo.Name)
                Next
            End Using
        End Sub

        Public Sub SetToVoice(ByVal VoiceName As String)
            Setting = True
            cboVoice.SelectedItem = VoiceName
            Setting = False
        End Sub

        Public Sub SetToPitch(ByVal Pitch As Short)
            Setting = True
            ' The value is clamped because setting TrackBar.Value outside Minimum..Maximum throws;
            ' for example, 25 is shown as 10.
            trkPitch.Value = Math.Max(trkPitch.Minimum, Math.Min(trkPitch.Maximum, Pitch))
            Setting = False
        End Sub

        Private Sub cboVoice_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboVoice.SelectedIndexChanged
            ' SelectedItem can be Nothing when the selection is cleared, and in that case no voice
            ' name is raised.
            If Not Setting AndAlso cboVoice.SelectedItem IsNot Nothing Then RaiseEvent ChangedVoice(CStr(cboVoice.SelectedItem))
        End Sub

        Private Sub trkPitch_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles trkPitch.ValueChanged
            If Not Setting Then RaiseEvent ChangedPitch(CShort(trkPitch.Value))
        End Sub

        Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
            Hide()
        End Sub

        Private Sub frmConfig_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
            ' Only a close by the user is turned into Hide, so the window and its settings stay
            ' for the next time; closes for any other reason go ahead.
            If e.CloseReason = CloseReason.UserClosing Then
                e.Cancel = True
                Hide()
            End If
        End Sub
    End Class
End Namespace
