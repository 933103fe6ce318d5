' Runs repeated regex searches over one text, forwards or backwards, remembering where the last
' match started. FindOptions turns the entered text into a pattern, escaping it unless it is a raw
' regex, and clsFind builds a Regex from that pattern on each call. A caller sets the text with
' SetText and the options with SetupSearch, then calls Find(True) for the first match and
' Find(False) for each next one. StartFrom carries the position between calls and holds -1 after a
' miss.
Imports System.Text.RegularExpressions

Namespace SelleRa
Public Class clsFind

    ''' <summary>
    ''' Text of the last match, or "" after a miss.
    ''' </summary>
    Public MatchValue As String = ""
    Public CurrentFind As New FindOptions

    Private Content As String = ""
    ''' <summary>
    ''' Start index of the last match and the base for the next search; -1 after a miss.
    ''' </summary>
    Private StartFrom As Integer = 0
    Private Loc As Integer = -1
    Private Len As Integer = 0

    Public ReadOnly Property LastMatchLocation() As Integer
        Get
            Return StartFrom
        End Get
    End Property

    Public Sub SetStartFrom(ByVal NewStartFrom As Integer)
        StartFrom = NewStartFrom
    End Sub

    Public Sub SetText(ByVal strContent As String)
        ' Only a changed text resets the position, so passing the same text again lets Find(False)
        ' carry on.
        If Content <> strContent Then Reset()
        Content = strContent
    End Sub

    Private Sub Reset()
        StartFrom = 0 'We are going forwards from the start
        Loc = -1
        Len = 0
    End Sub

    ''' <summary>
    ''' With WithReset False the new options apply from the last match onward.
    ''' </summary>
    Public Sub SetupSearch(ByVal FindOptions As FindOptions, ByVal WithReset As Boolean)
        CurrentFind.CopyFrom(FindOptions)
        If WithReset = True Then Reset()
    End Sub

    ''' <summary>
    ''' Returns the index of the match found, or -1 when there is none.
    ''' </summary>
    Public Function Find(ByVal NewSearch As Boolean) As Integer
        If NewSearch = True Then
            Reset()
            If CurrentFind.Direction = SearchDirection.Forwards Then
                Return FindFirst()
            Else
                Return FindLast()
            End If
        Else
            Return DoFind()
        End If
    End Function

    Private Function FindFirst() As Integer
        StartFrom = 0
        Loc = -1
        Len = 0
        Return DoFind() 'We are going forwards from the start
    End Function

    Private Function FindLast() As Integer
        StartFrom = Content.Length
        Loc = 0
        Len = 0
        Return DoFind()
    End Function

    Private Function DoFind() As Integer
        Dim rOptions As RegexOptions

        If CurrentFind.Direction = SearchDirection.Backwards Then
            rOptions = RegexOptions.RightToLeft
        Else
            rOptions = RegexOptions.None
        End If

        If CurrentFind.Sensitive = False Then rOptions = rOptions Or RegexOptions.IgnoreCase

        ' Built from the current options on each call, so an invalid raw pattern makes this
        ' constructor throw out of Find.
        Dim rx As New Regex(CurrentFind.SearchStringParsed, rOptions)
        Dim MatchRe As Match

        If CurrentFind.Direction = SearchDirection.Backwards Then
            ' Right to left only finds matches that end at or before the position, so the previous
            ' match start is kept and a match ending there is still found. The -1 left by a miss is
            ' raised to 0.
            If StartFrom < 0 Then
                StartFrom = 0
            End If
        ElseIf CurrentFind.Direction = SearchDirection.Forwards Then
            ' Moves one past the previous match start so that match is not returned again, but
            ' never past the end. A search with no match yet starts where it is.
            If StartFrom >= 0 Then
                If Loc >= 0 And StartFrom < Content.Length Then StartFrom += 1
            ElseIf StartFrom < 0 Then
                ' After a miss, each further forward call searches from the end of the text and
                ' returns no non-empty match until Find(True).
                StartFrom = Content.Length
            End If
        End If

        ' Backwards over "abab" for "ab": the first call searches from 4 and finds 2, the next
        ' searches from 2 and finds 0, then the result is -1.
        MatchRe = rx.Match(Content, StartFrom)
        If MatchRe.Success Then
            Loc = MatchRe.Index
            ' The start of the match is kept, not its end, so forward matches can overlap: "aa" in
            ' "aaa" is found at 0 and then at 1.
            StartFrom = MatchRe.Index
            MatchValue = MatchRe.Value
        Else
            Loc = -1
            StartFrom = -1
            MatchValue = ""
        End If

        Return Loc
    End Function
End Class

Public Class FindOptions
    Public Sensitive As Boolean
    Public WholeWord As Boolean
    Public UseRegex As Boolean
    Private mvarEnteredSearchString As String = ""
    Public ReplaceWith As String = ""
    Public FindType As FindType = FindType.None
    Public Direction As SearchDirection

    Public ReadOnly Property SearchStringParsed() As String
        Get
            ' A raw regex takes priority over WholeWord; otherwise "a.b" with WholeWord gives
            ' "\ba\.b\b".
            If UseRegex = True Then
                Return EnteredSearchString
            ElseIf WholeWord = True Then
                Return "\b" & Regex.Escape(EnteredSearchString) & "\b"
            Else
                Return Regex.Escape(EnteredSearchString)
            End If
        End Get
    End Property

    Public Property EnteredSearchString() As String
        Get
            Return mvarEnteredSearchString
        End Get
        Set(ByVal value As String)
            ' The 7-character prefix is cut off; a value without it leaves UseRegex as it was.
            If value.StartsWith("@Regex ") Then
                UseRegex = True
                mvarEnteredSearchString = value.Substring(7)
            Else
                mvarEnteredSearchString = value
            End If
        End Set
    End Property

    Public Sub CopyFrom(ByVal FO As FindOptions)
        EnteredSearchString = FO.EnteredSearchString
        Sensitive = FO.Sensitive
        WholeWord = FO.WholeWord
        ' Copied after EnteredSearchString, so the copy ends with the source's regex flag whatever
        ' the setter set.
        UseRegex = FO.UseRegex
        ReplaceWith = FO.ReplaceWith
        FindType = FO.FindType
        Direction = FO.Direction
    End Sub
End Class
End Namespace
