''' <summary>
''' One pronunciation: OriginalWord is spoken as NewWord.
''' </summary>
Class clsWordPair
    Public OriginalWord As String = ""
    Public NewWord As String = ""
End Class
