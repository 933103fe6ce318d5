Public Class clsOSInfo
    ''' <summary>
    ''' True on Windows NT 5.1 (XP) or later.
    ''' </summary>
    Public Function IsXPorGreater() As Boolean
        Dim OS As OperatingSystem = Environment.OSVersion
        Return OS.Platform = PlatformID.Win32NT AndAlso OS.Version >= New Version(5, 1)
    End Function
End Class
