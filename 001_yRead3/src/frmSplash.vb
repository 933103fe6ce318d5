Option Strict Off
Option Explicit On 
Friend Class frmSplash
	Inherits System.Windows.Forms.Form


    Private Sub frmSplash_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' The year comes from the clock at load time, not a fixed value.
        lblCopyright.Text = "(c) " & Format(Now, "yyyy") & " Lorbeto Software"

        lblTitle.Text = "Initialising Speech Engine..."
        lblSAPIver.Text = "Using .NET 4.6.2"

        ' Lets queued window messages run so the new label text can be processed before loading
        ' carries on.
        Application.DoEvents()

    End Sub

    Private Sub Picture1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Picture1.Paint

    End Sub
End Class
