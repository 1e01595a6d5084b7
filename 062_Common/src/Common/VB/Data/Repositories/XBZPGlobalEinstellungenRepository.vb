' Saves and loads the single Letzte_Firma setting through the inherited EinstRepo, and honours
' PropertiesFilter both ways, where an empty filter means every property. Update stores the
' integer as text, and Get parses it back, keeping the loaded setting in OriginalEinstellungen.
' Both methods clear the ByRef error message first and report failures through it instead of
' throwing.
Namespace Common.VB.Data.Repositories
	''' <summary>
	''' Global settings stored under "XBZPGlobal". Only Letzte_Firma is handled.
	''' </summary>
	Public Class XBZPGlobalEinstellungenRepository
		Inherits EinstellungenRepositoryBase(Of Entities.XBZPGlobalEinstellungen)

		''' <summary>
		''' Set only by the constructor and exposed through the DA override.
		''' </summary>
		Private _DA As Classes.DataAccess

		Protected Overrides ReadOnly Property DA As Classes.DataAccess
			Get
				Return _DA
			End Get
		End Property

		Public Overrides ReadOnly Property DBName As String
			Get
				Return "XBZPGlobal"
			End Get
		End Property

		Sub New(pDA As Classes.DataAccess)
			_DA = pDA
		End Sub

		Public Overrides Sub Update(ByVal pEntity As Entities.XBZPGlobalEinstellungen,
									  ByVal pintBenuzterNr As Integer,
									  ByRef prefstrErrMsg As String)

			prefstrErrMsg = ""
			Try

				' An empty filter saves everything, so the value is skipped only when the filter
				' lists other properties alone.
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Letzte_Firma") Then
					' Passes ComputerUser as the third argument, where the per-user repository
					' passes String.Empty.
					EinstRepo.EinstellungSpeichern("Letzte_Firma", pEntity.Letzte_Firma.ToString,
												   ComputerUser, prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
				End If

			Catch ex As Exception
				' Any exception becomes a message, so callers must check prefstrErrMsg rather than
				' catch.
				prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
			End Try

		End Sub

		''' <summary>
		''' Unlike Update, which ignores pintBenuzterNr, this method passes it on to
		''' EinstellungLaden.
		''' </summary>
		Public Overrides Function [Get](ByVal pintBenuzterNr As Integer,
										ByRef prefstrErrMsg As String) As Entities.XBZPGlobalEinstellungen

			prefstrErrMsg = ""
			Dim lentEinstellungen As Entities.XBZPGlobalEinstellungen = Nothing
			Try

				Dim llstEinstellungen As List(Of Entities.Einstellung) = Nothing

				Dim pentLetzteFirma As Entities.Einstellung

				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Letzte_Firma") Then
					pentLetzteFirma = EinstRepo.EinstellungLaden(llstEinstellungen, "Letzte_Firma",
																	pintBenuzterNr,
																	prefstrErrMsg)
					' A load error also returns Nothing, so only the message tells it apart from a
					' missing setting.
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing

					If Not IsNothing(pentLetzteFirma) Then
						' The entity is created lazily, only once a stored setting exists.
						If IsNothing(lentEinstellungen) Then lentEinstellungen = New Entities.XBZPGlobalEinstellungen
						lentEinstellungen.OriginalEinstellungen.Add(pentLetzteFirma)
						' A non-numeric stored value gives 0.
						Integer.TryParse(pentLetzteFirma.Wert, lentEinstellungen.Letzte_Firma)
					End If
				End If

				' Nothing when Letzte_Firma is not stored or not requested.
				Return lentEinstellungen

			Catch ex As Exception
				prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
				Return Nothing
			End Try

		End Function

	End Class
End Namespace
