''' <summary>
''' ExtractYamlSection ignores both arguments and returns an empty string for every call.
''' </summary>
Public Class clsYaml

	Public Function ExtractYamlSection(ByVal Yaml As String, ByVal SectionTitle As String) As String
		Return ""
	End Function

End Class
