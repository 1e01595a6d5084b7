' Holds one employee's address, contact and employment-date data, and works out from the entry and
' exit dates whether the employee is employed or has left on a given day.
Namespace SuchMasken.Classes
	Public Class Mitarbeiter

#Region "Private Fields"

		Private _NotizenAdresse As String = ""

#End Region 'Private Fields

#Region "Public Properties"

		Public Property DatumAustritt As Date?
		Public Property DatumEintritt As Date?
		Public Property Mobil1 As String = ""
		Public Property Mobil2 As String = ""
		Public Property Name1 As String = ""
		Public Property Name2 As String = ""
		Public Property Name3 As String = ""
		Public Property Name4 As String = ""
		Public Property NKZ As String = ""
		Public Property Nummer As String = ""
		Public Property Ort As String = ""
		Public Property PLZ1 As String = ""
		Public Property Postfach As String = ""
		Public Property RecordNr As Integer
		Public Property Straße As String = ""
		Public Property Telefon1 As String = ""
		Public Property Telefon2 As String = ""

		Public Property NotizenAdresse As String
			Get
				Return _NotizenAdresse
			End Get
			Set(value As String)
				' Nothing becomes an empty string, and CRLF and LF both become a single CR before
				' outer CRs are trimmed, so "a\r\nb\n" is stored as "a\rb".
				_NotizenAdresse = If(value, "").Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Trim(ControlChars.Cr)
			End Set
		End Property

#End Region 'Public Properties

#Region "Public Methods"

		''' <summary>
		''' Both bounds are inclusive and a missing date leaves that side open, so an employee whose
		''' exit date equals pdatToday still counts as employed.
		''' </summary>
		Public Function GetIstEingestellt(pdatToday As Date) As Boolean
			Return (Not DatumEintritt.HasValue OrElse DatumEintritt.Value <= pdatToday) AndAlso
				(Not DatumAustritt.HasValue OrElse DatumAustritt.Value >= pdatToday)
		End Function

		Public Function GetIstAusgetreten(pdatToday As Date) As Boolean
			' The comparison is strict, so on the exit day itself this is False; with no exit date
			' it is always False.
			Return DatumAustritt.HasValue AndAlso DatumAustritt.Value < pdatToday
		End Function

#End Region 'Public Methods

	End Class

End Namespace
