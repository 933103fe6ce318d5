Option Explicit On
Option Strict On

Imports LibLorbeto.Compat.CompatStd
Imports LibLorbeto.Globals

''' <summary>
''' There are two decode paths. The ANSI form goes through SafeUnWrap then DecryptVB6. The wide form
''' goes through SafeUnWrapW then DecryptW.
''' </summary>
Public Class clsDecrypt

	' Public methods. 2 supported: Unwrap followed by decryption, and
	'  unobfuscate followed by decryption. For fullly text files, however, Unwrapping is
	' only needed if we have to put a file through Word, and want to make sure we don't introduce
	' problems with the Word document

	Public Function DecryptWithUnwrap(ByVal Ascii As Boolean, ByVal EncodedString As String) As String
        If Ascii Then
            Return DecryptVB6(SafeUnWrap(EncodedString))
        Else
            Return DecryptW(SafeUnWrapW(EncodedString))
        End If
	End Function
	Public Function DecryptWithUnwrap(ByVal EncodedString As String) As String
		Return DecryptVB6(SafeUnWrap(EncodedString))
	End Function
	Public Function DecryptWithUnwrapW(ByVal EncodedString As String) As String
		' Nothing also compares equal to "" here and gives "".
		If EncodedString = "" Then Return ""
        Return DecryptW(SafeUnWrapW(EncodedString))
    End Function


    Public Function DecryptVB6(ByVal StringToDecrypt As String) As String
        ' In the VB6 version of these classes, we  used too many bytes when we allowed
        ' the HTML version of 
        ' ordinary quote marks. Now we've fixed that, so we need to make encrypted strings
        ' backwards compatible
        Dim thischar As String
        Dim sb As New Text.StringBuilder
        Dim Temp0 As String = ""
        If StringToDecrypt.Length > 0 Then
            ' Only strings whose first character code is above 128 are shifted. In those, each
            ' code above 100 drops by 100, so 201 becomes 101 and 90 stays 90.
            If Asc(Left(StringToDecrypt, 1)) > 128 Then
                For x As Integer = 1 To Len(StringToDecrypt)
                    thischar = Mid(StringToDecrypt, x, 1)
                    If CInt(Asc(thischar)) > 100 Then
                        sb.Append(Chr(Asc(thischar) - 100))
                    Else
                        sb.Append(Chr(Asc(thischar)))
                    End If
                Next
                Temp0 = sb.ToString
            Else
                Temp0 = StringToDecrypt
            End If
        End If
        Dim tempSave As String
        tempSave = Temp0
        ' The result is HTML-encoded, so markup characters such as & and < come back as entities.
        Temp0 = System.Web.HttpUtility.HtmlEncode(Temp0)
        If Temp0.Length = 0 Then
            Temp0 = tempSave
        End If
        Return Temp0
    End Function
    Public Function DecryptW(ByVal StringToDecrypt As String) As String
        Dim sb As New System.Text.StringBuilder
        Dim b As Integer
        Dim r As Char
        ' Each character is 5 numeric characters
        For intCount As Integer = 1 To StringToDecrypt.Length Step 5
            b = CInt(StringToDecrypt.Substring(intCount - 1, 5))
            Try
                ' If ChrW rejects the code, r keeps its previous value.
                r = ChrW(b)
            Catch e As Exception
            End Try
            sb.Append(r)
        Next
        Dim temp As String
        temp = sb.ToString
        Dim tempSave As String
        tempSave = temp
        ' Entities such as &amp; in the decoded text become characters again.
        temp = System.Web.HttpUtility.HtmlDecode(temp)
        If temp.Length = 0 Then
            Return tempSave
        End If
        Return temp
    End Function

	Private Function SafeUnWrap(ByVal SafeWrappedString As String) As String
		' Unwrap "raw" encrypted string encoded by the Safewrap method
		Dim i As Integer
		Dim sOut As String = ""
		Try
			i = Instr(SafeWrappedString, "<", CompareMethod.Text)
			Do While i > 0
				' The processed prefix is cut off below, so this first ">" is the one closing the
				' current "<".
				Dim j As Integer = Instr(SafeWrappedString, ">", CompareMethod.Text)
				If j > 0 Then
					Dim k As String = Mid(SafeWrappedString, i + 1, j - i - 1)
					' Non-numeric text between the brackets throws. The catch logs it and returns
					' what was decoded so far.
					sOut &= Chr(CInt(k))
					SafeWrappedString = Mid(SafeWrappedString, j + 1)
				Else
					Exit Do
				End If
				i = Instr(SafeWrappedString, "<", CompareMethod.Text)
			Loop
		Catch e As Exception
			cLog.AddAction(e, System.Reflection.MethodBase.GetCurrentMethod)
		End Try
		Return sOut
	End Function
    Private Function SafeUnWrapW(ByVal SafeWrappedString As String) As String
        Dim sWrapped As String = ""
        Dim ch As Char
        Dim sb As New Text.StringBuilder
        Dim i As Integer
        ' Unwrap encoded string
        SafeUnWrapW = ""
        Try
            For i = 1 To SafeWrappedString.Length
                ch = SafeWrappedString(i - 1)
                ' Both "<" and ">" end a run of digits, and empty runs are skipped, so "<65><66>"
                ' gives codes 65 and 66. Digits after the last delimiter are dropped.
                If ch <> "<" And ch <> ">" Then
                    sWrapped &= ch
                Else
                    If sWrapped <> "" Then
                        sb.Append(ChrW(CInt(sWrapped)))
                    End If
                    sWrapped = ""
                End If
            Next
        Catch e As Exception
            cLog.AddAction(e, System.Reflection.MethodBase.GetCurrentMethod)
        End Try
        ' This is set after the catch, so a failure still returns the characters decoded before
        ' it.
        SafeUnWrapW = sb.ToString
    End Function

	Public Function Unobfuscate(ByVal MangledString As String) As String
		' Unobfuscates "raw(er)" encrypted string encoded by the Obfuscate method
		Dim sOut As String = ""

		' The first character's code minus 50 is the stride L, and every L-th character from
		' position L is kept. Code 53 gives L = 3 and keeps characters 3, 6, 9 and so on. Empty
		' input throws from Asc.
		Dim L As Integer = Asc(Left(MangledString, 1)) - 50
		Dim i As Integer
		For i = L To Len(MangledString) Step L
			sOut &= Mid(MangledString, i, 1)
		Next i
		Return sOut
	End Function

End Class
