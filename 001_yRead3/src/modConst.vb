' Shared constants: an associates ID and the dictionary file name.
Option Strict Off
Option Explicit On

Module modConst
    Public Const AssociatesID As String = "YOUR_ASSOCIATES_ID"
    Public Const DictFile As String = "yr3Dict.txt"
End Module
