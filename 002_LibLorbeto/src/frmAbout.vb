''' <summary>
''' The about box: the program's name, version and copyright, and a donate part that HideDonate
''' hides.
''' </summary>
Public Class frmAbout
    Inherits Form

    Private pnlDonate As New Panel With {.Location = New Drawing.Point(12, 96), .Size = New Drawing.Size(336, 40)}
    Private WithEvents cmdOK As New Button With {.Text = "OK", .Location = New Drawing.Point(273, 148)}

    Public Sub New()
        ' GetEntryAssembly returns Nothing when the process was started from unmanaged code, so
        ' the executing assembly is used in that case.
        Dim Entry As Reflection.Assembly = If(Reflection.Assembly.GetEntryAssembly, Reflection.Assembly.GetExecutingAssembly)
        Dim Copyright = CType(Attribute.GetCustomAttribute(Entry, GetType(Reflection.AssemblyCopyrightAttribute)), Reflection.AssemblyCopyrightAttribute)
        Text = "About " & Application.ProductName
        FormBorderStyle = FormBorderStyle.FixedDialog
        ClientSize = New Drawing.Size(360, 184)
        AcceptButton = cmdOK
        Controls.Add(New Label With {.Name = "lblProduct", .Text = Application.ProductName, .Location = New Drawing.Point(12, 12), .AutoSize = True, .Font = New Drawing.Font(Font.FontFamily, 14)})
        Controls.Add(New Label With {.Name = "lblVersion", .Text = "Version " & Entry.GetName.Version.ToString, .Location = New Drawing.Point(12, 44), .AutoSize = True})
        Controls.Add(New Label With {.Name = "lblCopyright", .Text = If(Copyright Is Nothing, "", Copyright.Copyright), .Location = New Drawing.Point(12, 68), .AutoSize = True})
        pnlDonate.Controls.Add(New Label With {.Text = "If you find this program useful, please consider a donation.", .Dock = DockStyle.Fill})
        Controls.AddRange(New Control() {pnlDonate, cmdOK})
    End Sub

    Public Sub HideDonate()
        pnlDonate.Visible = False
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Close()
    End Sub
End Class
