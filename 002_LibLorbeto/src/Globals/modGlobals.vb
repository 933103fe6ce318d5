' Holds shared library state: one instance of each helper class, created when the module is first
' used, plus the default string comparison, a text encoding and a settable RTF handler.
Imports LibLorbeto.ZalveRix

Imports LibLorbeto.XMLClasses
Imports LibLorbeto.CyriRia

Imports System.Windows.Forms

Namespace Globals
Public Module modGlobals

'Order of dependencies here is vital to avoid runtime issues (cursed if you change it)
Public IgnoreCase As StringComparison = StringComparison.CurrentCultureIgnoreCase
''' <summary>
''' Field initializers run top to bottom, so a constructor that reads a later field of this module
''' sees Nothing.
''' </summary>
Public cSettings As New clsSettings
Public cLog As New clsLog
Public cText As New clsText
Public cLang As New clsLang
Public cFile As New clsFile
Public cSpell As New clsSpell
Public cHTML As New clsHTML
Public cInternet As New clsInternet
Public VB6TextEncoding As System.Text.Encoding = System.Text.Encoding.ASCII
Public cWWW As New clsWww
Public cDateSubs As New clsDateSubs
Public cDecrypt As New clsDecrypt
Public cEncrypt As New clsEncrypt
Public cRTF As New clsRTF
Public cReg As New clsReg
Public cXML As New clsXml
Public cMath As New clsMath
Public cDelay As New clsDelay
Public cSettingsW As New clsSettingsW
Public cFileSel As New clsFileSel
Public cHelp As New clsHelp
Public cSpecialFolders As New clsSpecialFolders

Private mvarRTFHandler As IRTF
''' <summary>
''' Holds whatever IRTF implementation outside code assigns, and is Nothing until then.
''' </summary>
Public Property RTF_Handler() As IRTF
    Get
        RTF_Handler = mvarRTFHandler
    End Get
    Set(value As IRTF)
        mvarRTFHandler = value
    End Set
End Property


End Module
End Namespace
