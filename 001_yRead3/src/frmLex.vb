Imports LibLorbeto.Globals

''' <summary>
''' The pronunciations window: lists the word pairs of cDict, adds and changes them through
''' frmWordPair, deletes them, and saves each change to yr3Dict.txt.
''' </summary>
Friend Class frmLex
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each list row keeps its clsWordPair in Tag, and that is the same object held in cDict.Words,
    ''' so Change edits the dictionary's own pair in place. Add and Change both go through
    ''' AskForPair, which writes back only trimmed, non-empty words. Every accepted add, change or
    ''' delete ends in SaveAndShow, which saves the dictionary before the rows are rebuilt from
    ''' cDict.Words.
    ''' </summary>
    Private lvWords As New ListView With {.Name = "lvWords", .Location = New Point(12, 12), .Size = New Size(360, 260), .View = View.Details, .FullRowSelect = True, .MultiSelect = False, .HideSelection = False}
    Private WithEvents cmdAdd As New Button With {.Name = "cmdAdd", .Text = "Add", .Location = New Point(384, 12)}
    Private WithEvents cmdChange As New Button With {.Name = "cmdChange", .Text = "Change", .Location = New Point(384, 44)}
    Private WithEvents cmdDelete As New Button With {.Name = "cmdDelete", .Text = "Delete", .Location = New Point(384, 76)}
    ''' <summary>
    ''' Close needs no Click handler: its DialogResult of Cancel, which Escape also triggers through
    ''' CancelButton, ends the window when it is shown with ShowDialog.
    ''' </summary>
    Private WithEvents cmdClose As New Button With {.Text = "Close", .Location = New Point(384, 247), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Pronunciations"
        FormBorderStyle = FormBorderStyle.FixedDialog
        ClientSize = New Size(472, 284)
        CancelButton = cmdClose
        lvWords.Columns.Add("Say", 170)
        lvWords.Columns.Add("as", 170)
        Controls.AddRange(New Control() {lvWords, cmdAdd, cmdChange, cmdDelete, cmdClose})
        ' The words are loaded before ShowWords fills the list, and TranslateForm runs last, once
        ' every control and column exists.
        cDict.LoadWords()
        ShowWords()
        cLang.TranslateForm(Me)
    End Sub

    Private Sub ShowWords()
        lvWords.Items.Clear()
        For Each Pair As clsWordPair In cDict.Words
            ' Tag holds the pair object itself, and cmdChange_Click edits the pair through this
            ' reference.
            lvWords.Items.Add(New ListViewItem(New String() {Pair.OriginalWord, Pair.NewWord}) With {.Tag = Pair})
        Next
    End Sub

    ''' <summary>
    ''' Shows the word-pair dialog; False when it was cancelled or left a word empty.
    ''' </summary>
    Private Function AskForPair(ByVal Pair As clsWordPair) As Boolean
        Using F As New frmWordPair
            F.Text1.Text = Pair.OriginalWord
            F.Text2.Text = Pair.NewWord
            F.ShowDialog()
            ' The dialog hides itself, and Mono then leaves this window disabled.
            Enabled = True
            ' A cancelled dialog or a blank word leaves Pair untouched, so Change keeps the old
            ' words and Add adds nothing. For example, "  cat " and "kat" are stored as "cat" and
            ' "kat".
            If F.Cancelled OrElse F.Text1.Text.Trim = "" OrElse F.Text2.Text.Trim = "" Then Return False
            Pair.OriginalWord = F.Text1.Text.Trim
            Pair.NewWord = F.Text2.Text.Trim
        End Using
        Return True
    End Function

    Private Sub SaveAndShow()
        cDict.SaveWords()
        ShowWords()
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAdd.Click
        Dim Pair As New clsWordPair
        If AskForPair(Pair) Then
            cDict.AddWordPair(Pair)
            SaveAndShow()
        End If
    End Sub

    Private Sub cmdChange_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdChange.Click
        If lvWords.SelectedItems.Count = 0 Then Exit Sub
        ' The pair is changed in place through Tag, so cDict only needs the save and the refresh
        ' that follow.
        If AskForPair(lvWords.SelectedItems(0).Tag) Then SaveAndShow()
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
        If lvWords.SelectedItems.Count = 0 Then Exit Sub
        ' A row's Text is its first column, the OriginalWord, so the pair is named to cDict by its
        ' original word.
        cDict.DeleteWordPair(lvWords.SelectedItems(0).Text)
        SaveAndShow()
    End Sub
End Class
