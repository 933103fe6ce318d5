' Holds one mail account's settings and converts them to and from an <Account> XML fragment. The
' account refers to its servers only by POPID and SMTPID. The POP3Server and SMTPServer properties
' resolve those IDs against the shared cPOP3Servers and cSMTPServers lists on every read, so those
' lists must be filled before the properties are used. CreateFromXML reads the same element names
' that DataAsXML writes, so a saved account is read back field for field.
Option Strict Off
Option Explicit On

Imports LibLorbeto.Compat
Imports LibLorbeto.Globals

Namespace TaldeFen

    Public Class clsAccount
        'Used to track user account information from multiple Accounts
        Public ID As Integer = -1
        Public POPID As Integer
        Public SMTPID As Integer
        Private mvarTitle As String = "" 'local copy
        Public ReturnAddress As String = ""
        Public DisplayName As String = ""
        Public CheckAcc As Boolean 'true=automatically check
        Public StopAtLast As Boolean

        Public Property Title() As String
            Get
                Title = mvarTitle
            End Get
            Set(ByVal Value As String)
                mvarTitle = Value
            End Set
        End Property

        Public ReadOnly Property POP3Server() As clsServer
            Get
                ' An unknown POPID gets whatever the server list returns for a missing key;
                ' clsServers returns a new server titled "Unknown" rather than Nothing.
                POP3Server = cPOP3Servers(POPID)
            End Get
        End Property

        Public ReadOnly Property SMTPServer() As clsServer
            Get
                SMTPServer = cSMTPServers(SMTPID)
            End Get
        End Property

        Public Sub Clear()
            ' Clear sets all three IDs to -1, marking the account and its server references as
            ' unset; the field defaults differ, leaving POPID and SMTPID at 0.
            ID = -1
            POPID = -1
            SMTPID = -1
            Title = ""
            ReturnAddress = ""
            DisplayName = ""
            CheckAcc = False
            StopAtLast = False
        End Sub

        Public Function CreateFromXML(ByVal XMLData As String) As Boolean
            CreateFromXML = False
            Clear()

            ID = cXML.ExtractInt(XMLData, "<ID>", "</ID>")
            POPID = cXML.ExtractInt(XMLData, "<POPID>", "</POPID>")
            SMTPID = cXML.ExtractInt(XMLData, "<SMTPID>", "</SMTPID>")
            Title = cXML.ExtractString(XMLData, "<Title>", "</Title>")
            ReturnAddress = cXML.ExtractString(XMLData, "<ReturnAddress>", "</ReturnAddress>")
            DisplayName = cXML.ExtractString(XMLData, "<DisplayName>", "</DisplayName>")
            CheckAcc = cXML.ExtractBool(XMLData, "<CheckAcc>", "</CheckAcc>")
            StopAtLast = cXML.ExtractBool(XMLData, "<StopAtLast>", "</StopAtLast>")
        End Function

        Public Function DataAsXML() As String
            Dim stbContent As New Text.StringBuilder

            stbContent.AppendLine(vbTab & "<Account>")
            stbContent.AppendLine(vbTab & vbTab & cXML.EncloseInt(ID, "<ID>", "</ID>"))
            stbContent.AppendLine(vbTab & vbTab & cXML.EncloseInt(POPID, "<POPID>", "</POPID>"))
            stbContent.AppendLine(vbTab & vbTab & cXML.EncloseInt(SMTPID, "<SMTPID>", "</SMTPID>"))
            stbContent.AppendLine(vbTab & vbTab & cXML.EncloseString(Title, "<Title>", "</Title>"))
            stbContent.AppendLine(vbTab & vbTab & cXML.EncloseString(ReturnAddress, "<ReturnAddress>", "</ReturnAddress>"))
            stbContent.AppendLine(vbTab & vbTab & cXML.EncloseString(DisplayName, "<DisplayName>", "</DisplayName>"))
            stbContent.AppendLine(vbTab & vbTab & cXML.EncloseBool(CheckAcc, "<CheckAcc>", "</CheckAcc>"))
            stbContent.AppendLine(vbTab & vbTab & cXML.EncloseBool(StopAtLast, "<StopAtLast>", "</StopAtLast>"))
            ' Append rather than AppendLine leaves no trailing line break; the AppendLine in
            ' clsAccounts.SaveAccounts supplies it.
            stbContent.Append(vbTab & "</Account>")
            Return stbContent.ToString
        End Function
    End Class
End Namespace
