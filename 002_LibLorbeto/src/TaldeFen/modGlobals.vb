' Module-wide POP3 and SMTP server lists, both Nothing until assigned.
Namespace TaldeFen
	Public Module modGlobals
		Public cPOP3Servers As clsServers
		Public cSMTPServers As clsServers

	End Module
End Namespace
