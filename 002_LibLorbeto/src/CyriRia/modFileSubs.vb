' Joins a collection of extensions into one wildcard filter string and holds the platform
' directory separator as a string.
Namespace CyriRia
Public Module modFileSubs
Public SEPCHAR As String = System.IO.Path.DirectorySeparatorChar
Public Function CollectionToFileExtensions(ByVal colExt As LibLorbeto.clsCollection(Of String)) As String
    Dim strExt As String = ""
    For Each cExt As String In colExt
        If cExt.StartsWith(".") = False Then cExt = "." & cExt
        strExt += "*" & cExt & ";"
    Next
    ' Drops the trailing semicolon, so "txt" and ".log" give "*.txt;*.log".
    If strExt.Length > 0 Then strExt = strExt.Substring(0, strExt.Length - 1)
    Return strExt
End Function

End Module
End Namespace
