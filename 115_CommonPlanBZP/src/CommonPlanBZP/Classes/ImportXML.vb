' Imports construction-phase files from a per-company export folder into the planning data. Each
' XML file holds one project and its phases. StartImportXML builds the folder path, picks files
' named like RES_ plus six characters with a three-letter extension, and passes each to
' ImportBauphasenXML. ImportBauphasenXML reads the project header and the phases, skips projects
' already in the given list, then inserts the project row followed by its phases through
' PlanBZPData. Each file is deleted after it has been tried, and errors are shown in a dialog and
' reported as False.
Imports System.IO
Imports System.Windows
Imports CommonPlanBZP.DataObjects
Imports CommonPlanBZP.PlanBZPData

Namespace CommonPlanBZP.Classes
	Public Class ImportXML

		''' <summary>
		''' Returns True only after inserting the project and its phases; a missing file, no phases,
		''' a known project or any exception gives False.
		''' </summary>
		Private Shared Function ImportBauphasenXML(ByVal pstrXMLFile As String, ByVal pPrjRepNrListe As IEnumerable(Of String)) As Boolean
			Dim prj As List(Of ProjektImportXML)

			Try

				If Not File.Exists(pstrXMLFile) Then
					Return False
				End If

				Dim inputData As IEnumerable(Of XElement) = XDocument.Load(pstrXMLFile).Element("Projekt").Elements("Bauphase")

				' Each row pairs one phase's fields with the fields of its parent Projekt element;
				' a missing NKZ becomes an empty string, but any other missing element throws on
				' .Value.
				Dim output = From projekt In inputData Select MitarbeiterAnzahl = projekt.Element("MitarbeiterAnzahl").Value,
												  Mitarbeiter = projekt.Element("Mitarbeiter").Value,
												  Beginn = projekt.Element("Beginn").Value,
												  Bemerkung = projekt.Element("Bemerkung").Value,
												  Bezeichnung = projekt.Element("Bezeichnung").Value,
												  PrjNr = projekt.Parent.Element("PrjNr").Value,
												  Reparatur = projekt.Parent.Element("Reparatur").Value,
												  PrjSuchbegriff = projekt.Parent.Element("PrjSuchbegriff").Value,
												  PrjBezeichnung = projekt.Parent.Element("PrjBezeichnung").Value,
												  KundenNr = projekt.Parent.Element("KundenNr").Value,
												  Kunde = projekt.Parent.Element("Kunde").Value,
												  PLZ = projekt.Parent.Element("PLZ").Value,
												  NKZ = If(IsNothing(projekt.Parent.Element("NKZ")), "", projekt.Parent.Element("NKZ").Value)


				prj = New List(Of ProjektImportXML)

				Dim intCounter As Integer = 0

				For Each x In output
					Dim strPrjNr As String = x.PrjNr
					Dim strReparatur As String = x.Reparatur
					Dim strPrjSuchbegriff As String = x.PrjSuchbegriff
					Dim strPrjBezeichnung As String = x.PrjBezeichnung
					Dim strMitarbeiter As String = x.Mitarbeiter
					Dim strMitarbeiterAnzahl As String = x.MitarbeiterAnzahl
					Dim strBeginn As String = x.Beginn
					Dim strBemerkung As String = x.Bemerkung
					Dim strBezeichnung As String = x.Bezeichnung
					Dim strKundenNr As String = x.KundenNr
					Dim strKunde As String = x.Kunde
					Dim strPLZ As String = x.PLZ
					Dim strNKZ As String = x.NKZ

					' The header is built from the first row only, because every row shares the
					' same parent Projekt element.
					If prj.Count = 0 Then
						prj.Add(New ProjektImportXML With {.PrjNr = strPrjNr,
														   .Reparatur = CBool(strReparatur),
														   .Suchbegriff = strPrjSuchbegriff,
														   .Bezeichnung = strPrjBezeichnung,
														   .KundenNr = strKundenNr,
														   .Kunde = strKunde,
														   .PLZ = strPLZ,
														   .NKZ = strNKZ,
														   .Bauphasen = New List(Of Bauphase)()})
					End If

					intCounter += 1

					' Without named staff, placeholders are built from the count: "3" gives
					' "9999;9999;9999" once the trailing semicolon is removed, while "0" or
					' unparsable text leaves it empty.
					If String.IsNullOrEmpty(strMitarbeiter) Then
						Dim intMitarbeiter As Integer = 0
						If Integer.TryParse(strMitarbeiterAnzahl, intMitarbeiter) Then
							For i As Integer = 1 To intMitarbeiter
								strMitarbeiter = strMitarbeiter + "9999;"
							Next
							If strMitarbeiter.EndsWith(";") Then
								strMitarbeiter = strMitarbeiter.Substring(0, strMitarbeiter.Length - 1)
							End If
						End If
					End If


					' A phase is given a duration of 1 with Ende equal to Beginn, so Aufwand
					' equals the staff count; bad date or number text throws and aborts the whole
					' file.
					prj(0).Bauphasen.Add(New Bauphase() With {.Bauphase = intCounter,
																			  .Beginn = CDate(strBeginn),
																			  .Bemerkung = strBemerkung,
																			  .Bezeichnung = strBezeichnung,
																			  .Dauer = 1,
																			  .Aufwand = CInt(strMitarbeiterAnzahl) * .Dauer,
																			  .Ende = CDate(strBeginn),
																			  .Fremdleistung = False,
																			  .MitarbeiterAnzahl = CInt(strMitarbeiterAnzahl),
																			  .MitarbeiterNachkalk = strMitarbeiter,
																			  .PrjNr = strPrjNr,
																			  .Reparatur = CBool(strReparatur)})

				Next

				If prj.Count() > 0 Then

					' List entries are a one-character prefix plus the project number: "R12345"
					' matches project 12345 only as a repair, and any other prefix matches it only
					' as a non-repair.
					If pPrjRepNrListe.Any(Function(strPrjRepNr) prj(0).PrjNr = Mid(strPrjRepNr, 2) And prj(0).Reparatur = (Left(strPrjRepNr, 1) = "R")) Then
						MessageBox.Show("Für das Projekt: " & prj(0).PrjNr & " liegen bereits Daten vor.", "Prüfe Projekt...", MessageBoxButton.OK, MessageBoxImage.Information)
						Return False
					End If

					PlanBZPData.InsertNewProjekt(prj(0).PrjNr, prj(0).Bezeichnung, prj(0).Suchbegriff, prj(0).Kunde, prj(0).KundenNr, prj(0).NKZ, prj(0).PLZ, String.Empty, prj(0).Reparatur, 1, "", "", 0.0, Nothing, False)
					PlanBZPData.InsertBauphasen(prj(0).Bauphasen)
					Return True
				Else
					Return False
				End If

			Catch ex As Exception
				Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
				Return False
			End Try
		End Function

		Public Shared Function StartImportXML(ByVal pPrjRepNrListe As IEnumerable(Of String)) As Boolean
			Dim bolRet As Boolean = False
			Try

				Dim strExportBauphasenPath As String
				If String.IsNullOrEmpty(GlobalSettings.VelvelorPathServer) Then
					Throw New InvalidOperationException("GlobalSettings.VelvelorPathServer leer")
				End If
				' For example, a server path of "\\srv\data\" and FirmenNr 7 give
				' "\\srv\data\Export\007".
				strExportBauphasenPath = GlobalSettings.VelvelorPathServer.TrimEnd("\"c) & "\Export\" & GlobalSettings.FirmenNr.ToString("000")

				If Directory.Exists(strExportBauphasenPath) Then

					Dim oDirInfo As New DirectoryInfo(strExportBauphasenPath)

					Dim fileListe As FileInfo

					For Each fileListe In oDirInfo.GetFiles("RES_??????.*")

						' The wildcard also matches longer extensions, so the length checks keep
						' only names of exactly 14 characters such as RES_123456.xml.
						If fileListe.Extension.Length = 4 AndAlso fileListe.Name.Length = 14 Then
							' RES_988888.xml
							If ImportBauphasenXML(fileListe.FullName, pPrjRepNrListe) Then bolRet = True
							' The delete runs whether the import returned True or False, because
							' ImportBauphasenXML catches its own exceptions, so a rejected file is
							' not tried again.
							File.Delete(fileListe.FullName)
						End If
					Next
				End If

				' True if at least one file in the folder was imported.
				Return bolRet

			Catch ex As Exception
				Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
				Return False
			End Try
		End Function
	End Class
End Namespace
