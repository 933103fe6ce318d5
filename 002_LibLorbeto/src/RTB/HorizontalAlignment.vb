' Left, right or centred alignment of rich text within a line.
Namespace RTB
	Public Enum HorizontalAlignment
	
		Left
		Right
		Center

	End Enum
End Namespace
