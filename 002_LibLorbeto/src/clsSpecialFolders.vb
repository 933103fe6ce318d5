Public Class clsSpecialFolders
    ''' <summary>
    ''' The user's local application data folder for this program, with no version in the path.
    ''' </summary>
    Public ReadOnly Property LocalAppFolderNoVersion As String
        Get
            Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), Windows.Forms.Application.ProductName)
        End Get
    End Property
End Class
