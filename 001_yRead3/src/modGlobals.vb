' Process-wide state shared across forms: the dictionary, data and settings paths, and
' registration details, which start unregistered.
Option Strict Off
Option Explicit On 

Module modGlobals
    Public cDict As clsDict
    Public DataPath As String
    Public SETTINGS_FILE As String

    Public RegName As String = ""
    Public RegSerial As String = ""
    Public Registered As Boolean = False
End Module
