''' <summary>
''' Declares a single contract that takes RTF text as a string and returns a string.
''' </summary>
Public Interface IRTF
	Function PassThroughRichTextBox(ByVal strRTF As String) As String
End Interface
