Option Strict On
Option Explicit On

Namespace Compat
''' <summary>
''' These are Public fields, not constants, so any code can reassign them. Each starts as the
''' Microsoft.VisualBasic value.
''' </summary>
Public Module modCompatGlobals

	' *************************************************************
	' Uses Variables that have been casts of Constants, because Const in .Net
	'  cannot be cast to other data types. For some reason.
	' However, a BAS Declaration is OK.
	' *************************************************************

	Public vbTab As String = Microsoft.VisualBasic.vbTab
	Public vbCrLf As String = Microsoft.VisualBasic.vbCrLf
	Public vbCr As String = Microsoft.VisualBasic.vbCr
	''' <summary>
	''' vbLf is a Char, unlike the others, so it can go straight to String.Split.
	''' </summary>
	Public vbLf As Char = CType(Microsoft.VisualBasic.vbLf, Char)
	Public vbNullString As String = Microsoft.VisualBasic.vbNullString

End Module
End Namespace
