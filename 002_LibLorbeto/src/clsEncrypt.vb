Imports System.Text
Imports System.Web
Imports LibLorbeto.Globals
Imports LibLorbeto.Compat

''' <summary>
''' Groups stateless string transforms: HTML-encode and then shift or digit-format each character,
''' optionally render the result as &lt;code&gt; tokens, and apply a cycling-key XOR. Each method
''' logs exceptions through cLog and returns whatever text it had built before the failure.
''' </summary>
Public Class clsEncrypt
    ''' <summary>
    ''' Chains EncryptVB6 into SafeWrap, so 'A' becomes ChrW(165) and then the text &lt;165&gt;. Any
    ''' exception escaping the pair yields an empty string.
    ''' </summary>
    Public Function EncryptThenWrap(StringToEncrypt As String) As String
        Try
            Return SafeWrap(EncryptVB6(StringToEncrypt))
        Catch ex As Exception
            EncryptThenWrap = ""
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
        End Try
    End Function
    ''' <summary>
    ''' Same chain for the digit encoding, but with no handler of its own, so it relies on the
    ''' catches inside the two callees.
    ''' </summary>
    Public Function EncryptThenWrapW(StringToEncrypt As String) As String
        Return SafeWrapW(EncryptW(StringToEncrypt))
    End Function
    ''' <summary>
    ''' Encrypts the string passed into it.
    ''' </summary>
    ''' <remarks>This function uses the System.Web.HttpUtility.HtmlEncoding to 
    ''' encode strings before encryption; and then performs 
    ''' the following algorithm: 
    ''' ChrW(AscW(the letter) + 100)
    ''' </remarks>
    Public Function EncryptVB6(ByVal StringToEnCrypt As String) As String
        Dim sb As New StringBuilder

        Try
            ' encode the string
            StringToEnCrypt = HttpUtility.HtmlEncode(StringToEnCrypt)

            ' HtmlEncode runs first, so '&' is shifted as the five characters of &amp;. A code
            ' above 65435 pushes ChrW past 65535 and throws; the catch then returns only the
            ' characters already appended.
            For lngA = 0 To StringToEnCrypt.Length - 1
                sb.Append(ChrW(AscW(StringToEnCrypt.Substring(lngA, 1)) + 100))
            Next
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
        End Try

        Return sb.ToString
    End Function
    Public Function EncryptW(ByVal StringToEnCrypt As String) As String
        Dim sb As New StringBuilder

        Try
            ' encode the string
            StringToEnCrypt = HttpUtility.HtmlEncode(StringToEnCrypt)

            For lngA = 0 To StringToEnCrypt.Length - 1
                Dim ch As Char = StringToEnCrypt.Chars(lngA)
                ' Each character contributes the text of its code formatted with the 00000
                ' pattern, giving a run of fixed-width digit groups.
                sb.Append(CompatStd.Format(AscW(CStr(ch)), "00000"))
            Next
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
        End Try

        Return sb.ToString
    End Function

    Private Function SafeWrap(EncryptedString As String) As String
        Dim sb As New StringBuilder

        Try
            ' Emits each UTF-16 code unit's decimal value between angle brackets, so the output
            ' holds only digits and the characters < and >.
            For intB = 0 To EncryptedString.Length - 1
                sb.Append("<" & AscW(EncryptedString.Substring(intB, 1)) & ">")
            Next
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
        End Try

        Return sb.ToString
    End Function
    Private Function SafeWrapW(EncryptedString As String) As String
        Dim sb As New StringBuilder
        Dim ch As Char

        Try
            For intB = 0 To EncryptedString.Length - 1
                ch = EncryptedString.Chars(intB)
                sb.Append("<" & AscW(CStr(ch)) & ">")
            Next
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
        End Try

        Return sb.ToString
    End Function

    'We'll just XOR everything
    Public Function CryptStringWithXOR(Ascii As Boolean, strSource As String, strPassword As String) As String
        ' Ascii picks the Substring-based variant; otherwise the Chars-based one runs. Both walk
        ' the key in the same order.
        If Ascii Then
            Return CryptStringWithXOR(strSource, strPassword)
        Else
            Return CryptStringWithXORW(strSource, strPassword)
        End If
    End Function

    Public Function CryptStringWithXOR(strSource As String, strPassword As String) As String
        Dim sb As New StringBuilder
        Dim intC As Integer
        Dim intB As Integer = 0

        Try
            ' The key index steps backwards and wraps, so with password abc the source characters
            ' are XORed with c, b, a, c, and so on. Running the result through again with the same
            ' password restores the source. An empty password makes Substring throw on index -1,
            ' so a non-empty source yields an empty string.
            For intA As Integer = 0 To strSource.Length - 1
                'get next number from password
                intB -= 1
                If intB < 0 Then intB = strPassword.Length - 1

                intC = AscW(strSource.Substring(intA, 1)) Xor AscW(strPassword.Substring(intB, 1))
                sb.Append(ChrW(intC))
            Next
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
        End Try

        Return sb.ToString
    End Function
    Public Function CryptStringWithXORW(strSource As String, strPassword As String) As String
        Dim intB As Integer = 0

        Dim chA As Char
        Dim chB As Char
        Dim intC As Integer
        Dim sb As New StringBuilder

        Try
            For intA As Integer = 0 To strSource.Length - 1
                'get next number from password
                intB -= 1
                ' intB is kept one-based here, and Chars(intB - 1) gives the same last-to-first
                ' key order as CryptStringWithXOR.
                If intB < 1 Then intB = strPassword.Length

                chA = strSource.Chars(intA)
                chB = strPassword.Chars(intB - 1)
                intC = AscW(chA) Xor AscW(chB)
                sb.Append(ChrW(intC))
            Next
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
        End Try

        Return sb.ToString
    End Function
End Class
