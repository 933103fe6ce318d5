' Holds the settings of one POP3 or SMTP server and converts them to and from a <Server> XML
' fragment. The user name and password are kept as plain text in memory. They pass through
' cEncrypt when written and cDecrypt when read, so the XML holds only their wrapped forms.
' clsServers creates these objects on load and calls DataAsXML on save.
Option Strict Off
Option Explicit On

Imports LibLorbeto.Globals
Imports LibLorbeto.Compat.CompatStd

Namespace TaldeFen

	Public Class clsServer
		''' <summary>
		''' 0 means no ID yet; clsServers gives any server with an ID of 0 or less a new one when it
		''' is added.
		''' </summary>
		Public ID As Integer = 0
		Private mvarTitle As String = "" 'local copy
        Public Address As String = ""
        Public Port As Integer = 0
        Public Username As String = ""
        Public Password As String = ""
        Public AuthorisationRqd As Boolean
        Public SSLRqd As Boolean
        Public DeleteOnRetrieve As Boolean 'for POPs
        Public StopAtLast As Boolean 'to end POP check

        Public Property Title() As String
            Get
                Title = mvarTitle
            End Get
            Set(ByVal Value As String)
                mvarTitle = Value
            End Set
        End Property

        Public ReadOnly Property TitleAndUser() As String
            Get
                ' Trim makes a name of only spaces count as empty. With Title "Work" and Username
                ' "user1" the result is "Work (user1)"; with no user name it is "Work".
                If Username.Trim = "" Then
                    TitleAndUser = mvarTitle
                Else
                    TitleAndUser = mvarTitle & " (" & Username & ")"
                End If
            End Get
        End Property

        ''' <summary>
        ''' Only CreateFromXML calls this. If reading throws partway, the fields not yet read hold
        ''' these defaults rather than older values.
        ''' </summary>
        Private Sub Clear()
            DeleteOnRetrieve = False
            ID = 0
            Title = ""
            Address = ""
			Port = 0
			Username = ""
			Password = ""
            AuthorisationRqd = False
            SSLRqd = False
            StopAtLast = False
        End Sub


        Public Sub New()
        End Sub

        ''' <summary>
        ''' Leaves ID and Title at their defaults; the server gets an ID when it is added to a
        ''' clsServers list.
        ''' </summary>
        Public Sub New(ByVal strAddress As String, ByVal intPort As Integer)
			Address = strAddress
			Port = intPort
            AuthorisationRqd = False
            SSLRqd = False
        End Sub

        Public Sub New(ByVal strAddress As String, ByVal intPort As Integer, ByVal bAuthorisation As Boolean)
            Address = strAddress
            Port = intPort
            AuthorisationRqd = bAuthorisation
            SSLRqd = False
        End Sub

        Public Sub New(ByVal strAddress As String, ByVal intPort As Integer, ByVal bAuthorisation As Boolean, ByVal UsesSSL As Boolean)
            Address = strAddress
            Port = intPort
            AuthorisationRqd = bAuthorisation
            SSLRqd = UsesSSL
        End Sub

        Public Function CreateFromXML(ByVal XMLData As String) As Boolean
            CreateFromXML = False
            Clear()
            Try
                Address = cXML.ExtractString(XMLData, "<Address>", "</Address>")
                Title = cXML.ExtractString(XMLData, "<Title>", "</Title>")
                Port = cXML.ExtractInt(XMLData, "<Port>", "</Port>")
                ID = cXML.ExtractInt(XMLData, "<ID>", "</ID>")
                AuthorisationRqd = cXML.ExtractBool(XMLData, "<AuthorisationRqd>", "</AuthorisationRqd>")
                DeleteOnRetrieve = cXML.ExtractBool(XMLData, "<DeleteOnRetrieve>", "</DeleteOnRetrieve>")
                StopAtLast = cXML.ExtractBool(XMLData, "<StopAtLast>", "</StopAtLast>")
                SSLRqd = cXML.ExtractBool(XMLData, "<SSLRqd>", "</SSLRqd>")
                Username = cDecrypt.DecryptWithUnwrap(cXML.ExtractString(XMLData, "<Username>", "</Username>"))
                ' The password is read from <PasswordV2> with the W variant of the decryptor,
                ' while the user name uses the plain variant.
                Password = cDecrypt.DecryptWithUnwrapW(cXML.ExtractString(XMLData, "<PasswordV2>", "</PasswordV2>"))
                ' An empty result falls back to the older <Password> element, so files that have
                ' only that element still load; the next save writes the password as <PasswordV2>.
                If Password = "" Then
                    'legacy conversion
                    Password = cDecrypt.DecryptWithUnwrap(cXML.ExtractString(XMLData, "<Password>", "</Password>"))
                End If
                ' Reached only when no extraction threw; on an exception the method logs it and
                ' returns False.
                CreateFromXML = True
            Catch Ex As Exception
                cLog.AddAction(Ex, System.Reflection.MethodBase.GetCurrentMethod)
            End Try
        End Function

        Public Function DataAsXML() As String
            Dim stbContent As New Text.StringBuilder

            stbContent.AppendLine(vbTab & "<Server>")
            ' The outer Try means the closing </Server> tag is always appended, so every returned
            ' fragment ends with it.
            Try
                stbContent.AppendLine(vbTab & vbTab & cXML.EncloseInt(ID, "<ID>", "</ID>"))
                stbContent.AppendLine(vbTab & vbTab & cXML.EncloseString(Address, "<Address>", "</Address>"))
                stbContent.AppendLine(vbTab & vbTab & cXML.EncloseString(Title, "<Title>", "</Title>"))
                stbContent.AppendLine(vbTab & vbTab & cXML.EncloseInt(Port, "<Port>", "</Port>"))
                stbContent.AppendLine(vbTab & vbTab & cXML.EncloseBool(AuthorisationRqd, "<AuthorisationRqd>", "</AuthorisationRqd>"))
                stbContent.AppendLine(vbTab & vbTab & cXML.EncloseBool(DeleteOnRetrieve, "<DeleteOnRetrieve>", "</DeleteOnRetrieve>"))
                stbContent.AppendLine(vbTab & vbTab & cXML.EncloseBool(StopAtLast, "<StopAtLast>", "</StopAtLast>"))
                stbContent.AppendLine(vbTab & vbTab & cXML.EncloseBool(SSLRqd, "<SSLRqd>", "</SSLRqd>"))
                ' Encryption failures are caught separately so the server's other settings are
                ' still written; any credential element that failed is left out.
                Try
                    stbContent.AppendLine(vbTab & vbTab & cXML.EncloseString(cEncrypt.EncryptThenWrap(Username), "<Username>", "</Username>"))
                    stbContent.AppendLine(vbTab & vbTab & cXML.EncloseString(cEncrypt.EncryptThenWrapW(Password), "<PasswordV2>", "</PasswordV2>"))
                Catch Ex As Exception
                    cLog.AddAction(Ex, System.Reflection.MethodBase.GetCurrentMethod)
                End Try
            Catch Ex As Exception
                cLog.AddAction(Ex, System.Reflection.MethodBase.GetCurrentMethod)
            End Try

            stbContent.Append(vbTab & "</Server>")
            Return stbContent.ToString
        End Function
    End Class
End Namespace
