Imports System.Text.RegularExpressions
Imports LibLorbeto.Globals

''' <summary>
''' Project Gutenberg's catalogue (GUTINDEX.ALL, kept in DataPath as GutIndex.all): search it,
''' download a book's plain text from the mirror (the GutenbergMirror setting) into DataPath and
''' hand it back as FileToRead, or look the book up on Amazon.
''' </summary>
Public Class frmGutenbergCatalog
    Inherits Form

    ''' <summary>
    ''' LoadCat parses the catalogue file into Books. ShowBooks then copies into the list view the
    ''' rows whose title or author contain the search text, so searching never rereads the file.
    ''' Update downloads the catalogue through the shared cInternet, writes it into DataPath and
    ''' reloads it. Read downloads the chosen book, writes it as pgN.txt, sets FileToRead and
    ''' DialogResult OK, and hides the window. The constructor does not read the catalogue, so the
    ''' list stays empty until LoadCat or Update runs.
    ''' </summary>
    Private Const CatalogueFile As String = "GutIndex.all"
    Private Const DefaultMirror As String = "https://www.gutenberg.org/"

    ''' <summary>
    ''' The downloaded book, or "" when the window was closed without a choice.
    ''' </summary>
    Public FileToRead As String = ""

    Private ReadOnly DataPath As String
    Private ReadOnly AssociateTag As String
    ''' <summary>
    ''' Every parsed row is kept here, apart from lvBooks, so a search can show a subset and later
    ''' bring back the rest.
    ''' </summary>
    Private ReadOnly Books As New List(Of ListViewItem)
    ' An entry line: the title (", by" and the author may follow) and the number at its end.
    Private Shared ReadOnly EntryLine As New Regex("^(\S.*?)\s{2,}(\d+)\s*$")

    Private WithEvents txtSearch As New TextBox With {.Name = "txtSearch", .Location = New Drawing.Point(12, 12), .Width = 480}
    Private lvBooks As New ListView With {.Name = "lvBooks", .Location = New Drawing.Point(12, 42), .Size = New Drawing.Size(560, 300), .View = View.Details, .FullRowSelect = True, .MultiSelect = False, .HideSelection = False}
    Private lblStatus As New Label With {.Name = "lblStatus", .Location = New Drawing.Point(12, 350), .Size = New Drawing.Size(560, 20)}
    Private WithEvents cmdRead As New Button With {.Name = "cmdRead", .Text = "Download and read", .Location = New Drawing.Point(12, 378), .Width = 140}
    Private WithEvents cmdUpdate As New Button With {.Name = "cmdUpdate", .Text = "Update catalogue", .Location = New Drawing.Point(160, 378), .Width = 140}
    Private WithEvents cmdAmazon As New Button With {.Name = "cmdAmazon", .Text = "Find on Amazon", .Location = New Drawing.Point(308, 378), .Width = 140}
    Private WithEvents cmdClose As New Button With {.Text = "Close", .Location = New Drawing.Point(497, 378), .DialogResult = DialogResult.Cancel}

    Public Sub New(ByVal DataPath As String, ByVal AssociateTag As String)
        Me.DataPath = DataPath
        Me.AssociateTag = AssociateTag
        Text = "Project Gutenberg catalogue"
        ClientSize = New Drawing.Size(584, 414)
        FormBorderStyle = FormBorderStyle.FixedDialog
        CancelButton = cmdClose
        lvBooks.Columns.Add("Title", 300)
        lvBooks.Columns.Add("Author", 180)
        lvBooks.Columns.Add("No.", 60)
        Controls.Add(New Label With {.Text = "Search", .Location = New Drawing.Point(500, 15), .AutoSize = True})
        Controls.AddRange(New Control() {txtSearch, lvBooks, lblStatus, cmdRead, cmdUpdate, cmdAmazon, cmdClose})
    End Sub

    ''' <summary>
    ''' Loads the catalogue from DataPath. Without one the list stays empty.
    ''' </summary>
    Public Sub LoadCat()
        ' Books is cleared first, so the reload after Update replaces the old rows rather than
        ' adding to them.
        Books.Clear()
        Dim Catalogue As String = IO.Path.Combine(DataPath, CatalogueFile)
        If IO.File.Exists(Catalogue) Then
            For Each Line As String In IO.File.ReadAllLines(Catalogue)
                Dim Entry As Match = EntryLine.Match(Line)
                If Not Entry.Success Then Continue For
                Dim Title As String = Entry.Groups(1).Value.Trim
                Dim Author As String = ""
                ' The last ", by " is used, and ByAt > 0 skips a title that begins with it. For
                ' example, "Some Title, by A. Writer" splits into "Some Title" and "A. Writer",
                ' the 5 being the length of ", by ".
                Dim ByAt As Integer = Title.LastIndexOf(", by ", StringComparison.OrdinalIgnoreCase)
                If ByAt > 0 Then
                    Author = Title.Substring(ByAt + 5).Trim
                    Title = Title.Substring(0, ByAt)
                End If
                Books.Add(New ListViewItem(New String() {Title, Author, Entry.Groups(2).Value}))
            Next
        End If
        ShowBooks()
        ' A missing catalogue, an empty one and one with no matching lines all read as "no
        ' catalogue yet".
        lblStatus.Text = If(Books.Count = 0, "No catalogue yet: click Update catalogue to download it.", Books.Count & " books in the catalogue.")
    End Sub

    Private Sub ShowBooks()
        ' An empty search shows every row. Matching ignores case and looks at the title and the
        ' author, not at the number.
        Dim Find As String = txtSearch.Text.Trim
        ' BeginUpdate and EndUpdate stop the view from redrawing after each row it adds.
        lvBooks.BeginUpdate()
        lvBooks.Items.Clear()
        For Each Book As ListViewItem In Books
            If Find = "" OrElse Book.SubItems(0).Text.IndexOf(Find, StringComparison.CurrentCultureIgnoreCase) >= 0 OrElse Book.SubItems(1).Text.IndexOf(Find, StringComparison.CurrentCultureIgnoreCase) >= 0 Then
                ' The same ListViewItem objects are added again on each search, and the Clear
                ' above first detaches them, because an item cannot sit in a list view twice.
                lvBooks.Items.Add(Book)
            End If
        Next
        lvBooks.EndUpdate()
    End Sub

    Private Function Mirror() As String
        Dim Site As String = modGlobals.cSettings.sGet("GutenbergMirror", DefaultMirror)
        If Not Site.EndsWith("/") Then Site &= "/"
        Return Site
    End Function

    Private Sub txtSearch_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtSearch.TextChanged
        ShowBooks()
    End Sub

    Private Sub cmdRead_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRead.Click
        If lvBooks.SelectedItems.Count = 0 Then
            lblStatus.Text = "Choose a book first."
            Exit Sub
        End If
        Dim Number As String = lvBooks.SelectedItems(0).SubItems(2).Text
        lblStatus.Text = "Downloading book " & Number & "..."
        ' DoEvents lets the label repaint before the download, which blocks.
        Application.DoEvents()
        ' The address follows the mirror's cache/epub layout: book 1234 is fetched from
        ' cache/epub/1234/pg1234.txt.
        Dim Book As String = modGlobals.cInternet.DownloadToString(Mirror() & "cache/epub/" & Number & "/pg" & Number & ".txt")
        ' DownloadToString returns "" on failure, so a book with an empty body is also treated as
        ' a failed download.
        If Book = "" Then
            lblStatus.Text = "Book " & Number & " could not be downloaded."
            Exit Sub
        End If
        FileToRead = IO.Path.Combine(DataPath, "pg" & Number & ".txt")
        ' A file of the same name that already exists is overwritten.
        IO.File.WriteAllText(FileToRead, Book)
        ' Setting DialogResult ends a modal showing, while Hide also covers a modeless one; either
        ' way the form stays alive, so the caller can still read FileToRead.
        DialogResult = DialogResult.OK
        Hide()
    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUpdate.Click
        lblStatus.Text = "Downloading the catalogue..."
        Application.DoEvents()
        Dim Catalogue As String = modGlobals.cInternet.DownloadToString(Mirror() & "dirs/GUTINDEX.ALL")
        If Catalogue = "" Then
            lblStatus.Text = "The catalogue could not be downloaded."
            Exit Sub
        End If
        ' The file is written before LoadCat runs, so LoadCat parses the new catalogue.
        IO.File.WriteAllText(IO.Path.Combine(DataPath, CatalogueFile), Catalogue)
        LoadCat()
    End Sub

    Private Sub cmdAmazon_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAmazon.Click
        If lvBooks.SelectedItems.Count > 0 Then
            Dim Book As ListViewItem = lvBooks.SelectedItems(0)
            ' The search text is the title followed by the author, and True and AssociateTag are
            ' passed to clsAmazon unchanged.
            Call New clsAmazon().SeekOnAmazon(Book.SubItems(0).Text & " " & Book.SubItems(1).Text, True, AssociateTag)
        End If
    End Sub

    Private Sub frmGutenbergCatalog_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        ' Each time the window appears, the previous choice is cleared, so a close without reading
        ' leaves FileToRead as "".
        If Visible Then FileToRead = ""
    End Sub
End Class
