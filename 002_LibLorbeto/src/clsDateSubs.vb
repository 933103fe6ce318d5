' Supplies locale-aware date helpers. The constructor captures the current culture's short date
' pattern and separator. SetupLocale then detects the order of year, month and day, fills the
' month-name tables, and sets CommaThousandSeparator and TranslateMonthNames. The name and
' field-order properties call SetupLocale again while Initialised is False, so a setup that threw
' is retried on the next read. ConvertMyDateVar expands dollar-delimited tokens into parts of the
' current date and time, using ShortFormatDate and DateMinus for the date tokens.
Option Explicit On
Option Strict On
Imports System.Globalization
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core
Imports LibLorbeto.Compat
Imports LibLorbeto.CyriRia
Imports Microsoft.VisualBasic

Public Class clsDateSubs
    Private Initialised As Boolean
    Public TranslateMonthNames As Boolean
    ''' <summary>
    ''' The three month tables hold slots 0 to 12 and are filled for 1 to 12 only, so slot 0 stays
    ''' Nothing and a month number indexes them directly.
    ''' </summary>
    Private mvarShortMonthNames(12) As String
    Private mvarEnglishMonthNames(12) As String
    Private mvarFullEnglishMonthNames(12) As String
    ''' <summary>
    ''' Captured once in the constructor. DateFormatString returns this stored value while
    ''' LocalDateFormat rereads the culture, so the two differ if the culture changes later.
    ''' </summary>
    Private mvarLocalDateFormat As String
    Private mvarDateSeparator As String
    Private mvarYearField As Integer
    Private mvarMonthField As Integer
    Private mvarDayField As Integer
    Public CommaThousandSeparator As Boolean

    Sub New()
        mvarLocalDateFormat = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
        mvarDateSeparator = CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
        SetupLocale()
    End Sub

    Default ReadOnly Property FullEnglishMonthNames(Index As Integer) As String
        Get
            If Initialised = False Then SetupLocale()
            Return mvarFullEnglishMonthNames(Index)
        End Get
    End Property

    ReadOnly Property EnglishMonthNames(Index As Integer) As String
        Get
            If Initialised = False Then SetupLocale()
            Return mvarEnglishMonthNames(Index)
        End Get
    End Property

    ReadOnly Property ShortMonthNames(Index As Integer) As String
        Get
            If Initialised = False Then SetupLocale()
            Return mvarShortMonthNames(Index)
        End Get
    End Property

    Public Function RemoveSeconds(DateOfTrade As Date) As DateTime
        ' Keeps the date, hour and minute and drops seconds and fractions, so 14:37:59.9 becomes
        ' 14:37:00.
        Return DateOfTrade.Date.Add(New TimeSpan(DateOfTrade.Hour, DateOfTrade.Minute, 0))
    End Function


    ReadOnly Property SysDateYearField() As Integer
        Get
            If Initialised = False Then SetupLocale()
            Return mvarYearField
        End Get
    End Property

    ReadOnly Property SysDateMonthField() As Integer
        Get
            If Initialised = False Then SetupLocale()
            Return mvarMonthField
        End Get
    End Property

    ReadOnly Property SysDateDayField() As Integer
        Get
            If Initialised = False Then SetupLocale()
            Return mvarDayField
        End Get
    End Property

    Public Function DateFormatString() As String
        Return mvarLocalDateFormat
    End Function

    Public Function DateSeparator() As String
        Return mvarDateSeparator
    End Function

    Public Sub SetupLocale()
        If Initialised = False Then
            Try
                DetectDMYFields()
                ' Reads the UI culture's currency decimal separator: a period gives False, and any
                ' other separator, such as a comma, gives True.
                If CultureInfo.CurrentUICulture.NumberFormat.CurrencyDecimalSeparator = "." Then
                    CommaThousandSeparator = False
                Else
                    CommaThousandSeparator = True
                End If
                mvarFullEnglishMonthNames(1) = "January"
                mvarFullEnglishMonthNames(2) = "February"
                mvarFullEnglishMonthNames(3) = "March"
                mvarFullEnglishMonthNames(4) = "April"
                mvarFullEnglishMonthNames(5) = "May"
                mvarFullEnglishMonthNames(6) = "June"
                mvarFullEnglishMonthNames(7) = "July"
                mvarFullEnglishMonthNames(8) = "August"
                mvarFullEnglishMonthNames(9) = "September"
                mvarFullEnglishMonthNames(10) = "October"
                mvarFullEnglishMonthNames(11) = "November"
                mvarFullEnglishMonthNames(12) = "December"

                mvarEnglishMonthNames(1) = "JAN"
                mvarEnglishMonthNames(2) = "FEB"
                mvarEnglishMonthNames(3) = "MAR"
                mvarEnglishMonthNames(4) = "APR"
                mvarEnglishMonthNames(5) = "MAY"
                mvarEnglishMonthNames(6) = "JUN"
                mvarEnglishMonthNames(7) = "JUL"
                mvarEnglishMonthNames(8) = "AUG"
                mvarEnglishMonthNames(9) = "SEP"
                mvarEnglishMonthNames(10) = "OCT"
                mvarEnglishMonthNames(11) = "NOV"
                mvarEnglishMonthNames(12) = "DEC"
                For i As Integer = 1 To 12
                    ' Any month whose local abbreviation, uppercased, differs from the English
                    ' table sets TranslateMonthNames, and nothing here resets it to False. The
                    ' year 2020 only supplies a valid date for each month.
                    mvarShortMonthNames(i) = CompatStd.Format(New Date(2020, i, 1), "MMM").ToUpper
                    If mvarShortMonthNames(i) <> mvarEnglishMonthNames(i) Then
                        TranslateMonthNames = True
                    End If
                Next
                ' Set last, so an exception anywhere above leaves the object uninitialised and the
                ' property getters retry.
                Initialised = True
            Catch ex As Exception
                LibLorbeto.Globals.modGlobals.cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Formats 25 December 2001 with the culture's default pattern and compares the 1-based
    ''' positions of the year, 12 and 25. Text starting 2001/12/25 puts the year at 1, the month at
    ''' 6 and the day at 9, giving year 1, month 2, day 3. Text starting 25/12/2001 gives day 1,
    ''' month 2, year 3, and 12/25/2001 gives month 1, day 2, year 3.
    ''' </summary>
    Private Sub DetectDMYFields()
        Try
            Dim DemoY As New Date(2001, 12, 25)
            Dim DTS As String = DemoY.ToString()
            Dim loc As Integer = CompatStd.Instr(DTS, "2001", CompatStd.CompareMethod.Text)
            ' Falls back to a two-digit year when the four-digit year is not found.
            If loc = 0 Then
                loc = CompatStd.Instr(DTS, "01", CompatStd.CompareMethod.Text)
            End If
            Dim locM As Integer = CompatStd.Instr(DTS, "12", CompatStd.CompareMethod.Text)
            Dim locD As Integer = CompatStd.Instr(DTS, "25", CompatStd.CompareMethod.Text)
            If loc = 1 Then
                mvarYearField = 1
                If locM > loc And locD > locM Then
                    mvarMonthField = 2
                    mvarDayField = 3
                ElseIf locM < locD Then
                    mvarMonthField = 3
                    mvarDayField = 2
                End If
            Else
                mvarYearField = 3
                If locM > locD Then
                    mvarMonthField = 2
                    mvarDayField = 1
                Else
                    mvarMonthField = 1
                    mvarDayField = 2
                End If
            End If
        Catch ex As Exception
            LibLorbeto.Globals.modGlobals.cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
    End Sub

    Public Function LocalDateFormat() As String
        Return CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
    End Function

    ''' <summary>
    ''' Strings not recognised as dates, or that fail to convert, come back unchanged. Valid ones
    ''' are reformatted by CStr, which follows the current culture rather than the stored pattern.
    ''' </summary>
    Public Function ShortFormatDate(DateToFormat As String) As String
        Try
            If CompatStd.IsDate(DateToFormat) = False Then Return DateToFormat
            Return CStr(CDate(DateToFormat))
        Catch ex As Exception
            Return DateToFormat
        End Try
    End Function

    ''' <summary>
    ''' Format a date using the local format
    ''' </summary>
    ''' <param name="DateToFormat"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ShortFormatDate(DateToFormat As Date) As String
        Return CompatStd.Format(DateToFormat, mvarLocalDateFormat)
    End Function

    Public Function ShortFormatDate(DateToFormat As Double) As String
        ' Treats the number as an OLE Automation date, where 0 is 30 December 1899 and the
        ' fraction is the time of day.
        Return CompatStd.Format(Date.FromOADate(DateToFormat), mvarLocalDateFormat)
    End Function

    ''' <summary>
    ''' Convert strings such as $TODAY$ and $MONTH$ into actual todays date and month name
    ''' </summary>
    ''' <param name="ConvString"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConvertMyDateVar(ConvString As String) As String

        Try
            ' The aliases are rewritten first so that the later $DAY$ and $YEAR$ replacements
            ' expand them too.
            ConvString = CompatStd.Replace(ConvString, "$WEEKDAY$", "$DAY$", 1, -1, CompatStd.CompareMethod.Text)
            ConvString = CompatStd.Replace(ConvString, "$YYYY$", "$YEAR$", 1, -1, CompatStd.CompareMethod.Text)
            ' Every token matches in any case.
            ConvString = CompatStd.Replace(ConvString, "$DAY$", CompatStd.Format(Compat.CompatStd.Now, "ddd"), 1, -1, CompatStd.CompareMethod.Text)
            ConvString = CompatStd.Replace(ConvString, "$DATE$", CompatStd.Format(Compat.CompatStd.Now, "yyyyMMdd"), 1, -1, CompatStd.CompareMethod.Text)
            ConvString = CompatStd.Replace(ConvString, "$MMM$", CompatStd.Format(Compat.CompatStd.Now, "MMM"), 1, -1, CompatStd.CompareMethod.Text)
            ConvString = CompatStd.Replace(ConvString, "$DD$", CompatStd.Format(Compat.CompatStd.Now, "dd"), 1, -1, CompatStd.CompareMethod.Text)
            ConvString = CompatStd.Replace(ConvString, "$MM$", CompatStd.Format(Compat.CompatStd.Now, "MM"), 1, -1, CompatStd.CompareMethod.Text)
            ConvString = CompatStd.Replace(ConvString, "$MONTH$", CompatStd.Format(Compat.CompatStd.Now, "MMMM"), 1, -1, CompatStd.CompareMethod.Text)
            ConvString = CompatStd.Replace(ConvString, "$YY$", CompatStd.Format(Compat.CompatStd.Now, "yy"), 1, -1, CompatStd.CompareMethod.Text)
            ConvString = CompatStd.Replace(ConvString, "$YEAR$", CompatStd.Format(Compat.CompatStd.Now, "yyyy"), 1, -1, CompatStd.CompareMethod.Text)
            ConvString = CompatStd.Replace(ConvString, "$TODAY$", ShortFormatDate(Compat.CompatStd.Now), 1, -1, CompatStd.CompareMethod.Text)
            ConvString = CompatStd.Replace(ConvString, "$7DAYSAGO$", ShortFormatDate(DateMinus(Compat.CompatStd.Now, 7)), 1, -1, CompatStd.CompareMethod.Text)
            ' Times use periods and no leading zero on the hour, so 9:05:07 becomes 9.05.07 and
            ' $SHORTTIME$ gives 9.05.
            ConvString = CompatStd.Replace(ConvString, "$TIME$", CompatStd.Format(Compat.CompatStd.Now, "H.mm.ss"), 1, -1, CompatStd.CompareMethod.Text)
            ConvString = CompatStd.Replace(ConvString, "$SHORTTIME$", CompatStd.Format(Compat.CompatStd.Now, "H.mm"), 1, -1, CompatStd.CompareMethod.Text)
            ConvString = CompatStd.Replace(ConvString, "$HH$", CompatStd.Format(Compat.CompatStd.Now, "HH"), 1, -1, CompatStd.CompareMethod.Text)
            ' Makes the success path return an empty string rather than Nothing.
            If ConvString = Nothing Then ConvString = ""
            Return ConvString
        Catch ex As Exception
            LibLorbeto.Globals.modGlobals.cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
            ' Returns the text with whatever tokens were already replaced before the exception.
            Return ConvString
        End Try

    End Function

    ''' <summary>
    ''' A negative Days moves the date forward; DatePlus is the mirror image.
    ''' </summary>
    Public Function DateMinus(ADate As Date, Days As Integer) As Date
        Return ADate.AddDays(-Days)
    End Function

    Public Function DatePlus(ADate As Date, Days As Integer) As Date
        Return ADate.AddDays(Days)
    End Function
End Class
