''' <summary>
''' Holds a file's name, folder, full path, dates and size, taken from disk or set by the caller,
''' and optionally the whole file as bytes. ReadFileDetails fills the details, and LoadContent then
''' reads the bytes from the stored full path, so it needs the details first.
''' ReadFileDetailsPlusContent and the two-argument constructor run the two in that order. Failures
''' come back as False rather than as exceptions.
''' </summary>
Public Class clsFileType
    Private mvarFilenameOnly As String = "", mvarFileWithPath As String = "", mvarPathOnly As String = ""
    Private mvarCreateDate, mvarModDate As Date
    Private mvarSize As Long
    Private mvarMBSize As Double
    ''' <summary>
    ''' Nothing until LoadContent succeeds.
    ''' </summary>
    Private mvarContent() As Byte

    Public ReadOnly Property strContent() As Byte()
        Get
            ' Returns the held array itself, so changes made by the caller alter this object's
            ' content.
            Return mvarContent
        End Get
    End Property

    Public Sub New()
        'do nowt
    End Sub

    Public Sub New(ByVal sFilename As String)
        'just read the disk details
        If ReadFileDetails(sFilename) = False Then Finalize()
    End Sub

    Public Sub New(ByVal sFilename As String, ByVal ReadContent As Boolean)
        'load the object and its content
        If ReadContent Then
            If ReadFileDetails(sFilename) = False Then
                Finalize()
                Exit Sub
            End If
            If LoadContent() = False Then Finalize()
        End If
    End Sub

    Public ReadOnly Property strFilenameOnly() As String
        Get
            Return mvarFilenameOnly
        End Get
    End Property

    Public ReadOnly Property strPathOnly() As String
        Get
            Return mvarPathOnly
        End Get
    End Property

    Public ReadOnly Property strFileWithPath() As String
        Get
            Return mvarFileWithPath
        End Get
    End Property

    Public ReadOnly Property dFileCreateDate() As Date
        Get
            Return mvarCreateDate
        End Get
    End Property

    Public ReadOnly Property dFileModDate() As Date
        Get
            Return mvarModDate
        End Get
    End Property

    Public ReadOnly Property lFileSize() As Long
        Get
            Return mvarSize
        End Get
    End Property

    Public ReadOnly Property MBSize() As Double
        Get
            Return mvarMBSize
        End Get
    End Property

    Public Function ReadFileDetails(ByVal Filename As String) As Boolean
        Dim bReturn As Boolean = True

        Try
            ' Any exception, such as an invalid path or FileInfo.Length on a missing file, gives
            ' False; fields set before the failing line keep their new values.
            Dim fi As New System.IO.FileInfo(Filename)

            'set
            mvarCreateDate = fi.CreationTime
            mvarSize = fi.Length
            ' Bytes divided by 1024 squared, so 3,145,728 bytes gives 3.0.
            mvarMBSize = fi.Length / 1024 ^ 2

            'safer this way
            mvarFilenameOnly = System.IO.Path.GetFileName(Filename)
            mvarFileWithPath = Filename
            mvarPathOnly = System.IO.Path.GetDirectoryName(Filename)
            mvarModDate = System.IO.File.GetLastWriteTime(Filename)

        Catch exx As Exception
            bReturn = False
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Sets the details without touching the disk, so the file need not exist.
    ''' </summary>
    Public Sub SetFileDetails(ByVal CreateDate As Date, ByVal Moddate As Date, ByVal FileWithPath As String, ByVal Size As Long)
        mvarCreateDate = CreateDate
        mvarModDate = Moddate
        mvarSize = Size
        mvarFilenameOnly = System.IO.Path.GetFileName(FileWithPath)
        mvarFileWithPath = FileWithPath
        mvarPathOnly = System.IO.Path.GetDirectoryName(FileWithPath)
    End Sub

    Public Function ReadFileDetailsPlusContent(ByVal Filename As String) As Boolean
        Dim bReturn As Boolean = False

        Try
            ' True only when both the details and the content were read.
            If ReadFileDetails(Filename) = True Then
                If LoadContent() = True Then
                    bReturn = True
                End If
            End If
        Catch exx As Exception
            'do nowt
        End Try

        Return bReturn
    End Function

    Public Function LoadContent() As Boolean
        Dim bReturn As Boolean = False

        Try
            ' An empty file name means no details were read or set, so nothing is loaded and False
            ' is returned; on a read failure the previous bytes stay.
            If strFilenameOnly <> "" Then
                mvarContent = System.IO.File.ReadAllBytes(strFileWithPath)
                bReturn = True
            End If
        Catch exx As Exception
            'do nowt
        End Try

        Return bReturn
    End Function

End Class
