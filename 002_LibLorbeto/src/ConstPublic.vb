''' <summary>
''' These are Public fields rather than Const, so the values are set when the module is first used
''' and any code can reassign them.
''' </summary>
Public Module ConstPublic

#Region "consts"
	' Tried to use const for symbols but Globalization function
	' is text-specific.
	' These constants are used in the context of a secret quick/dirty encryption
	' scheme


	'###################
	' Used to implement "quick-and-dirty" encryption scheme.
	'###################
    ' vbNDASH: 150; vbMDASH as 151
	Public ascii_DblQuote As Char = System.Convert.ToChar(34)
	''' <summary>
	''' Convert.ToChar takes UTF-16 code units, so 145 to 151 give C1 control characters, not the
	''' Windows-1252 quotes and dashes at those bytes.
	''' </summary>
	Public ascii_FancyLeftQuote As Char = System.Convert.ToChar(145)
	Public ascii_FancyRightQuote As Char = System.Convert.ToChar(146)
	Public ascii_FancyLeftQuoteDbl As Char = System.Convert.ToChar(147)
    Public ascii_FancyRightQuoteDbl As Char = System.Convert.ToChar(148)
    Public ascii_MDash As Char = System.Convert.ToChar(151)
    Public ascii_NDash As Char = System.Convert.ToChar(150)
	''' <summary>
	''' These are the UTF-16 code points for the same marks.
	''' </summary>
	Public unicode_FancyLeftQuote As Char = System.Convert.ToChar(8216)
	Public unicode_FancyRightQuote As Char = System.Convert.ToChar(8217)
	Public unicode_FancyLeftQuoteDbl As Char = System.Convert.ToChar(8220)
	Public unicode_FancyRightQuoteDbl As Char = System.Convert.ToChar(8221)
	Public unicode_MDash as Char = System.Convert.ToChar(8212)
	Public unicode_NDash as Char = System.Convert.ToChar(8211)
    Public unicode_NBSP As Char = System.Convert.ToChar(160)
    Public unicode_Bullet As Char = System.Convert.ToChar(8226)
#End Region


End Module
