'Constants used in link lists, etc

Module modConst

    ''' <summary>
    ''' Gives "FALSE" and "TRUE". ToUpper follows the current culture.
    ''' </summary>
    Public FalseStr As String = Convert.ToString(False).ToUpper
    Public TrueStr As String = Convert.ToString(True).ToUpper

End Module
