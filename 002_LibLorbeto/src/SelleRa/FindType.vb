' Find operation kind: none, plain search, one replacement or replace all.
Namespace SelleRa
	Public Enum FindType
		None
		Search
		Replace
		ReplaceAll
	End Enum
End Namespace
