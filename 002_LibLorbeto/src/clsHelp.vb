Imports LibLorbeto.Globals

Public Class clsHelp
    ''' <summary>
    ''' Opens the help file with the desktop's opener.
    ''' </summary>
    Public Sub ShowHelpFile(ByVal HelpFile As String)
        modGlobals.cFile.RunFile(HelpFile.Replace("\"c, IO.Path.DirectorySeparatorChar))
    End Sub
End Class
