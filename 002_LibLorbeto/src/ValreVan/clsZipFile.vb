' Zips a single file into a new archive through clsZip, with its entry named relative to
' RootFolder. Returns MakeZipFile's result and passes exceptions on to the caller.
Imports LibLorbeto.Globals.modGlobals

Namespace ValreVan
Public Class clsZipFile
    Public Function Zip(ByVal Zipfile As String, ByVal FileToZip As String, ByVal RootFolder As String) As Boolean
        Dim cZip As New clsZip(Zipfile)
        Try
            cZip.AddEntry(FileToZip, RootFolder)
            Zip = cZip.MakeZipFile
        Catch ex As Exception
            Throw ex
        End Try
    End Function


End Class
End Namespace
