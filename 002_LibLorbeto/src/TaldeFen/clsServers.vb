' Keeps one list of mail servers, keyed by each server's ID as text, and loads and saves it as XML
' in the file named at construction. clsAccounts makes two of these, one for POP3 and one for
' SMTP, held in shared globals. Lookups by ID and by title never return Nothing: a miss by ID
' yields a new server titled "Unknown", and a miss by title a new server with ID -1. The Servers
' property hands out the live collection, so callers that change it change this list.
Option Strict Off
Option Explicit On

Imports LibLorbeto.Globals
Imports LibLorbeto.Compat.CompatStd
Imports LibLorbeto.Compat.modCompatGlobals

Namespace TaldeFen

	Public Class clsServers

		Implements IEnumerable

		Private colServers As clsCollection(Of clsServer)
		Private ServersFile As String

		Public ReadOnly Property Servers() As clsCollection(Of clsServer)
			Get
				Servers = colServers
			End Get
		End Property

		Public ReadOnly Property CurrentServersFile() As String
			Get
				CurrentServersFile = ServersFile
			End Get
		End Property

		Public Sub New(ByVal Filename As String)
            colServers = New clsCollection(Of clsServer)
            ServersFile = Filename
		End Sub

		Public Sub Clear()
			colServers.Clear()
		End Sub

		Public Function Contains(ByVal ID As String) As Boolean
			Contains = colServers.Contains(ID)
		End Function

        Public Function LoadServers() As Boolean
            Dim strContent As String = ""
            Dim aServers(1) As String
            Dim LC As Integer
            Dim lServer As clsServer

            LoadServers = False
            Try
                ' The list is cleared before reading, so a load replaces its contents rather than
                ' merging into them.
                Clear()
                cFile.ReadUnicodeForced(ServersFile, strContent)

                cXML.ExtractXMLArray(strContent, "<SERVERS>", "</SERVERS>", "</SERVER>", aServers)

                For LC = 0 To aServers.Length - 1
                    ' Instr with a text comparison ignores case, so the <Server> tag that
                    ' clsServer.DataAsXML writes passes this uppercase test.
                    If Instr(1, aServers(LC), "<SERVER>", Compat.CompatStd.CompareMethod.Text) > 0 Then
                        lServer = New clsServer
                        lServer.CreateFromXML(aServers(LC))
                        'fix problem where type blank (MailMap) 13/8/11
                        If lServer.Title.Trim = "" Then lServer.Title = lServer.Address
                        ' The first server that cannot be added stops the load with False, leaving
                        ' the earlier servers in the list.
                        If Not AddReplace(lServer) Then
                            LoadServers = False
                            cLog.AddAction("Unable to add Server " & lServer.Title & " to project.")
                            Exit Function
                        End If
                    End If
                Next LC
                LoadServers = True
            Catch Ex As Exception
                cLog.AddAction(Ex, System.Reflection.MethodBase.GetCurrentMethod)
            End Try
        End Function

        Public Function SaveServers() As Boolean
            Dim cObject As clsServer
            Dim stbContent As Text.StringBuilder
            Try
                stbContent = New System.Text.StringBuilder
                stbContent.AppendLine(vbTab & "<SERVERS>")
                For Each cObject In colServers
                    stbContent.AppendLine(cObject.DataAsXML)
                Next
                stbContent.AppendLine(vbTab & "</SERVERS>")

                ' Returns False, the default, if building or writing throws; the exception is
                ' logged, not raised.
                cFile.WriteUnicodeForced(ServersFile, stbContent.ToString)
                SaveServers = True
            Catch Ex As Exception
                cLog.AddAction(Ex, System.Reflection.MethodBase.GetCurrentMethod)
            End Try
        End Function

        Default Public ReadOnly Property Server(ByVal ID As Integer) As clsServer
            Get
                Dim lID As String

                lID = CStr(ID)
                If colServers.Contains(lID) Then
                    Server = colServers.Item(lID)
                Else
                    ' A fresh server with ID 0 is built each time, so changes to it never reach
                    ' the list.
                    Server = New clsServer
                    Server.Title = "Unknown"
                End If
            End Get
        End Property

        Public Function AddReplace(ByRef cServer As clsServer) As Boolean
            Dim sKey As String
            Dim colNewServer As clsServer

            AddReplace = False
            Try
                ' The new ID is written back to the caller's object. A replacement removes the old
                ' entry first, so the key is never added twice.
                If cServer.ID <= 0 Then cServer.ID = GenID()
                sKey = CStr(cServer.ID)
                If colServers.Contains(sKey) Then
                    colServers.Remove(sKey)
                End If

                colNewServer = cServer
                colServers.Add(colNewServer, sKey, , )
                AddReplace = True
            Catch Ex As Exception
                cLog.AddAction(Ex, System.Reflection.MethodBase.GetCurrentMethod)
            End Try
        End Function

        Public Function Delete(ByVal ID As Integer) As Boolean
            Dim sKey As String

            sKey = CStr(ID)
            If colServers.Contains(sKey) Then
                colServers.Remove(sKey)
            End If

            ' Always True, whether or not the ID was present.
            Delete = True
        End Function

        Public Function ServerByTitle(ByVal Title As String) As clsServer
            Dim bFound As Boolean
            Dim cServer As clsServer
            Dim cItem As clsServer

            bFound = False
            cServer = New clsServer
            For Each cItem In colServers
                ' Titles are compared without regard to case; the first server in list order with
                ' that title wins.
                If cItem.Title.ToLower = Title.ToLower Then
                    cServer = cItem
                    bFound = True
                    Exit For
                End If
            Next
            ' A miss returns a new, empty server with ID -1, and callers tell a miss by that ID.
            If Not bFound Then cServer.ID = -1
            ServerByTitle = cServer
        End Function

        Private Function GenID() As Integer
            Dim sTest As String
            Dim lNum As Integer
            Dim rNum As Random

            rNum = New Random
            Do
                ' Random.Next excludes its upper bound, so IDs run from 1 to 499, drawn again
                ' until the number is not already a key.
                lNum = rNum.Next(1, 500)
                sTest = Format(lNum)
            Loop While colServers.Contains(sTest)
            GenID = lNum
        End Function

		Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
			GetEnumerator = colServers.GetEnumerator
		End Function

	End Class
End Namespace
