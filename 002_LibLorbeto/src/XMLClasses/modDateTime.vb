' Formats dates and times in the sortable pattern yyyy-MM-dd HH:mm:ss, with the trailing Z of the
' "u" format removed, then trims the result to its date or time part; it also reads separator
' settings from the current UI culture.
#Region "Imports"
Imports System.Globalization
#End Region

Namespace XMLClasses
	Public Module modDateTime
#Region "Date/Time Functions"
		Public Function DateToString(ByVal dDate As Date) As String
			Dim sStr As String
			sStr = dDate.ToString("u")
			sStr = sStr.Replace("Z", "")
			Try
				' A time of exactly midnight is treated as date-only and cut to yyyy-MM-dd.
				If dDate.TimeOfDay.Ticks = 0 Then
					sStr = sStr.Remove(10)
				End If
			Catch ex As Exception

			End Try
			Return sStr
		End Function
		Public Function DateToStringNoTime(ByVal dDate As DateTime) As String
			Dim s As String
			s = dDate.ToString("u")
			s = s.Replace("Z", "")
			' Keeps the first ten characters, yyyy-MM-dd, whatever the time.
			Return s.Remove(10)
		End Function
		Public Function DateToStringWithTime(ByVal dDate As DateTime) As String
			Dim s As String
			s = dDate.ToString("u")
			s = s.Replace("Z", "")
			Return s
		End Function

		Public Function TimeToString(ByVal dDate As DateTime) As String
			Dim s As String
			s = dDate.ToString("u")
			s = s.Replace("Z", "")
			' Skips the date and the space after it, leaving HH:mm:ss.
			Return s.Substring(11)
		End Function
		Public Function CommaThousandSeparator() As Boolean
			' Returns True whenever the currency decimal separator is anything other than a
			' period.
			If CultureInfo.CurrentUICulture.NumberFormat.CurrencyDecimalSeparator = "." Then
				Return False
			Else
				Return True
			End If
		End Function
		Public Function DecimalSeparator() As String
			Return CultureInfo.CurrentUICulture.NumberFormat.NumberDecimalSeparator
		End Function
#End Region
	End Module
End Namespace
