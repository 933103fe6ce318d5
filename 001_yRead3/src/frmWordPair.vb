' Dialog with two text boxes, each of which can be spoken aloud through a talker created on load.
' The OK and Cancel buttons only set Cancelled and hide the form, so the caller reads Cancelled
' afterwards.
Option Strict Off
Option Explicit On 
Imports LibLorbeto
Imports LibLorbeto.SJSpeech
Imports LibLorbeto.Globals

Friend Class frmWordPair
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' True after Cancel or a failed talker start; False after OK.
	''' </summary>
	Public Cancelled As Boolean
	
	Private WithEvents Talker As clsTalker
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Cancelled = True
		Me.Hide()
		Application.DoEvents()
	End Sub
	
	Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Cancelled = False
		Me.Hide()
		Application.DoEvents()
	End Sub
	
	Private Sub frmWordPair_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try
            ' If the talker cannot be built, the form reports Cancelled and hides before
            ' translating, so the test buttons stay silent.
            Talker = New clsTalker
        Catch ex As Exception
            Cancelled = True
            Me.Hide()
            Exit Sub
        End Try

        cLang.TranslateForm(Me)

    End Sub
	
	Private Sub cmdTestOrig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTestOrig.Click
		' Both test buttons lower-case the text before speaking it, when there is a talker.
		If Talker IsNot Nothing Then Talker.Say(LCase(Text1.Text))
	End Sub
	
	Private Sub cmdTestNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTestNew.Click
		If Talker IsNot Nothing Then Talker.Say(LCase(Text2.Text))
	End Sub
End Class
