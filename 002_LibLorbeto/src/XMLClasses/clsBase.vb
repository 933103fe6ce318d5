' Holds the values shared by every XML record: an ID, a title, a description, tags, an image file,
' notes, flags, a sort order and a semicolon-separated AKA list, plus an open-ended set of named
' string values kept in clsFields. BaseDataAsXML writes the values that are set as tab-indented
' elements, followed by a Fields block of Field_Name elements. BaseCreateFromXML clears everything
' and reads the same elements back. List values are stored in clsFields as numbered entries named
' CollectionName_COLVAR_1, _2 and so on, and every collection method depends on that numbering
' having no gaps.
Imports System.Text
Imports LibLorbeto.Compat
Imports LibLorbeto.Compat.CompatStd
Imports LibLorbeto.Globals.modGlobals

Namespace XMLClasses
Public MustInherit Class clsBase
    Implements clsBaseIface

    '	This is going to be used for all other XML classes - it should store the fields that are common to
    '	all of them:
    '
    '		<ID>2</ID>
    '		<TITLE>Mustache</TITLE>
    '		    <Desc>Please see the notes on the use of Mustache-colored markup. You can use a shortcut to reference Mustache markup in the Glossary</Desc>
    '		    <Tags>defined in ref</Tags>
    '	    <ImageFile>reference\xref_mustache.gif</ImageFile>
    '	    <Notes>Color Red</Notes>
    '	</Xref>

    Public Event Saved(ByVal ID As Integer)

    ''' <summary>
    ''' Saved and Changed both pass the value of mvarID at the moment the event is raised, so a
    ''' record still at ID 0 reports 0.
    ''' </summary>
    Public Event Changed(ByVal ID As Integer)

    ''' <summary>
    ''' Holds the extra named values behind Bools, Ints and Fields. BaseClear empties it and
    ''' BaseCreateFromXML refills it.
    ''' </summary>
    Public cFields As New clsFields
    Friend mvarTags As String = ""
    Friend mvarUnused As Boolean
    Public mvarID As Integer
    Friend mvarInvisible As Boolean
    Friend mvarTITLE As String = ""
    Friend mvarSortOrder As Integer
    Friend mvarImageFile As String = ""
    Friend mvarDesc As String = ""
    Friend mvarNotes As String = ""
    ''' <summary>
    ''' mvarAKA is public, so it can be written directly, but doing so leaves mvarAKAArray holding
    ''' the old split. Only the AKA setter and BaseCreateFromXML keep the two in step.
    ''' </summary>
    Public mvarAKA As String = ""
    ''' <summary>
    ''' Holds the split of mvarAKA with empty parts removed. It is Nothing after BaseClear until AKA
    ''' is set.
    ''' </summary>
    Friend mvarAKAArray() As String

    Public Overrides Function ToString() As String
        Return Title
    End Function

    ''' <summary>
    ''' Resets the values to their defaults so that BaseCreateFromXML starts from an empty record
    ''' and no value from an earlier load survives.
    ''' </summary>
    Public Sub BaseClear() Implements clsBaseIface.BaseClear
        mvarTags = ""
        mvarUnused = False
        mvarID = 0
        mvarTITLE = ""
        mvarSortOrder = 0
        mvarImageFile = ""
        mvarDesc = ""
        mvarNotes = ""
        cFields.Clear()
        mvarAKA = ""
        mvarAKAArray = Nothing
    End Sub

    Public Property ID As Integer Implements clsBaseIface.ID
        Get
            ID = mvarID
        End Get
        Set(ByVal value As Integer)
            mvarID = value
        End Set
    End Property

    Public Overridable Property Title As String Implements clsBaseIface.Title
        Get
            Title = mvarTITLE
        End Get
        Set(ByVal value As String)
            mvarTITLE = value
        End Set
    End Property

    Public Property Unused As Boolean Implements clsBaseIface.Unused
        Get
            Unused = mvarUnused
        End Get
        Set(ByVal value As Boolean)
            mvarUnused = value
        End Set
    End Property

    Public Property Invisible As Boolean Implements clsBaseIface.Invisible
        Get
            Invisible = mvarInvisible
        End Get
        Set(ByVal value As Boolean)
            mvarInvisible = value
        End Set
    End Property

    ''' <summary>
    ''' With a semicolon present, the tags are split and empty parts dropped, so "a;;b" gives
    ''' {"a","b"}. Without one, the whole string comes back as a single element, so an empty tag
    ''' string gives {""} rather than an empty array.
    ''' </summary>
    Public ReadOnly Property SplitTags As String() Implements clsBaseIface.SplitTags
        Get
            If mvarTags.Contains(";") Then
                SplitTags = mvarTags.Split({";"}, StringSplitOptions.RemoveEmptyEntries)
            Else
                SplitTags = New String() {mvarTags}
            End If

        End Get
    End Property

    Public Property Tags As String Implements clsBaseIface.Tags
        Get
            Tags = mvarTags
        End Get
        Set(ByVal value As String)
            mvarTags = value
        End Set
    End Property

    Public Property SortOrder As Integer Implements clsBaseIface.SortOrder
        Get
            SortOrder = mvarSortOrder
        End Get
        Set(ByVal value As Integer)
            mvarSortOrder = value
        End Set
    End Property

    Public Property AKA As String Implements clsBaseIface.AKA
        Get
            AKA = mvarAKA
        End Get
        Set(ByVal value As String)
            ' Splitting here keeps AKAArray in step with AKA. "x;y;" gives {"x","y"}, and "" gives
            ' a zero-length array rather than Nothing.
            mvarAKA = value
            mvarAKAArray = mvarAKA.Split({";"}, StringSplitOptions.RemoveEmptyEntries)
        End Set
    End Property

    Public ReadOnly Property AKAArray() As String() Implements clsBaseIface.AKAArray
        Get
            ' Nothing occurs only after BaseClear or a failed split. Callers then get one empty
            ' element instead of a null reference.
            If mvarAKAArray Is Nothing Then
                AKAArray = {""}
            Else
                AKAArray = mvarAKAArray
            End If
        End Get
    End Property

    Public Property ImageFile As String Implements clsBaseIface.ImageFile
        Get
            ImageFile = mvarImageFile
        End Get
        Set(ByVal value As String)
            mvarImageFile = value
        End Set
    End Property

    Public Property DescText As String Implements clsBaseIface.DescText
        Get
            DescText = mvarDesc
        End Get
        Set(ByVal value As String)
            mvarDesc = value
        End Set
    End Property

    Public Property Notes As String Implements clsBaseIface.Notes
        Get
            Notes = mvarNotes
        End Get
        Set(ByVal Value As String)
            mvarNotes = Value
        End Set
    End Property

    Public Function HasNote() As Boolean Implements clsBaseIface.HasNote
        ' A note made only of whitespace counts as no note.
        If IsNullOrWhiteSpace(mvarNotes) Then
            HasNote = False
        Else
            HasNote = True
        End If
    End Function

    ''' <summary>
    ''' A blank filter lets every record pass. Otherwise the filter is matched case-insensitively as
    ''' a substring of the whole tag string, not tag by tag, so "ed" passes tags "Red;Blue".
    ''' </summary>
    Public Function PassesTagFilter(ByVal TagFilter As String) As Boolean Implements clsBaseIface.PassesTagFilter
        If IsNullOrWhiteSpace(TagFilter) Then
            PassesTagFilter = True
        Else
            Dim intLen As Integer
            intLen = mvarTags.Length
            If mvarTags.ToLower.Contains(TagFilter.ToLower) Then
                PassesTagFilter = True
            Else
                PassesTagFilter = False
            End If
        End If
    End Function

    'These properties are so we can get/set flags in the collection with the same syntax
    ' as the individual properties in the class.
    Default Public ReadOnly Property Bools(ByVal Name As String) As Boolean
        Get
            ' The value is read from cFields.Bool, so only a stored "1" reads as True. This
            ' default property has no setter.
            Bools = cFields.Bool(Name)
        End Get
    End Property

    Public Property Ints(ByVal Name As String) As Integer
        Get
            ' An empty or missing value reads as 0, and non-numeric text makes CInt throw.
            Ints = cFields.Int(Name)
        End Get
        Set(ByVal value As Integer)
            cFields.Int(Name) = value
        End Set
    End Property

    Public Property [Fields](ByVal Name As String) As String
        Get
            [Fields] = cFields.Field(Name)
        End Get
        Set(ByVal value As String)
            cFields.Field(Name) = value
        End Set
    End Property

    ''' <summary>
    ''' Each element is written inside its own Try, so a failure on one is logged and the rest are
    ''' still written. ID 0, SortOrder 0, False flags and blank or whitespace-only strings produce
    ''' no element at all.
    ''' </summary>
    Public Function BaseDataAsXML() As String Implements clsBaseIface.BaseDataAsXML
        Dim strData As String = ""
        Dim strCompleteData As New StringBuilder

        Try
            ' For an Integer, comparing with Nothing means comparing with 0.
            If mvarID <> Nothing Then
                strData = vbTab & vbTab & "<ID>" & mvarID & "</ID>"
                strCompleteData.AppendLine(strData)
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try

        Try
            If Not IsNullOrWhiteSpace(mvarTITLE) Then
                strData = vbTab & vbTab & cXML.EncloseCData(mvarTITLE, "Title")
                strCompleteData.AppendLine(strData)
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try

        Try
            If Not IsNullOrWhiteSpace(mvarDesc) Then
                strData = vbTab & vbTab & cXML.EncloseCData(mvarDesc, "Desc")
                strCompleteData.AppendLine(strData)
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try
        Try
            If Not IsNullOrWhiteSpace(mvarTags) Then
                strData = vbTab & vbTab & cXML.EncloseCData(mvarTags, "Tags")
                strCompleteData.AppendLine(strData)
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try
        Try
            If Not IsNullOrWhiteSpace(mvarImageFile) Then
                strData = vbTab & vbTab & cXML.EncloseCData(mvarImageFile, "ImageFile")
                strCompleteData.AppendLine(strData)
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try
        Try
            If Not IsNullOrWhiteSpace(mvarNotes) Then
                strData = vbTab & vbTab & cXML.EncloseCData(mvarNotes, "Notes")
                strCompleteData.AppendLine(strData)
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try
        Try
            If mvarUnused Then
                strData = vbTab & vbTab & cXML.EncloseBool(mvarUnused, "Unused")
                strCompleteData.AppendLine(strData)
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try
        Try
            If mvarInvisible Then
                strData = vbTab & vbTab & cXML.EncloseBool(mvarInvisible, "Invisible")
                strCompleteData.AppendLine(strData)
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try
        Try
            If mvarSortOrder <> Nothing Then
                strData = vbTab & vbTab & cXML.EncloseInt(mvarSortOrder, "SortOrder")
                strCompleteData.AppendLine(strData)
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try
        Try
            If Not IsNullOrWhiteSpace(mvarAKA) Then
                strData = vbTab & vbTab & cXML.EncloseCData(mvarAKA, "AKA")
                strCompleteData.AppendLine(strData)
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try

        ' The Fields block is only written when at least one named value exists.
        ' clsFields.DataAsXML would otherwise emit an empty wrapper.
        If cFields.Count > 0 Then
            strCompleteData.AppendLine(cFields.DataAsXML)
        End If


        BaseDataAsXML = strCompleteData.ToString
    End Function

    Public Function BaseCreateFromXML(ByVal XMLData As String) As Boolean Implements clsBaseIface.BaseCreateFromXML
        ' Clearing first means an element missing from XMLData leaves the default value rather
        ' than the previous record's value.
        BaseClear()
        Try
            mvarID = cXML.ExtractInt(XMLData, "ID")
            mvarUnused = cXML.ExtractBool(XMLData, "Unused")
            mvarInvisible = cXML.ExtractBool(XMLData, "Invisible")
            mvarSortOrder = cXML.ExtractInt(XMLData, "SortOrder")
            mvarTITLE = cXML.ExtractCData(XMLData, "Title")
            mvarDesc = cXML.ExtractCData(XMLData, "Desc")
            mvarTags = cXML.ExtractCData(XMLData, "Tags")
            mvarAKA = cXML.ExtractCData(XMLData, "AKA")
            ' If the extracted AKA is Nothing, Split throws. That error is swallowed here so
            ' loading continues, and mvarAKAArray stays Nothing, so AKAArray returns {""}.
            Try
                mvarAKAArray = mvarAKA.Split({";"}, StringSplitOptions.RemoveEmptyEntries)
            Catch ex As Exception
            End Try

            mvarImageFile = cXML.ExtractCData(XMLData, "ImageFile")
            mvarNotes = cXML.ExtractCData(XMLData, "Notes")

            ' Passing True replaces any named values instead of merging with them.
            cFields.CreateFromXML(XMLData, True)

            BaseCreateFromXML = True
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            BaseCreateFromXML = False
        End Try
    End Function

    Public Sub TriggerSaveEvent() Implements clsBaseIface.TriggerSaveEvent
        RaiseEvent Saved(mvarID)
    End Sub

    Public Sub TriggerChangeEvent() Implements clsBaseIface.TriggerChangeEvent
        RaiseEvent Changed(mvarID)
    End Sub

    ''' <summary>
    ''' Save only raises Saved with the current ID, exactly like TriggerSaveEvent. Writing the data
    ''' is left to whatever handles the event.
    ''' </summary>
    Public Sub Save() Implements clsBaseIface.Save
        RaiseEvent Saved(mvarID)
    End Sub

