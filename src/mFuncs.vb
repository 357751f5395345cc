''' <summary>
''' Converts between a count of tenths of a second and the text form hh:mm:ss,t, so the output of
''' tenths2String parses back to the same count through str2Tenths.
''' </summary>
Module mFuncs

	Function tenths2String(tenths As Long) As String
		' Each field is taken by flooring a division of the remainder, so 45296 gives 1 hour, 15
		' minutes, 29 seconds and 6 tenths.
		Dim hrs As Integer = Math.Floor(tenths / 36000)
		Dim mins As Integer = Math.Floor((tenths Mod 36000) / 600)
		Dim secs As Integer = Math.Floor((tenths Mod 600) / 10)
		Dim tenthSec As Integer = CInt(tenths Mod 10)

		Dim stTo_Print As String

		' Hours under ten get a leading zero, and hours of 100 or more print in full.
		If hrs > 9 Then
			stTo_Print = hrs.ToString & ":"
		Else
			stTo_Print = "0" & hrs.ToString & ":"
		End If

		If mins > 9 Then
			stTo_Print = stTo_Print & mins.ToString & ":"
		Else
			stTo_Print = stTo_Print & "0" & mins.ToString & ":"
		End If

		If secs > 9 Then
			stTo_Print = stTo_Print & secs.ToString & ","
		Else
			stTo_Print = stTo_Print & "0" & secs.ToString & ","
		End If

		stTo_Print = stTo_Print & tenthSec.ToString

		tenths2String = stTo_Print

	End Function

	''' <summary>
	''' Fields are hours, minutes, seconds and tenths, separated by colons or by the comma that
	''' tenths2String writes. Missing or blank fields count as 0, so "1:15:29:6" and "01:15:29,6"
	''' both give 45296.
	''' </summary>
	Function str2Tenths(ByVal time As String) As Long
		If time = "" Then
			Return 0L
		Else
			' A string with no separators leaves one field, read as hours.
			Dim sp = time.Split(":"c, ","c)
			Dim Hrs, Min, Sec, Cnt As Integer

			If sp(0) <> "" Then
				Hrs = CInt(sp(0))
			Else
				Hrs = 0
			End If

			If sp.Length > 1 Then
				If sp(1) <> "" Then
					Min = CInt(sp(1))
				Else
					Min = 0
				End If
			End If

			If sp.Length > 2 Then
				If sp(2) <> "" Then
					Sec = CInt(sp(2))
				Else
					Sec = 0
				End If
			End If

			If sp.Length > 3 Then
				If sp(3) <> "" Then
					Cnt = CInt(sp(3))
				Else
					Cnt = 0
				End If
			End If

			Return Hrs * 36000 + Min * 600 + Sec * 10 + Cnt
		End If
	End Function

End Module
