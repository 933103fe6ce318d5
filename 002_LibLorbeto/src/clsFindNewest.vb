Imports LibLorbeto.CyriRia

Public Class clsFindNewest
    Implements IEnumerable
    Private cFile As New clsFile
    Private colSeenFiles As New clsCollection(Of String)
    Private coltemp As New clsCollection(Of String)
    Public ReadOnly Property AllFiles As clsCollection(Of String)
        Get
            Return coltemp
        End Get
    End Property
    Public Sub Clear()
        colSeenFiles.Clear()
        coltemp.Clear()
    End Sub
    ''' <param name="strImportFolder"> The root folder in which the source files are found on this workstation. </param>
    ''' <param name="Prefix"> substring that the File beings with. </param>
    ''' <param name="FileExtensions">"dbf;zip"</param>
    ''' <param name="Force"> Force the return (which may be an empty string if no files are found and Force is set to TRUE; otherwise THIS returns a String when called as a function)  </param>
    Public Function FindNewestFile(strImportFolder As String, Prefix As String, FileExtensions As String, Force As Boolean, WithOpenFiles As Boolean) As String
        coltemp.Clear()
        cFile.FillFiles(strImportFolder, FileExtensions, coltemp)

        For lngA = coltemp.Count To 1 Step -1
            If coltemp.Item(lngA).StartsWith(Prefix) = False Then
                coltemp.Remove(lngA)
            End If
        Next

        ' Returns the Actual FileName (without path)
        Return MostRecentFile(coltemp, strImportFolder, Force, WithOpenFiles)
    End Function


    ''' <param name="colFilenames"> Collection of candidate FILES (no PATH) </param>
    ''' <param name="strImportFolder"> The root folder in which the source files are found on this workstation. </param>
    ''' <param name="Force"> Force the return (which may be an empty string if no files are found and Force is set to TRUE; otherwise THIS returns a String when called as a function)  </param>
    Public Function MostRecentFile(colFilenames As clsCollection(Of String), strImportFolder As String, Force As Boolean, WithOpenFiles As Boolean) As String
        Dim blnOK As Boolean, strTemp As String, dtTemp As Date, strTempName As String

        For Each strTemp In colFilenames
            If colSeenFiles.Contains(strTemp) = False Then
                If WithOpenFiles Then
                    If cFile.FileSizeWhenOpen(IO.Path.Combine(strImportFolder, strTemp)) > 0 Then
                        colSeenFiles.Add(strTemp, strTemp)
                        blnOK = True
                    End If
                Else
                    If cFile.Filesize(IO.Path.Combine(strImportFolder, strTemp)) > 0 Then
                        colSeenFiles.Add(strTemp, strTemp)
                        blnOK = True
                    ElseIf cFile.FileIsClosed(IO.Path.Combine(strImportFolder, strTemp)) Then
                        colSeenFiles.Add(strTemp, strTemp)
                        blnOK = True
                    End If
                End If
            End If
        Next

        strTempName = ""
        ' only look if a new file is found or we're forcing the return
        If blnOK Or Force Then
            ' now find which file, of all the Seen files, is the newest
            For Each strTemp In colSeenFiles
                If strTempName = "" Then
                    strTempName = strTemp
                    dtTemp = cFile.FileCreateDate(IO.Path.Combine(strImportFolder, strTempName))
                ElseIf cFile.FileCreateDate(IO.Path.Combine(strImportFolder, strTemp)) > dtTemp Then
                    strTempName = strTemp
                    dtTemp = cFile.FileCreateDate(IO.Path.Combine(strImportFolder, strTempName))
                End If
            Next
        End If

        Return strTempName ' will be just the File Name, not the Path
    End Function

    Public Function FindNewestContaining(strImportFolder As String, Prefix As String, FileExtensions As String, Force As Boolean, MustContain As String) As String
        coltemp.Clear()
        cFile.FillFiles(strImportFolder, FileExtensions, coltemp)

        Dim target As String
        For lngA = coltemp.Count To 1 Step -1
            target = coltemp.Item(lngA)
            If target.StartsWith(Prefix) = False Then
                coltemp.Remove(lngA)
            ElseIf target.Contains(MustContain) = False Then
                coltemp.Remove(lngA)
            End If
        Next

        Dim blnOK As Boolean

        For Each str As String In coltemp
            'If there's something there that we haven't seen, then set OK
            If colSeenFiles.Contains(str) = False Then
                If cFile.Filesize(IO.Path.Combine(strImportFolder, str)) > 0 Then
                    colSeenFiles.Add(str, str)
                    blnOK = True
                End If

            End If
        Next

        Dim strTemp, strTempName As String, dtTemp As Date

        strTempName = ""
        ' only look if a new file is found or we're forcing the return
        If blnOK Or Force Then
            ' now find which file, of all the Seen files, is the newest

            For Each strTemp In colSeenFiles
                If strTempName = "" Then
                    strTempName = strTemp
                    dtTemp = cFile.FileCreateDate(IO.Path.Combine(strImportFolder, strTempName))
                ElseIf cFile.FileCreateDate(IO.Path.Combine(strImportFolder, strTemp)) > dtTemp Then
                    strTempName = strTemp
                    dtTemp = cFile.FileCreateDate(IO.Path.Combine(strImportFolder, strTempName))
                End If
            Next
        End If

        Return strTempName ' will be just the File Name, not the Path
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return coltemp.GetEnumerator
    End Function
End Class
