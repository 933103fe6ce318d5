' Opens an existing zip archive with SharpZipLib's ZipFile and adds files to it in place, logging
' caught exceptions through cLog. OpenZip must succeed before AddOrUpdateFile or CloseZip do
' anything, because both check the ZipOpen flag it sets. AddOrUpdateMultipleFiles runs the whole
' cycle itself: it opens the archive, or first creates it through clsZip. It then adds all files
' in one update batch while raising UpdateProgress and Message, and closes the archive at the end.
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core
Imports LibLorbeto.Globals.modGlobals

Namespace ValreVan
Public Class clsUpdate

    Private ZipFileO As ZipFile
    ''' <summary>
    ''' Set only by a successful OpenZip and cleared by CloseZip; it guards AddOrUpdateFile and
    ''' CloseZip against a ZipFileO that was never opened.
    ''' </summary>
    Private ZipOpen As Boolean

    Event UpdateProgress(ByVal Current As Integer, ByVal TotalToZip As Integer)
    Event Message(ByVal Statusstring As String)

    Public Function OpenZip(ByVal ZipfileWithPath As String) As Boolean
        Try
            ZipFileO = New ZipFile(ZipfileWithPath)
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
            Return False
        End Try
        If ZipFileO Is Nothing Then
            Return False
        Else
            OpenZip = True
            ZipOpen = True
        End If

    End Function


    Public Function AddOrUpdateFile(ByVal FileToUpdate As String) As Boolean

        Dim DirNameOnly As String

        AddOrUpdateFile = False
        If ZipOpen = False Then
            Exit Function
        End If

        Try
            DirNameOnly = cFile.PathOnly(FileToUpdate)

            ' The transform trims the DirNameOnly prefix from the entry name, so the file is
            ' stored without the folder part taken from its own path.
            ZipFileO.NameTransform = New ZipNameTransform(DirNameOnly)

            ZipFileO.BeginUpdate()
            ZipFileO.Add(FileToUpdate)
            ZipFileO.CommitUpdate()
            AddOrUpdateFile = True

        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try

    End Function

    Public Function AddOrUpdateMultipleFiles(ByVal ZipFile As String, ByVal RootFolder As String, ByRef FileCol As clsCollection(Of String)) As Boolean

        AddOrUpdateMultipleFiles = False

        If FileCol.Count = 0 Then
            Return False
        End If

        'if we have no zip at all then let's create one
        Try
            ' When the archive cannot be opened, clsZip writes a new one holding only the item at
            ' index 1. The archive is then reopened so the batch below can update it; if reopening
            ' fails, nothing is added.
            If OpenZip(ZipFile) = False Then
                Dim cZip As New clsZip(ZipFile)
                cZip.AddEntry(FileCol(1), RootFolder)
                cZip.MakeZipFile()
                If OpenZip(ZipFile) = False Then
                    Return False
                End If
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try

        Try
            Dim FileT As String
            Dim Curr As Integer = 0
            Dim Total As Integer = FileCol.Count

            If Total > 0 Then

                ' Entries are named relative to RootFolder, and all adds share one
                ' BeginUpdate/CommitUpdate batch, so the archive is rewritten once on commit
                ' rather than once per file.
                ZipFileO.NameTransform = New ZipNameTransform(RootFolder)
                ZipFileO.BeginUpdate()

                For Each FileT In FileCol
                    Curr += 1
                    ZipFileO.Add(Path.Combine(RootFolder, FileT))
                    RaiseEvent UpdateProgress(Curr, Total)
                Next
                RaiseEvent Message("Committing Zip changes")
                ZipFileO.CommitUpdate()
                RaiseEvent Message("Zip operation complete")

            End If

            AddOrUpdateMultipleFiles = True

        Catch ex As Exception
            RaiseEvent Message(ex.Message)
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try

        CloseZip()

    End Function


    ''' <summary>
    ''' Returns True only when Close succeeds; the Finally clears ZipOpen even if Close throws, so
    ''' OpenZip can be called again.
    ''' </summary>
    Public Function CloseZip() As Boolean
        CloseZip = False

        If ZipOpen = False Then
            Exit Function
        End If

        Try
            ZipFileO.Close()
            Return True
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        Finally
            ZipOpen = False
        End Try
    End Function
End Class
End Namespace
