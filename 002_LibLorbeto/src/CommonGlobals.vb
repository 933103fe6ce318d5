Public Module CommonGlobals
	' Strict compare constants. Use < NOT_FOUND when checking for index values < 0 
	Public Const NOT_FOUND As Integer = -1
	Public Const NOT_SET As Integer = -1

	''' <summary>
	''' NOT_FOUND, NOT_SET and NoID are all -1, so compared values cannot tell them apart.
	''' </summary>
	Public Const NoID As Integer = -1

	Public Const TwoTabs As String = vbTab & vbTab
	Public Const ThreeTabs As String = vbTab & vbTab & vbTab
End Module
