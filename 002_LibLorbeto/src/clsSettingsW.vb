Imports LibLorbeto.Globals

''' <summary>
''' Keeps a window's placement in cSettings under its name: NameLeft, NameTop, NameWidth,
''' NameHeight and NameState.
''' </summary>
Public Class clsSettingsW
    ''' <summary>
    ''' ReadWindowSettings and StoreWindowSettings work as a pair over the same five keys. Store
    ''' saves the normal-state bounds, and takes RestoreBounds when the window is maximized or
    ''' minimized, so Read can place the window at its normal size and then maximize it again. Read
    ''' does nothing until Left has been stored once.
    ''' </summary>
    Public Sub ReadWindowSettings(ByVal WindowName As String, ByVal Window As Form, ByVal IncludeSize As Boolean)
        With modGlobals.cSettings
            If Not .isSettingPresent(WindowName & "Left") Then Exit Sub
            Dim Bounds As New Drawing.Rectangle(.sGet(WindowName & "Left", Window.Left), .sGet(WindowName & "Top", Window.Top), Window.Width, Window.Height)
            If IncludeSize Then Bounds.Size = New Drawing.Size(.sGet(WindowName & "Width", Window.Width), .sGet(WindowName & "Height", Window.Height))
            ' The start position must be Manual, or the form's StartPosition would override these
            ' bounds when the form is shown.
            Window.StartPosition = FormStartPosition.Manual
            Window.Bounds = Bounds
            ' Only Maximized is restored, so a stored Minimized state opens in the normal state.
            If .sGet(WindowName & "State", 0) = FormWindowState.Maximized Then Window.WindowState = FormWindowState.Maximized
        End With
    End Sub

    Public Sub StoreWindowSettings(ByVal WindowName As String, ByVal Window As Form)
        Dim Bounds As Drawing.Rectangle = If(Window.WindowState = FormWindowState.Normal, Window.Bounds, Window.RestoreBounds)
        With modGlobals.cSettings
            .sSet(WindowName & "Left", Bounds.Left)
            .sSet(WindowName & "Top", Bounds.Top)
            .sSet(WindowName & "Width", Bounds.Width)
            .sSet(WindowName & "Height", Bounds.Height)
            .sSet(WindowName & "State", CInt(Window.WindowState))
        End With
    End Sub
End Class