End Class


'Class clsFields - this is the new class that will hold the field names and values.

'*******************************************************************************************************

Public Class clsFields
    ''' <summary>
    ''' Joined between a collection name and a 1-based position to form entry keys, for example
    ''' Colors_COLVAR_2.
    ''' </summary>
    Private Const ColSuffix As String = "_COLVAR_"

    Public Const OpenTag As String = "<Fields>"
    Public Const CloseTag As String = "</Fields>"

    Private colFields As New clsCollection(Of clsField)

    Public Sub Clear()
        colFields.Clear()
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Count = colFields.Count
        End Get
    End Property

    Public Function Contains(ByVal strKey As String) As Boolean
        Contains = colFields.Contains(strKey)
    End Function

    Public Sub Remove(ByVal strKey As String)
        If colFields.Contains(strKey) Then
            colFields.Remove(strKey)
        End If
    End Sub

    ''' <summary>
    ''' Only the text "1" reads as True, so a missing field, "0" or "true" all read as False. The
    ''' setter always stores "1" or "0".
    ''' </summary>
    Default Public Property Bool(ByVal Name As String) As Boolean
        Get
            If Field(Name) = "1" Then
                Bool = True
            Else
                Bool = False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Field(Name) = "1"
            Else
                Field(Name) = "0"
            End If
        End Set
    End Property

    ''' <summary>
    ''' A missing or empty field gives 0. Other text goes through CInt, which throws on non-numeric
    ''' text and rounds "2.5" to 2.
    ''' </summary>
    Public Property Int(ByVal Name As String) As Integer
        Get
            If Me.Field(Name).Length = 0 Then
                Int = 0
            Else
                Int = CInt(Me.Field(Name))
            End If
        End Get
        Set(ByVal Value As Integer)
            Field(Name) = Value.ToString
        End Set
    End Property

    Public Property [Str](ByVal Name As String) As String
        Get
            If Field(Name).Length = 0 Then
                Str = ""
            Else
                Str = Field(Name)
            End If
        End Get
        Set(ByVal Value As String)
            Field(Name) = Value
        End Set
    End Property

    '	This is for arrays, which are -kind of- supported
    '	eg	$contracts[] = $defContract;
    '	will store Flag_othreaphards=

    Public Property Collection(ByVal CollectionName As String) As clsCollection(Of String)
        Get
            ' Positions are read from 1 upward and stop at the first missing number. With entries
            ' _1, _2 and _4, only two items come back, which is why every writer below renumbers
            ' the whole list.
            Dim cCol As New clsCollection(Of String)
            Dim i As Integer
            Dim strName As String

            Try
                i = 1
                strName = CollectionName & ColSuffix & i
                Do While colFields.Contains(strName)
                    With colFields.Item(strName)
                        cCol.Add(.Value, .Name)
                        ' Each item is added under its full entry key, for example
                        ' Colors_COLVAR_1, rather than under its plain position.
                        i = i + 1
                        strName = CollectionName & ColSuffix & i
                    End With
                Loop
            Catch ex As Exception
                ' An error is logged and whatever was collected up to that point is returned.
                cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try

            Collection = cCol
        End Get
        Set(ByVal value As clsCollection(Of String))
            Dim objField As clsField
            Dim strValue As String, i As Integer
            Dim strName As String

            Try
                ' Every existing entry of this collection is removed first, so a shorter list
                ' leaves no stale high-numbered entries behind.
                EraseAllFromCollection(CollectionName)

                'If the array doesn't have any data, do nothing
                i = value.Count
                ' The upper bound is evaluated once, when the loop starts, so reusing i as the
                ' counter is harmless. A zero-count list leaves the collection erased and empty.
                ' The list is read with 1-based indexes.
                For i = 1 To i
                    strName = CollectionName & ColSuffix & i
                    objField = New clsField
                    With objField
                        .Value = value(i)
                        .Name = strName
                    End With
                    colFields.Add(objField, strName)
                Next i
            Catch ex As Exception
                Throw ex
            End Try
        End Set
    End Property

    Public Sub AddToCollection(ByVal CollectionName As String, ByVal Value As String)
        Dim cCol As clsCollection(Of String)

        Try
            ' Removing an equal value first means a value appears only once, and adding it again
            ' moves it to the end of the list.
            RemoveFromCollection(CollectionName, Value)
            cCol = Collection(CollectionName)
            cCol.Add(Value)

            ' Writing the whole list back renumbers the entries from 1 with no gaps.
            Collection(CollectionName) = cCol
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Searches from the end, so it returns the 1-based position of the last matching value, or -1
    ''' when none matches. The list passed in is not modified.
    ''' </summary>
    Private Function IndexInCollection(ByRef cCol As clsCollection(Of String), ByVal Value As String) As Integer
        Dim i As Integer

        Try
            For i = cCol.Count To 1 Step -1
                If cCol(i) = Value Then
                    IndexInCollection = i
                    Exit Function
                End If
            Next i
        Catch ex As Exception
            Throw ex
        End Try
        IndexInCollection = -1
    End Function

    Public Sub RemoveFromCollection(ByVal CollectionName As String, ByVal Value As String)
        Dim cCol As clsCollection(Of String)
        Dim strName As String
        Dim i As Integer

        Try
            cCol = Collection(CollectionName)
            i = IndexInCollection(cCol, Value)
            ' Valid positions start at 1, so this test only excludes the -1 meaning not found.
            If i >= 0 Then
                strName = CollectionName & ColSuffix & i
                If colFields.Contains(strName) Then
                    ' For a list a,b,c, removing b gives i=2. Entry _2 and the list item are
                    ' removed, and the setter then rewrites a and c as _1 and _2.
                    colFields.Remove(strName)
                    cCol.Remove(i)
                    ' Written back so the numbering has no gap for the getter to stop at.
                    Collection(CollectionName) = cCol
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub EraseAllFromCollection(ByVal CollectionName As String)
        Dim strName As String, i As Integer
        strName = CollectionName & ColSuffix

        ' The loop walks backwards because removing by index shifts later items down; going
        ' forward would skip the item after each removal.
        For i = colFields.Count To 1 Step -1
            ' The match is a case-insensitive prefix that includes the suffix, so erasing "Tag"
            ' does not touch "Tags_COLVAR_" entries.
            If colFields(i).Name.StartsWith(strName, StringComparison.CurrentCultureIgnoreCase) Then
                colFields.Remove(i)
            End If
        Next i
    End Sub

    Public Property Field(ByVal Name As String) As String
        Get
            ' A missing name reads as "" rather than Nothing, which lets Bool, Int and Str call
            ' Length safely.
            If colFields.Contains(Name) Then
                Field = colFields.Item(Name).Value
            Else
                Field = ""
            End If
        End Get
        Set(ByVal value As String)
            Dim objField As clsField

            ' An existing entry is updated in place, otherwise a new one is added under its name.
            ' Setting "" keeps the entry, but DataAsXML then skips it.
            If colFields.Contains(Name) Then
                objField = colFields.Item(Name)
            Else
                objField = New clsField()
                objField.Name = Name
                colFields.Add(objField, Name)
            End If
            objField.Value = value
        End Set
    End Property

    Public Sub CreateFromXML(ByVal XMLData As String, ByVal ClearFirst As Boolean)
        ' The array starts with two slots and is handed to ExtractXMLArray to fill. The loop below
        ' tolerates Nothing elements.
        Dim arrFields(1), strFieldName, strValue As String
        Dim objField As clsField

        If ClearFirst Then Me.Clear()
        cXML.ExtractXMLArray(XMLData, OpenTag, CloseTag, "</Field_", arrFields)

        For Each strField As String In arrFields
            If strField IsNot Nothing AndAlso strField.Contains("<Field_") Then
                objField = New clsField()
                Try
                    strValue = cXML.ExtractString(strField, "<Field_", "</Field_")
                    ' Given text such as Color>Red, the name is everything before the first ">"
                    ' and the value everything after it. Without a ">", Left gets a negative
                    ' length and throws, and the field is logged and skipped.
                    objField.Name = Left(strValue, Instr(strValue, ">", CompareMethod.Text) - 1)
                    strValue = Mid(strValue, Instr(strValue, ">", CompareMethod.Text) + 1)
                    objField.Value = strValue
                    ' Fields with an empty name or an empty value are not stored. A repeated name
                    ' replaces the earlier entry and moves it to the end.
                    If objField.Name.Length > 0 And objField.Value.Length > 0 Then
                        If colFields.Contains(objField.Name) Then colFields.Remove(objField.Name)
                        colFields.Add(objField, objField.Name)
                    End If
                Catch ex As Exception
                    cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' The Fields wrapper is always written, even with no entries. Each entry becomes an element
    ''' named Field_ plus its name, which is the prefix CreateFromXML looks for, so a name must be
    ''' valid inside an XML tag.
    ''' </summary>
    Public Function DataAsXML() As String
        Dim strData As New System.Text.StringBuilder()

        strData.AppendLine(vbTab & vbTab & "<Fields>")
        For Each objField As clsField In colFields
            ' Empty values are skipped, matching CreateFromXML, which ignores them on the way back
            ' in.
            If objField.Value.Length > 0 Then
                strData.AppendLine(vbTab & vbTab & vbTab & cXML.Enclose(objField.Value, "Field_" & objField.Name))
            End If
        Next

        strData.AppendLine(vbTab & vbTab & "</Fields>")
        Return strData.ToString
    End Function
End Class


'Class clsField - this class will do nothing but store the value of a single field.

'*******************************************************************************************************

Public Class clsField
    Private _Value As String                         'Used for new clsFields
    Private _Name As String                          'Used for new clsFields - this is a string instead

    ''' <summary>
    ''' Starting both Value and Name as "" keeps Length checks in clsFields from meeting Nothing on
    ''' a fresh field.
    ''' </summary>
    Public Sub New()
        Me.Value = ""
        Me.Name = ""
    End Sub

    Public Property Value() As String
        Get
            Value = _Value
        End Get
        Set(ByVal Val As String)
            _Value = Val
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

End Class
End Namespace
