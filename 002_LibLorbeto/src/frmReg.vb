Imports LibLorbeto.Globals

''' <summary>
''' Registration: a name and serial that cReg.PassedReg accepts are stored encrypted under RegName
''' and RegSer; a refused serial is said to the user and nothing is stored.
''' </summary>
Public Class frmReg
    Inherits Form

    ''' <summary>
    ''' Whether a serial is accepted is left to cReg.PassedReg, together with the Prefix given at
    ''' construction. When the check passes, the name and serial are trimmed, encrypted and saved as
    ''' RegName and RegSer, and the dialog result becomes OK. When it fails, the dialog stays open
    ''' with a message, so the user can correct the entry.
    ''' </summary>
    Private ReadOnly Prefix As String
    Private txtName As New TextBox With {.Name = "txtName", .Location = New Drawing.Point(80, 12), .Width = 260}
    Private txtSerial As New TextBox With {.Name = "txtSerial", .Location = New Drawing.Point(80, 44), .Width = 260}
    Private lblResult As New Label With {.Name = "lblResult", .Location = New Drawing.Point(12, 80), .Size = New Drawing.Size(330, 20), .ForeColor = Drawing.Color.DarkRed}
    Private WithEvents cmdOK As New Button With {.Name = "cmdOK", .Text = "OK", .Location = New Drawing.Point(184, 108)}
    ''' <summary>
    ''' Cancel needs no Click handler: its DialogResult closes the dialog, and Escape maps to it
    ''' through CancelButton.
    ''' </summary>
    Private WithEvents cmdCancel As New Button With {.Text = "Cancel", .Location = New Drawing.Point(265, 108), .DialogResult = DialogResult.Cancel}

    Public Sub New(ByVal Prefix As String, ByVal ProgName As String)
        Me.Prefix = Prefix
        Text = "Register " & ProgName
        FormBorderStyle = FormBorderStyle.FixedDialog
        ClientSize = New Drawing.Size(352, 144)
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        Controls.Add(New Label With {.Text = "Name", .Location = New Drawing.Point(12, 15), .AutoSize = True})
        Controls.Add(New Label With {.Text = "Serial", .Location = New Drawing.Point(12, 47), .AutoSize = True})
        Controls.AddRange(New Control() {txtName, txtSerial, lblResult, cmdOK, cmdCancel})
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' The check receives the text of the boxes untrimmed, and only the stored values are
        ' trimmed.
        If modGlobals.cReg.PassedReg(Prefix, txtName.Text, txtSerial.Text) Then
            modGlobals.cSettings.sSet("RegName", modGlobals.cEncrypt.EncryptThenWrapW(txtName.Text.Trim))
            modGlobals.cSettings.sSet("RegSer", modGlobals.cEncrypt.EncryptThenWrapW(txtSerial.Text.Trim))
            ' Setting DialogResult ends the dialog when it was opened with ShowDialog.
            DialogResult = DialogResult.OK
        Else
            lblResult.Text = "That name and serial number were not accepted."
        End If
    End Sub
End Class
