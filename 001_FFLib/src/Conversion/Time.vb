' Converts date, time-of-day, time-difference and time-value fields between a hex-encoded "FF"
' form and a readable "GUI" text form, in both directions. Each public Convert function reads a
' direction flag from argument 0 and the value from argument 1, then hands the value to a private
' pair of encode and decode helpers. In the GUI-to-FF direction, argument 2 is returned whenever
' encoding fails. The matching Unit functions return the text layout that the GUI form uses. Date
' and time-of-day text follows the current culture's separators, so both directions must run under
' the same culture.
Option Explicit On
Imports System.Globalization
Imports IKS.DTM.PrivateFunctions


Namespace Conversion

''' <summary>
''' All members are Shared. The public functions share one argument-array signature, and the private
''' helpers turn any error into an empty string.
''' </summary>
<CLSCompliant(False)> _
Public Class Time
	' FFDate Conversion Functions
	Public Shared Function ConvertFFDate(ByVal a_args() As IFunctionArgument, _
			ByVal a_env As IAppEnvironment) As String

		' A nonzero flag decodes the FF hex in argument 1 to text. Zero encodes text to FF hex,
		' with argument 2 as the value used on failure.
		If a_args(0).IntValue <> 0 Then
			Try
				' The helper catches its own errors and returns "", which is passed on unchanged
				' here. This Catch runs only if reading the arguments throws.
				Dim s As String = GetGUI_DateTime( _
						a_args(1).Value)
				Return s
			Catch
				' The fallback is the minimum DateTime, midnight on day 1, month 1, year 1,
				' written in the date pattern. AddYears(0) leaves it unchanged.
				Dim tmp As DateTime = New DateTime()
				tmp = tmp.AddYears(0)
				Return tmp.ToString(GetFFDateFormat)
			End Try

		Else
			Try
				Dim s As String = GetFF_Date( _
					a_args(1).Value)
				' The helper signals a parse or range failure with "", so the caller-supplied
				' fallback replaces it.
				If s = "" Then
					Return a_args(2).Value
				Else
					Return s
				End If
			Catch e As Exception
				Return a_args(2).Value
			End Try

		End If

	End Function

	Public Shared Function GetFFDateUnit(ByVal a_args() As IFunctionArgument, _
			ByVal a_env As IAppEnvironment) As String

		Return GetFFDateFormat()

	End Function


	' Time of Day Conversion Functions
	Public Shared Function ConvertFFTimeOfDay( _
			ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String

		If a_args(0).IntValue <> 0 Then
			Try
				Dim s As String = GetGUI_TimeOfDay( _
						a_args(1).Value)
				Return s
			Catch
				Dim tmp As DateTime = New DateTime()
				' Adding 1983 years to 0001-01-01 gives 1984-01-01 00:00, the same reference date
				' GetGUI_TimeOfDay counts days from.
				tmp = tmp.AddYears(1983)
				Return tmp.ToString(GetFFTimeOfDayFormat)
			End Try

		Else
			Try
				Dim s As String = GetFF_TimeOfDay( _
						a_args(1).Value)
				If s = "" Then
					Return a_args(2).Value
				Else
					Return s
				End If
			Catch e As Exception
				Return a_args(2).Value
			End Try
		End If

	End Function

	Public Shared Function GetFFTimeOfDayUnit( _
			ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String

		Return GetFFTimeOfDayFormat()

	End Function

	'TimeDifference Conversion Functions
	Public Shared Function ConvertFFTimeDifference( _
			ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
		If a_args(0).IntValue <> 0 Then
			Try
				Dim s As String = GetGUI_TimeDifference( _
						a_args(1).Value)
				Return s
			Catch
				' The fallback is a fixed all-zero string in the days#ms shape.
				Return "0000#00000000"
			End Try

		Else
			Try
				Dim s As String = GetFF_TimeDifference( _
						a_args(1).Value)
				If s = "" Then
					Return a_args(2).Value
				Else
					Return s
				End If
			Catch e As Exception
				Return a_args(2).Value
			End Try

		End If

	End Function
	Public Shared Function GetFFTimeDifferenceUnit( _
			ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
		' Names the text layout that GetFF_TimeDifference parses: a day count, then '#', then a
		' millisecond count.
		Return "days#ms"
	End Function

	' TimeValue Conversion Functions
	Public Shared Function ConvertFFTimeValue( _
			ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
		If a_args(0).IntValue <> 0 Then
			Try
				Dim s As String = GetGUI_TimeValue( _
						a_args(1).Value)
				Return s
			Catch
				Return "0"
			End Try

		Else
			Try
				Dim s As String = GetFF_TimeValue( _
						a_args(1).Value)
				If s = "" Then
					Return a_args(2).Value
				Else
					Return s
				End If
			Catch e As Exception
				Return a_args(2).Value
			End Try

		End If
	End Function
	Public Shared Function GetFFTimeValueUnit( _
			ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
		' Only a label. The value itself passes through as the decimal form of the hex field.
		Return "1/32 ms"
	End Function


	' Convert a FF-Date to GUI-format
	Private Shared Function GetGUI_DateTime(ByVal a_FFDate As String) _
			As String
		' Current-culture separators keep the output in the GetFFDateFormat pattern, so GetFF_Date
		' can read it back under the same culture.
		Dim l_DateSep As String = _
			CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
		Dim l_TimeSep As String = _
			CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator
		Dim l_Result As String
		Dim l_Fraction, l_Month, l_Day, l_Year As String
		Dim l_Hour, l_Minute, l_Second As String
		Dim l_Int As Integer

		Try
			' The 16-bit field at offset 0 holds seconds*1000+milliseconds. For example, 9250
			' gives fraction 250 and second 9. The two padding steps widen 5 to "005".
			l_Int = Integer.Parse(CHexHelper.HexTo_U16(a_FFDate, 0)) Mod 1000
			l_Fraction = l_Int.ToString
			If l_Fraction.Length < 3 Then l_Fraction = "0" + l_Fraction
			If l_Fraction.Length < 3 Then l_Fraction = "0" + l_Fraction

			l_Int = Integer.Parse(CHexHelper.HexTo_U16(a_FFDate, 0)) \ 1000
			l_Second = l_Int.ToString
			If l_Second.Length < 2 Then l_Second = "0" + l_Second

			' Each later byte starts two hex characters further on. Each mask keeps only the value
			' bits: 6 for minute and month, 5 for hour and day, 7 for year.
			l_Int = CHexHelper.HexToByte(a_FFDate, 4) And &H3F
			l_Minute = l_Int.ToString
			If l_Minute.Length < 2 Then l_Minute = "0" + l_Minute

			l_Int = CHexHelper.HexToByte(a_FFDate, 6) And &H1F
			l_Hour = l_Int.ToString
			If l_Hour.Length < 2 Then l_Hour = "0" + l_Hour

			l_Int = CHexHelper.HexToByte(a_FFDate, 8) And &H1F
			l_Day = l_Int.ToString
			If l_Day.Length < 2 Then l_Day = "0" + l_Day

			l_Int = CHexHelper.HexToByte(a_FFDate, 10) And &H3F
			l_Month = l_Int.ToString
			If l_Month.Length < 2 Then l_Month = "0" + l_Month

			l_Int = CHexHelper.HexToByte(a_FFDate, 12) And &H7F
			l_Year = l_Int.ToString
			If l_Year.Length < 2 Then l_Year = "0" + l_Year

			' With '/' and ':' as separators this gives, for example, "05/03/24 13:07:09.250".
			l_Result = l_Day & l_DateSep & l_Month & l_DateSep & l_Year & _
					" " & l_Hour & l_TimeSep & l_Minute & l_TimeSep & _
					l_Second & "." & l_Fraction
			Return l_Result
		Catch
			Return ""
		End Try
	End Function

	Private Shared Function GetFFDateFormat() As String
		Dim l_DateSep As String = _
			CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
		Dim l_TimeSep As String = _
			CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator

		' The two-digit year and three-digit fraction match the fields that GetGUI_DateTime
		' writes.
		Return "dd" & l_DateSep & "MM" & l_DateSep & "yy HH" & l_TimeSep & _
				"mm" & l_TimeSep & "ss.fff"

	End Function

	' Convert a GUI-Date to FF-format
	Private Shared Function GetFF_Date(ByVal a_GUIDate As String) As String
		Dim l_DateSep As String = _
			CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
		Dim l_TimeSep As String = _
			CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator
		Dim l_DatePart As String
		Dim l_TimePart As String
		Dim l_Array() As String
		Dim l_Int As Integer
		Dim l_Day, l_Month, l_Year, l_Hour, l_Minute As String
		Dim l_Fraction, l_Result As String

		Try
			' Once spaces are removed, the first 8 characters are "dd/MM/yy" when the separator is
			' a single character.
			a_GUIDate = a_GUIDate.Replace(" ", "")
			l_DatePart = a_GUIDate.Substring(0, 8)
			' Removing the date text leaves "HH:mm:ss.fff".
			l_TimePart = a_GUIDate.Replace(l_DatePart, "")

			' CChar keeps only the first character of the culture separator.
			l_Array = l_DatePart.Split(CChar(l_DateSep))
			l_Int = Integer.Parse(l_Array(0))
			' An out-of-range part returns "", so the caller uses its fallback. Hour and minute
			' are checked only against their upper bound.
			If l_Int < 1 Or l_Int > 31 Then Return ""
			l_Day = CHexHelper.GetHexFromLong(l_Int, 2, True)

			l_Int = Integer.Parse(l_Array(1))
			If l_Int < 1 Or l_Int > 12 Then Return ""
			l_Month = CHexHelper.GetHexFromLong(l_Int, 2, True)

			l_Int = Integer.Parse(l_Array(2))
			If l_Int > 99 Then Return ""
			l_Year = CHexHelper.GetHexFromLong(l_Int, 2, True)

			l_Array = l_TimePart.Split(CChar(l_TimeSep))
			l_Int = Integer.Parse(l_Array(0))
			If l_Int > 23 Then Return ""
			l_Hour = CHexHelper.GetHexFromLong(l_Int, 2, True)

			l_Int = Integer.Parse(l_Array(1))
			If l_Int > 59 Then Return ""
			l_Minute = CHexHelper.GetHexFromLong(l_Int, 2, True)

			' The digits after the dot are read as a whole number of milliseconds, so "09.250"
			' gives 9250. &HEA5F is 59999, which is 59.999 s.
			l_Array = l_Array(2).Split(CChar("."))

			l_Int = Integer.Parse(l_Array(0)) * 1000 + _
					Integer.Parse(l_Array(1))
			If l_Int > &HEA5F Then Return ""
			l_Fraction = CHexHelper.GetHexFromLong(l_Int, 4, True)

			' The order is fraction (4 hex) plus minute, hour, day, month and year (2 each), 14
			' characters in all. These match offsets 0, 4, 6, 8, 10 and 12 in GetGUI_DateTime.
			l_Result = l_Fraction + l_Minute + l_Hour + _
						l_Day + l_Month + l_Year
			Return l_Result
		Catch
			Return ""
		End Try
	End Function

	' Convert a FF-TimeOfDay to GUI-format
	Private Shared Function GetGUI_TimeOfDay(ByVal a_TiOfDay As String) _
			As String
		' get reference for beyond
		Dim l_timeDateRef As DateTime = New DateTime()
		Dim l_TmpDays As Integer
		Dim l_TmpTime As Long
		Try
			l_timeDateRef = l_timeDateRef.AddYears(1983)
			' The first 8 hex characters are milliseconds, and the 4 at offset 8 are days since
			' 1984-01-01. For example, days 1 and ms 3600000 give "02/01/1984 01:00:00.000".
			l_TmpTime = Long.Parse(CHexHelper.HexTo_U32(a_TiOfDay, 0))
			l_TmpDays = Integer.Parse(CHexHelper.HexTo_U16(a_TiOfDay, 8))
			l_timeDateRef = l_timeDateRef.AddDays(l_TmpDays)
			l_timeDateRef = l_timeDateRef.AddMilliseconds(l_TmpTime)
			Return l_timeDateRef.ToString(GetFFTimeOfDayFormat)
		Catch
			Return ""
		End Try
	End Function

	Private Shared Function GetFFTimeOfDayFormat() As String
		Dim l_DateSep As String = _
		CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
		Dim l_TimeSep As String = _
		CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator
		' A four-digit year is used because the 16-bit day count reaches 65535 days, about 179
		' years. GetFF_TimeOfDay parses with this same pattern.
		Return "dd" & l_DateSep & "MM" & l_DateSep & "yyyy HH" & l_TimeSep & _
				"mm" & l_TimeSep & "ss.fff"
	End Function
	' Convert a GUI-TimeOfDay to FF-format
	Private Shared Function GetFF_TimeOfDay(ByVal a_GUITiOfDay As String) _
			As String
		' dates
		Dim l_timeDate As DateTime = New DateTime()
		Dim l_timeDateRef As DateTime = New DateTime()
		Dim l_provider As IFormatProvider = Nothing
		Dim l_TmpDays As Integer
		Dim l_TmpTime As Long
		Dim l_Result As String
		' parse source
		' create reference
		' set reference time, change l_timeDate to to refereance date
		' and time
		Try
			l_timeDateRef = l_timeDateRef.AddYears(1983)
			' A Nothing provider means the current culture, matching the separators in the
			' pattern. A mismatched string throws and yields "".
			l_timeDate = DateTime.ParseExact(a_GUITiOfDay, _
					GetFFTimeOfDayFormat, l_provider)
			' Whole days and the remainder are taken from the span since 1984-01-01. For example,
			' 02/01/1984 01:00:00.000 gives days 1 and ms 3600000.
			Dim time As TimeSpan = l_timeDate.Subtract(l_timeDateRef)
			l_TmpDays = time.Days
			l_TmpTime = ((time.Hours * 3600 + time.Minutes * 60 + _
					time.Seconds) * 1000 + time.Milliseconds)
			' This is the same layout GetGUI_TimeOfDay reads: 8 hex digits of milliseconds, then 4
			' of days.
			l_Result = CHexHelper.GetHexFromLong(l_TmpTime, 8, True) & _
						CHexHelper.GetHexFromLong(l_TmpDays, 4, True)
			Return l_Result
		Catch
			Return ""
		End Try
	End Function

	' Convert a GUI-TimeDifference to FF-format
	Private Shared Function GetFF_TimeDifference(ByVal a_GUITimeDiff As String) _
			As String
		Dim l_SplittedString() As String
		Dim l_TmpDays As Integer
		Dim l_TmpTime As Long
		Try
			l_SplittedString = a_GUITimeDiff.Split(CChar("#"))
			l_TmpDays = Integer.Parse(l_SplittedString(0))
			l_TmpTime = Long.Parse(l_SplittedString(1))
			' The bounds keep days within 4 hex digits (0..65535) and milliseconds below 2^28.
			If l_TmpDays >= 65536 Or l_TmpDays < 0 Then Return ""
			If l_TmpTime >= 268435456L Or l_TmpTime < 0 Then Return ""
			' Milliseconds come first, then days, as in the time-of-day form. For example, "2#500"
			' gives ms 500 in 8 digits followed by days 2 in 4.
			Return CHexHelper.GetHexFromLong(l_TmpTime, 8, True) & _
						CHexHelper.GetHexFromLong(l_TmpDays, 4, True)
		Catch
			Return ""
		End Try
	End Function

	' Convert a FF-TimeDifference to GUI-format
	Private Shared Function GetGUI_TimeDifference(ByVal a_TiDiff As String) _
			As String
		Dim l_TmpDays As Integer
		Dim l_TmpTime As Long
		Try
			l_TmpTime = Long.Parse(CHexHelper.HexTo_U32(a_TiDiff, 0))
			l_TmpDays = Integer.Parse(CHexHelper.HexTo_U16(a_TiDiff, 8))
			' This is the reverse of GetFF_TimeDifference. For example, days 2 and ms 500 give
			' "2#500".
			Return l_TmpDays.ToString & "#" & l_TmpTime.ToString
		Catch
			Return ""
		End Try
	End Function

	' Convert a FF-TimeValue to GUI-format
	Friend Shared Function GetGUI_TimeValue(ByVal a_TimeValue As String) _
			As String
		Try
			' The whole hex string is read as one number and returned as decimal text.
			Return CHexHelper.GetLongFromHex(a_TimeValue, True).ToString
		Catch
			Return ""
		End Try
	End Function

	' Convert a GUI-TimeValue to FF-format
	Friend Shared Function GetFF_TimeValue(ByVal a_GUITimeValue As String) _
			As String
		Try
			' 16 hex characters cover 64 bits, so any Long fits. Non-numeric text throws and
			' yields "".
			Return CHexHelper.GetHexFromLong(Long.Parse(a_GUITimeValue), 16, True)
		Catch
			Return ""
		End Try
	End Function

End Class

End Namespace
