Option Explicit On

Imports System.Drawing
Imports LibLorbeto.Compat
Imports LibLorbeto.Globals

''' <summary>
''' Settings are held in memory until SaveSettings writes them one per line as title,value.
''' LoadSettings replaces everything in memory with the file's contents. The typed sGet overloads
''' catch their own errors, so a missing title or a value that does not convert gives the caller's
''' default.
''' </summary>
Public Class clsSettings

    ''' <summary>
    ''' Titles are compared case-insensitively with the invariant culture, so "Width" and "WIDTH"
    ''' are one setting. 500 is only the starting capacity and the list grows past it.
    ''' </summary>
    Private slSettings As SortedList = New SortedList(New System.Collections.CaseInsensitiveComparer(System.Globalization.CultureInfo.InvariantCulture), 500)
    Private mvarCurrentSettingsFile As String = ""
    Private cText As New clsText
    Private cFile As New CyriRia.clsFile

    '---------------------------------------------------------------------------------------
    ' Name          : CurrentSettingsFile
    ' Scope         : private
    ' Access        : readonly
    ' Type          : string
    ' Description   : The file 
    '---------------------------------------------------------------------------------------
    ' 
    Public ReadOnly Property CurrentSettingsFile As String
        Get
            Return mvarCurrentSettingsFile
        End Get
    End Property

    '---------------------------------------------------------------------------------------
    ' Name          : SettingsCount
    ' Scope         : private
    ' Access        : readonly
    ' Type          : Integer
    ' Description   : 
    '---------------------------------------------------------------------------------------
    ' 
    Public ReadOnly Property SettingsCount As Integer
        Get
            Return slSettings.Count
        End Get
    End Property

    '---------------------------------------------------------------------------------------
    ' Name          : OverrideSettingsFile
    ' Scope         : public
    ' Access        : no return
    ' Parameters    : string
    ' Description   : Allows a setting an entirely different file to load from
    '---------------------------------------------------------------------------------------
    ' 
    Public Sub OverrideSettingsFile(NewSettingsFile As String)
        ' Only the remembered file name changes; nothing is loaded or saved here.
        mvarCurrentSettingsFile = NewSettingsFile
    End Sub

    '---------------------------------------------------------------------------------------
    ' Name          : sSetTextBlock
    ' Scope         : public
    ' Access        : no return
    ' Parameters    : string,string
    ' Description   : Converts the settting that has any CrLf chars into textblock
    '---------------------------------------------------------------------------------------
    ' 
    Public Sub sSetTextBlock(SettingTitle As String, SettingValue As String)

        ' Only CR LF pairs are replaced, which keeps the value on one line of the settings file; a
        ' lone CR or LF stays in the value. Read it back with sGetTextBlock, since ReadList
        ' reverses a different marker.
        SettingValue = SettingValue.Replace(modCompatGlobals.vbCrLf, "<b!r>")
        AddSetting(SettingTitle, SettingValue)

    End Sub

    '---------------------------------------------------------------------------------------
    ' Name          : sSet
    ' Scope         : public
    ' Access        : no return
    ' Parameters    : string,Color
    ' Description   : Store a colour as a simple number
    '---------------------------------------------------------------------------------------
    ' 
    Public Sub sSet(SettingTitle As String, ColorValue As Color)
        ' ToArgb packs alpha, red, green and blue into one Integer, which the Color overload of
        ' sGet turns back with Color.FromArgb.
        AddSetting(SettingTitle, ColorValue.ToArgb)
    End Sub

    '---------------------------------------------------------------------------------------
    ' Name          : StoreList
    ' Scope         : public
    ' Access        : no return
    ' Parameters    : string,string
    ' Description   : Stores a list with CRLF replaced by ^m^p
    '---------------------------------------------------------------------------------------
    ' 
    Public Sub StoreList(SettingTitle As String, ListWithCRLF As String)
        Dim sRet As String

        ' Pairs with ReadList, which reverses only "^m^p". Text stored with sSetTextBlock uses
        ' "<b!r>" instead.
        sRet = ListWithCRLF.Replace(modCompatGlobals.vbCrLf, "^m^p")
        sSet(SettingTitle, sRet)

    End Sub

    '---------------------------------------------------------------------------------------
    ' Name          : ReadList
    ' Scope         : public
    ' Access        : string
    ' Parameters    : string
    ' Description   : Return a list that has embedded ""^rn^m" return to CRLF
    '---------------------------------------------------------------------------------------
    ' 
    Public Function ReadList(SettingTitle As String) As String
        Dim sRet As String
        sRet = sGet(SettingTitle, "")
        Return sRet.Replace("^m^p", modCompatGlobals.vbCrLf)
    End Function

    '---------------------------------------------------------------------------------------
    ' Name          : sSet
    ' Scope         : public
    ' Access        : No return
    ' Parameters    : string,object
    ' Description   : 
    '---------------------------------------------------------------------------------------
    ' 
    Public Sub sSet(SettingTitle As String, SettingValue As Object)

        AddSetting(SettingTitle, SettingValue)

    End Sub

    '---------------------------------------------------------------------------------------
    ' Name          : sSet
    ' Scope         : public
    ' Access        : No return
    ' Parameters    : string,DateTime
    ' Description   : 
    '---------------------------------------------------------------------------------------
    ' 
    Public Sub sSet(SettingTitle As String, SettingValue As DateTime)
        AddSetting(SettingTitle, SettingValue)
    End Sub

    '---------------------------------------------------------------------------------------
    ' Name          : RetrieveWithDefault
    ' Scope         : private
    ' Access        : object
    ' Parameters    : string,object
    ' Description   : Retrieve any setting with a default
    '---------------------------------------------------------------------------------------
    ' 
    Public Function RetrieveWithDefault(SettingTitle As String, DefaultIfZero As Object) As Object

        ' Unlike sGet for strings, a stored empty value is returned as it is. The default is used
        ' only when the title is absent or the read fails. After LoadSettings the value is a
        ' string, not the type it was stored as.
        Dim ret As Object = DefaultIfZero

        Try
            If isSettingPresent(SettingTitle) Then
                ret = ReadSettingClass(SettingTitle).Value
            End If

        Catch ex As Exception
            ' silenty return the defaut value
        End Try

        Return ret

    End Function

    '---------------------------------------------------------------------------------------
    ' Name          : DeleteAllSettings
    ' Scope         : private
    ' Access        : no return
    ' Parameters    : 
    ' Description   : Flush the settings
    '---------------------------------------------------------------------------------------
    ' 
    Public Sub DeleteAllSettings()
        ' Only memory is cleared; the file is untouched until the next SaveSettings.
        slSettings.Clear()
    End Sub
    '---------------------------------------------------------------------------------------
    ' Name          : sGet
    ' Scope         : public
    ' Access        : string
    ' Parameters    : string,string
    ' Description   : Get s string setting or return the default
    '---------------------------------------------------------------------------------------
    Public Function sGet(SettingTitle As String, DefaultIfUnknown As String) As String
        Dim sRet As String = DefaultIfUnknown

        Try
            If isSettingPresent(SettingTitle) Then
                sRet = ReadSettingClass(SettingTitle).Value
                ' An empty stored value gives way to a non-empty default. A stored "" read with
                ' default "x" returns "x", and read with default "" returns "".
                If sRet = "" And DefaultIfUnknown <> "" Then
                    sRet = DefaultIfUnknown
                End If
            End If

        Catch ex As Exception
            ' silenty return the defaut value
        End Try

        Return sRet

    End Function

    '---------------------------------------------------------------------------------------
    ' Name          : sGetTextBlock
    ' Scope         : public
    ' Access        : string
    ' Parameters    : string,string
    ' Description   : Get a setting that consist of many lines separated by <b!r>
    '---------------------------------------------------------------------------------------
    ' 
    Public Function sGetTextBlock(SettingTitle As String, DefaultIfUnknown As String) As String

        Dim sRet As String = DefaultIfUnknown

        Try
            If isSettingPresent(SettingTitle) Then
                sRet = ReadSettingClass(SettingTitle).Value
                ' The marker is turned back into line breaks only for a stored value; a default is
                ' returned untouched.
                If sRet = "" And DefaultIfUnknown <> "" Then
                    sRet = DefaultIfUnknown
                Else
                    sRet = sRet.Replace("<b!r>", modCompatGlobals.vbCrLf)
                End If
            End If

        Catch ex As Exception
            ' silenty return the defaut value
        End Try

        Return sRet

    End Function

    '---------------------------------------------------------------------------------------
    ' Name          : sGet
    ' Scope         : public
    ' Access        : bool
    ' Parameters    : string,string
    ' Description   : Get a boolean
    '---------------------------------------------------------------------------------------
    ' 
    Public Function sGet(SettingTitle As String, DefaultIfUnknown As Boolean) As Boolean

        Dim bRet As Boolean = DefaultIfUnknown

        Try
            If isSettingPresent(SettingTitle) Then
                ' Any non-zero stored number converts to True. Text that does not convert leaves
                ' the default.
                bRet = ReadSettingClass(SettingTitle).Value
            End If

        Catch ex As Exception
            ' silenty return the defaut value
        End Try

        Return bRet

    End Function

    '---------------------------------------------------------------------------------------
    ' Name          : sGet
    ' Scope         : public
    ' Access        : color
    ' Parameters    : string,color
    ' Description   : Retrieve a color setting
    '---------------------------------------------------------------------------------------
    ' 
    Public Function sGet(SettingTitle As String, DefaultIfUnknown As Color) As Color

        Dim cRet As Color = DefaultIfUnknown

        Try
            If isSettingPresent(SettingTitle) Then
                ' After a load the value is the text of that number, which CInt converts. Text
                ' that does not convert leaves the default.
                cRet = Color.FromArgb(CInt(ReadSettingClass(SettingTitle).Value))
            End If

        Catch ex As Exception
            ' silenty return the defaut value
        End Try

        Return cRet

    End Function

    '---------------------------------------------------------------------------------------
    ' Name          : sGet
    ' Scope         : public
    ' Access        : double
    ' Parameters    : string,integer
    ' Description   : Retrieve a 4-byte value
    '---------------------------------------------------------------------------------------
    ' 
    Public Function sGet(SettingTitle As String, DefaultIfUnknown As Integer) As Double

        Dim nRet As Double = DefaultIfUnknown

        Try
            If isSettingPresent(SettingTitle) Then
                ' This returns Double even though the default is an Integer. A caller that assigns
                ' the result to an Integer narrows it, as AddToSet does.
                nRet = ReadSettingClass(SettingTitle).Value
            End If

        Catch ex As Exception
            nRet = DefaultIfUnknown
        End Try

        Return nRet

    End Function

    '---------------------------------------------------------------------------------------
    ' Name          : sGet
    ' Scope         : public
    ' Access        : double
    ' Parameters    : string,double
    ' Description   : Retrieve a 4-byte value
    '---------------------------------------------------------------------------------------
    ' 
    Public Function sGet(SettingTitle As String, DefaultIfUnknown As Double) As Double

        Dim nRet As Double = DefaultIfUnknown

        Try
            If isSettingPresent(SettingTitle) Then
                nRet = ReadSettingClass(SettingTitle).Value
            End If

        Catch ex As Exception
            ' silenty return the defaut value
        End Try

        Return nRet

    End Function

    '---------------------------------------------------------------------------------------
    ' Name          : sGet
    ' Scope         : public
    ' Access        : DateTime
    ' Parameters    : string,DateTime
    ' Description   : Retrieve a DateTime
    '---------------------------------------------------------------------------------------
    ' 
    Public Function sGet(SettingTitle As String, DefaultIfUnknown As DateTime) As DateTime

        Dim nRet As DateTime = DefaultIfUnknown

        Try
            If isSettingPresent(SettingTitle) Then
                nRet = ReadSettingClass(SettingTitle).Value
            End If

        Catch ex As Exception
            ' silenty return the defaut value
        End Try

        Return nRet

    End Function

    '---------------------------------------------------------------------------------------
    ' Name          : sGet
    ' Scope         : public
    ' Access        : single
    ' Parameters    : string,single
    ' Description   : retrieve
    '---------------------------------------------------------------------------------------
    '
    Public Function sGet(SettingTitle As String, DefaultIfUnknown As Single) As Single

        Dim nRet As Single = DefaultIfUnknown

        Try
            If isSettingPresent(SettingTitle) Then
                nRet = ReadSettingClass(SettingTitle).Value
            End If

        Catch ex As Exception
            ' silenty return the defaut value
            nRet = DefaultIfUnknown
        End Try

        Return nRet

    End Function

    '---------------------------------------------------------------------------------------
    ' Name          : AddSetting
    ' Scope         : private
    ' Access        : no return
    ' Parameters    : string,object
    ' Description   : Adds the setting to the current settings list - can't use add, as endless loop with check key
    '---------------------------------------------------------------------------------------
    ' 
    Private Sub AddSetting(SettingTitle As String, SettingValue As Object)

        Try

            Dim oSetting As clsSetting

            ' remove commas from title as will confuse, regardless of data type
            SettingTitle = SettingTitle.Replace(",", "")

            ' replace any boolean value with an integer; This behaves as required in maths functions,
            ' so you can sum all the true values.
            If TypeOf (SettingValue) Is Boolean Then
                ' A Boolean is kept as this number, and a later sGet(title, Boolean) converts -1
                ' back to True and 0 to False.
                If CBool(SettingValue) Then
                    SettingValue = -1
                Else
                    SettingValue = 0
                End If
            End If

            ' SortedList.Add throws on a key already present, so an existing entry is removed
            ' before the new one is added. A later sSet therefore replaces the value.
            If isSettingPresent(SettingTitle) Then
                DeleteSettingByName(SettingTitle)
            End If

            oSetting = New clsSetting(SettingTitle, SettingValue)
            slSettings.Add(SettingTitle, oSetting)

        Catch ex As InvalidCastException
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try

    End Sub

    '---------------------------------------------------------------------------------------
    ' Name          : isSettingPresent
    ' Scope         : public
    ' Access        : bool
    ' Parameters    : string
    ' Description   : Returns if need to add or update in main loop
    '---------------------------------------------------------------------------------------
    ' 
    Public Function isSettingPresent(SettingTitle As String) As Boolean

        ' Commas are stripped here as in AddSetting, so a lookup with a comma finds the entry
        ' stored without it.
        SettingTitle = SettingTitle.Replace(",", "")
        Try

            If slSettings.Contains(SettingTitle) Then
                Return True
            Else
                Return False
            End If

        Catch ex As ArgumentException
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            Return False
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            Return False
        End Try

    End Function

    '---------------------------------------------------------------------------------------
    ' Name          : SaveSettings
    ' Scope         : public
    ' Access        : bool
    ' Parameters    : string
    ' Description   : Writes the settings to file
    '   
    '---------------------------------------------------------------------------------------
    ' 
    Public Function SaveSettings(SettingsFile As String) As Boolean

        ' This is a Static local in an instance method, so each store has its own flag. A call
        ' made while a save is running returns True without writing, so the caller cannot tell it
        ' apart from a finished save.
        Static isSaveInhibited As Boolean

        cLog.AddAction("Attempting save to " & SettingsFile)

        If isSaveInhibited Then
            cLog.AddAction("Skipping - save already in progress")
            Return True
        End If

        isSaveInhibited = True

        SaveSettings = True
        Dim sSetting As New System.Text.StringBuilder
        Dim oSetting As clsSetting
        Dim dt As DateTime

        ' This is recorded before any write, so CurrentSettingsFile names this file even when the
        ' write fails.
        mvarCurrentSettingsFile = SettingsFile

        Try
            ' The file is emptied before the content is built. With no settings the method writes
            ' nothing more, so an empty store is saved as an empty file.
            cFile.WriteTextFile(SettingsFile, "", True)
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try

        Try

            If slSettings.Count > 0 Then

                ' SortedList enumerates in key order, so the file is written sorted by title
                ' whatever the order of insertion.
                For Each oSetting In slSettings.Values

                    Try
                        If TypeOf (oSetting.Value) Is DateTime Then
                            Try
                                dt = oSetting.Value
                                ' A time of exactly midnight is written as a date only. Seconds
                                ' and smaller parts are never written, so 14:30:45 reloads as
                                ' 14:30.
                                If dt.TimeOfDay > New System.TimeSpan(0, 0, 0) Then
                                    sSetting.AppendLine(oSetting.Key & "," & CompatStd.Format(dt, "yyyy-MM-dd") & " " & CompatStd.Format(dt, "HH:mm"))
                                Else
                                    sSetting.AppendLine(oSetting.Key & "," & CompatStd.Format(dt, "yyyy-MM-dd"))
                                End If
                            Catch ex As Exception
                                cLog.AddAction("Unable to write setting " & oSetting.Key)
                                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
                            End Try
                        Else
                            ' Booleans were stored as -1 or 0, so they are written as those
                            ' numbers.
                            sSetting.AppendLine(oSetting.Key & "," & CStr(oSetting.Value))
                        End If

                    Catch ex As Exception
                        cLog.AddAction("Unable to write setting " & oSetting.Key)
                        cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
                    End Try

                Next

                If cFile.WriteTextFile(SettingsFile, sSetting.ToString, True) Then
                    cLog.AddAction("Settings saved to " & SettingsFile)
                Else
                    cLog.AddError("Unable to write settings file", System.Reflection.MethodBase.GetCurrentMethod())
                    cLog.AddAction("Unable to write " & CurrentSettingsFile, System.Reflection.MethodBase.GetCurrentMethod())
                    SaveSettings = False
                End If

            End If

        Catch ex As Exception
            SaveSettings = False
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try

        cLog.AddAction("Saved to " & SettingsFile)
        isSaveInhibited = False

    End Function

    '---------------------------------------------------------------------------------------
    ' Name          : LoadSettings
    ' Scope         : 
    ' Access        : bool
    ' Parameters    : string
    ' Description   : Loads the settings into the current object
    '---------------------------------------------------------------------------------------
    ' 
    Public Function LoadSettings(SettingsFile As String) As Boolean
        LoadSettings = True
        ' The store is emptied before the file check, so a missing file leaves no settings and
        ' still returns True.
        DeleteAllSettings()

        mvarCurrentSettingsFile = SettingsFile
        cLog.AddAction("Loading settings from " & SettingsFile)

        If Not cFile.FileExists(SettingsFile) Then
            cLog.AddAction(SettingsFile & " not found.")
            ' This is not an error - we haven't got currently a settings file
            Return True
        End If

        Dim idx As Integer
        Dim sLines As String()
        Dim sLine As String()
        Dim SettingTitle As String = ""
        Dim settingValue As Object

        Try

            sLines = cFile.TextFileIntoArray(SettingsFile, True)

            For idx = 0 To sLines.Length - 1

                ' The limit of 2 splits only at the first comma, so a value may contain commas but
                ' a title may not. This is why AddSetting and isSettingPresent strip commas from
                ' titles. A line without any comma is skipped.
                sLine = CompatStd.Split(sLines(idx), ",", 2)

                If sLine.Length > 1 Then

                    Try

                        SettingTitle = sLine(0)
                        settingValue = sLine(1)

                        If SettingTitle.Trim <> "" Then

                            ' Text forms of a boolean become 0 or -1, the same numbers AddSetting
                            ' stores for Boolean values, so a saved and reloaded flag reads back
                            ' through sGet(title, Boolean). Every other value stays a string and
                            ' is converted only when a typed sGet reads it.
                            If CStr(settingValue).ToUpper = "FALSE" Or CStr(settingValue).ToUpper = FalseStr Then
                                settingValue = 0
                            End If

                            If CStr(settingValue).ToUpper = "TRUE" Or CStr(settingValue).ToUpper = TrueStr Then
                                settingValue = -1
                            End If

                            ' If a title appears twice in the file, the later line wins, because
                            ' AddSetting replaces an existing entry.
                            AddSetting(SettingTitle, settingValue)

                        End If

                    Catch ex As Exception
                        cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
                    End Try

                End If

            Next

            ' Errors on single lines are logged and skipped, so True can be returned even when
            ' some lines were not loaded.
            LoadSettings = True
            cLog.AddAction("Settings loaded")

        Catch ex As Exception
            LoadSettings = False
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try

    End Function

    '---------------------------------------------------------------------------------------
    ' Name          : DeleteSettingByName
    ' Scope         : public
    ' Access        : no return
    ' Parameters    : string
    ' Description   : Delete a setting if it exists
    '---------------------------------------------------------------------------------------
    ' 
    Public Sub DeleteSettingByName(SettingName As String)
        If isSettingPresent(SettingName) Then
            slSettings.Remove(SettingName)
        End If

    End Sub

    '---------------------------------------------------------------------------------------
    ' Name          : AddToSet
    ' Scope         : public
    ' Access        : integer (index of new value)
    ' Parameters    : string,object
    ' Description   : Adds the value to the list (e.g. for storing an array of values
    '---------------------------------------------------------------------------------------
    ' 
    Public Function AddToSet(SetName As String, SettingValue As Object) As Integer

        ' you can pass settingtitle with or without the index appended; If we don't have it (set) we add it
        ' if we do then it just increments it

        Dim NewID As Integer

        ' Lookups ignore case anyway, so upper-casing only decides how titles are written to the
        ' file.
        SetName = SetName.ToUpper

        Try
            Do
                ' The counter is stored as SetName_INDEX and each item as SetName_n, numbered from
                ' 1.
                NewID = sGet(SetName & "_INDEX", 0)
                NewID = NewID + 1
                ' The counter is saved on every pass, and the loop goes on while the slot is
                ' taken, so an item already beyond the counter is never overwritten. With INDEX 3
                ' and an item _4 already present, the new value goes to _5 and INDEX becomes 5.
                sSet(SetName & "_INDEX", NewID)
            Loop While isSettingPresent(SetName & "_" & NewID)

            sSet(SetName & "_" & NewID, SettingValue)
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try

        Return NewID
    End Function

    '---------------------------------------------------------------------------------------
    ' Name          : ReadFromSet
    ' Scope         : public
    ' Access        : object
    ' Parameters    : string,integer
    ' Description   : replaces * with index, or appends it
    '---------------------------------------------------------------------------------------
    ' 
    Public Function ReadFromSet(Setname As String, Index As Integer) As Object

        ' A missing index returns an empty string rather than Nothing.
        Return (sGet(Setname & "_" & Index, ""))

    End Function

    '---------------------------------------------------------------------------------------
    ' Name          : LastIndexInSet
    ' Scope         : private
    ' Access        : integer
    ' Parameters    : string
    ' Description   : last index in a set (array) of values
    '---------------------------------------------------------------------------------------
    ' 
    Private Function LastIndexInSet(SettingTitle As String) As Integer

        SettingTitle = SettingTitle.ToUpper
        Return sGet(SettingTitle & "_INDEX", 0)

    End Function

    '---------------------------------------------------------------------------------------
    ' Name          : DeleteFromSetByValue
    ' Scope         : public
    ' Access        : no return
    ' Parameters    : string,object
    ' Description   : Remove a named set item and renumber the remaining; set item is removed it if is present
    '               : or ignored if not
    '---------------------------------------------------------------------------------------
    ' 
    Public Sub DeleteFromSetByValue(SetName As String, Value As Object)
        Dim i As Integer
        Dim d As Integer

        SetName = SetName.ToUpper
        Dim lix As Integer = LastIndexInSet(SetName)

        Try
            For i = 1 To lix
                ' Only the first matching item is removed. Indexes start at 1, so d staying 0
                ' means there was no match.
                If cText.StringsEqual(sGet(SetName & "_" & i, ""), Value) Then
                    d = i
                    Exit For
                End If
            Next
            ' not present
            If d = 0 Then
                Exit Sub
            End If

            DeleteFromSetByIndex(SetName, d)
            ReindexSet(SetName)
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try

    End Sub

    '---------------------------------------------------------------------------------------
    ' Name          : DeleteFromSetByIndex
    ' Scope         : private
    ' Access        : no return
    ' Parameters    : string,integer
    ' Description   : Remove a named set item and renumber the remaining
    '---------------------------------------------------------------------------------------
    '  
    Private Sub DeleteFromSetByIndex(SetName As String, Index As Integer)
        Dim j As Integer

        Try

            SetName = SetName.ToUpper
            Dim lix As Integer = LastIndexInSet(SetName)

            ' Items after Index move down one slot and the last slot is dropped. With items 1 to 4
            ' and Index 2, item 3 moves to 2, item 4 moves to 3, slot 4 is removed and INDEX
            ' becomes 3.
            If Index < lix Then
                Dim sval
                For j = Index + 1 To lix
                    If slSettings.Contains(SetName & "_" & j) Then
                        sval = sGet(SetName & "_" & j, "")
                        sSet(SetName & "_" & j - 1, sval)
                    End If
                Next
                DeleteSettingByName(SetName & "_" & lix)
            Else
                ' last one, just remove it
                DeleteSettingByName(SetName & "_" & Index)
            End If

            ' ReindexSet then closes any gaps the shift left.
            sSet(SetName & "_INDEX", lix - 1)
            ReindexSet(SetName)

        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try

    End Sub

    '---------------------------------------------------------------------------------------
    ' Name          : ValueInSet
    ' Scope         : public
    ' Access        : bool
    ' Parameters    : string,object
    ' Description   : returns a boolean true if the specified value is present in set
    '---------------------------------------------------------------------------------------
    ' 
    Public Function ValueInSet(SettingTitle As String, ValueToFind As Object) As Boolean

        Dim i As Integer
        Dim d As Integer = -1

        SettingTitle = SettingTitle.ToUpper

        For i = 1 To LastIndexInSet(SettingTitle)
            If cText.StringsEqual(sGet(SettingTitle & "_" & i, ""), ValueToFind) Then
                d = i
                Exit For
            End If
        Next

        If d = -1 Then
            Return False
        Else
            Return True
        End If

    End Function

    '---------------------------------------------------------------------------------------
    ' Name          : SetCount
    ' Scope         : public
    ' Access        : return domain type
    ' Parameters    : parameter domain
    ' Description   : 
    '---------------------------------------------------------------------------------------
    '
    Public Function SetCount(SettingTitle As String) As Integer
        ' returns the count of times we incremented the id, so returns actual
        ' number of items incrementing the set count variable
        Dim j As Long
        SetCount = 0

        Dim lix As Long

        lix = LastIndexInSet(SettingTitle)

        ' This scans ten slots past the counter so that items beyond it are counted too. A
        ' mismatch with the counter is logged but not corrected.
        For j = 1 To lix + 10
            If isSettingPresent(SettingTitle & "_" & j) Then
                SetCount += 1
            End If
        Next
        ' if this is printed, then LastIDX is out of sync with SetCount
        If lix <> SetCount Then
            cLog.AddAction("WARNING: LastIDX and Setcount not the same with setting '" & SettingTitle & "'")
        End If

    End Function

    '---------------------------------------------------------------------------------------
    ' Name          : DeleteASet
    ' Scope         : public
    ' Access        : no return
    ' Parameters    : string
    ' Description   : Removes a set, ie deletes the title all all following _n
    '---------------------------------------------------------------------------------------
    ' 
    Public Sub DeleteASet(SetName As String)

        Dim j As Integer

        ' Uses the same ten-slot margin as SetCount. Removing the counter makes the next AddToSet
        ' start again at 1.
        For j = 1 To SetCount(SetName) + 10
            If isSettingPresent(SetName & "_" & j) Then
                DeleteSettingByName(SetName & "_" & j)
            End If
        Next

        DeleteSettingByName(SetName & "_INDEX")

    End Sub

    '---------------------------------------------------------------------------------------
    ' Name          : ReindexSet
    ' Scope         : private
    ' Access        : no return
    ' Parameters    : string
    ' Description   : 
    '---------------------------------------------------------------------------------------
    ' 
    Private Sub ReindexSet(SetName As String)
        ' reorder the set to eliminate gaps
        Dim cBuffer As New clsCollection(Of clsSetting)
        Dim cSet As clsSetting
        Dim sSetting As String
        Dim i As Integer

        ' store all the settings to the collection, over the same slots DeleteASet removes
        For i = 1 To SetCount(SetName) + 10
            sSetting = SetName & "_" & i
            ' if the file somehow had the setcount out then must not add what is not in the file
            If isSettingPresent(sSetting) Then
                ' The buffer keeps references to the setting objects, so their values survive the
                ' DeleteASet below.
                cBuffer.Add(slSettings.Item(sSetting), "", Nothing, Nothing)
            End If
        Next
        ' remove all settings
        DeleteASet(SetName)

        ' add back in using addtoset
        For Each cSet In cBuffer
            ' The counter was removed with the set, so re-adding in buffer order numbers the items
            ' from 1 again and keeps their order.
            AddToSet(SetName, cSet.Value)
        Next
    End Sub

    '---------------------------------------------------------------------------------------
    ' Name          : ReadSettingClass
    ' Scope         : private
    ' Access        : clsSetting
    ' Parameters    : string
    ' Description   : Attempt read of object - it not present/ reading error. return nothing
    '---------------------------------------------------------------------------------------
    ' 
    Private Function ReadSettingClass(SettingTitle As String) As clsSetting
        Dim osetting As clsSetting

        Try
            ' Commas are stripped as in AddSetting and isSettingPresent.
            osetting = slSettings.Item(SettingTitle.Replace(",", ""))
            Return osetting

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    '---------------------------------------------------------------------------------------
    ' Name          : DeleteSettingsStartingWith
    ' Scope         : public
    ' Access        : no return
    ' Parameters    : string
    ' Description   : Useful for storing temporary settings for a form that are then removed on closing
    '---------------------------------------------------------------------------------------
    ' --
    Public Sub DeleteSettingsStartingWith(SettingPrefix As String)
        Dim cBuffer As New clsCollection(Of clsSetting)
        Dim oSetting As clsSetting

        ' locate settings starting with . Cannot remove from the settings collection itself as this is
        ' a loop
        For Each oSetting In slSettings.Values
            If oSetting.Key.StartsWith(SettingPrefix, True, System.Globalization.CultureInfo.CurrentCulture) Then
                cBuffer.Add(oSetting, "", Nothing, Nothing)
            End If
        Next
        ' now remove them
        For Each oSetting In cBuffer
            DeleteSettingByName(oSetting.Key)
        Next
    End Sub

    '---------------------------------------------------------------------------------------
    ' Name          : SaveRecentFileList
    ' Scope         : public
    ' Access        : no return
    ' Parameters    : string,clscollection
    ' Description   : Stores the recently used file list for app
    '---------------------------------------------------------------------------------------
    ' 
    Public Sub SaveRecentFileList(Prefix As String, colFilenames As clsCollection(Of String))

        Dim sSet As String = MakeMRUSetName(Prefix)

        ' The old set is cleared first, so the saved list holds exactly the given names, numbered
        ' from 1 in collection order.
        DeleteASet(sSet)
        For Each sFile As String In colFilenames
            AddToSet(sSet, sFile)
        Next

    End Sub

    '---------------------------------------------------------------------------------------
    ' Name          : LoadRecentFileList
    ' Scope         : public
    ' Access        : clsCollection(Of String)
    ' Parameters    : string
    ' Description   : #
    '---------------------------------------------------------------------------------------
    ' 
    Public Function LoadRecentFileList(Prefix As String) As clsCollection(Of String)
        Dim sSet As String = MakeMRUSetName(Prefix)
        Dim Index As Integer
        Dim colFiles As New clsCollection(Of String)

        ' Slots are read in order from 1 up to the counter; an absent slot adds an empty string.
        For Index = 1 To LastIndexInSet(sSet)
            colFiles.Add(ReadFromSet(sSet, Index).ToString, "", Nothing, Nothing)
        Next

        Return colFiles
    End Function

    '---------------------------------------------------------------------------------------
    ' Name          : AddToRecentFileList
    ' Scope         : public
    ' Access        : no return
    ' Parameters    : string,string
    ' Description   : #
    '---------------------------------------------------------------------------------------
    ' 
    Public Sub AddToRecentFileList(Prefix As String, Filename As String)
        ' remove it from the MRU list, then put at start of list
        Dim sSet As String = MakeMRUSetName(Prefix)

        ' Removing first keeps one entry per name. The re-added name takes the highest index, so
        ' LoadRecentFileList returns it last.
        DeleteFromSetByValue(sSet, Filename)
        AddToSet(sSet, Filename)

    End Sub

    '---------------------------------------------------------------------------------------
    ' Name          : DeleteFromRecentFileList
    ' Scope         : public
    ' Access        : no return
    ' Parameters    : string,string
    ' Description   : #
    '---------------------------------------------------------------------------------------
    ' 
    Public Sub DeleteFromRecentFileList(Prefix As String, Filename As String)
        ' remove it from the MRU list
        Dim sSet As String = MakeMRUSetName(Prefix)

        DeleteFromSetByValue(sSet, Filename)
    End Sub

    '---------------------------------------------------------------------------------------
    ' Name          : MakeMRUSetName
    ' Scope         : private
    ' Access        : string
    ' Parameters    : string
    ' Description   : Private function to create key for MRU settings
    '---------------------------------------------------------------------------------------
    ' 
    Private Function MakeMRUSetName(Prefix As String) As String
        ' The items of the list are therefore titled Prefix_MRU_1, Prefix_MRU_2 and so on,
        ' upper-cased by AddToSet.
        Return Prefix & "_MRU"
    End Function

    '---------------------------------------------------------------------------------------
    ' Name          : SettingTitleByIndex
    ' Scope         : private
    ' Access        : readonly
    ' Type          : string
    ' Description   : Returns the setting title given an index
    '---------------------------------------------------------------------------------------
    ' 
    Private ReadOnly Property SettingTitleByIndex(Index As Integer) As String
        Get

            Try
                Return CType(slSettings.Item(Index), clsSetting).Key
            Catch ex As Exception
                Return ""
            End Try


        End Get
    End Property

    '---------------------------------------------------------------------------------------
    ' Name          : DeleteByIndex
    ' Scope         : private
    ' Access        : no return
    ' Parameters    : integer
    ' Description   : Remove a setting by index
    '---------------------------------------------------------------------------------------
    ' 
    Private Sub DeleteByIndex(Index As Integer)
        Try
            slSettings.Remove(Index)
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try
    End Sub

    '---------------------------------------------------------------------------------------
    ' Name          : Classes
    ' Scope         : 
    ' Description   : 
    '---------------------------------------------------------------------------------------
    ' 
    ' the collection will hold a key and value with this class
    Protected Class clsSetting
        Public Key As String
        Public Value As Object

        Public Sub New()
            ' for serializationxmlonly
        End Sub

        ''' <summary>
        ''' The key is kept next to the value so that code enumerating slSettings.Values can still
        ''' write or match the title.
        ''' </summary>
        Public Sub New(NewKey As String, ByRef NewValue As Object)
            Key = NewKey
            Value = NewValue
        End Sub
    End Class

End Class
