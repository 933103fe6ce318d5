' Text styles with distinct bit values, so they can be combined bitwise.
Namespace RTB
	Public Enum FontStyle

		Regular = 0
		Bold = 1
		Italic = 2
		Underline = 4
		Strikeout = 8

	End Enum
End Namespace
