Imports LibLorbeto
Imports LibLorbeto.Globals

''' <summary>
''' frmGutenbergCatalog, the real window, on the mirror's stand-in.
''' </summary>
Public Class CatalogueTests
    Private Shared Function NewCatalogue(ByVal WithIndex As Boolean) As frmGutenbergCatalog
        ' TempFile makes a new uniquely named folder, so each catalogue starts with no index of
        ' its own.
        Dim DataPath As String = Path.GetDirectoryName(TempFile("placeholder", ""))
        ' The copy is named GutIndex.all. Case matters on this file system, so the catalogue finds
        ' the index only under this spelling.
        If WithIndex Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "www", "dirs", "GUTINDEX.ALL"), Path.Combine(DataPath, "GutIndex.all"))
        Return OnUI(Function()
                        Dim Cat As New frmGutenbergCatalog(DataPath, "TAG")
                        Cat.LoadCat()
                        Cat.Show()
                        Return Cat
                    End Function)
    End Function

    Private Shared Function Books(ByVal Cat As Form) As String()
        Return OnUI(Function() DirectCast(Cat.Controls.Find("lvBooks", True).Single, ListView).Items.Cast(Of ListViewItem).Select(Function(I) I.SubItems(0).Text & "|" & I.SubItems(1).Text & "|" & I.SubItems(2).Text).ToArray)
    End Function

    <Fact>
    Public Sub TheIndexIsParsedAndSearched()
        Dim Cat As frmGutenbergCatalog = NewCatalogue(True)
        ' Rows are expected from book 90003 down to 90000.
        Assert.Equal({"The Lighthouse Keeper's Cat|Mara Quillfeather|90003", "A Short Walk Through Fog|Tobias Wren|90002", "The Clockmaker's Garden|Edith Marlowe|90001", "Notes on Rivers and Stones|Tobias Wren|90000"}, Books(Cat))
        ' "WREN" matches the author "Tobias Wren" and "cat" matches a title, so the search is
        ' expected to ignore case.
        OnUI(Sub() Cat.Controls.Find("txtSearch", True).Single.Text = "WREN")
        Assert.Equal({"A Short Walk Through Fog|Tobias Wren|90002", "Notes on Rivers and Stones|Tobias Wren|90000"}, Books(Cat))
        OnUI(Sub() Cat.Controls.Find("txtSearch", True).Single.Text = "cat")
        Assert.Equal({"The Lighthouse Keeper's Cat|Mara Quillfeather|90003"}, Books(Cat))
        OnUI(Sub() Cat.Dispose())
    End Sub

    <Fact>
    Public Sub AMissingCatalogueLeavesAnEmptyList()
        Dim Cat As frmGutenbergCatalog = NewCatalogue(False)
        Assert.Empty(Books(Cat))
        Assert.Contains("Update catalogue", OnUI(Function() Cat.Controls.Find("lblStatus", True).Single.Text))
        OnUI(Sub() Cat.Dispose())
    End Sub

    <Fact>
    Public Sub ABookMissingFromTheMirrorIsNotRead()
        cSettings.sSet("GutenbergMirror", WebServer())
        Dim Cat As frmGutenbergCatalog = NewCatalogue(True)
        OnUI(Sub()
                 DirectCast(Cat.Controls.Find("lvBooks", True).Single, ListView).Items(3).Selected = True
                 DirectCast(Cat.Controls.Find("cmdRead", True).Single, Button).PerformClick()
             End Sub)
        ' A failed download leaves FileToRead empty and keeps the window open for another choice.
        Assert.Equal("", Cat.FileToRead)
        Assert.Equal("Book 90000 could not be downloaded.", OnUI(Function() Cat.Controls.Find("lblStatus", True).Single.Text))
        Assert.True(OnUI(Function() Cat.Visible))
        OnUI(Sub() Cat.Dispose())
    End Sub
End Class
