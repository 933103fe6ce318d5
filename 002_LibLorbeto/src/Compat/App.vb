' Reports facts about the running process and its host: platform checks, machine name, working
' directory, process name, executable friendly name and the main module's product version. The
' functions share no state. IsWindows and Version catch exceptions and fall back to False or an
' empty string, and IsMac and IsLinux always return False.
Namespace Compat
    Public Module App
        Function IsWindows() As Boolean
            Try
                Dim myosinfo As New clsOSInfo
                ' Any exception from creating or querying clsOSInfo yields False rather than
                ' propagating.
                Return myosinfo.IsXPorGreater
            Catch
                Return False
            End Try
        End Function

        Function IsMac() As Boolean
            Try
                Return False
            Catch
                Return False
            End Try
        End Function

        Function IsLinux() As Boolean
            Try
                Return False
            Catch
                Return False
            End Try
        End Function

        Function ComputerName() As String
            Return Environment.MachineName
        End Function

        Function Path() As String
            Return Environment.CurrentDirectory
        End Function

        Function PathWithSlash() As String
            Return Globals.modGlobals.cFile.AddSlashIfMissing(Environment.CurrentDirectory)
        End Function

        Function Version() As String
            Version = ""
            Try
                Dim VersionInfo As System.Diagnostics.FileVersionInfo = System.Diagnostics.Process.GetCurrentProcess.MainModule.FileVersionInfo
                ' Joins the four product-version parts with dots, so parts 1, 4, 0 and 17 give
                ' 1.4.0.17. On failure the error is logged and the empty string set above is
                ' returned.
                Version = VersionInfo.ProductMajorPart & "." & VersionInfo.ProductMinorPart & "." & VersionInfo.ProductBuildPart & "." & VersionInfo.ProductPrivatePart
            Catch ex As Exception
                Globals.modGlobals.cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
            End Try
        End Function

        Function Title() As String
            Return Diagnostics.Process.GetCurrentProcess.ProcessName
        End Function

        Function ExeName() As String
            Return AppDomain.CurrentDomain.FriendlyName
        End Function


    End Module

End Namespace
