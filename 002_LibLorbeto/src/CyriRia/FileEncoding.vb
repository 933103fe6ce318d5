' File text encodings, numbered one to three: Unicode, ASCII and system default.
Namespace CyriRia
	Public Enum FileEncoding
		Unicode = 1
		Ascii = 2
		SystemDefault = 3

	End Enum
End Namespace
