' Writes per-day resource assignments (employees, vehicles, machines) of a project into
' Plan_ProjektDaten, appends imported assignment values to Bauphase columns, computes a year's
' daily staff utilization and loads settings and repository data. InsertResource walks the working
' days of one Bauphase and, for each unit of the requested count, runs its delete and insert
' statements through AddParameterResource, which binds the same five parameters to every command.
' SetDataResourcen first removes all rows of a project for the given repair flag and rebuilds them
' from the item list, collecting clashes with other projects into one message.
' GetDataAuswertungAuslastung loads a year of rows and relates each working day's employee rows to
' GetAnzahlMitarbeiterStichtag. Most methods report errors through CdMsgBox.ShowErr instead of
' rethrowing.
Imports System.Guid
Imports Telerik.Windows.Data
Imports System.Data.SqlClient
Imports CommonPlanBZP.Classes
Imports CommonPlanBZP.DataObjects
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Telerik.Windows.Controls
Imports Common.VB.Dialogs
Imports Common.VB.POI
Imports Telerik.Windows.Documents.Fixed.Model.ColorSpaces
Imports Common.VB.Classes
Imports Telerik.Windows.Controls.ScheduleView
Imports System.Data

Namespace BZPData
	Partial Public Class ProjektData

		''' <summary>
		''' Fügt in die SQL-DB eine Resource Mitarbeiter ein, Fahrzeug/Maschine ein und 
		''' setzt Dauer bei PV und SL-Mitarbeiter auf Anzahl
		''' </summary>
		''' <param name="pBauphase"></param>
		''' <param name="pintFMIndex"></param>
		''' <param name="pstrPersNr"></param>
		''' <param name="pintTyp"></param>
		''' <remarks></remarks>
		Public Shared Sub InsertResource(pBauphase As CommonPlanBZP.DataObjects.Bauphase, pintFMIndex As Integer, pstrPersNr As String,
										 pintTyp As Integer, pintAnzahl As Integer,
										 Optional pbolSetVorplanungMitarbeiter As Boolean = True,
										Optional pdsPlanProjektdatenRestore As DataSet = Nothing)

			' Declared outside the Try so the Catch block can close a connection that was opened
			' before the failure.
			Dim sqlConnection1 As SqlConnection = Nothing
			Try
				sqlConnection1 = New SqlConnection(connectionString:=AppSettings.ConnectionString_SQLClient)
				Dim cmd As SqlCommand
				Dim sqlInsert1, sqlDelete1, sqlInsert2, sqlDelete2 As String
				' The repair flag is written as 'true' or 'false' into every row this call
				' inserts.
				Dim boolReparatur As Boolean = pBauphase.Reparatur
				Dim rowsAffected As Int32

				sqlConnection1.Open()

				' pdatBegin is the loop cursor; the loop includes the end date and advances one
				' day per pass.
				Dim pdatBegin, pdatEnd As Date
				pdatBegin = pBauphase.Beginn
				pdatEnd = pBauphase.Ende

				While (pdatBegin <= pdatEnd)

					Dim boolArbeitstag As Boolean = True

					' Weekday uses Sunday as the first day, so vbSaturday and vbSunday match the
					' calendar days; a Saturday counts only when the Bauphase allows Saturday
					' work.
					If DateAndTime.Weekday(pdatBegin) = vbSaturday Then
						If Not pBauphase.SamstagArbeit Then
							boolArbeitstag = False
						End If
					ElseIf DateAndTime.Weekday(pdatBegin) = vbSunday Then
						boolArbeitstag = False
					End If

					Dim strFeiertagBez As String = ""
					' A holiday excludes the day whatever its weekday; the holiday name is
					' returned through strFeiertagBez.
					If (PlanBZPData.IsFeiertag(pdatBegin, strFeiertagBez)) Then boolArbeitstag = False

					If boolArbeitstag Then
						Dim intAnzahlNew As Integer = pintAnzahl

						Dim intAnzahlAlt As Integer = 0
						Dim dr() As DataRow
						' Counts the employee rows (Typ = 0) of the same date in the restore data
						' set, comparing the date in dd.MM.yyyy form.
						If Not IsNothing(pdsPlanProjektdatenRestore) Then
							dr = pdsPlanProjektdatenRestore.Tables(0).Select("Datum = '" & pdatBegin.ToString("dd.MM.yyyy") & "' AND Typ = 0")
							intAnzahlAlt = dr.Length
						End If

						Dim intAnzahlInsert As Integer = intAnzahlNew

						' One pass per requested unit, so a count of 0 or less writes nothing for
						' that day.
						For intCount As Integer = 1 To intAnzahlInsert

							Dim boolLoeschenFMIndex As Boolean = False
							Dim boolLoeschen As Boolean = False
							Dim strNummerLoeschen As String = ""
							Dim strNummer As String = ""

							' Typ 0 is an employee row with FM_Index 0; Typ 1 and 2 are vehicle
							' and machine rows keyed by pintFMIndex.
							Select Case pintTyp
								Case 0
									' MitarbeiterNachkalk setzen, wenn der null ist
									If IsNothing(pBauphase.MitarbeiterNachkalk) Then pBauphase.MitarbeiterNachkalk = "9999"
									' MitarbeiterNachkalk is a semicolon list of personnel
									' numbers, and the n-th pass uses the n-th entry; missing or
									' empty positions fall back to 9999. Example: "4711;;0815"
									' with a count of 4 yields 4711, 9999, 0815, 9999.
									Dim strMitarbeiter() As String = pBauphase.MitarbeiterNachkalk.Split(";")
									Dim strResNr As String = "9999"
									Dim ma As DataObjects.FahrzeugMaschine
									If intCount <= strMitarbeiter.Length Then
										If Not String.IsNullOrEmpty(strMitarbeiter(intCount - 1)) Then
											strResNr = strMitarbeiter(intCount - 1)
										End If
									End If
									' A real personnel number means that person's row for the day
									' is removed first; if the person is also the driver of a
									' vehicle, that vehicle's row is removed and written again as
									' well.
									If strResNr <> "9999" Then
										boolLoeschenFMIndex = True
										ma = AppSettings.Fahrzeuge.Find(Function(fx) fx.FahrerNummer = strResNr)
										If Not IsNothing(ma) Then
											boolLoeschen = True
											sqlDelete2 = "DELETE FROM Plan_ProjektDaten WHERE Datum = '" & pdatBegin.ToString("dd.MM.yyyy") & "' AND PrjNr = @PrjNr AND FM_Index = " & ma.FM_Index.ToString
										End If
									End If
									' Mitarbeiter löschen
									sqlDelete1 = "DELETE FROM Plan_ProjektDaten WHERE Datum = '" & pdatBegin.ToString("dd.MM.yyyy") &
										"' AND PrjNr = @PrjNr AND Nummer = @NummerLoeschen"
									' The delete always targets the real number, even when the
									' inserted row is switched to the placeholder below.
									strNummerLoeschen = strResNr

									' With the default True the inserted row carries the
									' placeholder 9999 instead of the person. Example: entry 4711
									' deletes 4711's row for the day and inserts a 9999 row.
									If pbolSetVorplanungMitarbeiter = True Then strResNr = "9999"
									strNummer = strResNr

									' Employee rows get FM_Index 0, Dauer 3, VM and NM set, and
									' the Bauphase description as Bezeichnung.
									sqlInsert1 = "INSERT INTO Plan_ProjektDaten (GUID, PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Reparatur, Bezeichnung) " &
										"VALUES ('" & NewGuid().ToString & "', @PrjNr" &
										", '" & pdatBegin.ToString("dd.MM.yyyy") & "', 0" &
										", @Nummer" &
										", 3, 'false', 'false', 'true', 'true', " & pintTyp.ToString & ", @BZPGUID" &
										", '" & IIf(boolReparatur, "true", "false") & "', @Bezeichnung)"
									If boolLoeschen Then
										' The driver's vehicle row is written again with its
										' FM_Index, an empty Nummer and 1 in the Typ column, the
										' value case 1 uses for vehicles.
										Dim intAnzahlMaschinenNeu As Integer = 1
										sqlInsert2 = "INSERT INTO Plan_ProjektDaten (GUID, PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Reparatur, Bezeichnung) " &
										"VALUES ('" & NewGuid().ToString & "', @PrjNr" &
										", '" & pdatBegin.ToString("dd.MM.yyyy") & "', " & ma.FM_Index.ToString &
										", '', 3, 'false', 'false', 'true', 'true', " & intAnzahlMaschinenNeu.ToString & ", @BZPGUID" &
										", '" & IIf(boolReparatur, "true", "false") & "', @Bezeichnung)"
									End If
								' Vehicle and machine rows run no delete, take pintFMIndex with an
								' empty Nummer, and have no Bezeichnung column.
								Case 1, 2
									sqlInsert1 = "INSERT INTO Plan_ProjektDaten (GUID, PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Reparatur) " &
										"VALUES ('" & NewGuid().ToString & "', @PrjNr" &
										", '" & pdatBegin.ToString("dd.MM.yyyy") & "', " & pintFMIndex.ToString &
										", '', 3, 'false', 'false', 'true', 'true', " & pintTyp.ToString & ", @BZPGUID" &
										", '" & IIf(boolReparatur, "true", "false") & "')"
							End Select


							' Deletes run before the inserts of the same pass; otherwise a row
							' inserted with the same Nummer would be removed again by the delete.
							If boolLoeschenFMIndex Then
								cmd = New SqlCommand(sqlDelete1, sqlConnection1)
								' Every command receives all five parameters, whichever of them
								' its text uses.
								AddParameterResource(cmd, pBauphase, strNummerLoeschen, strNummer)
								rowsAffected = cmd.ExecuteNonQuery()
								If boolLoeschen Then
									cmd = New SqlCommand(sqlDelete2, sqlConnection1)
									AddParameterResource(cmd, pBauphase, strNummerLoeschen, strNummer)
									rowsAffected = cmd.ExecuteNonQuery()
								End If
							End If

							cmd = New SqlCommand(sqlInsert1, sqlConnection1)
							AddParameterResource(cmd, pBauphase, strNummerLoeschen, strNummer)
							rowsAffected = cmd.ExecuteNonQuery()

							If boolLoeschen Then
								cmd = New SqlCommand(sqlInsert2, sqlConnection1)
								AddParameterResource(cmd, pBauphase, strNummerLoeschen, strNummer)
								rowsAffected = cmd.ExecuteNonQuery()
							End If

						Next

					End If

					' Non-working days are skipped but still advance the cursor.
					pdatBegin = pdatBegin.AddDays(1)

				End While

				sqlConnection1.Close()
				sqlConnection1 = Nothing

			Catch Ex As Exception
				' No transaction is used, so rows written before an exception stay in the table;
				' the error is shown and not rethrown.
				If sqlConnection1 IsNot Nothing Then sqlConnection1.Close()
				CdMsgBox.ShowErr(Ex)
			End Try

		End Sub

		''' <summary>
		''' Setzt die Parameter für die Befehle aus InsertResource
		''' </summary>
		Private Shared Sub AddParameterResource(pCmd As SqlCommand, pBauphase As CommonPlanBZP.DataObjects.Bauphase,
												pstrNummerLoeschen As String, pstrNummer As String)

			' Null Bauphase values are bound as empty strings; the BZPGUID column is filled from
			' the URL property.
			pCmd.Parameters.AddWithValue("@PrjNr", If(pBauphase.PrjNr, ""))
			pCmd.Parameters.AddWithValue("@BZPGUID", If(pBauphase.URL, ""))
			pCmd.Parameters.AddWithValue("@Bezeichnung", If(pBauphase.Bezeichnung, ""))
			' Both numbers are bound as passed; in InsertResource they are empty for vehicle and
			' machine rows.
			pCmd.Parameters.AddWithValue("@NummerLoeschen", pstrNummerLoeschen)
			pCmd.Parameters.AddWithValue("@Nummer", pstrNummer)

		End Sub

		''' <summary>
		''' Speichert die Initial verteilten Resourcen aus dem Controllcenter
		''' </summary>
		''' <param name="pstrProjektNr"></param>
		''' <param name="pResourcenZuordnungItems"></param>
		''' <remarks></remarks>
		Public Shared Sub SetDataResourcen(pstrProjektNr As String, pResourcenZuordnungItems As List(Of ResourcenZuordnungItem),
										   pbolReparatur As Boolean)

			Dim sqlConnection1 As SqlConnection = Nothing
			Try
				Dim strInfoMaMehfachVerplanung As String = ""
				Dim intZ As Integer = 0
				Dim strBezMehrfachVerplanung As String = ""
				' Loaded before the delete below, so the clash checks see the state before this
				' save; the data is used only to find assignments in other projects.
				Dim ds As DataSet = PlanBZPData.GetDataProjektDatenZeitraum(strBezMehrfachVerplanung, "", False, Date.MinValue, Date.MinValue, False, True)

				sqlConnection1 = New SqlConnection(connectionString:=AppSettings.ConnectionString_SQLClient)
				' Removes every row of the project with the same repair flag, so the following
				' inserts replace the whole saved distribution; Boolean.ToString writes True or
				' False.
				Dim sqlDelete1 As String = "DELETE FROM Plan_ProjektDaten WHERE (PrjNr = @PrjNr AND Reparatur = '" & pbolReparatur.ToString & "')"
				Dim cmd As SqlCommand = New SqlCommand(sqlDelete1, sqlConnection1)
				cmd.Parameters.AddWithValue("@PrjNr", If(pstrProjektNr, ""))
				sqlConnection1.Open()
				Dim rowsAffected As Int32 = cmd.ExecuteNonQuery()

				Dim sqlInsert1 As String = ""

				' Each item supplies one date and its employee, vehicle and machine selections.
				For Each pResZuordnungitem In pResourcenZuordnungItems

					Dim intAnzMi As Integer = pResZuordnungitem.AnzahlMitarbeiter
					Dim intTyp As Integer = 0

					' A positive employee count writes that many anonymous 9999 rows and ignores
					' the individually checked employees; only a count of 0 or less assigns
					' checked employees one row each.
					If intAnzMi > 0 Then

						For intCount As Integer = 1 To intAnzMi

							' die Anzahl wird bei PersNr 9999 im Feld Anzahl ausgewertet, Nummer = 9999
							sqlInsert1 = "INSERT INTO Plan_ProjektDaten (GUID, PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Reparatur) " &
									"VALUES ('" & NewGuid().ToString & "', @PrjNr, '" & pResZuordnungitem.Datum.ToString("dd.MM.yyyy") & "', 0" &
									", '9999', 3, 'false', 'false', 'true', 'true', " & intTyp.ToString & ", @BZPGUID, '" & pbolReparatur.ToString & "')"
							cmd = New SqlCommand(sqlInsert1, sqlConnection1)
							cmd.Parameters.AddWithValue("@PrjNr", If(pstrProjektNr, ""))
							cmd.Parameters.AddWithValue("@BZPGUID", If(pResZuordnungitem.BZPGUID, ""))
							rowsAffected = cmd.ExecuteNonQuery()

						Next

					Else
						For Each ritem In pResZuordnungitem.ResItemsMitarbeiter
							If ritem.IsChecked Then

								'einzeln auf PersNr zuordnen
								' Nachprüfung auf Verplanung
								Dim drmi() As DataRow = ds.Tables(0).Select("Datum = '" & pResZuordnungitem.Datum.ToString("dd.MM.yyyy") & "' AND Nummer = '" & ritem.Nummer & "' AND PrjNr <> '" & pstrProjektNr & "'")
								If drmi.Length > 0 Then
									Dim intAnz As Integer = drmi.Length
									For intCount As Integer = 1 To intAnz
										intZ += 1
										' Only the first 20 clashes are described, but intZ keeps
										' counting across employees, vehicles and machines of all
										' items.
										If intZ <= 20 Then
											Dim strNR As String = drmi(intCount - 1).Item("Nummer")
											Dim strPrjNr As String = drmi(intCount - 1).Item("PrjNr")
											' Project number 99999999 is shown under the name
											' Standardprojekt.
											If strPrjNr = "99999999" Then strPrjNr = "Standardprojekt"
											Dim strMitarbeiter As String = GetMitarbeiterNameFromPersNr(strNR)
											strInfoMaMehfachVerplanung &= intZ.ToString & ". Mitarbeiter: " & strMitarbeiter & " bereits verplant am: " & pResZuordnungitem.Datum.ToString("dd.MM.yy") & " in Projekt: " & strPrjNr & vbCrLf
										End If
									Next
								End If

								' The row is inserted even when a clash was found; the clash is
								' only reported.
								sqlInsert1 = "INSERT INTO Plan_ProjektDaten (GUID, PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Reparatur) " &
										"VALUES ('" & NewGuid().ToString & "', @PrjNr, '" & pResZuordnungitem.Datum.ToString("dd.MM.yyyy") & "', 0" &
										", @Nummer, 3, 'false', 'false', 'true', 'true', " & intTyp.ToString & ", @BZPGUID, '" & pbolReparatur.ToString & "')"
								Dim cmdmi As SqlCommand = New SqlCommand(sqlInsert1, sqlConnection1)
								cmdmi.Parameters.AddWithValue("@PrjNr", If(pstrProjektNr, ""))
								cmdmi.Parameters.AddWithValue("@Nummer", If(ritem.Nummer, ""))
								cmdmi.Parameters.AddWithValue("@BZPGUID", If(pResZuordnungitem.BZPGUID, ""))
								rowsAffected = cmdmi.ExecuteNonQuery()
							End If
						Next
					End If


					' Checked vehicles are written with Typ 1 and their FM_Index after the same
					' clash check by FM_Index.
					For Each ritem In pResZuordnungitem.ResItemsFahrzeuge
						If ritem.IsChecked Then

							' Nachprüfung auf Verplanung
							Dim intTypFZ As Integer = 1
							Dim dr() As DataRow = ds.Tables(0).Select("Datum = '" & pResZuordnungitem.Datum.ToString("dd.MM.yyyy") & "' AND FM_Index = " & ritem.FMIndex.ToString & " AND PrjNr <> '" & pstrProjektNr & "'")
							If dr.Length > 0 Then
								Dim intAnz As Integer = dr.Length
								For intCount As Integer = 1 To intAnz
									intZ += 1
									If intZ <= 20 Then
										Dim intFMIndex As Integer = dr(intCount - 1).Item("FM_Index")
										strInfoMaMehfachVerplanung &= intZ.ToString & ". Fahrzeug: " & GetFahrzeugBezeichnungFromFMIndex(intFMIndex) &
											" bereits verplant am " & pResZuordnungitem.Datum.ToString("dd.MM.yy") &
											" in Projekt: " & dr(intCount - 1).Item("PrjNr") & vbCrLf
									End If
								Next
							End If

							sqlInsert1 = "INSERT INTO Plan_ProjektDaten (GUID, PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Reparatur) " &
									"VALUES ('" & NewGuid().ToString & "', @PrjNr, '" & pResZuordnungitem.Datum.ToString("dd.MM.yyyy") & "', " & ritem.FMIndex.ToString &
									", '', 3, 'false', 'false', 'true', 'true', " & intTypFZ.ToString & ", @BZPGUID, '" & pbolReparatur.ToString & "')"
							Dim cmdInsert As SqlCommand = New SqlCommand(sqlInsert1, sqlConnection1)
							cmdInsert.Parameters.AddWithValue("@PrjNr", If(pstrProjektNr, ""))
							cmdInsert.Parameters.AddWithValue("@BZPGUID", If(pResZuordnungitem.BZPGUID, ""))
							rowsAffected = cmdInsert.ExecuteNonQuery()

						End If
					Next

					' Checked machines follow the same path as vehicles but with Typ 2.
					For Each ritem In pResZuordnungitem.ResItemsMaschinen
						If ritem.IsChecked Then

							' Nachprüfung auf Verplanung
							Dim intTypMA As Integer = 2
							Dim dr() As DataRow = ds.Tables(0).Select("Datum = '" & pResZuordnungitem.Datum.ToString("dd.MM.yyyy") & "' AND FM_Index = " & ritem.FMIndex.ToString & " AND PrjNr <> '" & pstrProjektNr & "'")
							If dr.Length > 0 Then
								Dim intAnz As Integer = dr.Length
								For intCount As Integer = 1 To intAnz
									intZ += 1
									If intZ <= 20 Then
										Dim intFMIndex As Integer = dr(intCount - 1).Item("FM_Index")
										strInfoMaMehfachVerplanung &= intZ.ToString & ". Gerät: " & GetMaschineBezeichnungFromFMIndex(intFMIndex) &
											" bereits verplant am " & pResZuordnungitem.Datum.ToString("dd.MM.yy") &
											" in Projekt: " & dr(intCount - 1).Item("PrjNr") & vbCrLf
									End If
								Next
							End If

							sqlInsert1 = "INSERT INTO Plan_ProjektDaten (GUID, PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Reparatur) " &
									"VALUES ('" & NewGuid().ToString & "', @PrjNr, '" & pResZuordnungitem.Datum.ToString("dd.MM.yyyy") & "', " & ritem.FMIndex.ToString &
									", '', 3, 'false', 'false', 'true', 'true', " & intTypMA.ToString & ", @BZPGUID, '" & pbolReparatur.ToString & "')"
							Dim cmdInsert As SqlCommand = New SqlCommand(sqlInsert1, sqlConnection1)
							cmdInsert.Parameters.AddWithValue("@PrjNr", If(pstrProjektNr, ""))
							cmdInsert.Parameters.AddWithValue("@BZPGUID", If(pResZuordnungitem.BZPGUID, ""))
							rowsAffected = cmdInsert.ExecuteNonQuery()

						End If
					Next

				Next

				sqlConnection1.Close()
				sqlConnection1 = Nothing

				' The clash list is shown once, after all inserts and after the connection is
				' closed.
				If intZ > 0 Then
					MessageBox.Show("Bitte überprüfen Sie folgende Zuordnungen: " & vbCrLf & strInfoMaMehfachVerplanung, "Prüfe Mehrfachzuordnung...", MessageBoxButton.OK, MessageBoxImage.Information)
				End If

			Catch Ex As Exception
				If sqlConnection1 IsNot Nothing Then sqlConnection1.Close()
				CdMsgBox.ShowErr(Ex)
			End Try

		End Sub

		''' <summary>
		''' Datset akualisieren
		''' </summary>
		''' <param name="pstrConnectionString"></param>
		''' <param name="pstrSelectStatement"></param>
		''' <param name="pstrTableName"></param>
		''' <remarks></remarks>
		Public Shared Sub UpdateDataSet(pstrConnectionString As String, pstrSelectStatement As String, pstrTableName As String)

			Try

				' The Using block disposes the connection even when Fill or Update throws.
				Using sqlConnection1 As SqlConnection = New SqlConnection(pstrConnectionString)

					Dim sqlDa As New SqlDataAdapter
					sqlDa.SelectCommand = New SqlCommand(pstrSelectStatement, sqlConnection1)
					' The command builder derives the update statement from the select, which
					' requires a single-table select that returns a primary key.
					Dim sqlCb As New SqlCommandBuilder(sqlDa)

					sqlConnection1.Open()

					Dim dsTmp As New DataSet
					sqlDa.Fill(dsTmp, pstrTableName)

					' Update runs only when rows were loaded and the data set reports pending
					' changes.
					If dsTmp.Tables(0).Rows.Count > 0 Then
						If dsTmp.HasChanges Then
							sqlDa.UpdateCommand = sqlCb.GetUpdateCommand
							sqlDa.Update(dsTmp, pstrTableName)
						End If
					End If

					sqlConnection1.Close()
					sqlConnection1.Dispose()

				End Using

			Catch Ex As Exception
				CdMsgBox.ShowErr(Ex)
			End Try

		End Sub

		''' <summary>
		''' Update Fahrzeuge
		''' </summary>
		''' <param name="pstrProtokoll"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function UpdateProjektImportWinPlanerFahrzeugZuordnung(pstrProtokoll As List(Of String))

			Dim sqlConnection1 As SqlConnection = Nothing
			Try

				sqlConnection1 = New SqlConnection(AppSettings.ConnectionString_SQLClient)
				sqlConnection1.Open()

				For Each sitem As String In pstrProtokoll

					' Each entry is pipe-separated: field 0 is the project number, field 1 the
					' Bauphase, field 5 the current value and field 6 the value to append; fewer
					' than seven fields raise an exception.
					Dim Item() As String = sitem.Split("|")

					Dim alt As String = Item(5).Trim
					' A separator is added only to a non-empty value. Example: "12;13" plus "14"
					' gives "12;13;14"; an empty value plus "14" gives "14".
					If Not String.IsNullOrEmpty(alt) AndAlso Not alt.EndsWith(";") Then
						alt &= ";"
					End If
					Dim neu As String = alt & Item(6)

					' Overwrites the FahrzeugeMaschinen column of the matching Bauphase with the
					' combined list.
					Dim sql1 As String = "UPDATE Plan_BZP_Bauphasen SET FahrzeugeMaschinen = @Wert WHERE PrjNr = @PrjNr AND Bauphase = @Bauphase"

					Dim cmd As SqlCommand = New SqlCommand(sql1, sqlConnection1)
					cmd.Parameters.AddWithValue("@Wert", neu)
					cmd.Parameters.AddWithValue("@PrjNr", Item(0))
					cmd.Parameters.AddWithValue("@Bauphase", Item(1))
					Dim rowsAffected As Int32 = cmd.ExecuteNonQuery()

				Next

				sqlConnection1.Close()
				sqlConnection1 = Nothing

			Catch Ex As Exception
				If sqlConnection1 IsNot Nothing Then sqlConnection1.Close()
				CdMsgBox.ShowErr(Ex)
			End Try

		End Function

		''' <summary>
		''' Update Mitarbeiter
		''' </summary>
		''' <param name="pstrProtokoll"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function UpdateProjektImportWinPlanerMitarbeiterZuordnung(pstrProtokoll As List(Of String))

			Dim sqlConnection1 As SqlConnection = Nothing
			Try

				sqlConnection1 = New SqlConnection(AppSettings.ConnectionString_SQLClient)
				sqlConnection1.Open()

				For Each sitem As String In pstrProtokoll

					' Same entry format and append rule as the vehicle import, applied to the
					' employee list.
					Dim Item() As String = sitem.Split("|")

					Dim alt As String = Item(5).Trim
					If Not String.IsNullOrEmpty(alt) AndAlso Not alt.EndsWith(";") Then
						alt &= ";"
					End If
					Dim neu As String = alt & Item(6)

					' Writes MitarbeiterNachkalk, the semicolon list that InsertResource reads
					' position by position.
					Dim sql1 As String = "UPDATE Plan_BZP_Bauphasen SET MitarbeiterNachkalk = @Wert WHERE PrjNr = @PrjNr AND Bauphase = @Bauphase"

					Dim cmd As SqlCommand = New SqlCommand(sql1, sqlConnection1)
					cmd.Parameters.AddWithValue("@Wert", neu)
					cmd.Parameters.AddWithValue("@PrjNr", Item(0))
					cmd.Parameters.AddWithValue("@Bauphase", Item(1))
					Dim rowsAffected As Int32 = cmd.ExecuteNonQuery()

				Next

				sqlConnection1.Close()
				sqlConnection1 = Nothing

			Catch Ex As Exception
				If sqlConnection1 IsNot Nothing Then sqlConnection1.Close()
				CdMsgBox.ShowErr(Ex)
			End Try

		End Function

		''' <summary>
		''' Strips double and single quotes; a Nothing input raises an exception at the first
		''' Replace.
		''' </summary>
		Public Shared Function RemoveSonderzeichen(pstrIn As String) As String

			pstrIn = pstrIn.Replace("""", "")
			pstrIn = pstrIn.Replace("'", "")

			Return pstrIn

		End Function

		''' <summary>
		''' Opens a connection only to read database name, server, server version and workstation id
		''' into the ByRef arguments.
		''' </summary>
		Public Shared Function GetConnectionInfos(ByRef pstrDatabase As String, ByRef pstrDataSource As String,
												  ByRef pstrServerVersion As String, ByRef pstrWorkstation As String)

			Dim connection As SqlConnection = New SqlConnection(AppSettings.ConnectionString_SQLClient)

			With connection
				.Open()
				pstrDatabase = .Database
				pstrDataSource = .DataSource
				pstrServerVersion = .ServerVersion
				pstrWorkstation = .WorkstationId
				.Close()
			End With

			connection = Nothing

		End Function

		Public Shared Function GetDataArbAufTermine() As List(Of ArbAufTermin)

			Dim strError As String = ""
			Dim arbAufTerminRepository As ArbAufTerminRepository = New ArbAufTerminRepository(AppSettings.DataAccess)
			Dim listArbAufTermin As List(Of ArbAufTermin) = arbAufTerminRepository.GetList(strError)
			' The repository reports failures through the error string; any text there becomes an
			' exception carrying it as inner exception.
			If Not String.IsNullOrEmpty(strError) Then
				Throw New Exception("Fehler beim Laden der Termine", New Exception(strError))
			End If

			Return listArbAufTermin

		End Function

		''' <summary>
		''' Lädt alle Termine für diese Jahr
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function GetDataAuswertungAuslastung(pintJahr As Integer, ByRef pstrErrorText As String,
														   ByRef pintAuslastungGesamtProz As Integer) As List(Of DataObjects.DataObjectAuswertungAuslastung)

			Dim dsProjektDaten As DataSet
			Dim dsItems As List(Of DataObjects.DataObjectAuswertungAuslastung)
			dsItems = New List(Of DataObjects.DataObjectAuswertungAuslastung)

			dsProjektDaten = New DataSet
			Dim sqlConnection1 As SqlConnection = New SqlConnection(connectionString:=AppSettings.ConnectionString_SQLClient)

			Dim intAnzTag As Integer = 0
			Dim intAuslastungGesamtProz As Integer = 0
			Dim intAuslastungGesamtSumma As Integer = 0

			Dim rowsAffected As Int32
			Dim sw As New Stopwatch
			sw.Start()
			Try

				' Selects all rows of the year, bounding the dates as dd.MM.yyyy strings from 1
				' January to 31 December.
				Dim sqlSelect As String = "SELECT * FROM Plan_Projektdaten WHERE Datum >= '" & "01.01." & pintJahr.ToString &
										"' AND Datum <= '" & "31.12." & pintJahr.ToString &
										"' ORDER BY Datum"
				Dim commandSelect As New SqlCommand(sqlSelect, sqlConnection1)
				Dim sqlAdap As New SqlDataAdapter()
				sqlConnection1.Open()
				sqlAdap.SelectCommand = commandSelect
				rowsAffected = sqlAdap.Fill(dsProjektDaten)
				sqlConnection1.Close()
				sqlConnection1 = Nothing

				' Every calendar day of the year gets an entry; non-working days keep 0 percent.
				Dim datTag As New Date(pintJahr, 1, 1)
				Do While (DatePart(DateInterval.Year, datTag) = pintJahr)

					Dim intAuslastungProz As Integer = 0
					Dim boolArbeitstag As Boolean = True

					' Saturday work here follows the company setting, not a Bauphase.
					If DateAndTime.Weekday(datTag) = vbSunday Then
						boolArbeitstag = False
					ElseIf DateAndTime.Weekday(datTag) = vbSaturday And Not AppSettings.EinstellungenFirma.SamstagArbeit Then
						boolArbeitstag = False
					Else
						Dim strErrorText As String = ""
						If (PlanBZPData.IsFeiertag(datTag, strErrorText)) Then boolArbeitstag = False
					End If

					If boolArbeitstag Then

						' Datum Beachten
						If datTag <= Date.Today Then
							intAnzTag += 1
						End If
						Dim intAnzahlMaStichtag As Integer = GetAnzahlMitarbeiterStichtag(datTag)

						' Employee rows (Typ 0) of the day are counted in the loaded data.
						Dim row() As DataRow = dsProjektDaten.Tables(0).Select("Datum = '" & datTag.ToString & "' AND Typ = 0")
						If row.Count > 0 Then
							' Typ = 0 = Mitarbeiter
							intAuslastungProz = CInt(IIf(intAnzahlMaStichtag > 0, (((row.Count * 100) / intAnzahlMaStichtag)), 100))
							If intAuslastungProz > 100 Then intAuslastungProz = 100
						End If

						If datTag <= Date.Today Then
							intAuslastungGesamtSumma += intAuslastungProz
						End If

					End If

					dsItems.Add(New DataObjects.DataObjectAuswertungAuslastung() With {.Datum = datTag, .AuslastungProz = intAuslastungProz})

					datTag = DateAdd(DateInterval.Day, 1, datTag)

				Loop

				If intAnzTag > 0 Then
					' Average over the counted days. Example: a sum of 540 over 9 days gives 60;
					' with no counted day the ByRef value is left unchanged.
					pintAuslastungGesamtProz = CInt(intAuslastungGesamtSumma / intAnzTag)
				End If

				sw.Stop()
				Dim elapsedMilliseconds As Long = sw.ElapsedMilliseconds

				Return dsItems

			Catch Ex As Exception
				' Errors are returned through pstrErrorText together with Nothing instead of being
				' shown.
				If sqlConnection1 IsNot Nothing Then sqlConnection1.Close()
				pstrErrorText = Ex.Message
				Return Nothing
			End Try

		End Function

		''' <summary>
		''' gibt die Anzahl der Mitarbeiter am Stichtag zurück
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function GetAnzahlMitarbeiterStichtag(pdatStichtag As Date) As Integer

			Try

				Dim intReturn As Integer = 0
				For Each ma As DataObjects.Mitarbeiter In AppSettings.Mitarbeiter
					' A missing entry date counts as 1 January 2000 and a missing exit date as 31
					' December 2099, so such employees count on every date in that range.
					Dim datMaEintritt As Date = IIf(IsNothing(ma.DatumEintritt), New Date(2000, 1, 1), ma.DatumEintritt)
					Dim datMaAustritt As Date = IIf(IsNothing(ma.DatumAustritt), New Date(2099, 12, 31), ma.DatumAustritt)
					If ma.Aktiv Then
						' Only active employees whose entry and exit dates enclose the date, both
						' ends included, are counted.
						If pdatStichtag >= datMaEintritt AndAlso pdatStichtag <= datMaAustritt Then
							intReturn += 1
						End If
					End If
				Next

				Return intReturn

			Catch Ex As Exception
				' After showing the error the function returns the Integer default 0.
				CdMsgBox.ShowErr(Ex)
			End Try

		End Function

		''' <summary>
		''' Laden der Einstellungen aus der DB
		''' </summary>
		''' <param name="prefstrErrMsg"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function GetXBZPEinstellungen(ByRef prefstrErrMsg As String) As XBZPEinstellungen

			prefstrErrMsg = ""

			Dim xbzpEinstellungenEntity As XBZPEinstellungen
			Try

				Dim xbzpEinstellungenRepository As New XBZPEinstellungenRepository(AppSettings.DataAccess)
				' Settings are read with key 0; an error text from the repository makes the
				' function return Nothing.
				xbzpEinstellungenEntity = xbzpEinstellungenRepository.Get(0, prefstrErrMsg)
				If Not String.IsNullOrEmpty(prefstrErrMsg) Then
					Return Nothing
				End If

				' When no record exists, a new default settings object is returned instead of
				' Nothing.
				If IsNothing(xbzpEinstellungenEntity) Then xbzpEinstellungenEntity = New XBZPEinstellungen

				Return xbzpEinstellungenEntity

			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
				Return Nothing
			End Try

		End Function

	End Class

End Namespace
