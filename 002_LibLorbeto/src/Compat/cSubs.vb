Namespace Compat
    Public Module cSubs
        ''' <summary>
        ''' Empty, so calls have no effect.
        ''' </summary>
        Sub BusyMouse()

        End Sub
        Sub BusyBGMouse()

        End Sub

        Sub NormalMouse()

        End Sub

        ''' <summary>
        ''' The version of the program that is running.
        ''' </summary>
        Function AppVersion() As String
            Return Reflection.Assembly.GetEntryAssembly.GetName.Version.ToString
        End Function

    End Module
End Namespace
