Public Class clsFileSel
    ''' <summary>
    ''' Asks for a file to open; Filter is a list of patterns such as "*.txt;*.rtf". Returns ""
    ''' when the user cancels.
    ''' </summary>
    Public Function AskForFilename(ByVal Prompt As String, ByVal StartFolder As String, ByVal Filter As String) As String
        Using Dialog As New OpenFileDialog
            Dialog.Title = Prompt
            Dialog.InitialDirectory = StartFolder
            Dialog.Filter = "Supported files (" & Filter & ")|" & Filter & "|All files (*.*)|*.*"
            If Dialog.ShowDialog = DialogResult.OK Then Return Dialog.FileName
        End Using
        Return ""
    End Function
End Class
