' Numeric helpers covering remainders, the smallest non-zero of two values, maximum and minimum
' over argument lists, relative change and plain percentages, parsing and formatting decimals by
' the current culture's decimal mark, and an odd test. Most methods wrap their work in Try and, on
' failure, log through cLog.AddAction and return the value built so far, which starts at zero.
' fCur and fFormat both consult CommaThousandSeparator, so text they parse or produce follows the
' same culture check.
Imports LibLorbeto.Globals

Public Class clsMath

    ''' <summary>
    ''' Math.DivRem gives a remainder with the dividend's sign, so Modulus(-7, 3) is -1 and
    ''' Modulus(7, 3) is 1. A zero Smallervalue throws, as there is no Try here.
    ''' </summary>
    Public Function Modulus(ByVal BiggerValue As Integer, ByVal Smallervalue As Integer) As Integer
        Dim Remainder As Integer = 0
        Math.DivRem(BiggerValue, Smallervalue, Remainder)
        Return Remainder
    End Function

    ''' <summary>
    ''' Zero counts as absent. (5, 3) gives 3. (3, 0) skips the first two branches and returns 3.
    ''' (0, 0) reaches the equality branch and returns 0. Negatives compare normally, so (-2, 4)
    ''' gives -2.
    ''' </summary>
    Public Function LowestNonZero(ByVal One As Integer, ByVal Two As Integer) As Integer
        Dim ReturnVal As Integer = 0
        If One < Two And One <> 0 Then
            ReturnVal = One
        ElseIf Two < One And Two <> 0 Then
            ReturnVal = Two
        ElseIf One <> 0 And Two = 0 Then
            ReturnVal = One
        ElseIf Two <> 0 And One = 0 Then
            ReturnVal = Two
        ElseIf One = Two Then
            ReturnVal = One
        End If
        Return ReturnVal
    End Function

    Public Function LowestNonZero(ByVal One As Double, ByVal Two As Double) As Double
        Dim ReturnVal As Double = 0
        If One < Two And One <> 0 Then
            ReturnVal = One
        ElseIf Two < One And Two <> 0 Then
            ReturnVal = Two
        ElseIf One <> 0 And Two = 0 Then
            ReturnVal = One
        ElseIf Two <> 0 And One = 0 Then
            ReturnVal = Two
        ElseIf One = Two Then
            ReturnVal = One
        End If
        Return ReturnVal
    End Function


    ''' <summary>
    ''' Seeds with the first element rather than zero, so all-negative input works: SetToMax(-5, -2)
    ''' returns -2. With no arguments it returns 0.
    ''' </summary>
    Public Overloads Function SetToMax(ByVal ParamArray Values() As Double) As Double
        Dim RetVal As Double = 0
        Try
            If Values.Length = 0 Then Return RetVal
            RetVal = Values(0)
            For F As Integer = 1 To Values.Length - 1
                RetVal = Math.Max(RetVal, Values(F))
            Next
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
        Return RetVal
    End Function

    Public Overloads Function SetToMax(ByVal ParamArray Values() As Long) As Long
        Dim RetVal As Long = 0
        Try
            If Values.Length = 0 Then Return RetVal
            RetVal = Values(0)
            For F As Integer = 1 To Values.Length - 1
                RetVal = Math.Max(RetVal, Values(F))
            Next
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
        Return RetVal
    End Function

    Public Overloads Function SetToMax(ByVal ParamArray Values() As Integer) As Integer
        Dim RetVal As Integer = 0
        Try
            If Values.Length = 0 Then Return RetVal
            RetVal = Values(0)
            For F As Integer = 1 To Values.Length - 1
                RetVal = Math.Max(RetVal, Values(F))
            Next
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
        Return RetVal
    End Function

    Public Overloads Function SetToMin(ByVal ParamArray Values() As Double) As Double
        Dim RetVal As Double = 0.0
        Try
            If Values.Length = 0 Then Return RetVal
            RetVal = Values(0)
            For F As Integer = 1 To Values.Length - 1
                RetVal = Math.Min(RetVal, Values(F))
            Next
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Zeros are ignored unless every value is zero. For (0, 4, 2), the zero seed is first replaced
    ''' by 4, then Min(4, 2) gives 2. (5, 0) returns 5.
    ''' </summary>
    Public Function SetToMinExclZero(ByVal ParamArray Values() As Double) As Double
        Dim RetVal As Double = 0.0
        Try
            If Values.Length = 0 Then Return RetVal
            RetVal = Values(0)
            For F As Integer = 1 To Values.Length - 1
                If RetVal = 0.0 Then
                    RetVal = Values(F)
                ElseIf Values(F) <> 0 Then
                    RetVal = Math.Min(RetVal, Values(F))
                End If
            Next
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
        Return RetVal
    End Function

    Public Overloads Function SetToMin(ByVal ParamArray Values() As Integer) As Integer
        Dim RetVal As Integer = 0
        Try
            If Values.Length = 0 Then Return RetVal
            RetVal = Values(0)
            For F As Integer = 1 To Values.Length - 1
                RetVal = Math.Min(RetVal, Values(F))
            Next
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Gives the change of FirstFig relative to SecondFig as a fraction. Both sign branches amount
    ''' to Percentage - 100, so (50, 200) goes 25, -75, -0.75, and (300, 200) goes 150, 50, 0.5. A
    ''' zero SecondFig leaves 0, which ends as -1.
    ''' </summary>
    Public Function Percentage(ByVal FirstFig As Double, ByVal SecondFig As Double) As Double
        Percentage = 0
        Try
            If SecondFig = 0 Then
                Percentage = 0
            Else
                Percentage = ((FirstFig / SecondFig) * 100)
            End If
            If SecondFig > FirstFig Then
                Percentage = (100 - Percentage) * -1
            Else
                Percentage = Percentage - 100
            End If
            Percentage = Percentage / 100
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
        Return Percentage
    End Function

    ''' <summary>
    ''' VB's / operator divides Integers as Double, so (1, 4) computes 25 rather than truncating to
    ''' 0 before the same steps.
    ''' </summary>
    Public Function Percentage(ByVal FirstFig As Integer, ByVal SecondFig As Integer) As Double
        Percentage = 0.0
        Try
            If SecondFig = 0 Then
                Percentage = 0
            Else
                Percentage = ((FirstFig / SecondFig) * 100)
            End If
            If SecondFig > FirstFig Then
                Percentage = (100 - Percentage) * -1
            Else
                Percentage = Percentage - 100
            End If
            Percentage = Percentage / 100
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
        Return Percentage
    End Function

    ''' <summary>
    ''' Unlike Percentage, this is SecondFig as a percent of FirstFig, so (200, 50) gives 25. A zero
    ''' FirstFig returns 0 instead of dividing.
    ''' </summary>
    Public Function RealPercent(ByVal FirstFig As Integer, ByVal SecondFig As Integer) As Double
        RealPercent = 0.0
        Try
            If FirstFig = 0 Then
                RealPercent = 0
            Else
                RealPercent = ((SecondFig / FirstFig) * 100)
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
        Return RealPercent
    End Function

    Public Function RealPercent(ByVal FirstFig As Double, ByVal SecondFig As Double) As Double
        RealPercent = 0
        Try
            If FirstFig = 0 Then
                RealPercent = 0
            Else
                RealPercent = ((SecondFig / FirstFig) * 100)
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
        Return RealPercent
    End Function

    ''' <summary>
    ''' In comma-decimal cultures every comma becomes a dot before Val reads the text, so "12,5" is
    ''' passed as "12.5".
    ''' </summary>
    Public Function fCur(ByVal Value As String) As Double
        fCur = 0
        Try
            If CommaThousandSeparator() Then
                fCur = Compat.CompatStd.Val(Compat.CompatStd.Replace(Value, ",", "."))
            Else
                fCur = Compat.CompatStd.Val(Value)
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
        Return fCur
    End Function

    ''' <summary>
    ''' Decimals above 4 are capped at 4, and the pattern gets Decimals zeros after the point:
    ''' Decimals = 3 gives "0.000", and 0 gives a whole number.
    ''' </summary>
    Public Function fFormat(ByVal Value As Double, ByVal Decimals As Integer) As String
        Dim FormatString$ = "0000000000"
        Try
            If Decimals > 4 Then Decimals = 4 'Max decimals
            ' Decimals below 0 makes Substring throw, which sends control to the Catch below.
            Dim Formatting As String = "0." & FormatString.Substring(0, Decimals)
            fFormat = Compat.CompatStd.Format(Value, Formatting)
            ' Where the culture uses a comma decimal mark, any dot in the formatted text is turned
            ' into a comma.
            If CommaThousandSeparator() Then
                fFormat = Compat.CompatStd.Replace(fFormat, ".", ",")
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
            ' On failure this returns the value's default current-culture text, without the
            ' decimal limit.
            Return Value.ToString
        End Try
        Return fFormat
    End Function

    ''' <summary>
    ''' Formats 3.333... with the current culture and looks for a comma, so it is True where the
    ''' decimal separator is a comma, as in "3,33333333333333".
    ''' </summary>
    Private Function CommaThousandSeparator() As Boolean
        If (3 + 1 / 3).ToString.Contains(",") Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Mod keeps the sign, so -3 Mod 2 is -1, which is non-zero and still counts as odd.
    ''' </summary>
    Public Function IsOdd(ByVal Number As Integer) As Boolean
        Dim Remainder As Integer = Number Mod 2
        If Remainder <> 0 Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
