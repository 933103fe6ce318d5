' Keeps the ordered list of mail accounts, keyed by each account's ID as text, and loads and saves
' it as Accounts.xml in the data folder given to the constructor. The constructor also creates the
' shared POP3 and SMTP server lists, and LoadAccounts and SaveAccounts handle those files
' alongside the accounts. Lookups that find nothing return a fresh placeholder account with ID -1
' instead of Nothing. Collection order matters: the first, next and active-account walks follow
' it, and MoveToTop and MoveToBottom change it.
Option Strict Off
Option Explicit On

Imports LibLorbeto.Compat
Imports LibLorbeto.Globals

Namespace TaldeFen

	Public Class clsAccounts

		Implements IEnumerable
		Private colAccounts As New clsCollection(Of clsAccount)
		Private AccountsFile As String
        Private Const NOT_FOUND As Integer = -1

        Public Sub New(ByVal DataPath As String)
            ' This assigns the shared globals, so constructing a second clsAccounts replaces the
            ' server lists every other caller sees.
            cPOP3Servers = New clsServers(IO.Path.Combine(DataPath, "POP3.xml"))
            cSMTPServers = New clsServers(IO.Path.Combine(DataPath, "SMTP.xml"))
            AccountsFile = IO.Path.Combine(DataPath, "Accounts.xml")
        End Sub

        Public Function FirstActiveID() As Integer
            ' Returns -1 when no account has CheckAcc set, because the placeholder account carries
            ' that ID.
            Return FirstActiveAccount.ID
        End Function

        Public Function NextActiveID(ByRef StartID As Integer) As Integer
            ' Gives -1 once the walk passes the last active account, which ends a loop started
            ' with FirstActiveID.
            Return NextActiveAccount(StartID).ID
        End Function

        Public Function FirstAccount() As clsAccount
            If colAccounts.Count > 0 Then
                Return colAccounts.Item(1)
            Else
                Return BlankAccount
            End If
        End Function

		Public Function FirstActiveAccount() As clsAccount
            Return ActiveAccount(1)
		End Function

		Public Function NextAccount(ByVal CurrentID As Integer) As clsAccount
			Dim LC As Integer

            ' The placeholder is returned when the current ID is the last one or is not in the
            ' list. For IDs 5, 12 and 40 in that order, 12 gives the account with ID 40 and 40
            ' gives the placeholder.
            NextAccount = BlankAccount
            ' Zero or a negative ID starts the walk at the first account.
            If CurrentID <= 0 Then
                If colAccounts.Count > 0 Then
                    NextAccount = colAccounts.Item(1)
                End If
            Else
                For LC = 1 To colAccounts.Count
                    If colAccounts.Item(LC).ID = CurrentID Then
                        If LC >= colAccounts.Count Then
                            Exit For
                        Else
                            NextAccount = colAccounts.Item(LC + 1)
                            Exit For
                        End If
                    End If
                Next
            End If
		End Function

		Public Function NextActiveAccount(ByVal CurrentID As Integer) As clsAccount
			Dim intIndex As Integer
			' A missing ID gives -1, so the scan starts at index 0, which ActiveAccount raises to
			' 1; an unknown ID therefore restarts from the first active account.
			intIndex = IndexFromID(CurrentID)
			NextActiveAccount = ActiveAccount(intIndex + 1)
		End Function

		Public Function IndexFromID(ByVal CurrentID As Integer) As Integer
			Dim LC As Integer
            IndexFromID = NOT_FOUND
            For LC = 1 To colAccounts.Count
                If colAccounts.Item(LC).ID = CurrentID Then
                    IndexFromID = LC
                    Exit For
                End If
            Next
		End Function

        Private Function ActiveAccount(ByVal StartingIndex As Integer) As clsAccount
            Dim LC As Integer
            Dim cAcc As clsAccount

            ActiveAccount = BlankAccount
            ' Clamps so callers can pass 0 or a negative index, as NextActiveAccount does for a
            ' missing ID.
            If StartingIndex <= 0 Then StartingIndex = 1
            If StartingIndex <= colAccounts.Count Then
                For LC = StartingIndex To colAccounts.Count
                    cAcc = colAccounts.Item(LC)
                    ' Only accounts marked for automatic checking count as active.
                    If cAcc.CheckAcc Then
                        ActiveAccount = cAcc
                        Exit For
                    End If
                Next
            End If
        End Function

        Public ReadOnly Property CurrentAccountsFile() As String
            Get
                CurrentAccountsFile = AccountsFile
            End Get
        End Property

        Public Sub Clear()
            colAccounts.Clear()
        End Sub

		Public Function Contains(ByVal ID As String) As Boolean
			Contains = colAccounts.Contains(ID)
		End Function

        Public Function LoadAccounts() As Boolean
            Dim strContent As String = ""
            Dim strArray(1) As String
            Dim LC As Integer
            Dim lAccount As clsAccount

            LoadAccounts = False
            ' Servers are loaded before the accounts so each account's POPID and SMTPID resolve as
            ' soon as it is in the list.
            cPOP3Servers.LoadServers()
            cSMTPServers.LoadServers()
            Try
                Clear()
                cFile.ReadUnicodeForced(AccountsFile, strContent)

                cXML.ExtractXMLArray(strContent, "<Accounts>", "</Accounts>", "</Account>", strArray)

                For LC = 0 To strArray.Length - 1
                    ' Only fragments containing an <Account> tag, matched without regard to case,
                    ' become accounts; other text between the closing tags is skipped.
                    If CompatStd.Instr(1, strArray(LC), "<Account>", CompatStd.CompareMethod.Text) > 0 Then
                        lAccount = New clsAccount
                        lAccount.CreateFromXML(strArray(LC))
                        ' A failed add stops the load and returns False, with the accounts added
                        ' so far still in the list.
                        If Not AddReplace(lAccount) Then
                            LoadAccounts = False
                            cLog.AddAction("Unable to add Account " & lAccount.Title & " to project.")
                            Exit Function
                        End If
                    End If
                Next LC
                LoadAccounts = True
            Catch Ex As Exception
                cLog.AddAction(Ex, System.Reflection.MethodBase.GetCurrentMethod)
            End Try
        End Function

        ''' <summary>
        ''' Returns False, the function's default, when any step throws, and logs the exception
        ''' instead of raising it. The account file is written first, so a failure there leaves both
        ''' server files unsaved.
        ''' </summary>
        Public Function SaveAccounts() As Boolean
            Dim cObject As clsAccount
            Dim stbContent As Text.StringBuilder
            Try
                stbContent = New System.Text.StringBuilder
                stbContent.AppendLine("<Accounts>")
                For Each cObject In colAccounts
                    stbContent.AppendLine(cObject.DataAsXML)
                Next
                stbContent.AppendLine("</Accounts>")

                cFile.WriteUnicodeForced(AccountsFile, stbContent.ToString)
                cPOP3Servers.SaveServers()
                cSMTPServers.SaveServers()
                SaveAccounts = True
            Catch Ex As Exception
                cLog.AddAction(Ex, System.Reflection.MethodBase.GetCurrentMethod)
            End Try
        End Function

        Public Function Count() As Integer
            Return colAccounts.Count()
        End Function

        Default Public ReadOnly Property Account(ByVal ID As Integer) As clsAccount
            Get
                Dim sAccountID As String

                ' Option Strict Off allows this implicit number-to-text conversion; the text must
                ' match the key AddReplace stored.
                sAccountID = ID
                If colAccounts.Contains(sAccountID) Then
                    ' Returns the stored account object itself, so changes made to it change the
                    ' listed account.
                    Account = colAccounts.Item(sAccountID)
                Else
                    Account = BlankAccount
                End If
            End Get
        End Property

        Public Function AddReplace(ByRef cAccount As clsAccount) As Boolean
            Dim sKey As String
            Dim lNextID As Integer
            Dim colNewAccount As clsAccount

            AddReplace = False
            Try
                ' An ID of 0 or less is replaced on the caller's object too, so after the call
                ' cAccount.ID holds the key it was stored under.
                If cAccount.ID <= 0 Then
                    lNextID = GenID()
                    cAccount.ID = lNextID
                End If

                sKey = cAccount.ID
                ' Removing an existing entry first turns an add with a used ID into a replacement
                ' instead of a duplicate key.
                If colAccounts.Contains(sKey) Then
                    colAccounts.Remove(sKey)
                End If

                colNewAccount = cAccount
                colAccounts.Add(colNewAccount, sKey, , )
                AddReplace = True
            Catch Ex As Exception
                cLog.AddAction(Ex, System.Reflection.MethodBase.GetCurrentMethod)
            End Try
        End Function

        Public Sub Delete(ByVal ID As Integer)
            Dim sKey As String

            sKey = ID
            If colAccounts.Contains(sKey) Then
                colAccounts.Remove(sKey)
            End If
        End Sub

        Public Function AccountByTitle(ByVal Title As String) As clsAccount
            Dim bFound As Boolean
            Dim cAccount As clsAccount
            Dim cItem As clsAccount

            bFound = False
            cAccount = New clsAccount
            For Each cItem In colAccounts
                ' Titles are compared without regard to case, and the first match in list order
                ' wins.
                If cItem.Title.ToLower = Title.ToLower Then
                    cAccount = cItem
                    bFound = True
                    Exit For
                End If
            Next
            ' Unlike the placeholder from BlankAccount, a miss here returns an account with an
            ' empty title; callers tell a miss by ID = -1.
            If Not bFound Then cAccount.ID = -1
            AccountByTitle = cAccount
        End Function

        Private Function GenID() As Integer
            Dim sTest As String
            Dim lNum As Integer
            Dim rNum As Random

            rNum = New Random
            Do
                ' Random.Next excludes its upper bound, so IDs fall between 1 and 98; the loop
                ' draws again until the number is not already a key.
                lNum = rNum.Next(1, 99)
                sTest = CompatStd.Str(lNum)
            Loop While colAccounts.Contains(sTest)
            GenID = lNum
        End Function

		Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
			GetEnumerator = colAccounts.GetEnumerator
		End Function

        Private ReadOnly Property BlankAccount() As clsAccount
            Get
                ' A new object is built on each read, so a caller that changes the placeholder
                ' does not affect later lookups.
                BlankAccount = New clsAccount
                BlankAccount.ID = -1
                BlankAccount.Title = "Unknown Account"
            End Get
        End Property

        Public Sub MoveToTop(ByVal ID As String)
            Dim cAcc As clsAccount

            If colAccounts.Count > 1 Then
                cAcc = Account(CInt(ID))
                ' Adding the account back at position 1 places it first, so FirstAccount and the
                ' active-account walk reach it first.
                If Not cAcc Is Nothing Then
                    'remove old entry
                    colAccounts.Remove(ID)
                    'add into first position
                    colAccounts.Add(cAcc, ID, 1)
                End If
            End If
        End Sub

        Public Sub MoveToBottom(ByVal ID As String)
            Dim cAcc As clsAccount

            If colAccounts.Count > 1 Then
                cAcc = Account(CInt(ID))
                If Not cAcc Is Nothing Then
                    'remove old entry
                    colAccounts.Remove(ID)
                    ' Added back with no position, so the account becomes last in list order.
                    colAccounts.Add(cAcc, ID)
                End If
            End If
        End Sub

	End Class
End Namespace
