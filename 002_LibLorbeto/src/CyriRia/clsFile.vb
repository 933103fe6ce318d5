' Wraps System.IO for the rest of the library: it copies, moves, erases and sizes files and
' folders, reads and writes text as ASCII, UTF-8 or the system encoding, cuts and joins path
' strings, and starts files through the shell on a background worker. Most members catch their own
' exceptions, log them through cLog and return False, Nothing, an empty string or a zero Date, so
' callers test return values instead of catching. The FillFiles and FillFolders families share one
' pipeline: a public entry point normalizes the extension list and base path, then LocalFillFiles
' and LocalFillFilesRecursed collect paths relative to that base. The fill loops poll
' mvarStopFill, which each file-fill start clears and StopFillFiles sets. The recursive walk
' raises Count and FillingFolder as it goes, so their handlers run on the walking thread.
Imports System.Text
Imports System.IO
Imports LibLorbeto.Compat
Imports LibLorbeto.Globals

Namespace CyriRia
Public Class clsFile

    ''' <summary>
    ''' Used for RemoveDblSpaces when an extension list is reformatted and for TextStringToArray
    ''' when a file's text is split into lines.
    ''' </summary>
    Dim cText As New clsText

    Public Event Progress(ByVal ProgressString As String, ByVal Count As Long, ByVal Total As Long)
    Public Event Warning(ByVal Message As String)
    ''' <summary>
    ''' Raised by the recursive fill after each folder's files are merged, carrying the running
    ''' total in AllFiles rather than the count for that folder alone.
    ''' </summary>
    Public Event Count(ByVal ItemCount As Long)
    ''' <summary>
    ''' Raised by the recursive fill with the full path of a folder, after its files are merged and
    ''' before its subfolders are listed.
    ''' </summary>
    Public Event FillingFolder(ByVal FolderName As String)
    ''' <summary>
    ''' Cancellation flag polled by the fill loops and by LocalFillFolders. Both file-fill start
    ''' routines set it back to False, so a stop requested before a fill begins has no effect on
    ''' that fill.
    ''' </summary>
    Private mvarStopFill As Boolean 'local copy

    ''' <summary>
    ''' One-second tolerance for FirstFileNewer. Write times that differ by a second or less count
    ''' as equal, so a destination whose timestamp was stored slightly coarser is not treated as
    ''' stale.
    ''' </summary>
    Dim MINDIFF As New TimeSpan(0, 0, 1)

    ''' <summary>
    ''' Overwrites any existing destination. Any failure, including a missing source or a locked
    ''' destination, returns False and is not logged.
    ''' </summary>
    Public Function CopyFile(ByVal Sourcefilename As String, ByVal DestFilename As String) As Boolean
        Dim myBool As Boolean = False
        Try
            System.IO.File.Copy(Sourcefilename, DestFilename, True)
            myBool = True
        Catch ex As Exception
            myBool = False
        End Try
        Return myBool
    End Function

    ''' <summary>
    ''' Builds a shell-execute "open" process, so a document opens in its associated program as well
    ''' as a program starting, and hands it to a new BackgroundWorker. RunFile returns before the
    ''' start is attempted, and start failures are logged by BGRun_DoWork instead of reaching the
    ''' caller.
    ''' </summary>
    Public Sub RunFile(ByVal Filename As String)
        Try
            Dim myProcess As New Process
            With myProcess.StartInfo
                ' An empty working directory has the same effect as leaving it unset.
                .WorkingDirectory = ""
                .FileName = Filename
                .UseShellExecute = True
                .Verb = "open"
            End With
            Dim BGRun As New System.ComponentModel.BackgroundWorker
            AddHandler BGRun.DoWork, AddressOf BGRun_DoWork
            BGRun.RunWorkerAsync(myProcess)
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
        End Try
    End Sub


    ''' <summary>
    ''' Same as the one-argument overload, except that WorkingDirectory is passed through as given.
    ''' </summary>
    Public Sub RunFile(ByVal Filename As String, ByVal WorkingDirectory As String)
        Try
            Dim myProcess As New Process
            With myProcess.StartInfo
                .WorkingDirectory = WorkingDirectory
                .FileName = Filename
                .UseShellExecute = True
                .Verb = "open"
            End With
            Dim BGRun As New System.ComponentModel.BackgroundWorker
            AddHandler BGRun.DoWork, AddressOf BGRun_DoWork
            BGRun.RunWorkerAsync(myProcess)
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
        End Try
    End Sub

    Public Sub RunFile(ByVal Filename As String, ByVal WorkingDirectoryOrBlank As String, ByVal Arguments As String)
        Try
            Dim myProcess As New Process
            With myProcess.StartInfo
                ' A blank value leaves StartInfo's working directory unset; any other value is
                ' used as is.
                If Not WorkingDirectoryOrBlank = "" Then
                    .WorkingDirectory = WorkingDirectoryOrBlank
                End If
                .FileName = Filename
                ' Arguments is passed as one command-line string, so any quoting of paths with
                ' spaces is the caller's job.
                .Arguments = Arguments
                .UseShellExecute = True
                .Verb = "open"
            End With
            Dim BGRun As New System.ComponentModel.BackgroundWorker
            AddHandler BGRun.DoWork, AddressOf BGRun_DoWork
            BGRun.RunWorkerAsync(myProcess)
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
        End Try
    End Sub

    ''' <summary>
    ''' As RunFile, but the file is started before this returns, for a caller that ends the
    ''' program next.
    ''' </summary>
    Public Sub RunFileNow(ByVal Filename As String)
        Dim myProcess As New Process
        myProcess.StartInfo.FileName = Filename
        myProcess.StartInfo.UseShellExecute = True
        myProcess.StartInfo.Verb = "open"
        ' Calling the DoWork handler directly runs the start on this thread, so the launch, or its
        ' logged failure, has already happened when RunFileNow returns. No working directory is
        ' set here.
        BGRun_DoWork(Me, New System.ComponentModel.DoWorkEventArgs(myProcess))
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread, or on the caller's for RunFileNow. e.Argument must be the
    ''' Process set up by a RunFile overload; anything else is logged and nothing starts. A missing
    ''' file is dropped without a log entry.
    ''' </summary>
    Private Sub BGRun_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim p As Process
        Try
            p = e.Argument
        Catch ex As Exception
            cLog.AddAction("Could not start process in BGRun_DoWork")
            Exit Sub
        End Try
        Try
            ' Because UseShellExecute is set by every caller, Filename may name a document or
            ' folder and not only an executable.
            p.Start()
        Catch exfnf As IO.FileNotFoundException
            'oh well
        Catch exShell As ComponentModel.Win32Exception When p.StartInfo.UseShellExecute AndAlso Not Compat.App.IsWindows
            ' Mono's shell execute does not reach the desktop's opener, so the opener is asked here.
            Process.Start("xdg-open", """" & p.StartInfo.FileName & """")
        Catch ex2 As Exception
            ' The failure is logged as two entries: first the file name, then the exception with
            ' this method.
            cLog.AddAction("Cannot run " & p.StartInfo.FileName)
            cLog.AddAction(ex2, System.Reflection.MethodInfo.GetCurrentMethod())
        End Try
    End Sub

    ''' <summary>
    ''' WindowStyle Hidden is only a request passed through the shell; the started program decides
    ''' whether to honour it. A Nothing WorkingDirectory fails on Length, which is caught and
    ''' logged, and nothing is started.
    ''' </summary>
    Public Sub RunFileHidden(ByVal Filename As String, Optional ByVal WorkingDirectory As String = "")
        Try
            Dim myProcess As New Process
            With myProcess.StartInfo
                If WorkingDirectory.Length > 0 Then
                    .WorkingDirectory = WorkingDirectory
                End If
                .FileName = Filename
                .UseShellExecute = True
                .WindowStyle = ProcessWindowStyle.Hidden
                .Verb = "open"
            End With
            Dim BGRun As New System.ComponentModel.BackgroundWorker
            AddHandler BGRun.DoWork, AddressOf BGRun_DoWork
            BGRun.RunWorkerAsync(myProcess)
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
        End Try
    End Sub

    ''' <summary>
    ''' Copies when the destination is missing, or when the source was written more than MINDIFF
    ''' after it. Any error while comparing forces the copy. The result is CopyFile's, or False when
    ''' no copy was needed, so False covers both "already up to date" and "failed". Example: a
    ''' source written at 12:00:05 and a destination at 12:00:03 differ by 2 s, which is more than 1
    ''' s, so the file is copied. At 12:00:04 against 12:00:03 the difference is exactly 1 s, and
    ''' nothing is copied.
    ''' </summary>
    Public Function CopyFileIfNewer(ByVal Sourcefilename As String, ByVal DestFilename As String) As Boolean
        Dim DoCopy As Boolean = False
        Dim ReturnBool As Boolean = False
        Try
            If FileExists(DestFilename) Then
                If FirstFileNewer(Sourcefilename, DestFilename) Then
                    DoCopy = True
                End If
            Else
                DoCopy = True
            End If
        Catch ex As Exception
            DoCopy = True
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
        End Try
        If DoCopy Then
            Try
                ReturnBool = CopyFile(Sourcefilename, DestFilename)
            Catch ex As Exception
                ReturnBool = False
                cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            End Try
        End If
        Return ReturnBool
    End Function

    ''' <summary>
    ''' Masks the ReadOnly bit out of the attribute flags. Any error, such as a missing file, gives
    ''' False.
    ''' </summary>
    Public Function isReadOnly(ByVal Filename As String) As Boolean
        Dim TF As Boolean = False
        Try
            If (IO.File.GetAttributes(Filename) And IO.FileAttributes.ReadOnly) <> 0 Then
                Return True
            End If
            TF = False
        Catch ex As Exception
            TF = False
        End Try
        Return TF
    End Function

    Public Function FirstFileNewer(ByVal Sourcefilename As String, ByVal DestFilename As String) As Boolean

        ' FileModifiedDate returns a zero Date after logging an error. A source that cannot be
        ' read therefore compares as oldest, and a destination that cannot be read as newest of
        ' all.
        If (FileModifiedDate(Sourcefilename).Subtract(FileModifiedDate(DestFilename))) > MINDIFF Then Return True
        Return False

    End Function

    Public Function CopyFolder(ByVal SourceFolder As String, ByVal DestFolder As String) As Boolean
        ' New Date(0) is zero ticks, the earliest Date, so the AfterDate filter in the full
        ' overload passes any file with a later write time.
        Return CopyFolder(SourceFolder, DestFolder, "", New Date(0))
    End Function

    Public Function CopyFolder(ByVal SourceFolder As String, ByVal DestFolder As String, ByVal ExtensionList As String) As Boolean
        Return CopyFolder(SourceFolder, DestFolder, ExtensionList, New Date(0))
    End Function

    ''' <summary>
    ''' Lists the matching files under SourceFolder recursively, skips those not written after
    ''' AfterDate, recreates each file's relative folder under DestFolder and copies it with
    ''' overwrite. The result is True only when the loop finishes. A missing file or folder ends the
    ''' copy without a log entry; other errors are logged. Files copied before a failure stay in
    ''' place.
    ''' </summary>
    Public Function CopyFolder(ByVal SourceFolder As String, ByVal DestFolder As String, ByVal ExtensionList As String, ByVal AfterDate As Date) As Boolean
        Dim AllFiles As New clsCollection(Of String)
        Dim strRelative As String = ""
        Dim RetBool As Boolean = False
        ' "*.*" is turned into "", which ReformatExtensionList turns back into "*.*". Any other
        ' list, such as "txt;doc", becomes "*.txt;*.doc".
        If ExtensionList = "*.*" Then ExtensionList = ""
        Try
            ' FillFilesRecursed returns names relative to SourceFolder, such as "sub\a.txt", so
            ' each name can be combined with both roots. A StopFillFiles call made during the
            ' listing leaves a partial list, and that partial list is what gets copied.
            FillFilesRecursed(SourceFolder, ExtensionList, AllFiles)

            'copy them
            For Each FileName As String In AllFiles
                ' Only files changed after AfterDate are copied.
                If FileModifiedDate(IO.Path.Combine(SourceFolder, FileName)) <= AfterDate Then Continue For
                ' PathOnly of the destination file gives its folder with a trailing separator, for
                ' example "D:\out\sub\". MkMissingDir then creates it together with any missing
                ' parents, because File.Copy will not create folders.
                strRelative = PathOnly(IO.Path.Combine(DestFolder, FileName))
                If FolderExists(strRelative) = False Then
                    MkMissingDir(strRelative)
                End If
                System.IO.File.Copy(IO.Path.Combine(SourceFolder, FileName), IO.Path.Combine(DestFolder, FileName), True)
            Next
            RetBool = True
        Catch exfnf As IO.FileNotFoundException
            'oh well, do nothing
        Catch exdef As IO.DirectoryNotFoundException
            'do nothing
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
        End Try
        Return RetBool
    End Function

    ''' <summary>
    ''' EndingIn is a space-separated list, lowered along with each entry, so matching ignores case.
    ''' No dot is required: "txt" removes both "notes.TXT" and "mytxt". The index runs from Count
    ''' down to 1, since clsCollection is indexed from 1 here and removing an entry shifts only the
    ''' entries already checked.
    ''' </summary>
    Public Sub RemoveFilesEndingIn(ByVal FilesCol As clsCollection(Of String), ByVal EndingIn As String)
        Dim intLCV As Integer
        For Each ext As String In Split(EndingIn.ToLower, " ")
            If ext <> "" Then
                For intLCV = FilesCol.Count To 1 Step -1
                    If FilesCol(intLCV).ToLower.EndsWith(ext) Then
                        FilesCol.Remove(intLCV)
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only the entries are lowered, so a prefix must be given in lower case to match; "Temp" never
    ''' matches, while "temp" removes "TEMP\a.txt". Blank prefixes are skipped, and the loop runs
    ''' backward so removals do not shift entries still to be checked.
    ''' </summary>
    Public Sub RemoveFilesStartingWith(ByVal FilesCol As clsCollection(Of String), ByVal ParamArray StartingWith() As String)
        Dim intLCV As Integer
        For Each strWith As String In StartingWith
            If strWith <> "" Then
                For intLCV = FilesCol.Count To 1 Step -1
                    If FilesCol(intLCV).ToLower.StartsWith(strWith) Then
                        FilesCol.Remove(intLCV)
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Contains is a substring test against the whole ExtensionsToZap string. With "jpeg gif", a
    ''' ".peg" or ".if" entry is also removed. An entry with no extension gives "", which every
    ''' string contains, so it is removed as well.
    ''' </summary>
    Public Sub RemoveFilesMatchingExt(ByVal FilesCol As clsCollection(Of String), ByVal ExtensionsToZap As String)
        Dim intLCV As Integer
        For intLCV = FilesCol.Count To 1 Step -1
            If ExtensionsToZap.Contains(ExtOnly(FilesCol(intLCV)).ToLower) Then
                FilesCol.Remove(intLCV)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The flag stays set until the next file fill clears it. Until then it also cuts short any
    ''' FillFolders call, because LocalFillFolders reads the flag but never resets it.
    ''' </summary>
    Public Sub StopFillFiles()
        StopFill = True
    End Sub

    Public Property StopFill() As Boolean
        Get
            StopFill = mvarStopFill
        End Get
        Set(ByVal value As Boolean)
            mvarStopFill = value
        End Set
    End Property

    ''' <summary>
    ''' File.Exists reports False for a missing, invalid or inaccessible path rather than throwing.
    ''' The catch logs anything else and also returns False.
    ''' </summary>
    Public Function FileExists(ByVal Filename As String) As Boolean
        Try
            Return System.IO.File.Exists(Filename)
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the path from its directory and its name without the extension: "C:\a\b.txt" gives
    ''' "C:\a\b", and a bare "b.txt" gives "b". If the directory part cannot be combined, for
    ''' example when Filename is Nothing, the input is returned unchanged.
    ''' </summary>
    Public Function FileWithoutExt(ByVal Filename As String) As String
        Try
            'filewithoutext(filewithext): return filewithext sans ext 
            Return System.IO.Path.Combine(IO.Path.GetDirectoryName(Filename), System.IO.Path.GetFileNameWithoutExtension(Filename))
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            Return Filename
        End Try
    End Function

    ''' <summary>
    ''' Same result as FileWithoutExt, which already catches its own errors.
    ''' </summary>
    Public Function Fileroot(ByVal Filename As String) As String
        'filewithoutext(filewithext): return filewithext sans ext 
        Try
            Return FileWithoutExt(Filename)
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            Return Filename
        End Try
    End Function

    ''' <summary>
    ''' Returns the name after the last directory separator; a path that ends in a separator gives
    ''' "".
    ''' </summary>
    Public Function FileExPath(ByVal Filename As String) As String
        Return FileOnly(Filename)
    End Function

    ''' <summary>
    ''' Every one of these date getters logs an error and returns a zero Date, so a caller can tell
    ''' failure apart by comparing with New Date(0).
    ''' </summary>
    Public Function FileCreateDate(ByVal Filename As String) As Date
        Try
            Return System.IO.File.GetCreationTime(Filename)
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            Return New Date(0)
        End Try
    End Function

    Public Function FileModifiedDate(ByVal Filename As String) As Date
        Try
            Return System.IO.File.GetLastWriteTime(Filename)
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            Return New Date(0)
        End Try
    End Function

    Public Function FileAccessDate(ByVal Filename As String) As Date
        'File Access date 
        Try
            Return System.IO.File.GetLastAccessTime(Filename)
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            Return New Date(0)
        End Try
    End Function

    ''' <summary>
    ''' Reads with Encoding.Default. A missing file is not an error: the result is True and
    ''' TextString is empty. Access errors and other exceptions are logged and return False.
    ''' </summary>
    Public Function LoadTextFile(ByVal Filename As String, ByRef TextString As String, Optional ByVal UseSystemEncoding As Boolean = False) As Boolean
        '--loads a text file
        Dim retBool As Boolean = False
        ' TextString is cleared first, so a caller sees "" on every failure path and never stale
        ' text.
        TextString = ""
        Try
            If FileExists(Filename) Then
                TextString = System.IO.File.ReadAllText(Filename, System.Text.Encoding.Default)
            End If

            retBool = True

        Catch exua As UnauthorizedAccessException
            cLog.AddAction("Access denied: " & Filename, System.Reflection.MethodInfo.GetCurrentMethod())
        Catch exnf As IO.FileNotFoundException
            cLog.AddAction("File not found: " & Filename, System.Reflection.MethodInfo.GetCurrentMethod())
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
        End Try
        Return retBool
    End Function

    ''' <summary>
    ''' Clears the caller's string, then reads through LoadTextFile.
    ''' </summary>
    Public Function ReadTextFile(Filename As String, ByRef strToFill As String) As Boolean
        strToFill = ""
        Return LoadTextFile(Filename, strToFill, False)
    End Function


    Public Function ReadTextFile(Filename As String, ByRef strToFill As String, UseSysEncoding As Boolean) As Boolean
        strToFill = ""
        Return LoadTextFile(Filename, strToFill, UseSysEncoding)
    End Function

    ''' <summary>
    ''' Forwards to WriteTextFile with the same arguments.
    ''' </summary>
    Public Function SaveTextFile(ByVal Filename As String, ByVal TextString As String, Optional ByVal UseSystemEncoding As Boolean = False) As Boolean
        Return WriteTextFile(Filename, TextString, UseSystemEncoding)
    End Function

    ''' <summary>
    ''' Erases the target first, which also clears a read-only attribute, so the write is not
    ''' blocked by it. A failed erase is ignored and the write is still tried. ASCII replaces each
    ''' character above 127 with "?", so only the system-encoding choice keeps accented letters.
    ''' </summary>
    Public Function WriteTextFile(ByVal Filename As String, ByVal TextString As String, Optional ByVal UseSystemEncoding As Boolean = False) As Boolean
        Try
            Try
                EraseFile(Filename)
            Catch ex As Exception
            End Try
            If UseSystemEncoding Then
                System.IO.File.WriteAllText(Filename, TextString, Encoding.Default)
            Else
                System.IO.File.WriteAllText(Filename, TextString, System.Text.Encoding.ASCII)
            End If
            Return True
        Catch excep As Exception
            cLog.AddAction(excep, System.Reflection.MethodInfo.GetCurrentMethod())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes with any encoding the caller supplies. Whether a byte order mark is written depends
    ''' on that Encoding object, which in turn decides whether IsUnicodeFile later recognizes the
    ''' file.
    ''' </summary>
    Public Function WriteTextFile(ByVal Filename As String, ByVal TextString As String, Encoding As System.Text.Encoding) As Boolean
        Try
            'newer version -- like above but with diff encodings
            Try
                EraseFile(Filename)
            Catch ex As Exception
            End Try
            System.IO.File.WriteAllText(Filename, TextString, Encoding)

            Return True
        Catch excep As Exception
            cLog.AddAction(excep, System.Reflection.MethodInfo.GetCurrentMethod())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike WriteTextFile, this creates the target's folder first, so it can write into a new
    ''' directory tree. Text is stored as ASCII, with non-ASCII characters written as "?".
    ''' </summary>
    Public Function WriteAsciiForced(ByVal Filename As String, ByVal TextString As String) As Boolean
        '--writes if ascii
        Try
            MkMissingDir(PathOnly(Filename))
            EraseFile(Filename)

            System.IO.File.WriteAllText(Filename, TextString, System.Text.Encoding.ASCII)

            Return True
        Catch excep As Exception
            cLog.AddAction(excep, System.Reflection.MethodInfo.GetCurrentMethod())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the file is gone or was never there, and False only when a delete was
    ''' attempted and failed.
    ''' </summary>
    Public Function EraseFile(ByVal Filename As String) As Boolean
        Try
            ' A name containing "*" or "?" is treated as a pattern. Its folder part and name part
            ' go to EraseMultiFiles, so "C:\tmp\*.log" deletes every .log file directly in C:\tmp
            ' but none in its subfolders.
            If Filename.Contains("*") Or Filename.Contains("?") Then
                EraseMultiFiles(PathOnly(Filename), FileOnly(Filename))
            End If

            ' A blank name does nothing and still returns True.
            If Filename <> "" Then
                If FileExists(Filename) Then
                    ' Attributes are reset to Normal so that read-only, hidden or system files can
                    ' be deleted.
                    MakeReadWrite(Filename)
                    System.IO.File.Delete(Filename)
                End If
            End If
            Return True
        Catch filenotfoundex As IO.FileNotFoundException
            ' The file vanished between the check and the delete; this is logged but counted as
            ' success.
            cLog.AddAction(filenotfoundex, System.Reflection.MethodInfo.GetCurrentMethod())
            Return True
        Catch acvex As AccessViolationException
            Try
                ' Second attempt: reset the attributes and delete again, returning False only if
                ' that also fails.
                System.IO.File.SetAttributes(Filename, IO.FileAttributes.Normal)
                System.IO.File.Delete(Filename)

                Return True
            Catch ex2 As Exception
                cLog.AddAction("Unable to delete " & Filename)
                cLog.AddAction(ex2, System.Reflection.MethodInfo.GetCurrentMethod())
                Return False
            End Try
        Catch ex As Exception
            ' Any other failure logs the message, the file name and the full exception, in that
            ' order, and returns False.
            cLog.AddAction(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod())
            cLog.AddAction("Unable to delete " & Filename)
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes each match of the pattern in strFolder, without descending into subfolders, through
    ''' EraseFile. A file that cannot be deleted does not stop the loop or change the result. Only a
    ''' failure to list the folder, such as a missing folder, returns False.
    ''' </summary>
    Public Function EraseMultiFiles(ByVal strFolder As String, ByVal Wildcards As String) As Boolean
        Try
            For Each entry As String In IO.Directory.GetFiles(strFolder, Wildcards, IO.SearchOption.TopDirectoryOnly)
                Try
                    EraseFile(entry)
                Catch ex As Exception
                    cLog.AddAction("Unable to delete " & entry, System.Reflection.MethodInfo.GetCurrentMethod())
                End Try
            Next
            Return True
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            Return False
        End Try

    End Function


    ''' <summary>
    ''' InstrRev gives the 1-based position of the last separator, and Substring(0, inr) keeps
    ''' everything up to and including it. "C:\a\b.txt" gives inr 5 and returns "C:\a\". A trailing
    ''' separator is kept, so "C:\a\" returns itself.
    ''' </summary>
    Public Function PathOnly(ByVal PathPlusFile As String) As String

        'works on both external and internal 
        ' types 
        'returns everything up to filename 
        'does not verify that the path is real 
        'This is used by the fileopen common dlg, mostly 
        ' and fileexpath 
        'see also: pathcombine 
        Dim inr As Integer
        inr = InstrRev(PathPlusFile, SEPCHAR)
        Try
            'if there is no separator, just return .backslash
            'that will stay valid
            If inr <= 0 Then       ' no path on front 
                ' The "." plus separator form names the current folder, so the result can still be
                ' combined with a file name or passed to the directory APIs.
                Return "." & SEPCHAR 'not sure whether should be cstep or backslash
            End If
            Return PathPlusFile.Substring(0, inr)
        Catch ex As Exception
            Return PathPlusFile
        End Try
    End Function

    ''' <summary>
    ''' Extensions is one search pattern passed straight to GetFiles, such as "*.txt"; it is not
    ''' reformatted like the FillFiles lists. Full paths are returned, and exceptions propagate to
    ''' the caller.
    ''' </summary>
    Public Function FilesInFolder(ByVal Folder As String, ByVal Recurse As Boolean, ByVal Extensions As String) As String()
        Try
            If Recurse Then
                Return System.IO.Directory.GetFiles(Folder, Extensions, IO.SearchOption.AllDirectories)
            Else
                Return System.IO.Directory.GetFiles(Folder, Extensions, IO.SearchOption.TopDirectoryOnly)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function FileOnly(ByVal PathPlusFile As String) As String
        '--given a path + file name, extract file name 
        '   only
        Return IO.Path.GetFileName(PathPlusFile)

    End Function

    Public Function FileOnly(ByVal PathPlusFile As String, ByVal RemoveExtension As Boolean) As String
        If RemoveExtension Then
            ' FileWithoutExt on a bare name has an empty directory part, so "C:\a\b.txt" gives
            ' "b".
            Return FileWithoutExt(IO.Path.GetFileName(PathPlusFile))
        Else
            Return IO.Path.GetFileName(PathPlusFile)
        End If
    End Function

    ''' <summary>
    ''' Setting Normal clears every attribute, including hidden, system and archive, and not just
    ''' read-only. A missing file returns False without a log entry; other errors are logged.
    ''' </summary>
    Public Function MakeReadWrite(ByVal Filename As String) As Boolean

        Dim retbool As Boolean = False

        Try
            System.IO.File.SetAttributes(Filename, IO.FileAttributes.Normal)
            retbool = True
        Catch exfnf As IO.FileNotFoundException
            retbool = False
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
        End Try

        Return retbool

    End Function

    ''' <summary>
    ''' Text that starts with a byte order mark is read as UTF-8. Other text is read with the system
    ''' encoding or as ASCII, depending on UseSysEncoding. A missing file returns True with an empty
    ''' string, as in LoadTextFile.
    ''' </summary>
    Public Function ReadTextAuto(ByVal Filename As String, ByRef TextString As String, ByVal UseSysEncoding As Boolean) As Boolean
        'auto determines which encoding type to use by checking the first couple of bytes
        Dim RetBool As Boolean = False
        TextString = ""
        Try
            If FileExists(Filename) Then
                If IsUnicodeFile(Filename) Then
                    ' ReadAllText still detects a byte order mark itself, so a file flagged here
                    ' because of a UTF-16 mark is decoded by that mark and not as UTF-8.
                    TextString = System.IO.File.ReadAllText(Filename, System.Text.Encoding.UTF8)
                Else
                    If UseSysEncoding Then
                        TextString = System.IO.File.ReadAllText(Filename, System.Text.Encoding.Default)
                    Else
                        TextString = System.IO.File.ReadAllText(Filename, System.Text.Encoding.ASCII)
                    End If
                End If
            End If

            RetBool = True
        Catch exUA As UnauthorizedAccessException
            cLog.AddAction("Access denied: " & Filename, System.Reflection.MethodInfo.GetCurrentMethod())
        Catch exFNF As IO.FileNotFoundException
            cLog.AddAction("File not found: " & Filename, System.Reflection.MethodInfo.GetCurrentMethod())
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
        End Try
        Return RetBool
    End Function

    ''' <summary>
    ''' Reads at most the first three bytes, sharing read access with other openers. It returns True
    ''' only for a byte order mark. A missing file, a file shorter than two bytes or any read error
    ''' gives False.
    ''' </summary>
    Public Function IsUnicodeFile(ByVal Filename As String) As Boolean

        'The default UTF-8 BOM is EF BB BF. 
        'so: if hex0 = EF and hex1 = BB and hex2 =BF then return true

        Dim fs As System.IO.FileStream
        Dim br As System.IO.BinaryReader
        ' Upper bound 2 makes a three-byte buffer.
        Dim Buff(2) As Byte
        Dim InBytes As Integer

        IsUnicodeFile = False

        If FileExists(Filename) Then
            Try
                fs = New System.IO.FileStream(Filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
                br = New System.IO.BinaryReader(fs)
                ' Files of zero or one byte read nothing, so InBytes stays 0 and the mark checks
                ' below are skipped.
                If fs.Length >= 3 Then
                    InBytes = br.Read(Buff, 0, 3)
                ElseIf fs.Length = 2 Then
                    InBytes = br.Read(Buff, 0, 2)
                End If
                ' The three-byte pattern is the UTF-8 mark. The two-byte pairs are the UTF-16
                ' marks, little-endian then big-endian, and they are checked on the first two
                ' bytes even when three were read.
                If InBytes >= 2 Then
                    ' Hex gives upper-case digits without leading zeros; that is harmless here
                    ' because every byte compared is two hex digits long.
                    If InBytes = 3 AndAlso (Hex(Buff(0)) = "EF" And Hex(Buff(1)) = "BB" And Hex(Buff(2)) = "BF") Then
                        IsUnicodeFile = True
                    End If
                    'default bom
                    If Hex(Buff(0)) = "FF" And Hex(Buff(1)) = "FE" Then
                        IsUnicodeFile = True
                    ElseIf Hex(Buff(0)) = "FE" And Hex(Buff(1)) = "FF" Then
                        IsUnicodeFile = True
                    End If
                End If
                br.Close()
                fs.Close()
            Catch ex As Exception
                cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            End Try
        End If
    End Function

    ''' <summary>
    ''' Lists matching files in BasePath only, without subfolders, as names relative to BasePath.
    ''' AllFiles is ByRef and is created if Nothing; otherwise the new names are added to what it
    ''' already holds.
    ''' </summary>
    Public Sub FillFiles(ByVal BasePath As String, ByVal ValidExtensionList As String, ByRef AllFiles As clsCollection(Of String))
        LocalFillFilesStart(BasePath, ValidExtensionList, AllFiles, False, False, Date.MinValue)
    End Sub

    ''' <summary>
    ''' Keeps only files written strictly after CutoffDate; a file written exactly at the cutoff is
    ''' dropped.
    ''' </summary>
    Public Sub FillFilesAfterDate(ByVal BasePath As String, ByVal ValidExtensionList As String, ByRef AllFiles As clsCollection(Of String), ByVal CutoffDate As Date)
        LocalFillFilesStart(BasePath, ValidExtensionList, AllFiles, True, False, CutoffDate)
    End Sub

    ''' <summary>
    ''' Keeps only files written strictly before CutoffDate.
    ''' </summary>
    Public Sub FillFilesBeforeDate(ByVal BasePath As String, ByVal ValidExtensionList As String, ByRef AllFiles As clsCollection(Of String), ByVal CutoffDate As Date)
        LocalFillFilesStart(BasePath, ValidExtensionList, AllFiles, False, True, CutoffDate)
    End Sub

    ''' <summary>
    ''' Walks BasePath and every subfolder depth first. Names stay relative to BasePath, such as
    ''' "sub\deep\a.txt".
    ''' </summary>
    Public Sub FillFilesRecursed(ByVal BasePath As String, ByVal ValidExtensionList As String, ByRef AllFiles As clsCollection(Of String))
        LocalFillFilesRecursedStart(BasePath, ValidExtensionList, AllFiles, False, False, Date.MinValue, False)
    End Sub

    Public Sub FillFilesAfterDateRecursed(ByVal BasePath As String, ByVal ValidExtensionList As String, ByRef AllFiles As clsCollection(Of String), ByVal CutoffDate As Date)
        LocalFillFilesRecursedStart(BasePath, ValidExtensionList, AllFiles, True, False, CutoffDate, False)
    End Sub

    Public Sub FillFilesBeforeDateRecursed(ByVal BasePath As String, ByVal ValidExtensionList As String, ByRef AllFiles As clsCollection(Of String), ByVal CutoffDate As Date)
        LocalFillFilesRecursedStart(BasePath, ValidExtensionList, AllFiles, False, True, CutoffDate, False)
    End Sub

    ''' <summary>
    ''' Normalizes the inputs for LocalFillFiles: the extension list becomes "*.a;*.b" patterns, and
    ''' the base path gets a trailing separator and is made absolute. Errors from that
    ''' normalization, such as an invalid path in GetFullPath, are rethrown to the caller, while
    ''' LocalFillFiles logs its own.
    ''' </summary>
    Private Sub LocalFillFilesStart(ByVal BasePath As String, ByVal ValidExtensionList As String, ByRef AllFiles As clsCollection(Of String), ByVal AfterDate As Boolean, ByVal BeforeDate As Boolean, ByVal CutoffDate As Date)
        Dim ExtArr() As String
        Dim BasePathLen As Integer

        If AllFiles Is Nothing Then
            AllFiles = New clsCollection(Of String)
        End If

        Try
            ValidExtensionList = ReformatExtensionList(ValidExtensionList)

            ExtArr = Split(ValidExtensionList, ";")

            BasePath = AddSlashIfMissing(BasePath)

            ' A relative base is resolved against the process's current directory, so the stripped
            ' names further on are computed from an absolute prefix.
            If Not System.IO.Path.IsPathRooted(BasePath) Then
                BasePath = System.IO.Path.GetFullPath(BasePath)
            End If

            ' This runs only when the first doubled backslash is past the first character, so a
            ' path that begins with a UNC prefix skips it. The test uses a literal backslash, not
            ' SEPCHAR.
            If Instr(BasePath, "\\") > 1 Then
                basepath = Replace(basepath, "\\", "\", 2)
            End If

            ' Length of the normalized base, used to cut it off each full path. With a base of
            ' "C:\data\", which is 8 characters, "C:\data\x.txt" becomes "x.txt".
            BasePathLen = Len(BasePath)

            ' Clears any earlier stop request, so this fill runs unless StopFillFiles is called
            ' while it is under way.
            StopFill = False

            LocalFillFiles(BasePath, BasePathLen, ExtArr, AllFiles, AfterDate, BeforeDate, CutoffDate)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Does the same normalization as LocalFillFilesStart but has no Try, so its exceptions reach
    ''' the public caller directly. BaseFolder starts as "", which means the walk begins at the root
    ''' itself.
    ''' </summary>
    Private Sub LocalFillFilesRecursedStart(ByVal BasePath As String, ByVal ValidExtensionList As String, ByRef AllFiles As clsCollection(Of String), ByVal AfterDate As Boolean, ByVal BeforeDate As Boolean, ByVal CutoffDate As Date, ByVal UseObjects As Boolean)
        'call fillfiles with the list in ExtensionList (acceptable extensions only)
        'doesn't look if file matches...just returns 'em all into AllFiles 
        Dim ExtArr() As String
        'base path (where we start) -- it's kept from the original
        Dim BasePathLen As Integer
        'base folder (current folder we are in; this is
        ' a recursive call
        Dim BaseFolder As String = ""

        If AllFiles Is Nothing Then
            AllFiles = New clsCollection(Of String)
        End If

        ValidExtensionList = ReformatExtensionList(ValidExtensionList)

        BasePath = AddSlashIfMissing(BasePath)
        StopFill = False

        'changed from current path
        If Not System.IO.Path.IsPathRooted(BasePath) Then
            BasePath = System.IO.Path.GetFullPath(BasePath)
        End If

        If Instr(BasePath, "\\") > 1 Then
            basepath = Replace(basepath, "\\", "\", 2)
        End If

        'calculate len for overall
        BasePathLen = Len(BasePath)

        ExtArr = Split(ValidExtensionList, ";")

        LocalFillFilesRecursed(BasePath, BasePathLen, BaseFolder, ExtArr, AllFiles, AfterDate, BeforeDate, CutoffDate)

    End Sub

    ''' <summary>
    ''' Turns a loose list into GetFiles patterns. "txt, doc" becomes "txt doc" once the separators
    ''' are replaced by spaces, and then "*.txt;*.doc". "*.txt" becomes "txt" and then "*.txt". Dots
    ''' are separators too, so "tar.gz" yields "*.tar;*.gz". An empty list becomes "*.*".
    ''' </summary>
    Private Function ReformatExtensionList(ByVal ExtensionList As String) As String
        '--change string of ext to proper format for fillfiles function

        'takes a list of extensions, one per line, -or- unquoted in a semicolon 
        'separated list, not a comma separated list (this is likely important,
        'due to windows extension delimiter stuff)
        'then add * to them 
        'convert to semicolon list separated 

        If ExtensionList = "" Then
            ExtensionList = "*.*"
        ElseIf Not ExtensionList = "*.*" Then
            'these characters usually surround the extension
            '   though could be a list of extensions
            '   so each extension is a simple string like dat
            ExtensionList = Replace(ExtensionList, "*.", " ")
            ExtensionList = Replace(ExtensionList, ";", " ")
            ExtensionList = Replace(ExtensionList, ".", " ")
            ExtensionList = Replace(ExtensionList, ",", " ")
            ExtensionList = Replace(ExtensionList, "*", " ")
            ExtensionList = cText.RemoveDblSpaces(ExtensionList)
            ExtensionList = ExtensionList.Trim()
            Dim myArr() As String = ExtensionList.Split(" ")
            ' One item needs only the "*." prefix. Several items are each prefixed and joined with
            ' ";", and the trailing ";" is cut off.
            If myArr.Length <= 1 Then
                'is likely a single extension, no need for reformatting
                'just add the leading *.
                ExtensionList = "*." & ExtensionList.Trim
            Else
                ExtensionList = ""
                For Each item As String In myArr
                    ExtensionList = ExtensionList & "*." & item & ";"
                Next
                'strip trailing ;
                ExtensionList = ExtensionList.Substring(0, ExtensionList.Length - 1)
            End If

        End If

        Return ExtensionList

    End Function

    ''' <summary>
    ''' A blank or whitespace-only path is returned unchanged rather than becoming a lone separator.
    ''' For example, "C:\a" gives "C:\a\", and "C:\a\" is left alone.
    ''' </summary>
    Public Function AddSlashIfMissing(ByVal PathToCheck As String) As String
        If PathToCheck.Trim <> "" AndAlso Not PathToCheck.EndsWith(SEPCHAR) Then PathToCheck = PathToCheck & SEPCHAR
        Return PathToCheck
    End Function

    ''' <summary>
    ''' Lists each pattern's files in one folder, filters them by write date, cuts BasePathLen
    ''' characters off each path and adds the rest to AllFiles, using the relative name as both item
    ''' and key. A missing folder returns at once with nothing added. A DirectoryNotFoundException
    ''' raised during the scan is ignored; other errors are logged.
    ''' </summary>
    Private Sub LocalFillFiles(ByVal BasePath As String, ByVal BasePathLen As Integer, ByVal ExtArr() As String, ByRef AllFiles As clsCollection(Of String), ByVal AfterDate As Boolean, ByVal BeforeDate As Boolean, ByVal CutoffDate As Date)
        'main iteration for a particular path 
        Dim PartPath As String
        Dim intProg As Integer
        Dim strThisFile As String
        Dim bDontAdd As Boolean
        Dim datFile As Date
        Dim colAllFiles As New clsCollection(Of String)

        If Not FolderExists(BasePath) Then
            Exit Sub
        End If

        Try
            If mvarStopFill Then Exit Sub

            'for each extension...
            For intLCV As Integer = 0 To ExtArr.Length - 1
                ' Empty patterns are skipped, since GetFiles would reject them.
                If ExtArr(intLCV).Length > 0 Then
                    'Return the entries and filenames in the Path
                    For Each entry As String In System.IO.Directory.GetFiles(BasePath, ExtArr(intLCV), System.IO.SearchOption.TopDirectoryOnly)
                        colAllFiles.Add(entry)
                    Next
                End If
            Next

            For Each FileName As String In colAllFiles
                strThisFile = FileName
                bDontAdd = False

                ' When both date flags are set, AfterDate wins, because BeforeDate is checked only
                ' in the Else branch.
                If AfterDate Or BeforeDate Then
                    datFile = FileModifiedDate(strThisFile)

                    If AfterDate Then
                        If datFile <= CutoffDate Then
                            bDontAdd = True
                        End If
                    ElseIf BeforeDate Then
                        If datFile >= CutoffDate Then
                            bDontAdd = True
                        End If
                    End If
                End If
                If Not bDontAdd Then
                    ' Mid is 1-based, so starting at BasePathLen + 1 drops exactly the base.
                    ' "C:\data\sub\x.txt" with a length of 8 gives "sub\x.txt".
                    PartPath = Mid(strThisFile, BasePathLen + 1)
                    AllFiles.Add(PartPath, PartPath)
                End If

                If intProg = 100 Then
                    intProg = 0

                    If mvarStopFill Then Exit Sub

                End If
            Next
        Catch exdne As IO.DirectoryNotFoundException
            'oh well, do nothing here
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
        End Try

    End Sub

    ''' <summary>
    ''' Depth-first walk. The files of the current folder are listed first and merged into AllFiles,
    ''' then Count and FillingFolder are raised, then each immediate subfolder is walked in turn.
    ''' The stop flag is checked before and after every step, so a stop leaves AllFiles holding
    ''' whatever had been merged by then.
    ''' </summary>
    Private Sub LocalFillFilesRecursed(ByVal BasePath As String, ByVal BasePathLen As Integer, ByVal BaseFolder As String, ByRef ExtArr() As String, ByRef AllFiles As clsCollection(Of String), ByVal AfterDate As Boolean, ByVal BeforeDate As Boolean, ByVal CutoffDate As Date)
        'main iteration for recursive search for files 
        Dim intProg As Integer
        Dim strTemp As String
        Dim DirArray As clsCollection(Of String)
        Dim colLclFiles As clsCollection(Of String)

        Try
            If mvarStopFill Then Exit Sub

            colLclFiles = New clsCollection(Of String)

            ' The folder listed is BasePath plus BaseFolder, but names are cut at the root's
            ' length, so they stay relative to the root. With root "C:\r\" and BaseFolder "a\",
            ' "C:\r\a\x.txt" becomes "a\x.txt".
            LocalFillFiles(IO.Path.Combine(BasePath, BaseFolder), BasePathLen, ExtArr, colLclFiles, AfterDate, BeforeDate, CutoffDate)

            If mvarStopFill Then Exit Sub

            'add the lcol to allfiles
            For Each fname As String In colLclFiles
                ' Blank names are skipped before merging, because each name is also used as its
                ' key in AllFiles.
                If fname.Length > 0 Then
                    AllFiles.Add(fname, fname)
                End If
            Next

            'clear it...same as redim preserve 0....
            RaiseEvent Count(AllFiles.Count)
            colLclFiles.Clear()

            'iterate subfolders
            DirArray = New clsCollection(Of String)

            If mvarStopFill Then Exit Sub

            RaiseEvent FillingFolder(IO.Path.Combine(BasePath, BaseFolder))

            ' The non-recursive listing returns the immediate subfolders relative to the current
            ' folder, each with a trailing separator, such as "b\". Combining that with BaseFolder
            ' gives the next relative folder, "a\b\".
            LocalFillFolders(IO.Path.Combine(BasePath, BaseFolder), DirArray, False)

            For Each strTemp In DirArray

                If mvarStopFill Then
                    Exit Sub
                End If

                LocalFillFilesRecursed(BasePath, BasePathLen, IO.Path.Combine(BaseFolder, strTemp), ExtArr, AllFiles, AfterDate, BeforeDate, CutoffDate)

                If mvarStopFill Then
                    Exit Sub
                End If

            Next

            '==main alg: 
            '1. Add all files for this folder 
            '2. for each subfolder, make a recursed call with path+subdir 
            'the collection must end up empty 
            DirArray.Clear()

        Catch exndp As ArgumentNullException
            ' An ArgumentNullException is logged as a blank extension; every other error is logged
            ' with the exception itself. In either case this folder's walk ends.
            cLog.AddAction("Fillfiles failed: One of the supplied extensions is blank")
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
        End Try

    End Sub

    Public Function FolderExists(ByVal Foldername As String) As Boolean
        Try
            ' Directory.Exists returns False rather than throwing for a bad or inaccessible path;
            ' the catch covers anything else.
            Return System.IO.Directory.Exists(Foldername)
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            Return False
        End Try
    End Function

    Public Function FillFolders(ByVal BasePath As String, ByRef Subfolders As clsCollection(Of String)) As Boolean
        ' Lists only the immediate subfolders of BasePath, each relative and ending in a
        ' separator.
        Return LocalFillFolders(BasePath, Subfolders, False)
    End Function

    Public Function FillFoldersRecursed(ByVal BasePath As String, ByVal BaseFolder As String, ByRef Subfolders As clsCollection(Of String)) As Boolean

        ' Lists every descendant folder of BasePath, as the two-argument overload does.
        Return LocalFillFolders(BasePath, Subfolders, True)
    End Function

    Public Function FillFoldersRecursed(ByVal BasePath As String, ByRef Subfolders As clsCollection(Of String)) As Boolean
        Return LocalFillFolders(BasePath, Subfolders, True)
    End Function

    ''' <summary>
    ''' Normalizes BasePath as the file fills do, lists folders one level or all levels deep, and
    ''' stores each one relative to BasePath with a trailing separator. Subfolders is replaced only
    ''' after the listing succeeds. A failed listing logs the error, leaves the caller's collection
    ''' untouched and returns False.
    ''' </summary>
    Private Function LocalFillFolders(ByVal BasePath As String, ByRef Subfolders As clsCollection(Of String), ByVal Recurse As Boolean) As Boolean
        Dim DirString() As String
        Dim intDirs As Integer
        Try
            BasePath = AddSlashIfMissing(BasePath)

            If Not System.IO.Path.IsPathRooted(BasePath) Then
                BasePath = System.IO.Path.GetFullPath(BasePath)
            End If

            If Instr(BasePath, "\\") > 1 Then
                basepath = Replace(basepath, "\\", "\", 2)
            End If

            Dim BasePathLen As Integer = Len(BasePath)

            If Recurse Then
                Try
                    DirString = System.IO.Directory.GetDirectories(BasePath, "*", System.IO.SearchOption.AllDirectories)
                Catch ex As Exception
                    cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
                    GoTo LocalExit
                End Try
            Else
                Try
                    DirString = System.IO.Directory.GetDirectories(BasePath, "*", System.IO.SearchOption.TopDirectoryOnly)
                Catch ex As Exception
                    cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
                    GoTo LocalExit
                End Try
            End If

            Subfolders = New clsCollection(Of String)
            For Each tFolder As String In DirString
                intDirs += 1

                'remove first part 
                tFolder = Mid(tFolder, BasePathLen + 1)

                'add relative path 
                If tFolder <> "." And tFolder <> ".." Then
                    ' "C:\a\b\c" under "C:\a\" becomes "b\c\", so the entry can be combined
                    ' directly with a file name or with another relative folder.
                    tFolder = tFolder & SEPCHAR
                    Subfolders.Add(tFolder, tFolder)
                End If

                ' The stop flag is read every tenth folder. A stop jumps to LocalExit, which
                ' returns False and leaves Subfolders holding the partial list.
                If intDirs >= 10 Then
                    intDirs = 0

                    If mvarStopFill Then
                        GoTo localexit
                    End If
                End If

            Next tFolder

            Return True
        Catch exdne As IO.DirectoryNotFoundException
            'oh well, do nothing here
            Return False
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            Return False
        End Try
LocalExit:

    End Function

    ''' <summary>
    ''' Erases the file first, then writes the non-empty items joined with line breaks, through
    ''' cFile and the method that matches the chosen encoding. An encoding value other than the
    ''' three handled leaves the file erased and writes nothing.
    ''' </summary>
    Public Sub WriteArray(ByVal Array() As String, ByVal Filename As String, ByVal SkipBlanks As Boolean, ByVal Encoding As FileEncoding)
        cFile.EraseFile(Filename)
        Dim strSB As New StringBuilder
        For Each Item As String In Array
            If Item.Length > 0 Then
                strSB.AppendLine(Item)
            End If
        Next
        Select Case Encoding
            Case FileEncoding.Unicode
                cFile.WriteUnicodeForced(Filename, strSB.ToString)
            Case FileEncoding.Ascii
                cFile.WriteAsciiForced(Filename, strSB.ToString)
            Case FileEncoding.SystemDefault
                cFile.WriteTextFile(Filename, strSB.ToString, True)
        End Select
    End Sub

    Public Function ReadAsciiFileIntoArray(ByVal Filename As String) As String()
        Return LoadTextFileIntoArray(Filename, False)
    End Function

    Public Function ReadUnicodeFileIntoArray(ByVal Filename As String) As String()
        Return LoadTextFileIntoArray(Filename, True)
    End Function

    ''' <summary>
    ''' A missing or unreadable file leaves tStr as "", so TextStringToArray receives an empty
    ''' string rather than Nothing.
    ''' </summary>
    Public Function LoadTextFileIntoArray(Filename As String, Unicode As Boolean) As String()
        Dim tStr As String = ""
        If Unicode Then
            ReadUnicodeForced(Filename, tStr)
        Else
            ReadAsciiForced(Filename, tStr)
        End If

        Return cText.TextStringToArray(tStr)

    End Function

    Public Function TextFileIntoArray(Filename As String, UseSystemEncoding As Boolean) As String()
        Dim tStr As String = ""
        ' Reads through ReadTextFile; a missing or unreadable file leaves tStr as "" before it is
        ' split.
        ReadTextFile(Filename, tStr, UseSystemEncoding)

        Return cText.TextStringToArray(tStr)

    End Function

    ''' <summary>
    ''' Creates the folder along with any missing parents. The result is True only when something
    ''' was created: an existing folder or a blank name returns False. This is why callers in this
    ''' class ignore the result instead of treating False as failure.
    ''' </summary>
    Public Function MkMissingDir(ByVal Foldername As String) As Boolean
        Dim RetBool As Boolean = False
        Try
            If FolderExists(Foldername) Then Exit Function
            If Foldername.Trim = "" Then Exit Function
            IO.Directory.CreateDirectory(Foldername)
            RetBool = True
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            Return False
        End Try
        Return RetBool
    End Function


    Public Function LastFolder(ByVal StringToCheck As String) As String

        ' Starting the reverse search one character before the end skips a trailing separator.
        ' "C:\a\b\" finds the separator at position 5 and takes "b\", and the Replace then strips
        ' it to "b". "C:\a\b" gives "b" as well.
        Dim intPos As Integer = InstrRev(StringToCheck, SEPCHAR, Len(StringToCheck) - 1)
        Dim strTemp As String
        If intPos = 0 Then
            strTemp = StringToCheck
        Else
            strTemp = Mid(StringToCheck, intPos + 1)
        End If
        strTemp = Replace(strTemp, SEPCHAR, "")
        Return strTemp
    End Function

    Public Function FirstFolder(ByVal StringToCheck As String) As String

        ' The search starts at position 4 to step over a drive prefix such as "C:\". "C:\a\b" then
        ' finds the separator at 5 and returns "C:\a". A string with no separator past position 3
        ' is returned whole.
        Dim intPos As Integer = InStr(4, StringToCheck, SEPCHAR)

        If intPos = 0 Then
            Return StringToCheck
        End If
        Return Left(StringToCheck, intPos - 1)

    End Function

    Public Function FirstFolderWithDrive(ByVal StringToCheck As String) As String
        ' GetPathRoot gives the root in the platform's form, such as "C:\", or "\\server\share"
        ' for a UNC path, and "" for a relative path.
        Return System.IO.Path.GetPathRoot(StringToCheck)
    End Function

    ''' <summary>
    ''' After is a 0-based index. The result is everything up to and including the first separator
    ''' at or after it. With "C:\a\b" and After 3, the separator is at index 4, giving "C:\a\". An
    ''' index past the end, or no separator there, returns "".
    ''' </summary>
    Public Function IncludingNextFolder(ByVal StringToCheck As String, ByVal After As Integer) As String
        Dim intPos As Integer

        If After > StringToCheck.Length Then Return ""

        intPos = StringToCheck.IndexOf(SEPCHAR, After)
        If intPos < 0 Then
            Return ""
        End If

        Return StringToCheck.Substring(0, intPos + 1)

    End Function

    Public Function RemoveFirstFolder(ByVal Folder As String) As String
        Dim tstring As String = FirstFolder(Folder)
        If Len(tstring) > 0 Then
            ' Keeps everything after FirstFolder's text, so the leading separator stays: "C:\a\b"
            ' gives "\b". A string with no further separator yields "".
            Return Mid(Folder, Len(tstring) + 1)
        Else
            Return Folder
        End If
    End Function

    Public Function RemoveLastFolder(ByVal Folder As String) As String
        ' Paths of three characters or fewer, such as "C:\", are treated as a bare root and
        ' returned unchanged.
        If Folder.Length <= 3 Then
            Return Folder
        End If
        Dim tstring As String = LastFolder(Folder)
        'we know firstfolder exists if len>3
        If Len(tstring) > 0 Then
            ' Cuts off the last folder and one more character. "C:\a\b\" (7 characters, last
            ' folder "b") keeps 5 characters, "C:\a\". "C:\a\b" keeps 4, "C:\a", so whether a
            ' trailing separator remains depends on the input.
            Return Left(Folder, Len(Folder) - Len(tstring) - 1)
        Else
            Return Folder
        End If
    End Function

    ''' <summary>
    ''' Removes at most one trailing separator.
    ''' </summary>
    Public Function RemoveSlashFromEnd(ByVal Folder As String) As String
        If Folder = "" Then Return ""
        If Folder.EndsWith(SEPCHAR) Then
            Return Left(Folder, Len(Folder) - 1)
        Else
            Return Folder
        End If
    End Function

    ''' <summary>
    ''' FileInfo.Length is a Long, so sizes above 2 GB are returned correctly. Any error, including
    ''' a missing file, is logged and returns 0.
    ''' </summary>
    Public Function Filesize(ByVal Filename As String) As Long
        '--given a file, returns size. handles large files. 
        Try
            Dim fi As New IO.FileInfo(Filename)
            Return fi.Length
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            Return 0
        End Try
    End Function

    Public Function FileSizeWhenOpen(ByVal Filename As String) As Long
        Try
            ' FileShare.ReadWrite lets the open succeed while another process still has the file
            ' open for writing, so the size can be read during a download or a copy. Errors return
            ' 0 without a log entry.
            Dim fstr As New IO.FileStream(Filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)

            Dim myLen As Long = fstr.Length
            fstr.Close()
            Return myLen
        Catch ex As Exception
            Return 0
        End Try

    End Function

    Public Function PathCombine(ByVal Part1 As String, ByVal Part2 As String) As String
        ' Path.Combine returns the second part alone when that part is rooted, so one leading
        ' separator is removed first. "C:\a" and "\b.txt" then give "C:\a\b.txt" rather than
        ' "\b.txt".
        If Part2.StartsWith(SEPCHAR) Then
            Part2 = Part2.Substring(1)
        End If
        Return IO.Path.Combine(Part1, Part2)
    End Function

    ''' <summary>
    ''' Moves one named file into Destfolder, creating the folder if needed. If the destination
    ''' already has a file of that name, the source copy is deleted and the destination is kept as
    ''' it is. The folders are compared case-insensitively with trailing separators added, so the
    ''' file is never deleted because both folders are the same.
    ''' </summary>
    Public Sub MoveIfMissingAndDelete(ByVal SourceFolder As String, ByVal FileOnly As String, ByVal Destfolder As String)
        Try
            If AddSlashIfMissing(SourceFolder).ToLower = AddSlashIfMissing(Destfolder).ToLower Then
                cLog.AddAction("Source and dest folders the same in MoveIfMissingAndDelete")
                Exit Sub
            End If
            Dim Sfile As String = IO.Path.Combine(SourceFolder, FileOnly)
            Dim Dfile As String = IO.Path.Combine(Destfolder, FileOnly)

            MkMissingDir(Destfolder)

            If FileExists(Dfile) Then
                EraseFile(Sfile)
            ElseIf FileExists(Sfile) Then
                MoveFile(Sfile, Dfile)
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
        End Try
    End Sub

    Public Function AddForwardSlashIfMissing(ByVal URL As String) As String
        ' Used for URLs, which always use "/" whatever SEPCHAR is; an empty string stays empty.
        If URL <> "" AndAlso Not URL.EndsWith("/") Then URL = URL & "/"
        Return URL
    End Function


    Public Function MoveFile(ByVal Sourcefilename As String, ByVal DestFilename As String) As Boolean
        'move, replacing any existing destination
        Try
            ' An existing destination is erased first, because File.Move will not replace an
            ' existing file. A missing source returns False without a log entry; other errors are
            ' logged as warnings.
            If FileExists(DestFilename) Then
                EraseFile(DestFilename)
            End If

            System.IO.File.Move(Sourcefilename, DestFilename)
            Return True
        Catch fnf As IO.FileNotFoundException
            Return False
        Catch ex As Exception
            cLog.AddWarning(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            Return False
        End Try
    End Function

    Public Function StripBadFileChar(ByVal ProposedFilename As String) As String
        Try
            'WARNING: For directories, call clean, or add backslash to the string 
            'removes invalid characters from a file name
            'uses a regular expression which searches for 1 or more occurences
            'of the invalid characters listed (replaces it with empty text)

            Dim strPath As String = ""
            Dim strFile As String = ProposedFilename

            ' Only a UNC or drive-letter path is split into its folder and its name, and only the
            ' name is cleaned. A relative path such as "a\b.txt" is treated entirely as a name, so
            ' its separators are removed.
            If ProposedFilename.StartsWith("\\") Or ProposedFilename.Contains(":\") Then
                'it is a path
                strPath = PathOnly(ProposedFilename)
                strFile = FileOnly(ProposedFilename)
            End If

            ' The bracket expression removes each listed character one at a time: ?, both slashes,
            ' *, :, <, > and |, plus SEPCHAR and ascii_DblQuote. "C:\tmp\a?b.txt" gives the name
            ' "ab.txt" and the result "C:\tmp\ab.txt".
            strFile = System.Text.RegularExpressions.Regex.Replace(strFile, "[\?|\\|\/|\*|\:|\>|\<|\||\" & SEPCHAR & "|\" & ascii_DblQuote & "]", "")

            If strPath = "" Then
                Return strFile
            Else
                Return IO.Path.Combine(strPath, strFile)
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            Return ProposedFilename
        End Try
    End Function

    ''' <summary>
    ''' Replaces characters that are invalid in file or folder names, along with &amp;, comma and %,
    ''' with spaces, so neighbouring words stay apart. Blank or whitespace-only input returns "".
    ''' Logged errors return the text as far as it had been cleaned.
    ''' </summary>
    Public Function CleanStringF(ByVal StringToClean As String) As String
        '--so it's valid for a filename, directory name

        'SIDE EFFECTS:  Also removes quotes, leading and trailing spaces

        'replace  \ / : * ? < > | with a space (not a dash) 
        '  else merges two words...if number in left and
        '    another in right, like two good words, 183, DAH series,
        '    would become 183-DAH
        'don't use dash! not good chars for filename, no business in web url?

        If IsNullOrWhiteSpace(StringToClean) Then Return ""


        Try

            StringToClean = Replace(StringToClean, "\", " ")
            StringToClean = Replace(StringToClean, SEPCHAR, " ")
            StringToClean = Replace(StringToClean, "/", " ")
            StringToClean = Replace(StringToClean, ":", " ")
            StringToClean = Replace(StringToClean, "*", " ")
            StringToClean = Replace(StringToClean, "?", " ")
            StringToClean = Replace(StringToClean, "<", " ")
            StringToClean = Replace(StringToClean, ">", " ")
            StringToClean = Replace(StringToClean, "|", " ")
            StringToClean = Replace(StringToClean, "&", " ")

            StringToClean = Replace(StringToClean, ",", " ")
            StringToClean = Replace(StringToClean, "%", " ")

            ' These checks match only the exact upper-case words, before the final Trim, so "con"
            ' or " CON" pass through unchanged.
            If StringToClean = "PRN" Then StringToClean = "PRN1"
            If StringToClean = "CON" Then StringToClean = "CON1"
            If StringToClean = "NUL" Then StringToClean = "NUL1"
            If StringToClean = "AUX" Then StringToClean = "AUX1"

            ' Quotes are replaced last, and only then is the whole result trimmed.
            StringToClean = Replace(StringToClean, ascii_DblQuote, " ").Trim

        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
        End Try
        Return StringToClean
    End Function

    Public Sub CleanString(ByRef StringToClean As String)
        StringToClean = CleanStringF(StringToClean)
    End Sub

    Public Function ExtOnly(ByVal Filename As String) As String

        'side effect: leaves out period

        Dim ExStr As String = ""

        Try
            ' GetExtension keeps only the text after the last dot, with the dot: "archive.tar.gz"
            ' gives ".gz" and then "gz". A name with no dot gives "", and Nothing gives Nothing,
            ' which is returned as "".
            ExStr = System.IO.Path.GetExtension(Filename)
            If ExStr Is Nothing Then
                Return ""
            End If

            Return ExStr.Replace(".", "")
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
        End Try

        Return ExStr
    End Function

    Public Function RemoveDrive(ByVal FileWithPath As String) As String

        ' Drops the UNC "\\" prefix or a leading "X:\". "\\srv\share\x" gives "srv\share\x",
        ' "C:\a\x" gives "a\x", and anything else is returned unchanged.
        If FileWithPath.StartsWith("\\") Then
            FileWithPath = FileWithPath.Substring(2)
        ElseIf FileWithPath.IndexOf(":\") = 1 Then
            FileWithPath = FileWithPath.Substring(3)
        End If

        Return FileWithPath

    End Function

    Public Function ExtWithDot(ByVal Filename As String) As String

        'include period
        'otherwise same

        Dim ExStr As String = ""

        Try
            ' Same as ExtOnly but keeps the dot: "a.txt" gives ".txt".
            ExStr = System.IO.Path.GetExtension(Filename)
            If ExStr Is Nothing Then
                Return ""
            End If

            Return ExStr
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
        End Try

        Return ExStr
    End Function

    ''' <summary>
    ''' Returns False when the file is missing or cannot be read, and leaves TextString as it was in
    ''' that case. Nothing is logged.
    ''' </summary>
    Public Function ReadUnicodeForced(ByVal Filename As String, ByRef TextString As String) As Boolean
        Try
            If cFile.FileExists(Filename) Then
                TextString = System.IO.File.ReadAllText(Filename, System.Text.Encoding.UTF8)
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    Public Function ReadUnicodeForcedF(ByVal Filename As String) As String
        Try
            ' An empty result may mean an empty file or a failed read; the two cannot be told
            ' apart.
            Return System.IO.File.ReadAllText(Filename, System.Text.Encoding.UTF8)
            'function version 
            '-- mostly because it's easier to use this 
            '-- in a function call 
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function ReadAsciiForcedF(ByVal Filename As String) As String
        Try
            Return System.IO.File.ReadAllText(Filename, System.Text.Encoding.ASCII)
            'function version 
            '-- mostly because it's easier to use this 
            '-- in a function call 
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function ReadAsciiForced(ByVal Filename As String, ByRef TextString As String) As Boolean
        Try
            ' ASCII decoding turns every byte above 127 into "?". On failure a warning is logged
            ' and TextString is left unchanged.
            TextString = System.IO.File.ReadAllText(Filename, System.Text.Encoding.ASCII)

            Return True
        Catch ex As Exception
            cLog.AddWarning(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The returned reader belongs to the caller, who must close it. This StreamReader constructor
    ''' also honours a byte order mark it finds, so the UTF-8 or ASCII choice matters only for files
    ''' without one.
    ''' </summary>
    Public Function OpenExistingFileAuto(ByVal Filename As String) As System.IO.StreamReader
        'calls IsUnicodeFile and auto detects whether its a unicode or ascii file
        '   then returns the appropriate streamreader
        'returns nothing if any problem
        '   like doesn't exist
        Try
            If IsUnicodeFile(Filename) Then
                Return New System.IO.StreamReader(Filename, System.Text.Encoding.UTF8)
            Else
                Return New System.IO.StreamReader(Filename, System.Text.Encoding.ASCII)
            End If
        Catch ex As Exception
            cLog.AddWarning(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            Return Nothing
        End Try

    End Function

    Public Function OpenAppendAsciiFile(ByVal Filename As String) As System.IO.StreamWriter
        Try
            ' A missing file is created with the same ASCII writer used for new output, so the
            ' caller always receives a writer positioned at the end.
            If Not FileExists(Filename) Then
                Return CreateOutputAsciiFile(Filename)
            End If

            Dim objSW As New System.IO.StreamWriter(Filename, True, System.Text.Encoding.ASCII)

            Return objSW
        Catch ex As Exception
            cLog.AddWarning(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            cLog.AddAction("Unable to open file for append: " & Filename)
            Return Nothing
        End Try
    End Function

    Public Function AppendToUnicodeFile(ByVal Filename As String, ByRef TextString As String) As Boolean

        'appends a single string onto the end of a file 
        ' for use in a web app, likely to keep a counter 
        'or write log entries

        'content should not have any vbcrlfs in it
        Try
            ' Appends the text and a CRLF as UTF-8. Returning Nothing from this Boolean function
            ' gives False.
            System.IO.File.AppendAllText(Filename, TextString & vbCrLf, System.Text.Encoding.UTF8)
            Return True
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            Return Nothing
        End Try
    End Function

    Public Function AppendToTextFile(ByVal Filename As String, ByVal TextString As String, Optional ByVal UseSystemEncoding As Boolean = False) As Boolean
        Try
            If UseSystemEncoding Then
                ' Each call adds the text followed by CRLF. The file is created if missing, but
                ' its folder is not.
                System.IO.File.AppendAllText(Filename, TextString & vbCrLf, System.Text.Encoding.Default)
            Else
                System.IO.File.AppendAllText(Filename, TextString & vbCrLf, System.Text.Encoding.ASCII)
            End If

            Return True
        Catch excep As Exception
            cLog.AddAction(excep, System.Reflection.MethodInfo.GetCurrentMethod())
            Return False
        End Try
    End Function

    Public Function FileExistsRecursed(ByVal Folder As String, ByVal Filename As String) As Boolean
        Try
            ' GetDirectoryName drops the last path element, so Folder must end with a separator:
            ' "C:\data\" searches C:\data, while "C:\data" searches C:\. Filename is a search
            ' pattern, so wildcards work, and every subfolder is searched.
            Dim strDir As String = IO.Path.GetDirectoryName(Folder)
            If strDir = "" Then
                strDir = "." & SEPCHAR
            End If

            Dim myarr() As String = System.IO.Directory.GetFiles(strDir, Filename, IO.SearchOption.AllDirectories)

            If Not myarr Is Nothing Then
                If myarr.Length > 0 Then
                    Return True
                End If
            End If

        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
        End Try
        Return False
    End Function

    Public Function WriteUnicodeForced(ByVal Filename As String, ByVal TextString As String) As Boolean
        '--writes to a file, then closes it
        'sample usage: writeunicodeforced(fname, "this is being saved")

        Try

            'erase is in a try also, this does not throw an error if file is open
            Try
                EraseFile(Filename)
            Catch ex As Exception
            End Try

            ' Encoding.UTF8 writes a byte order mark, which is what lets IsUnicodeFile and the
            ' Auto readers recognize the file later.
            System.IO.File.WriteAllText(Filename, TextString, System.Text.Encoding.UTF8)

            Return True
        Catch excep As Exception
            cLog.AddAction(excep, System.Reflection.MethodInfo.GetCurrentMethod())
            Return False
        End Try
    End Function

    Public Function OpenOutputAsciiStream(ByVal Filename As String) As System.IO.StreamWriter
        Return CreateOutputAsciiFile(Filename)
    End Function


    ''' <summary>
    ''' Closes any stream; a Nothing argument or a failed close is logged and returns False.
    ''' </summary>
    Public Function CloseFile(ByVal AnyFileStreamObject As IO.Stream) As Boolean
        Try
            'this works for filestreams and other types of streams
            AnyFileStreamObject.Close()
            Return True
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            Return False
        End Try
    End Function

    Public Function OpenOutputUnicodeStream(ByVal Filename As String) As System.IO.StreamWriter
        'obsolete -- use CreateOutputUnicodeFile
        Return CreateOutputUnicodeFile(Filename)
    End Function

    ''' <summary>
    ''' Overwrites any existing file. The writer belongs to the caller, and Nothing is returned if
    ''' the file cannot be created.
    ''' </summary>
    Public Function CreateOutputAsciiFile(ByVal Filename As String) As System.IO.StreamWriter
        Try
            Dim objSW As New System.IO.StreamWriter(Filename, False, System.Text.Encoding.ASCII)
            Return objSW
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            Return Nothing
        End Try
    End Function

    Public Function CreateOutputUnicodeFile(ByVal Filename As String) As System.IO.StreamWriter
        Try
            ' The StreamWriter default is UTF-8 without a byte order mark, so IsUnicodeFile does
            ' not flag files written this way.
            Dim objSW As New System.IO.StreamWriter(Filename, False)
            Return objSW
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            Return Nothing
        End Try
    End Function

    Public Function EraseFolder(ByVal Foldername As String, Optional ByVal Recursive As Boolean = False) As Boolean
        Try
            ' A recursive delete removes all contents, and its failure is logged. A plain delete
            ' works only on an empty folder and returns False without logging when the folder is
            ' not empty or cannot be removed.
            If Recursive Then
                IO.Directory.Delete(Foldername, Recursive)
                Return True
            Else
                Try
                    IO.Directory.Delete(Foldername, Recursive)
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            End If
        Catch ex As Exception
            If Recursive Then
                cLog.AddAction("Unable to recursive delete folder " & Foldername)
            Else
                cLog.AddAction("Unable to delete folder " & Foldername)
            End If
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Counts lines through OpenExistingFileAuto, so the encoding is chosen by byte order mark. A
    ''' missing file, or any error, returns the default value of 0.
    ''' </summary>
    Public Function LinesInFile(ByVal Filename As String) As Long
        'reads a file...useful for counting lines, or 
        ' for processing break after 100

        Try
            If FileExists(Filename) Then
                Dim objSR As System.IO.StreamReader
                Dim tline As String
                Dim lngCount As Long

                objSR = OpenExistingFileAuto(Filename)

                Try
                    Do Until objSR.EndOfStream
                        tline = objSR.ReadLine()
                        lngCount += 1
                    Loop
                    Return lngCount

                Catch ex As Exception
                    cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
                Finally
                    objSR.Close()
                End Try
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod())
        End Try
    End Function

    ''' <summary>
    ''' Wraps the name in single quotes and turns each inner quote into the close-escape-reopen
    ''' sequence, so "it's" becomes 'it'\''s'. Text that already starts and ends with a quote is
    ''' returned as is.
    ''' </summary>
    Public Function EscapeUnixFile(ByVal FileAndOrPath As String) As String
        '--uses ' around the file   and ' to escape the single ' internally

        If FileAndOrPath.StartsWith("'") And FileAndOrPath.EndsWith("'") Then Return FileAndOrPath

        FileAndOrPath = Replace(FileAndOrPath, "'", "'\''")

        FileAndOrPath = "'" & FileAndOrPath & "'"

        Return FileAndOrPath

    End Function

    ''' <summary>
    ''' Reads the file as ASCII and keeps the non-blank lines. When WithKey converts to True, each
    ''' line is also its own key and repeated lines are kept once. An unreadable file gives an empty
    ''' collection.
    ''' </summary>
    Public Function AsciiFileIntoCollection(ByVal Filename As String, ByVal WithKey As String) As clsCollection(Of String)
        Dim col As New clsCollection(Of String)

        Dim tstr As String = ""

        tstr = ReadAsciiForcedF(Filename)

        Dim strarr() As String = cText.TextStringToArray(tstr)

        For Each line As String In strarr
            If line.Trim <> "" Then
                If WithKey Then
                    If Not col.Contains(line) Then
                        col.Add(line, line)
                    End If
                Else
                    col.Add(line)
                End If
            End If
        Next

        Return col
    End Function

    Public Sub WriteCollectionToAsciiFile(ByVal Filename As String, ByVal cCol As clsCollection(Of String))
        'note: no blanks removed
        Dim strSB As New StringBuilder
        Try
            ' Every item is written, blank ones included, each followed by a line break; the write
            ' goes through WriteAsciiForced, which creates the folder first.
            For Each cItem As String In cCol
                strSB.AppendLine(cItem)
            Next
            WriteAsciiForced(Filename, strSB.ToString)
        Catch ex As Exception
            'do nothing
        End Try
    End Sub

    Public Sub WriteCollectionToUnicodeFile(ByVal Filename As String, ByVal cCol As clsCollection(Of String))
        'note: no blanks removed
        Dim strSB As New StringBuilder
        Try
            For Each cItem As String In cCol
                strSB.AppendLine(cItem)
            Next
            ' Written as UTF-8 with a byte order mark, through WriteUnicodeForced.
            WriteUnicodeForced(Filename, strSB.ToString)
        Catch ex As Exception
            'do nothing
        End Try

    End Sub

    ''' <summary>
    ''' A folder counts as empty only when it has no files under either pattern and no subfolders.
    ''' Any error, including a missing folder, returns False, so "not empty" also covers "could not
    ''' check".
    ''' </summary>
    Public Function FolderIsEmpty(ByVal Foldername As String) As Boolean
        Try
            If System.IO.Directory.GetFiles(Foldername, "*.*", IO.SearchOption.TopDirectoryOnly).Count > 0 Then
                Return False
            End If
            If System.IO.Directory.GetFiles(Foldername, "*", IO.SearchOption.TopDirectoryOnly).Count > 0 Then
                Return False
            End If

            If System.IO.Directory.GetDirectories(Foldername, "*", IO.SearchOption.TopDirectoryOnly).Count > 0 Then
                Return False
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces the other platform's separator with SEPCHAR. On Windows "a/b" becomes "a\b"; with
    ''' "/" as SEPCHAR, "a\b" becomes "a/b".
    ''' </summary>
    Public Function ConvertSlashes(ByVal FileWithPath As String) As String
        Dim tstring As String
        If SEPCHAR = "/" Then
            'on unix, convert backslashes to forward slashes
            tstring = "\"
        Else
            tstring = "/"
        End If
        Return Replace(FileWithPath, tstring, SEPCHAR)
    End Function

    ''' <summary>
    ''' Opens the file for append with FileShare.None. The open fails if any other handle is open on
    ''' the file, and that failure returns False. A missing file counts as closed and returns True.
    ''' </summary>
    Public Function FileIsClosed(ByVal Filename As String) As Boolean
        '--test to determine if .net holds a lock on a file, say, after copy
        '   deleting doesn't work until lock is gone (to completley prevent 
        '   one form to delete the file of another form
        'open the file...and look if it can be written to... then close again
        '   returns false on error
        'note: if this isn't sufficient (lock still being held since off by a
        '   small fraction of a second and deleting single file), use a loop
        '   to test 100 x with a 500ms sleep
        Dim tbool As Boolean = True
        Try
            If Not cFile.FileExists(Filename) Then Return True

            Dim fp As IO.FileStream = System.IO.File.Open(Filename, System.IO.FileMode.Append, System.IO.FileAccess.Write, System.IO.FileShare.None)
            If fp.CanWrite Then
                tbool = True
            Else
                tbool = False
            End If
            fp.Close()
        Catch ex As Exception
            tbool = False
        End Try
        Return tbool
    End Function

End Class
End Namespace
