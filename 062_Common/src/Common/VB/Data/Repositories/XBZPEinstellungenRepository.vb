' Maps the properties of an XBZPEinstellungen entity onto individually named settings entries read
' and written through EinstRepo. Update turns each property into a string and saves it, and Get
' loads each entry and parses it back into the matching property. Both methods honor
' PropertiesFilter in the same way: an empty filter means every property, otherwise only the
' listed names. Errors travel through the ByRef message, and the first non-empty message stops all
' further work. The BauleiterFarben dictionary is stored as one string of key=value pairs joined
' by "|", which Get splits apart again.
Namespace Common.VB.Data.Repositories
	Public Class XBZPEinstellungenRepository
		Inherits EinstellungenRepositoryBase(Of Entities.XBZPEinstellungen)

		''' <summary>
		''' Assigned only in the constructor and handed out through the DA override.
		''' </summary>
		Private _DA As Classes.DataAccess

		Protected Overrides ReadOnly Property DA As Classes.DataAccess
			Get
				Return _DA
			End Get
		End Property

		''' <summary>
		''' Fixed name this repository reports through the overridable DBName property.
		''' </summary>
		Public Overrides ReadOnly Property DBName As String
			Get
				Return "XBZP"
			End Get
		End Property

		''' <summary>
		''' Stores the given data access object without checking it, so Nothing is kept as is.
		''' </summary>
		Sub New(pDA As Classes.DataAccess)
			_DA = pDA
		End Sub


		''' <summary>
		''' Writes each selected property as its own named setting, in a fixed order, through
		''' EinstRepo.EinstellungSpeichern. On success prefstrErrMsg is empty. Otherwise it holds
		''' the first error.
		''' </summary>
		Public Overrides Sub Update(ByVal pEntity As Entities.XBZPEinstellungen,
									  ByVal pintBenuzterNr As Integer,
									  ByRef prefstrErrMsg As String)

			' Cleared first so that a message left over from the caller is not taken as a failure
			' of the first save.
			prefstrErrMsg = ""
			Try

				' The same test guards every block: with no filter everything is saved, and
				' otherwise only the properties whose names appear in the filter.
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnsichtDefault") Then
					EinstRepo.EinstellungSpeichern("AnsichtDefault", pEntity.AnsichtDefault, String.Empty,
												   prefstrErrMsg)
					' Stops at the first failure. Settings saved before it stay saved and later
					' ones are not written.
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
				End If

				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnsichtKolonnenplanungSuchbegriff") Then
					EinstRepo.EinstellungSpeichern("AnsichtKolonnenplanungSuchbegriff",
												   pEntity.AnsichtKolonnenplanungSuchbegriff.ToString, String.Empty,
												   prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
				End If

				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnsichtStandardKolonne") Then
					EinstRepo.EinstellungSpeichern("AnsichtStandardKolonne",
												   pEntity.AnsichtStandardKolonne.ToString, String.Empty,
												   prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
				End If

				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnsichtStandardRechnung") Then
					' Booleans are written with ToString, giving "True" or "False", which
					' Boolean.TryParse in Get reads back.
					EinstRepo.EinstellungSpeichern("AnsichtStandardRechnung",
												   pEntity.AnsichtStandardRechnung.ToString, String.Empty,
												   prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
				End If

				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AuslastungWert1") Then
					' Integers are stored as their ToString text, for example 80 becomes "80", and
					' Get restores them with Integer.TryParse.
					EinstRepo.EinstellungSpeichern("AuslastungWert1", pEntity.AuslastungWert1.ToString,
												   String.Empty, prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
				End If

				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AuslastungWert2") Then
					EinstRepo.EinstellungSpeichern("AuslastungWert2", pEntity.AuslastungWert2.ToString,
												   String.Empty, prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
				End If

				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AuslastungWert3") Then
					EinstRepo.EinstellungSpeichern("AuslastungWert3", pEntity.AuslastungWert3.ToString,
												   String.Empty, prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
				End If

				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BauleiterFarben") Then

					' Builds the stored form of the dictionary. Keys and values must not contain
					' "=" or "|", because Get splits on exactly these characters.
					Dim lstrWert As String = ""

					For Each lkvp As KeyValuePair(Of String, String) In pEntity.BauleiterFarben
						' Every pair adds a trailing separator. For example, {A=Red, B=Blue}
						' builds "A=Red|B=Blue|".
						lstrWert = lstrWert & lkvp.Key & "=" & lkvp.Value & "|"
					Next

					' Removes the trailing separator, so the example becomes "A=Red|B=Blue". An
					' empty dictionary is saved as an empty string.
					lstrWert = lstrWert.TrimEnd("|"c)

					EinstRepo.EinstellungSpeichern("BauleiterFarben", lstrWert, String.Empty, prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
				End If

				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MitarbeiterAnzahlDefault") Then
					EinstRepo.EinstellungSpeichern("MitarbeiterAnzahlDefault",
												   pEntity.MitarbeiterAnzahlDefault.ToString,
												   String.Empty, prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
				End If

				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SamstagArbeit") Then
					EinstRepo.EinstellungSpeichern("SamstagArbeit", pEntity.SamstagArbeit.ToString,
												   String.Empty, prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
				End If

				' Saved as ToString text and read back in Get with Integer.TryParse.
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GerüstStichtagPrüfung") Then
					EinstRepo.EinstellungSpeichern("GerüstStichtagPrüfung",
												   pEntity.GerüstStichtagPrüfung.ToString, String.Empty,
												   prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
				End If

				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GerüstVerlängern") Then
					EinstRepo.EinstellungSpeichern("GerüstVerlängern",
												   pEntity.GerüstVerlängern.ToString,
												   String.Empty, prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
				End If


			Catch ex As Exception
				' Any exception becomes the error message. Settings already written before it are
				' not undone.
				prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
			End Try

		End Sub

		''' <summary>
		''' Loads each selected setting for the given user number and builds an entity from the
		''' entries that exist. It returns Nothing on error, with prefstrErrMsg set, and also when
		''' no selected setting was found, with prefstrErrMsg empty.
		''' </summary>
		Public Overrides Function [Get](ByVal pintBenuzterNr As Integer,
										ByRef prefstrErrMsg As String) As Entities.XBZPEinstellungen

			prefstrErrMsg = ""
			' Stays Nothing until the first entry is found, which lets callers tell that no
			' settings exist at all.
			Dim lentEinstellungen As Entities.XBZPEinstellungen = Nothing
			Try

				' The same list variable is passed to every EinstellungLaden call below.
				Dim llstEinstellungen As List(Of Entities.Einstellung) = Nothing

				Dim pentAnsichtDefault As Entities.Einstellung
				Dim pentAnsichtKolonnenplanungSuchbegriff As Entities.Einstellung
				Dim pentAnsichtStandardKolonne As Entities.Einstellung
				Dim pentAnsichtStandardRechnung As Entities.Einstellung
				Dim pentAuslastungWert1 As Entities.Einstellung
				Dim pentAuslastungWert2 As Entities.Einstellung
				Dim pentAuslastungWert3 As Entities.Einstellung
				Dim pentBauleiterFarben As Entities.Einstellung
				Dim pentMitarbeiterAnzahlDefault As Entities.Einstellung
				Dim pentSamstagArbeit As Entities.Einstellung
				Dim pentGerüstStichtagPrüfung As Entities.Einstellung
				Dim pentGerüstVerlängern As Entities.Einstellung

				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnsichtDefault") Then
					pentAnsichtDefault = EinstRepo.EinstellungLaden(llstEinstellungen, "AnsichtDefault", pintBenuzterNr,
																	prefstrErrMsg)
					' On a load error the whole result is dropped, even if earlier settings loaded
					' successfully.
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing

					If Not IsNothing(pentAnsichtDefault) Then
						' Created lazily the first time any entry exists. Properties whose entries
						' are missing keep the defaults of a new entity.
						If IsNothing(lentEinstellungen) Then lentEinstellungen = New Entities.XBZPEinstellungen
						' The raw loaded entries are kept alongside the parsed values.
						lentEinstellungen.OriginalEinstellungen.Add(pentAnsichtDefault)
						lentEinstellungen.AnsichtDefault = pentAnsichtDefault.Wert
					End If
				End If

				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnsichtKolonnenplanungSuchbegriff") Then
					pentAnsichtKolonnenplanungSuchbegriff = EinstRepo.EinstellungLaden(llstEinstellungen,
																					   "AnsichtKolonnenplanungSuchbegriff",
																					   pintBenuzterNr, prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing

					If Not IsNothing(pentAnsichtKolonnenplanungSuchbegriff) Then
						If IsNothing(lentEinstellungen) Then lentEinstellungen = New Entities.XBZPEinstellungen
						lentEinstellungen.OriginalEinstellungen.Add(pentAnsichtKolonnenplanungSuchbegriff)
						' Passing a property ByRef makes VB copy the result back even when parsing
						' fails. A stored "yes" therefore sets the property to False, not to its
						' default.
						Boolean.TryParse(pentAnsichtKolonnenplanungSuchbegriff.Wert,
										 lentEinstellungen.AnsichtKolonnenplanungSuchbegriff)
					End If
				End If


				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnsichtStandardKolonne") Then
					pentAnsichtStandardKolonne = EinstRepo.EinstellungLaden(llstEinstellungen,
																			"AnsichtStandardKolonne",
																			pintBenuzterNr, prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing

					If Not IsNothing(pentAnsichtStandardKolonne) Then
						If IsNothing(lentEinstellungen) Then lentEinstellungen = New Entities.XBZPEinstellungen
						lentEinstellungen.OriginalEinstellungen.Add(pentAnsichtStandardKolonne)
						Boolean.TryParse(pentAnsichtStandardKolonne.Wert, lentEinstellungen.AnsichtStandardKolonne)
					End If
				End If

				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnsichtStandardRechnung") Then
					pentAnsichtStandardRechnung = EinstRepo.EinstellungLaden(llstEinstellungen,
																			 "AnsichtStandardRechnung",
																			 pintBenuzterNr, prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing

					If Not IsNothing(pentAnsichtStandardRechnung) Then
						If IsNothing(lentEinstellungen) Then lentEinstellungen = New Entities.XBZPEinstellungen
						lentEinstellungen.OriginalEinstellungen.Add(pentAnsichtStandardRechnung)
						Boolean.TryParse(pentAnsichtStandardRechnung.Wert,
										 lentEinstellungen.AnsichtStandardRechnung)
					End If
				End If

				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AuslastungWert1") Then
					pentAuslastungWert1 = EinstRepo.EinstellungLaden(llstEinstellungen, "AuslastungWert1",
																	 pintBenuzterNr, prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing

					If Not IsNothing(pentAuslastungWert1) Then
						If IsNothing(lentEinstellungen) Then lentEinstellungen = New Entities.XBZPEinstellungen
						lentEinstellungen.OriginalEinstellungen.Add(pentAuslastungWert1)
						' A text that does not parse, such as "abc", sets the property to 0,
						' because the failed TryParse result is still copied back.
						Integer.TryParse(pentAuslastungWert1.Wert, lentEinstellungen.AuslastungWert1)
					End If
				End If

				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AuslastungWert2") Then
					pentAuslastungWert2 = EinstRepo.EinstellungLaden(llstEinstellungen, "AuslastungWert2",
																	 pintBenuzterNr, prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing

					If Not IsNothing(pentAuslastungWert2) Then
						If IsNothing(lentEinstellungen) Then lentEinstellungen = New Entities.XBZPEinstellungen
						lentEinstellungen.OriginalEinstellungen.Add(pentAuslastungWert2)
						Integer.TryParse(pentAuslastungWert2.Wert, lentEinstellungen.AuslastungWert2)
					End If
				End If

				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AuslastungWert3") Then
					pentAuslastungWert3 = EinstRepo.EinstellungLaden(llstEinstellungen, "AuslastungWert3",
																	 pintBenuzterNr, prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing

					If Not IsNothing(pentAuslastungWert3) Then
						If IsNothing(lentEinstellungen) Then lentEinstellungen = New Entities.XBZPEinstellungen
						lentEinstellungen.OriginalEinstellungen.Add(pentAuslastungWert3)
						Integer.TryParse(pentAuslastungWert3.Wert, lentEinstellungen.AuslastungWert3)
					End If
				End If

				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BauleiterFarben") Then
					pentBauleiterFarben = EinstRepo.EinstellungLaden(llstEinstellungen, "BauleiterFarben",
																	 pintBenuzterNr, prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing

					If Not IsNothing(pentBauleiterFarben) Then

						If IsNothing(lentEinstellungen) Then lentEinstellungen = New Entities.XBZPEinstellungen
						lentEinstellungen.OriginalEinstellungen.Add(pentBauleiterFarben)

						' Cleared so that the dictionary holds only the stored pairs, not any
						' entries a new entity might start with.
						lentEinstellungen.BauleiterFarben.Clear()

						' An empty stored value means an empty dictionary. Splitting "" would give
						' one element with no "=", and index 1 would be out of range.
						If Not String.IsNullOrEmpty(pentBauleiterFarben.Wert) Then

							' For "A=Red|B=Blue" this yields "A=Red" and "B=Blue", which become
							' the keys A and B with the values Red and Blue.
							For Each lstrFarbEinstellung As String In pentBauleiterFarben.Wert.Split("|"c)
								Dim lstrTeilen() As String = lstrFarbEinstellung.Split("="c)
								' Indexer assignment lets a repeated key overwrite the earlier
								' value. A part without "=" throws here and ends up in the Catch
								' below. With several "=" signs, only the text between the first
								' and second is kept as the value.
								lentEinstellungen.BauleiterFarben(lstrTeilen(0)) = lstrTeilen(1)
							Next

						End If

					End If
				End If

				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MitarbeiterAnzahlDefault") Then
					pentMitarbeiterAnzahlDefault = EinstRepo.EinstellungLaden(llstEinstellungen,
																			  "MitarbeiterAnzahlDefault",
																			  pintBenuzterNr, prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing

					If Not IsNothing(pentMitarbeiterAnzahlDefault) Then
						If IsNothing(lentEinstellungen) Then lentEinstellungen = New Entities.XBZPEinstellungen
						lentEinstellungen.OriginalEinstellungen.Add(pentMitarbeiterAnzahlDefault)
						' Parsed like the other integers, so unparsable text yields 0.
						Integer.TryParse(pentMitarbeiterAnzahlDefault.Wert,
										 lentEinstellungen.MitarbeiterAnzahlDefault)
					End If
				End If

				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SamstagArbeit") Then
					pentSamstagArbeit = EinstRepo.EinstellungLaden(llstEinstellungen, "SamstagArbeit",
																   pintBenuzterNr, prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing

					If Not IsNothing(pentSamstagArbeit) Then
						If IsNothing(lentEinstellungen) Then lentEinstellungen = New Entities.XBZPEinstellungen
						lentEinstellungen.OriginalEinstellungen.Add(pentSamstagArbeit)
						' Parsed like the other Boolean settings, so anything other than "True" or
						' "False" (ignoring case) yields False.
						Boolean.TryParse(pentSamstagArbeit.Wert, lentEinstellungen.SamstagArbeit)
					End If
				End If

				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GerüstStichtagPrüfung") Then
					pentGerüstStichtagPrüfung = EinstRepo.EinstellungLaden(llstEinstellungen, "GerüstStichtagPrüfung",
																		   pintBenuzterNr, prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing

					If Not IsNothing(pentGerüstStichtagPrüfung) Then
						If IsNothing(lentEinstellungen) Then lentEinstellungen = New Entities.XBZPEinstellungen
						lentEinstellungen.OriginalEinstellungen.Add(pentGerüstStichtagPrüfung)
						' Stored as an integer, unlike the Boolean-valued settings next to it.
						Integer.TryParse(pentGerüstStichtagPrüfung.Wert, lentEinstellungen.GerüstStichtagPrüfung)
					End If
				End If

				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GerüstVerlängern") Then
					pentGerüstVerlängern = EinstRepo.EinstellungLaden(llstEinstellungen, "GerüstVerlängern",
																	  pintBenuzterNr, prefstrErrMsg)
					If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing

					If Not IsNothing(pentGerüstVerlängern) Then
						If IsNothing(lentEinstellungen) Then lentEinstellungen = New Entities.XBZPEinstellungen
						lentEinstellungen.OriginalEinstellungen.Add(pentGerüstVerlängern)
						' Also parsed as an integer, so unparsable text yields 0.
						Integer.TryParse(pentGerüstVerlängern.Wert, lentEinstellungen.GerüstVerlängern)
					End If
				End If

				' Nothing here with an empty message means that none of the selected settings
				' exist.
				Return lentEinstellungen

			Catch ex As Exception
				' Any exception, including a malformed BauleiterFarben part, becomes the message,
				' and the partly filled entity is discarded.
				prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
				Return Nothing
			End Try

		End Function

	End Class

End Namespace
