Imports LibLorbeto.Globals

''' <summary>
''' Web addresses of the update site, whose base is the UpdateSite setting, and visits to web pages.
''' </summary>
Public Class clsWww
    Private Const DefaultUpdateSite As String = "http://www.updates.example/"

    ''' <summary>
    ''' Opens the address with the desktop's browser.
    ''' </summary>
    Public Sub WebSiteVisit(ByVal Address As String)
        modGlobals.cFile.RunFile(Address)
    End Sub

    Public Function GenVersionLink(ByVal ProgName As String, ByVal Beta As Boolean) As String
        Return UpdateLink(ProgName, Beta, "Version.txt")
    End Function

    Public Function GenDetailsLink(ByVal ProgName As String, ByVal Beta As Boolean) As String
        Return UpdateLink(ProgName, Beta, "Details.txt")
    End Function

    Private Function UpdateLink(ByVal ProgName As String, ByVal Beta As Boolean, ByVal Suffix As String) As String
        Dim Site As String = modGlobals.cSettings.sGet("UpdateSite", DefaultUpdateSite)
        If Not Site.EndsWith("/") Then Site &= "/"
        Return Site & ProgName & If(Beta, "Beta", "") & Suffix
    End Function
End Class
