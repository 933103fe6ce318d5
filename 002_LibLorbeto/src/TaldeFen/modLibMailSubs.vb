' Gives module-level access to the shared POP3 and SMTP server lists, each function passing
' straight through to cPOP3Servers or cSMTPServers. These are the lists the clsAccounts
' constructor assigns, so a clsAccounts must be constructed before any of these functions are
' called. Lookups keep the lists' rules: a missing ID gives a server titled "Unknown", and a
' missing title gives a server with ID -1.
Option Strict Off
Option Explicit On

Imports LibLorbeto.Globals
Imports LibLorbeto.Compat

Namespace TaldeFen
Public Module modLibMailSubs
    Public Function POP3Server(ByVal ID As Integer) As clsServer
        POP3Server = cPOP3Servers(ID)
    End Function

    Public Function POP3ServerByTitle(ByVal Title As String) As clsServer
        POP3ServerByTitle = cPOP3Servers.ServerByTitle(Title)
    End Function

    Public Function AddUpdatePOP3(ByRef cPOP3 As clsServer) As Boolean
        AddUpdatePOP3 = cPOP3Servers.AddReplace(cPOP3)
    End Function

    Public Function DeletePOP3Server(ByVal ID As Integer) As Boolean
        DeletePOP3Server = cPOP3Servers.Delete(ID)
    End Function

    Public Function POP3Servers() As clsCollection(Of clsServer)
        ' This is the live collection, not a copy; adding to it directly skips the ID assignment
        ' that AddReplace does.
        POP3Servers = cPOP3Servers.Servers
    End Function

    Public Function SMTPServers() As clsCollection(Of clsServer)
        SMTPServers = cSMTPServers.Servers
    End Function

    Public Function SMTPServer(ByVal ID As Integer) As clsServer
        SMTPServer = cSMTPServers(ID)
    End Function

    Public Function SMTPServerByTitle(ByVal Title As String) As clsServer
        SMTPServerByTitle = cSMTPServers.ServerByTitle(Title)
    End Function

    Public Function AddUpdateSMTP(ByRef cSMTP As clsServer) As Boolean
        AddUpdateSMTP = cSMTPServers.AddReplace(cSMTP)
    End Function

    Public Function DeleteSMTPServer(ByVal ID As Integer) As Boolean
        DeleteSMTPServer = cSMTPServers.Delete(ID)
    End Function
End Module
End Namespace
