' Search direction through text, forwards numbered one and backwards numbered two.
Namespace SelleRa
	Public Enum SearchDirection
		Forwards = 1
		Backwards = 2
	End Enum
End Namespace
