' Holds one Leistung record with its cost inputs and optional LohnKalk, MatKalk and FremdKalk
' rows, and derives a calculated unit price from them. EHPreisKalkuliert adds three separately
' computed parts, and each part is 0 when its calculation row is missing. Kurztext is made into a
' single trimmed line on assignment.
Namespace SuchMasken.Classes
	Public Class Leistung

		Public Property EAN_Nummer As String = ""
		Public Property Festpreis As Double
		Public Property Fremdgruppe As Integer
		Public Property FremdKalk As FremdKalk
		Public Property Fremdkosten As Double
		Public Property GeändertWann As Date?
		Public Property Lagerbestand As Double
		Public Property Lagerpreis As Double
		Public Property LeistNr As String = ""
		Public Property Lohngruppe As Integer
		Public Property LohnKalk As LohnKalk
		Public Property Lohnminuten As Double
		Public Property MatchCode As String = ""
		Public Property Materialgruppe As Integer
		Public Property MatKalk As MatKalk
		Public Property MatKosten As Double
		Public Property Mengeneinheit As String
		Public Property NettoEK As Double
		Public Property RecordNr As Integer
		Public Property Streckenpreis As Double
		Public Property Warengruppe As String = ""

		Public ReadOnly Property EHPreisKalkuliert As Double
			Get
				' Not rounded again here, because each part is already rounded to two decimals.
				Return Me.LohnWertKalkuliert + Me.MatWertKalkuliert + Me.FremdWertKalkuliert
			End Get
		End Property

		Public ReadOnly Property FremdWertKalkuliert As Double
			Get
				Dim dblWert As Double = 0
				If Not IsNothing(Me.FremdKalk) Then
					dblWert = Math.Round(Me.Fremdkosten, 2, MidpointRounding.AwayFromZero)
					' The overhead percentage is applied first and the profit goes on top of that
					' sum, each step rounded to cents: costs of 100 with 10 % overhead give 110,
					' and 5 % profit then adds 5.50 for 115.50.
					dblWert += Math.Round((dblWert / 100) * Me.FremdKalk.Gemeinkosten, 2, MidpointRounding.AwayFromZero)
					dblWert += Math.Round((dblWert / 100) * Me.FremdKalk.Gewinn, 2, MidpointRounding.AwayFromZero)
				End If

				Return dblWert
			End Get
		End Property

		Private _Kurztext As String = ""
		Public Property Kurztext As String
			Get
				Return _Kurztext
			End Get
			Set(ByVal value As String)
				Dim pstr As String = If(value, "")
				' CRLF and LF become CR first, so each line break turns into exactly one space:
				' "a" CRLF "b" gives "a b" rather than "a  b".
				_Kurztext = pstr.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Replace(vbCr, " ").Trim()
			End Set
		End Property

		Public ReadOnly Property LohnWertKalkuliert As Double
			Get
				Dim dblWert As Double = 0
				If Not IsNothing(Me.LohnKalk) Then
					' BezLohn is used unrounded, unlike MatKosten and Fremdkosten, and gets
					' overhead and profit before it is scaled.
					dblWert = Me.LohnKalk.BezLohn
					dblWert += Math.Round((dblWert / 100) * Me.LohnKalk.Gemeinkosten, 2, MidpointRounding.AwayFromZero)
					dblWert += Math.Round((dblWert / 100) * Me.LohnKalk.Gewinn, 2, MidpointRounding.AwayFromZero)
					' The marked-up value is divided by 60, multiplied by Lohnminuten and rounded:
					' 48.00 with 45 minutes gives 36.00.
					dblWert = Math.Round((dblWert / 60) * Me.Lohnminuten, 2, MidpointRounding.AwayFromZero)
				End If

				Return dblWert
			End Get
		End Property

		Public ReadOnly Property MatWertKalkuliert As Double
			Get
				Dim dblWert As Double = 0
				If Not IsNothing(Me.MatKalk) Then
					dblWert = Math.Round(Me.MatKosten, 2, MidpointRounding.AwayFromZero)
					' Same order and rounding as FremdWertKalkuliert: overhead first, then profit
					' on the increased value.
					dblWert += Math.Round((dblWert / 100) * Me.MatKalk.Gemeinkosten, 2, MidpointRounding.AwayFromZero)
					dblWert += Math.Round((dblWert / 100) * Me.MatKalk.Gewinn, 2, MidpointRounding.AwayFromZero)
				End If

				Return dblWert
			End Get
		End Property

	End Class
End Namespace
