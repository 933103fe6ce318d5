' Collects files to pack, then writes them all into a new zip archive with SharpZipLib's
' ZipOutputStream. AddEntry and AddEntries queue clsEntry items that hold each file's path and an
' optional root folder. MakeZipFile creates the archive's folder and calls ZipFiles, which writes
' the queued files that still exist and raises ZipProgress for each item. Writing does not empty
' the queue; Setup clears both the queue and the archive name.
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Zip.Compression
Imports ICSharpCode.SharpZipLib.Zip.Compression.Streams
Imports System.Windows.Forms
Imports LibLorbeto.Globals.modGlobals

Namespace ValreVan
Public Class clsZip

    Private Class clsEntry

        Public Filename As String
        Public FileWithPath As String

        Private mvarRootFolder As String

        Public Property Rootfolder As String
            Get
                Return mvarRootFolder
            End Get
            Set(ByVal value As String)
                mvarRootFolder = value
            End Set
        End Property

        ''' <summary>
        ''' Gives the root folder when one was set; otherwise it gives the folder part of the file's
        ''' own path.
        ''' </summary>
        Public Function ZipEntryName() As String
            If Rootfolder.Length = 0 Then
                Return cFile.PathOnly(FileWithPath)
            Else
                Return Rootfolder
            End If
        End Function
    End Class

    Private mvarEntries As New clsCollection(Of clsEntry)
    Private mvarZipfilename As String

    Event ZipProgress(ByVal Current As Integer, ByVal TotalToZip As Integer)
    Event Message(ByVal Statusstring As String)

    Public Sub New(ByVal ZipFile As String)
        ZipFilename = ZipFile
    End Sub

    ''' <summary>
    ''' After Setup the archive name is empty, so MakeZipFile returns False until ZipFilename is set
    ''' again.
    ''' </summary>
    Sub Setup()
        mvarEntries.Clear()
        mvarZipfilename = ""
    End Sub

    Sub AddEntries(ByVal SourceFolder As String, ByVal ValidExtensions As String, ByVal Recursed As Boolean)
        AddEntries(SourceFolder, ValidExtensions, "", Recursed)
    End Sub

    ''' <summary>
    ''' Each file found under SourceFolder with a matching extension becomes one entry sharing
    ''' RootFolder. The three-argument overload passes an empty root, so no prefix is trimmed from
    ''' entry names.
    ''' </summary>
    Sub AddEntries(ByVal SourceFolder As String, ByVal ValidExtensions As String, ByVal RootFolder As String, ByVal Recursed As Boolean)

        Dim FoundFiles As New clsCollection(Of String)
        If Recursed = True Then
            cFile.FillFilesRecursed(SourceFolder, ValidExtensions, FoundFiles)
        Else
            cFile.FillFiles(SourceFolder, ValidExtensions, FoundFiles)
        End If

        Dim FileIt As String
        Dim Entry As clsEntry

        For Each FileIt In FoundFiles

            Entry = New clsEntry
            With Entry
                .Filename = cFile.FileOnly(FileIt)
                .FileWithPath = FileIt
                .Rootfolder = RootFolder
            End With

            mvarEntries.Add(Entry)
        Next

    End Sub

    Sub AddEntry(ByVal FileWithPath As String)
        AddEntry(FileWithPath, "")
    End Sub

    ''' <summary>
    ''' A Nothing path is ignored. Existence is not checked here; a missing file is skipped later by
    ''' ZipFiles.
    ''' </summary>
    Sub AddEntry(ByVal FileWithPath As String, ByVal RootFolder As String)
        If FileWithPath Is Nothing Then
            Exit Sub
        End If

        Dim Entry As New clsEntry
        With Entry
            .Filename = cFile.FileOnly(FileWithPath)
            .FileWithPath = FileWithPath
            .Rootfolder = RootFolder
        End With
        mvarEntries.Add(Entry)
    End Sub

    Function MakeZipFile() As Boolean
        Dim RetVal As Integer

        If mvarZipfilename = "" Then
            MakeZipFile = False

        Else
            Try
                cFile.MkMissingDir(cFile.PathOnly(mvarZipfilename))
                ' Not on the Boolean result gives an Integer. A True result becomes Not True,
                ' which is 0, and MakeZipFile returns True; False becomes Not False, which is -1,
                ' and it returns False. Exceptions pass on to the caller.
                RetVal = Not ZipFiles()

                If RetVal = 0 Then
                    MakeZipFile = True
                Else
                    MakeZipFile = False
                End If

            Catch ex As Exception
                Throw ex
            End Try
        End If
    End Function

    Property ZipFilename() As String
        Get
            ZipFilename = mvarZipfilename
        End Get
        Set(ByVal Value As String)
            mvarZipfilename = Value
        End Set
    End Property

    Private Function ZipFiles() As Boolean

        'Returns TRUE if  successful
        Dim s As ZipOutputStream = Nothing
        Dim sourceFile As FileStream
        Dim ZipEntry As ZipEntry
        Dim Count As Integer
        Dim ZipEntryName As String
        Dim TotalFileCount As Integer = mvarEntries.Count
        Dim AllAdded As Boolean = True

        ZipFiles = False

        If ZipFilename.Length = 0 Then
            cLog.AddAction("No name specified", "Zip file name error")
            Exit Function
        End If

        If TotalFileCount = 0 Then
            cLog.AddAction("Trying to zip an empty file list!")
            Exit Function
        End If

        Try

            ' File.Create overwrites any archive already at ZipFilename. Level 9 is the strongest
            ' deflate setting, trading speed for size.
            s = New ZipOutputStream(File.Create(ZipFilename))

            s.SetLevel(9)

            For Each Entry As clsEntry In mvarEntries

                Count += 1

                ' Files that no longer exist are skipped without marking the run as failed. They
                ' are still counted for ZipProgress, so Current reaches TotalFileCount when the
                ' loop completes.
                If cFile.FileExists(Entry.FileWithPath) Then

                    'This string gets used as the Name of the entry in the ZipFile
                    'and can include a path.
                    ZipEntryName = New ZipNameTransform(Entry.Rootfolder).TransformFile(Entry.FileWithPath)

                    ' Write file to stream.

                    sourceFile = File.OpenRead(Entry.FileWithPath)

                    Try
                        ' The whole file is read into one array sized by its length. The array
                        ' bound must fit an Integer, so a file of 2 GB or more fails here: it is
                        ' logged, AllAdded becomes False, and the loop moves on.
                        Dim Buff(0 To sourceFile.Length - 1) As Byte
                        sourceFile.Read(Buff, 0, Buff.Length)

                        ' The name built above sets the entry's path inside the archive. With
                        ' Rootfolder C:\Data and file C:\Data\sub\a.txt, the root is trimmed and
                        ' the entry becomes sub/a.txt.
                        ZipEntry = New ZipEntry(ZipEntryName)
                        ZipEntry.DateTime = cFile.FileModifiedDate(Entry.FileWithPath)
                        ZipEntry.Size = sourceFile.Length

                        ' Setting the Size provides a slight performance boost.
                        s.PutNextEntry(ZipEntry)

                        s.Write(Buff, 0, Buff.Length)
                    Catch ex As Exception
                        cLog.AddAction("Zip error. File over 2gb in size?", System.Reflection.MethodInfo.GetCurrentMethod)
                        ' The archive is still finished, but a lost entry is no success.
                        AllAdded = False
                    End Try

                    sourceFile.Close()

                End If

                RaiseEvent ZipProgress(Count, TotalFileCount)

            Next

            s.Finish()
            s.Close()
            ZipFiles = AllAdded

        Catch ex As Exception

            ZipFiles = False
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)

            ' The stream is finished and closed even after a failure, so the archive's file handle
            ' is released; the result stays False.
            If s IsNot Nothing Then
                s.Finish()
                s.Close()
            End If

        End Try

    End Function
End Class
End Namespace
