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

    End Module
End Namespace
