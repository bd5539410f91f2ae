''' <summary>
''' Formats elapsed time as text and centres one control over another.
''' </summary>
Module Util

	Public Function FormatTimeSpan(ByVal span As TimeSpan) As String
		' Hours are not capped at 24: 26 h 5 min 9 s gives "26:05:09", and 125 s gives "02:05".
		If span.TotalHours >= 1 Then
			Return CLng(Math.Floor(span.TotalHours)).ToString() & span.ToString("\:mm\:ss")
		Else
			Return span.ToString("mm\:ss")
		End If
	End Function

	Public Sub CenterControl(toCenter As Control, relativeTo As Control)
		toCenter.Left = CInt(relativeTo.Left + (relativeTo.Width - toCenter.Width) / 2)
		toCenter.Top = CInt(relativeTo.Top + (relativeTo.Height - toCenter.Height) / 2)
	End Sub

End Module
