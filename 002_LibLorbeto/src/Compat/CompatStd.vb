Option Explicit On
Option Strict On

Imports System.Collections.ObjectModel
Imports System.Text.RegularExpressions
Imports LibLorbeto.Globals

Namespace Compat
''' <summary>
''' Positions here are 1-based and 0 means not found, as in the classic string functions, so callers
''' can keep that arithmetic.
''' </summary>
Public Module CompatStd

#Region "VariousStuff"
	' *****************************************************************************
	' %common.bas - Various Common and Compatibility Methods
	' This module contains basic functions and subs commonly used by other modules
	' in this program, and original VB commands with the same functionality.
	' *****************************************************************************

	' ============================================================================
	' *** Methods and Subroutines ***

	' *************************************************************************
	' MACRO SIMPLE SUBROUTINES
	' Some of the purposes of macros are fullfilled by these basic routines

	' Convenience function -- no need to type .Net stuff everywhere
	Public ReadOnly Property Now() As Date
		Get
			Return Date.Now
		End Get
	End Property

	' Convenience functions (comparing functionality with older compilers)
	Public Enum CompareMethod
		''' <summary>
		''' Binary maps to a case-sensitive current-culture comparison, not an ordinal one. Text
		''' maps to the case-insensitive current-culture comparison.
		''' </summary>
		Binary = 0
		Text = 1
	End Enum

	Public Enum VbStrConv
		None = 0
		Uppercase = 1
        Lowercase = 2
        ProperCase = 3
		Wide = 4
		Narrow = 8
		Katakana = 16
		Hiragana = 32
		SimplifiedChinese = 256
		TraditionalChinese = 512
		LinguisticCasing = 1024
	End Enum

	' -------------------------------------------------------------------
	' STRING MANIPULATION FUNCTIONS

	' Convenience functions (comparing functionality with older compilers)
	Public Function Split(ByVal String1 As String, ByVal String2 As String, ByVal Count As Integer) As String()
		' Only the first character of String2 is the separator. Count caps the number of pieces,
		' and the last piece holds the rest unsplit.
		Return String1.Split(New Char() {CType(String2, Char)}, Count)
	End Function
    Public Function SplitLarge(ByVal strData As String, ByVal Sep As String, Optional ByVal CaseSensitive As Boolean = False) As String()

        ' Nothing or empty data gives a one-element array holding "", never an empty array.
        If String.IsNullOrEmpty(strData) Then
            Return New String() {""}
        End If
        ' String.Split with one character is always case-sensitive, so CaseSensitive has no effect
        ' for one-character separators.
        If Sep.Length = 1 Then
            Return strData.Split(CType(Sep, Char))
        End If

        Dim compMeth As StringComparison = System.StringComparison.CurrentCultureIgnoreCase
        If CaseSensitive Then
            compMeth = StringComparison.CurrentCulture
        End If

        ' Simplest case is when the separator is not in the data
        Dim loc As Integer = strData.IndexOf(Sep, compMeth)
        If loc < 0 Then
            Return New String() {strData}
        End If

        ' Otherwise, use Regex to do the heavy lifting. First step is to set the options
        Dim options As RegexOptions = RegexOptions.None

        If Not CaseSensitive Then
            options = options Or RegexOptions.IgnoreCase
        End If


        ' If the search string is not found, return the data as the first element of the array
        Dim all As MatchCollection = Regex.Matches(strData, Regex.Escape(Sep), options)
        ' No match returns the data whole as the only element.
        If all.Count = 0 Then
            Return New String() {strData}
        End If
        ' n separators give n + 1 pieces, and the extra slot is filled after the loop. For example
        ' "a--b--c" split on "--" has 2 matches and gives "a", "b", "c".
        Dim outArray As String() = New String(all.Count) {}

        ' If we have multiple matches, fill the array one piece at a time
        Dim startLoc As Integer = 0
        For j As Integer = 0 To all.Count - 1
            Dim m As Match = all.Item(j)
            ' Each piece runs from the end of the previous match to the start of this one, so
            ' adjacent separators yield an empty piece.
            Dim s As String = strData.Substring(startLoc, m.Index - startLoc)
            outArray(j) = s
            startLoc = m.Index + m.Length
        Next j
        ' add last partial string
        outArray(outArray.Length - 1) = strData.Substring(startLoc)
        Return outArray
    End Function
    Public Function Split(ByVal strData As String, ByVal Sep As String, Optional ByVal CaseSensitive As Boolean = False) As String()

        ' stanard Split function
        ' * uses whole string as separator
        ' * empty array items added OK
        ' * Splitting up Space works OK
        ' * Empty strings return string()
        Dim CompMeth As CompareMethod = CompareMethod.Text
        If CaseSensitive Then
            CompMeth = CompareMethod.Binary
        End If
        ' One-character separators ignore CaseSensitive here as well.
        If Sep.Length = 1 Then
            Return strData.Split(CType(Sep, Char))
        End If
        ' No occurrence returns a one-element array with the data.
        If Instr(strData, Sep, CompMeth) = 0 Then
            Dim oneitem(0) As String
            oneitem(0) = strData
            Return oneitem
        End If
        Try
            ' catch strings with multiple separators
            ' split and save position of all separators
            Dim intseps As Integer
            Dim Lim As Integer
            Dim c As Integer
            Dim myval As String
            Dim i As Integer  '=> # of sub strings in returnArray
            Dim intpos As New Collection(Of Integer)
            Dim PieceStart As Integer
            Dim intSepsize As Integer
            Dim returnArray() As String

            ' Find all separators
            intseps = 0
            intSepsize = Sep.Length
            Do
                ' Instr positions are 1-based, and the loop ends when Instr returns 0. The next search
                ' starts after the whole separator, so adjacent separators never overlap.
                intseps = Instr(intseps + If(intseps = 0, 1, intSepsize), strData, Sep, CompMeth)
                If intseps > 0 Then
                    intpos.Add(intseps)
                End If
            Loop Until intseps = 0
            intpos.Add(strData.Length - 1)


            i = intpos.Count
            If i = 0 Then
                Return New String() {strData}
            End If
            Lim = i
            ReDim returnArray(Lim - 1)
            PieceStart = 0
            c = 0
            Dim PieceLength As Integer
            For Each intseps In intpos
                ' find next substring
                PieceLength = intseps - (PieceStart + 1)
                returnArray(c) = ""
                If c < Lim - 1 Then
                    myval = strData.Substring(PieceStart, PieceLength)
                    If myval Is Nothing Then
                        returnArray(c) = ""
                    Else
                        returnArray(c) = myval
                    End If
                Else
                    If PieceStart < strData.Length And PieceStart > 0 Then
                        myval = strData.Substring(PieceStart)
                        If myval Is Nothing Then
                            returnArray(c) = ""
                        Else
                            returnArray(c) = myval
                        End If
                    End If
                End If
                c = c + 1
                ' new starting position is last on + separator len
                PieceStart = intseps + intSepsize - 1
            Next

            Return returnArray
        Catch myexp As Exception
            cLog.AddAction(myexp, System.Reflection.MethodBase.GetCurrentMethod)
            Throw myexp
        End Try
    End Function

	''' <summary>
	''' Sep follows every element, the last included: {"a","b"} with "," gives "a,b,". An empty
	''' array gives "".
	''' </summary>
	Public Function Join(ByVal Array As String(), ByVal Sep As String) As String
        Dim String1 As New Text.StringBuilder
		For Each m_s In Array
			String1.Append(m_s & Sep)
		Next
		Return String1.ToString
	End Function
	Public Function Join(ByVal Array As String(), ByVal Sep As String, ByVal OmitBlanks As Boolean) As String
        Dim String1 As New Text.StringBuilder
		For Each m_s In Array
			' In VB a Nothing element compares equal to "", so OmitBlanks skips it too.
			If Not OmitBlanks Or m_s <> "" Then
				String1.Append(m_s & Sep)
			End If
		Next
		Return String1.ToString
	End Function
	Public Function Len(ByVal String1 As String) As Integer
		' Returns the length of String1
		' Equivalent to String1.Length
		Dim myL As Integer
		' Nothing input lands in the catch and gives 0.
		Try
			myL = String1.Length()
		Catch myexp As Exception
			myL = 0
		End Try
		Return myL
	End Function
	Public Function Left(ByVal String1 As String, ByVal Length As Integer) As String
		' Returns Length Characters from the beginning of String
		Dim myL As String
		' Nothing input, a negative Length, or a Length longer than the string all land in the
		' catch, are logged and give "".
		Try
			If String1.Length = 0 Then
				myL = ""
			Else
				myL = String1.Substring(0, Length)
			End If
		Catch myexp As Exception
            cLog.AddAction(myexp, System.Reflection.MethodBase.GetCurrentMethod)
            myL = ""
		End Try
		Return myL
	End Function
	Public Function Mid(ByVal String1 As String, ByVal Index As Integer) As String
		' Returns characters from String starting at Index, through end of String
		Dim myL As String
		' Index is 1-based. An Index of 0 or one past the end gives "".
		If Index > 0 And Index <= String1.Length Then
			myL = String1.Substring(Index - 1)
		Else
			myL = ""
		End If
		Return myL
	End Function
	Public Function Mid(ByVal String1 As String, ByVal Index As Integer, ByVal Length As Integer) As String
		' Returns Length Characters from String beginning at Index
		Dim myL As String
		If Index > 0 And Index <= String1.Length Then
			' A negative Length means through the end. Otherwise Index - 1 + Length must not pass
			' the end, or Substring throws.
			If Length < 0 Then
				myL = String1.Substring(Index - 1)
			Else
				myL = String1.Substring(Index - 1, Length)
			End If
		Else
			myL = ""
		End If
		Return myL
	End Function
	Public Function Instr(ByVal String1 As String, ByVal String2 As String, Optional ByVal CompareMethod As CompareMethod = CompareMethod.Text) As Integer
		Try
			Return Instr(1, String1, String2, CompareMethod)
		Catch myexp As Exception
			Return 0
		End Try
	End Function
	Public Function Instr(ByVal Start As Integer, ByVal String1 As String, ByVal String2 As String, Optional ByVal CompareMethod As CompareMethod = CompareMethod.Text) As Integer
		Dim compMeth As System.StringComparison
		Try
			If String1 Is Nothing Then Return 0
			If String1.Length = 0 Then Return 0
			If String2.Length = 0 Then Return 0
			If String2 Is Nothing Then Return 0
			' Start 0 or below is treated as 1.
			If Start <= 0 Then
				Start = 1
			End If
			If CompareMethod = CompareMethod.Binary Then
				compMeth = System.StringComparison.CurrentCulture
			Else
				compMeth = System.StringComparison.CurrentCultureIgnoreCase
			End If
			' IndexOf is 0-based and gives -1 on a miss, so adding 1 gives a 1-based position with
			' 0 for not found. For example Instr("abcabc", "c") is 3.
			Return String1.IndexOf(String2, Start - 1, compMeth) + 1
		Catch myexp As Exception
			' A Nothing String2, or a Start more than one past the end of String1, ends here and
			' gives 0.
			Return 0
		End Try
	End Function
	Public Function Val(ByVal String1 As String) As Double
		' Equivalent to Convert.ToDouble
		Dim dblout As Double
		Try
			' Nothing gives 0. Parsing follows the current culture, so the decimal separator
			' depends on the machine locale.
			dblout = Convert.ToDouble(String1)
		Catch e As Exception
			Try
				' Takes the leftmost numerics that occur at the beginning of the string
				Dim myval As String = ""
				Dim strchar As String
				For i As Integer = 1 To String1.Length
					strchar = Mid(String1, i, 1)
					' A leading minus is skipped here and put back below.
					If i = 1 And strchar = "-" Then Continue For
					' Only leading digits and dots are kept: "12.5kg" gives 12.5 and "-3x" gives
					' -3. Text with no leading digit leaves myval empty, and the conversion below
					' throws.
					If IsNumeric(strchar) Or strchar = "." Then
						myval &= strchar
					Else
						Exit For
					End If
				Next
				If String1.StartsWith("-") Then
					myval = "-" & myval
				End If
				dblout = Convert.ToDouble(myval)
			Catch myexp As Exception
				Throw myexp
			End Try
		End Try
		Return dblout
	End Function
	Public Function Asc(ByVal String1 As String) As Integer
		' Returns character code corresponding to first character in String
		' equivalent to converting Char to Ushort
		Try
			' Empty input throws. So does any character above 32767, because it overflows Int16.
			Return Convert.ToInt16(String1(0))
		Catch myexp As Exception
			Throw myexp
		End Try
	End Function
	Public Function Chr(ByVal Value As Integer) As Char
		' Returns the character associated with character code given by Value
		' equivalent to converting Ushort to Char
		Try
			' Values outside 0 to 65535 throw.
			Return Convert.ToChar(Value)
		Catch myexp As Exception
			Throw myexp
		End Try
	End Function

	' this version has had 1 added to make it 1-based. 0 means fail rather than -1
	' obviously the BASE 0 equivalent does not do this
	Public Function InstrRev(ByVal String1 As String, ByVal String2 As String, Optional ByVal Start As Integer = -1, Optional ByVal CompareMethod As CompareMethod = CompareMethod.Binary) As Integer
		' Returns location of String2 within String1 beginning at end of String1
		' equivalent to String1.LastIndexOf
		Dim compMeth As System.StringComparison
		If String1 Is Nothing Then
            Return 0
        End If
		' The default here is Binary (case-sensitive), unlike Instr, whose default is Text.
		If CompareMethod = CompareMethod.Binary Then
			compMeth = System.StringComparison.CurrentCulture
		Else
			compMeth = System.StringComparison.CurrentCultureIgnoreCase
		End If
		Try
            If Start > 0 Then
                Return String1.LastIndexOf(String2, Start - 1, compMeth) + 1
            Else
                Return String1.LastIndexOf(String2, compMeth) + 1
            End If
            ' As a weakness of the .Net algorithm, you need to specify the
            ' start position as the character to start at, counting backwards,
            ' rather than just a start position.
            ' e.g. "abcabc",3 specifies to start at c.
            ' Returns -1 because LastIndexOf always finds the last instance of c.
            ' Instr has the same functionality so the user should know that a
            ' start position of 4 should be entered
        Catch myexp As Exception
            Return 0
        End Try
	End Function


	' Convenience functions (comparing functionality with older compilers)
	' Replace all occurances of a substring with another, ignoring case
	Public Function Replace(ByVal Expression As String, ByVal Find As String, ByVal Replacement As String) As String
		' Text mode, so this overload ignores case.
		Return Replace(Expression, Find, Replacement, 1, -1, CompareMethod.Text)
	End Function
	' convblank
    Public Function Replace(ByVal Expression As String, ByVal Find As String, ByVal Replacement As String, Optional ByVal Start As Integer = 1, Optional ByVal Count As Integer = -1, Optional ByVal CompareMethod As CompareMethod = CompareMethod.Binary) As String
        ' Replace Find with Replacement in Expression starting at Start,
        '  in either TEXT or BINARY mode
        '------------------------------------------------------------
        Dim options As System.Text.RegularExpressions.RegexOptions
        Try
            If Start = 0 Then
                Start = 1
            End If
            If CompareMethod = CompareMethod.Text Then
                ' Find is escaped, so it is matched literally, not as a pattern.
                options = options Or System.Text.RegularExpressions.RegexOptions.IgnoreCase
            End If
            Dim r As New System.Text.RegularExpressions.Regex(System.Text.RegularExpressions.Regex.Escape(Find), options)
            ' to allow replacement strings w/ special meaning, like $$
            Replacement = Replacement.Replace("$", "$$")
            ' Count -1 replaces every match. Start is 1-based, and text before it is kept
            ' unchanged in the result.
            Return r.Replace(Expression, Replacement, Count, Start - 1)
        Catch myexp As Exception
            Throw myexp
        End Try
    End Function
    ' Overload 1
	Public Function Format(ByVal I As Integer) As String
		Return I.ToString.Trim
	End Function
	' Overload 2
	Public Function Format(ByVal D As Double) As String
		' Uses the current culture, so the decimal separator follows the machine locale.
		Return D.ToString.Trim
	End Function
	' Overload 3
	Public Function Format(ByVal S As Single) As String
		Return S.ToString.Trim
	End Function
	' conv
	Public Function Str(ByVal I As Integer) As String
		Return I.ToString.Trim
	End Function
	' conv
	Public Function Str(ByVal D As Double) As String
		Return D.ToString.Trim
	End Function

	Public Function Format(ByVal dDate As Date, ByVal FormatString As String) As String
        ' For example, Format(dd,"MM/DD/YYYY HH:MM:SS") for European time  
		Try
			' An invalid format string is logged, and the default date text is returned instead.
			Return dDate.ToString(FormatString)
		Catch e As Exception
			cLog.AddAction(e, System.Reflection.MethodBase.GetCurrentMethod)
			Return dDate.ToString
		End Try
	End Function
	' Overload 1
    Public Function Format(ByVal iVal As Integer, ByVal FormatString As String) As String
        ' Format a Integer in US Format to an output length
        ' For example, Format(dd,"#,###,##0")
        Try
            Return iVal.ToString(FormatString)
        Catch e As Exception
            cLog.AddAction(e, System.Reflection.MethodBase.GetCurrentMethod)
            Return iVal.ToString
        End Try
    End Function
	' Overload 2
    Public Function Format(ByVal dVal As Double, ByVal FormatString As String) As String
        ' Format a Double in US Format to an output length
        ' For example, Format(dd,"#,###,##0")
        Try
            Return dVal.ToString(FormatString)
        Catch e As Exception
            cLog.AddAction(e, System.Reflection.MethodBase.GetCurrentMethod)
            Return dVal.ToString
        End Try
    End Function
	' Overload 3
    Public Function Format(ByVal sVal As Single, ByVal FormatString As String) As String
        ' Format a Single in US Format to an output length
        ' For example, Format(dd,"#,###,##0")
        Try
            Return sVal.ToString(FormatString)
        Catch e As Exception
            cLog.AddAction(e, System.Reflection.MethodBase.GetCurrentMethod)
            Return sVal.ToString
        End Try
    End Function

    ''' <summary>
    ''' Negative values come out in two's complement: -1 gives "FFFFFFFF".
    ''' </summary>
    Public Function Hex(ByVal Value As Integer) As String
		' Equivalent to Value.ToString("X")
		Return Value.ToString("X")
	End Function

	Public Function StrConv(ByVal str As String, ByVal Conversion As VbStrConv, Optional ByVal LocaleID As Integer = 0) As String
		Try
			' LocaleID is used as a code page, and 0 selects the system default ANSI code page.
			' Characters the code page cannot hold come back replaced. Any failure is logged and
			' the input is returned unchanged. The case part of Conversion is applied first.
			str = Microsoft.VisualBasic.Strings.StrConv(str, CType(Conversion And VbStrConv.ProperCase, Microsoft.VisualBasic.VbStrConv))
			Dim convEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(LocaleID)
			Dim uni As System.Text.Encoding = System.Text.Encoding.Unicode
			' Convert the string into a byte array.
			Dim unicodeBytes As Byte() = uni.GetBytes(str)
			' Perform the conversion from one encoding to the other.
			Dim ascii8Bytes As Byte() = System.Text.Encoding.Convert(uni, convEncoding, unicodeBytes)
			Return convEncoding.GetString(ascii8Bytes)
		Catch myexp As Exception
			cLog.AddAction(myexp, System.Reflection.MethodBase.GetCurrentMethod)
			Return str
		End Try
	End Function

	Public Function Trim(ByVal strToTrim As String) As String
		' Drop-in replacement, not standard library
		Return strToTrim.Trim()
	End Function

	''' <summary>
	''' Nothing, or a string neither parser accepts, falls through to the default return value,
	''' False.
	''' </summary>
	Public Function IsNumeric(ByVal strToCheck As String) As Boolean
		' More full-bodied reimplementation than the original
		' returns true for numeric values greater than Long.MaxValue
		Dim numInt As New Integer
		Dim numDbl As New Double
		Try
			' Integer is tried first, then Double, which also accepts thousands separators and
			' exponents in the current culture, such as "1,000" or "1e5".
			If Integer.TryParse(strToCheck, numInt) Then
				Return True
			End If
		Catch e As Exception
            cLog.AddAction(e, System.Reflection.MethodBase.GetCurrentMethod)
        End Try
		Try
			If Double.TryParse(strToCheck, numDbl) Then
				Return True
			End If
		Catch e As Exception
            cLog.AddAction(e, System.Reflection.MethodBase.GetCurrentMethod)
        End Try
	End Function

	Public Function IsDate(ByVal strToCheck As String) As Boolean
		' More full-bodied reimplementation than the original
		Dim datDate As New Date
        Try
            ' Date.TryParse follows the current culture. Anything it rejects falls through to the
            ' default return value, False.
            If Date.TryParse(strToCheck, datDate) Then
                Return True
            End If
        Catch e As Exception
            cLog.AddAction(e, System.Reflection.MethodBase.GetCurrentMethod)
        End Try
	End Function

	''' <summary>
	''' A negative HowMany throws.
	''' </summary>
	Public Function Space(ByVal HowMany As Integer) As String
		' Equivalent to a new String(" ", HowMany)
		Return (New String(" "c, HowMany))
	End Function

	Public Function IsNullOrWhiteSpace(ByVal strContent As String) As Boolean
        If strContent Is Nothing Then
            Return True
        ElseIf strContent.Trim.Length = 0 Then
            Return True
        End If
        Return False
    End Function


#End Region

End Module
End Namespace
