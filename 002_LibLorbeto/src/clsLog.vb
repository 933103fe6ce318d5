' Keeps an in-memory, timestamped log that every Add-style overload funnels into, echoing each
' line to the console and remembering the latest one. Lines stay buffered in colLog until
' WriteActionsToLog appends them in UTF-8 to CurrentLogFilename and empties the buffer, unless
' NoLogging is set. Calling AddAction with NewLog True first resets the file when it was last
' written before today or has grown past the size limit, then writes a header describing runtime,
' culture and encoding settings. Critical entries are also raised through the Critical event so a
' host can react.
Imports System.IO
Imports System.Collections.ObjectModel
Imports LibLorbeto.Globals

Public Class clsLog

    Public Event Critical(ByVal Message As String)
    Public Event LogMsgBox(ByVal Message As String)

    ''' <summary>
    ''' When True, WriteActionsToLog returns at once and lines just accumulate in memory; Add still
    ''' buffers and prints them.
    ''' </summary>
    Private mvarNoDiskLogging As Boolean = False
    ''' <summary>
    ''' Byte limit checked when a new log starts; a same-day file bigger than this is erased rather
    ''' than appended to.
    ''' </summary>
    Private Const MaxLogStartupSize As Integer = 250000

    Property NoLogging As Boolean
        Get
            NoLogging = mvarNoDiskLogging
        End Get
        Set(value As Boolean)
            mvarNoDiskLogging = value
        End Set
    End Property

    Property CurrentLogFilename As String
        Get
            CurrentLogFilename = mvarLogfilename
        End Get
        Set(value As String)
            mvarLogfilename = value
        End Set
    End Property


    ''' <summary>
    ''' Runs only from AddAction with NewLog True, so a fresh session either continues today's small
    ''' file or starts a new one. Failures are logged to the buffer instead of thrown, so startup
    ''' logging still goes on.
    ''' </summary>
    Private Sub DeleteLogIfOlderThanToday()
        Try
            If File.Exists(mvarLogfilename) Then
                ' Compares calendar dates only, so a file written at 23:59 yesterday is erased
                ' while one from 00:01 today is kept.
                If File.GetLastWriteTime(mvarLogfilename).Date < Date.Now.Date Then   'Has been written to before
                    cFile.EraseFile(mvarLogfilename)
                Else
                    If cFile.Filesize(mvarLogfilename) > MaxLogStartupSize Then
                        cFile.EraseFile(mvarLogfilename)
                    End If
                End If
            End If
        Catch ex As Exception
            AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
    End Sub

    ''' <summary>
    ''' Buffer of timestamped lines not yet written to disk; it is public, so callers can read or
    ''' alter it directly.
    ''' </summary>
    Public colLog As New Collection(Of String)

    ''' <summary>
    ''' Folder of the executing assembly, from its CodeBase URI converted to a local file path.
    ''' </summary>
    Dim AppFolder As String = Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase).LocalPath)
    Dim mvarLogfilename As String = ""

    Public Function Count() As Integer
        Return colLog.Count
    End Function

    Public Sub Clear()
        colLog.Clear()
    End Sub

    Public Sub OverrideLogFilename(ByVal NewFilename As String)
        mvarLogfilename = NewFilename
    End Sub

    ''' <summary>
    ''' Every logging method ends here, and each line becomes mvarLatestLine.
    ''' </summary>
    Public Sub Add(ByVal LogText As String)
        ' Prefixes a time such as "14:05:09 ", so "Started" is stored as "14:05:09 Started".
        LogText = AddTimeStamp(LogText)
        mvarLatestLine = LogText
        colLog.Add(LogText)
        Console.WriteLine(LogText)
    End Sub

    Public Sub AddAction(ByVal LogText As String)
        Add(LogText)
    End Sub

    Public Sub AddAction(ByVal LogText As String, ByVal NewLog As Boolean)
        If NewLog = True Then
            ' Must come before any Add so the date and size check sees the file as the previous
            ' run left it.
            DeleteLogIfOlderThanToday()
            Add("")
            Add("")
            Add("")
            Add("")
            Add("-----------------------------------")
            Add("")
            Add("Log started: " & Date.Now.Date.ToShortDateString)
            ' CurrentLogFilename should be set before this call, since the header names it as the
            ' target.
            Add("Logging to " & CurrentLogFilename)
            Add("")
            Add("")
            Add("RELEASE compile")
            Try
                Add("")
                Add("RELEASE compile")
                Add("System version: " & System.Runtime.InteropServices.RuntimeEnvironment.GetSystemVersion.ToString)
                Add("")
                Add("Date format: " & Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern)
                Add("Date separator: " & Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator)
                Add("")
                Add("Directory char: " & CyriRia.SEPCHAR)
                Add("")
                Add("System Text Encoding: " & System.Text.Encoding.Default.BodyName)
                Add("System Codepage: " & System.Text.Encoding.Default.CodePage)
                Add("Single byte system: " & System.Text.Encoding.Default.IsSingleByte)
                Add("Installed language: " & Globalization.CultureInfo.CurrentCulture.EnglishName)
                Add("")
                Add("True string: " & TrueStr & " (True = " & CInt(True) & ")")
                Add("False string: " & FalseStr & " (False = " & CInt(False) & ")")
            Catch ex As Exception
                ' A failure reading any of these environment values becomes one logged line, and
                ' the header still gets its closing rule and the caller's text.
                AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
            End Try
            Add("-----------------------------------")
        End If
        Add(LogText)
    End Sub

    Public Sub AddAction(ByVal ex As Exception)
        Add(ex.Message)
    End Sub

    Public Sub AddAction(ByVal ex As System.Exception, ByVal Methodbase As String)
        Add(ex.Message & " in " & Methodbase)
    End Sub

    Public Sub AddAction(ByVal ErrorMessage As String, ByVal Methodbase As String)
        Add(ErrorMessage & " in " & Methodbase)
    End Sub

    Public Sub AddError(ByVal ErrorMessage As String, ByVal Methodbase As String)
        Add(ErrorMessage & " in " & Methodbase)
    End Sub

    Public Sub AddError(ByVal ErrorMessage As String, ByVal Methodbase As System.Reflection.MethodBase)
        Add(ErrorMessage & " in " & MethodBaseToString(Methodbase))
    End Sub

    Public Sub AddAction(ByVal ErrorMessage As String, ByVal Methodbase As System.Reflection.MethodBase)
        Add(ErrorMessage & " in " & MethodBaseToString(Methodbase))
    End Sub

    ''' <summary>
    ''' Yields "TypeName:MethodName", e.g. "clsLog:Add", using the type the MethodBase was obtained
    ''' through.
    ''' </summary>
    Private Function MethodBaseToString(ByVal MethodBase As System.Reflection.MethodBase) As String
        Return MethodBase.ReflectedType.Name & ":" & MethodBase.Name
    End Function

    Public Sub AddAction(ByVal ex As Exception, ByVal Methodbase As System.Reflection.MethodBase)
        Add(ex.Message & " in " & MethodBaseToString(Methodbase))
    End Sub


    Public Sub AddCritical(ByVal ex As System.Exception, ByVal Methodbase As System.Reflection.MethodBase)
        ' Builds one entry spanning two lines: "Critical Error in Type:Method", a CR LF, then the
        ' exception message.
        Dim ExceptionText As String = "Critical Error in " & MethodBaseToString(Methodbase) & Compat.modCompatGlobals.vbCrLf & ex.Message
        Add(ExceptionText)
        ' Raised after the line is buffered, so a handler that calls WriteActionsToLog already
        ' finds it in colLog.
        RaiseEvent Critical(ExceptionText)
    End Sub

    Public Sub AddCritical(ByVal Message As String)
        Add(Message)
        RaiseEvent Critical(Message)
    End Sub

    Public Sub AddWarning(ByVal Message As String)
        Add(Message)
    End Sub

    Public Sub AddWarning(ByVal Message As String, ByVal Methodbase As System.Reflection.MethodBase)
        Add(Message & " in " & MethodBaseToString(Methodbase))
    End Sub

    Public Sub AddWarning(ByVal ex As Exception, ByVal Methodbase As System.Reflection.MethodBase)
        Add(ex.Message & " in " & MethodBaseToString(Methodbase))
    End Sub

    Public Sub AddDebug(ByVal LogText As String)
        Add("DEBUG: " & LogText)
    End Sub

    Public Sub AddIfTrue(ByVal OnlyIfTrue As Boolean, ByVal Logtext As String)
        If OnlyIfTrue Then
            Add("ExtraLogging: " & Logtext)
        End If
    End Sub

    Public Sub AddDebug(ByVal ErrorMessage As String, ByVal Methodbase As System.Reflection.MethodBase)
        Add("DEBUG: " & ErrorMessage & " in " & MethodBaseToString(Methodbase))
    End Sub

    Public Sub LogEvent(ByVal LogText As String, ByVal ClearFirst As Boolean)
        AddAction(LogText, ClearFirst)
    End Sub

    Public Sub LogEvent(ByVal LogText As String)
        Add(LogText)
    End Sub

    ''' <summary>
    ''' Uses 24-hour time of day only; the date appears just in the header written at log start. On
    ''' any formatting failure the text is returned unstamped.
    ''' </summary>
    Private Function AddTimeStamp(ByVal LogText As String) As String
        Try
            Return Date.Now.ToString("HH:mm:ss ") & LogText
        Catch ex As Exception
            Return LogText
        End Try
    End Function

    ''' <summary>
    ''' Every line, including the last, is followed by LineEnding; an empty buffer yields an empty
    ''' string.
    ''' </summary>
    Public Function EntireLog(LineEnding As String) As String
        Dim strBuilder As New Text.StringBuilder
        If colLog.Count > 0 Then
            Try
                For Each Logline As String In colLog
                    strBuilder.Append(Logline & LineEnding)
                Next
            Catch ex As Exception
                'Do nuffing
            End Try
        End If
        Return strBuilder.ToString
    End Function

    Public Sub WriteActionsToLog()
        Try
            WriteActionsToLog(Compat.modCompatGlobals.vbCrLf)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The buffer is cleared only after AppendAllText succeeds, so on an I/O failure the exception
    ''' propagates and the lines stay queued for the next attempt. AppendAllText creates the file
    ''' when it is missing.
    ''' </summary>
    Public Sub WriteActionsToLog(LineEnding As String)
        If mvarNoDiskLogging Then Exit Sub
        If colLog.Count > 0 Then
            Try
                File.AppendAllText(CurrentLogFilename, EntireLog(LineEnding), System.Text.Encoding.UTF8)
                colLog.Clear()
            Catch ex As Exception
                Throw ex
            End Try
        End If
    End Sub

    Public Sub ShowMinorError(ByVal ErrorMsg As String)
        AddAction("Error: " & ErrorMsg)
    End Sub

    Public Sub ShowMinorError(ByVal ErrorMsg As String, ByVal Method As System.Reflection.MethodBase)
        ' Wraps the text in an Exception so both overloads share one format: "Error: text in
        ' Type:Method".
        ShowMinorError(New Exception(ErrorMsg), Method)
    End Sub

    Public Sub ShowMinorError(ByVal Ex1 As Exception, ByVal Method As System.Reflection.MethodBase, Optional ByVal SuppressSubmitError As Boolean = False)
        Try
            AddAction("Error: " & Ex1.Message, Method)
        Catch ex As Exception
            AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
    End Sub

    ''' <summary>
    ''' Last line passed through Add, including its timestamp; Nothing until the first Add.
    ''' </summary>
    Private mvarLatestLine As String

    Public ReadOnly Property GetLatest() As String
        Get
            Return mvarLatestLine
        End Get
    End Property

End Class
