' Reads entries from a zip archive one after another with SharpZipLib's ZipInputStream over a
' FileStream. OpenZipForRead opens both streams and sets ZipOpen. NextEntry then advances to an
' entry, and ReadNextEntryToString reads that entry's data as text. MoveToLocation jumps to an
' entry at a known byte offset, after which NextEntry reads from there. Once CloseZip clears
' ZipOpen, NextEntry returns Nothing and ReadNextEntryToString returns False.
Imports System.io
Imports ICSharpCode.SharpZipLib.Zip
Imports LibLorbeto.Globals.modGlobals
Imports System.Text

Public Class clsStream
    Dim ZipOpen As Boolean
    Dim strmZipInputStream As ZipInputStream
    Dim strmZipFile As FileStream
    Public Function OpenZipForRead(ByVal Zipfile As String) As Boolean
        Try
            strmZipFile = File.OpenRead(Zipfile)
            strmZipInputStream = New ZipInputStream(strmZipFile)
            ZipOpen = True
            Return True
        Catch ex As Exception
            ZipOpen = False
            Return False
        End Try
    End Function

    Public Function MoveToLocation(ByVal ZipLoc As Long) As Boolean
        Try
            ' The zip stream reads forwards only, so the file is moved to ZipLoc, the offset of an
            ' entry, and read from there. Any exception from Seek is reported as False.
            strmZipFile.Seek(ZipLoc, IO.SeekOrigin.Begin)
            strmZipInputStream = New ZipInputStream(strmZipFile)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    Public Function NextEntry() As ZipEntry
        If Not ZipOpen Then
            Return Nothing
        Else
            Return strmZipInputStream.GetNextEntry()
        End If
    End Function

    Public Function ReadNextEntryToString(ByRef strData As String, ByVal asUnicode As Boolean) As Boolean
        ReadNextEntryToString = False
        strData = ""
        If Not ZipOpen Then
            Return False
        End If
        Dim intReadSize As Integer = 2048
        ' Each read fills up to 2049 bytes, and the loop ends when Read returns no bytes. Unicode
        ' mode decodes UTF-8 across reads. Otherwise each block is decoded as ASCII on its own,
        ' which needs no carry-over because ASCII uses one byte per character.
        Dim bytBuffer(0 To 2048) As Byte
        Dim strBuilder As New StringBuilder
        ' The decoder keeps a character split across two reads until its last byte arrives.
        Dim Utf8Decoder As Decoder = New UTF8Encoding().GetDecoder
        Dim Chars(0 To 2049) As Char
        Try
            intReadSize = strmZipInputStream.Read(bytBuffer, 0, bytBuffer.Length)
            Do While intReadSize > 0
                If asUnicode Then
                    strBuilder.Append(Chars, 0, Utf8Decoder.GetChars(bytBuffer, 0, intReadSize, Chars, 0))
                Else
                    strBuilder.Append(New ASCIIEncoding().GetString(bytBuffer, 0, intReadSize))
                End If
                intReadSize = strmZipInputStream.Read(bytBuffer, 0, bytBuffer.Length)
            Loop
            ReadNextEntryToString = True
            strData = strBuilder.ToString
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
    End Function

    ''' <summary>
    ''' ZipOpen is cleared in the Finally, so later reads report nothing even if Close failed or no
    ''' stream was ever opened.
    ''' </summary>
    Public Sub CloseZip()
        Try
            strmZipInputStream.Close()
        Catch ex As Exception
        Finally
            ZipOpen = False
        End Try
    End Sub

End Class
