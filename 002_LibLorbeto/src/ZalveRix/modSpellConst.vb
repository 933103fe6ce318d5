' Holds the default punctuation set and the extra characters (double quotes, line breaks, tab)
' that the spell checker turns into spaces.
Imports LibLorbeto.Compat

Namespace ZalveRix
	Public Module modSpellConst
		Public Const DefaultPunctuationChars As String = "!,.:;{}[]\|~`@#$%^&*()_+-=<>?/¿¡" & ChrW(&H2018) & ChrW(&H2019) & ChrW(&H97s) & ChrW(150) & ChrW(&H202F)
		Public ExtraPunctuationChars As String = ConstPublic.ascii_DblQuote & vbCr & vbLf & vbTab & ConstPublic.ascii_FancyLeftQuoteDbl & ConstPublic.ascii_FancyRightQuoteDbl
	End Module
End Namespace
