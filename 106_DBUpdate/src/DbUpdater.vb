' Runs a schema and data migration over every company database listed in a central database and
' reports progress to a bound UI through INotifyPropertyChanged. PerformDBUpdate reads the company
' list, derives a connection for each company and calls UpdateFirmenDb for them one by one,
' stopping at the first failure. UpdateFirmenDb adds missing columns and, when the helper tables
' are absent or a repair is requested, rebuilds the measurement tables from the pipe-separated
' IstMengentext of each position, all inside one transaction. Progress counters and messages are
' shared state written by both methods, so ProgressMsg1 tracks the company level and ProgressMsg2
' the position level.
Imports System.ComponentModel
Imports System.Globalization

Public Class DbUpdater
	Implements INotifyPropertyChanged
	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Binding-Variables"
	''' <summary>
	''' Backing field that the getter overwrites on every read; it holds no state of its own between
	''' reads.
	''' </summary>
	Private _ProgressPercent As Double
	''' <summary>
	''' calculated Variable: 100 / StepCount * CurrentStep brings the ProgressPercentage of Progressbar.
	''' </summary>
	Public ReadOnly Property ProgressPercent As Double
		Get
			' Defaults to 0 so that a StepsCount of 0 never divides by zero, e.g. before
			' UpdateFirmenDb has set the count.
			_ProgressPercent = 0.0
			If StepsCount <> 0 Then
				' Example: StepsCount 200 and CurrentStep 50 give 50 * 0.5 = 25.0; the next line
				' clamps values that overshoot or go negative into 0..100.
				_ProgressPercent = CurrentStep * (100.0 / CDbl(StepsCount))
				_ProgressPercent = Math.Max(0.0, Math.Min(100.0, _ProgressPercent))
			End If
			Return _ProgressPercent
		End Get
	End Property

	Private _StepsCount As Integer
	''' <summary>
	''' Number of Steps to to be done until Progress = 100;
	''' </summary>
	Public Property StepsCount() As Integer
		Get
			Return _StepsCount
		End Get
		Set(ByVal value As Integer)
			' Raises ProgressPercent as well, because that property is computed from this one and
			' has no setter to notify on its own.
			If value <> _StepsCount Then
				_StepsCount = value
				OnPropertyChanged("StepsCount")
				OnPropertyChanged("ProgressPercent")
			End If
		End Set
	End Property

	Private _CurrentStep As Integer
	''' <summary>
	''' Current Step of Progress.
	''' </summary>
	Public Property CurrentStep() As Integer
		Get
			Return _CurrentStep
		End Get
		Set(ByVal value As Integer)
			' A change of step also changes the computed percentage, so both names are raised.
			If value <> _CurrentStep Then
				_CurrentStep = value
				OnPropertyChanged("CurrentStep")
				OnPropertyChanged("ProgressPercent")
			End If
		End Set
	End Property

	Private _ProgressMsg1 As String
	''' <summary>
	''' Progress-Message displayed above ProgressBar
	''' </summary>
	Public Property ProgressMsg1() As String
		Get
			Return _ProgressMsg1
		End Get
		Set(ByVal value As String)
			' VB string comparison treats Nothing and "" as equal, so setting "" on an unset
			' message raises no event.
			If value <> _ProgressMsg1 Then
				_ProgressMsg1 = value
				OnPropertyChanged("ProgressMsg1")
			End If
		End Set
	End Property

	Private _ProgressMsg2 As String
	''' <summary>
	''' Progress-Message displayed below ProgressBar
	''' </summary>
	Public Property ProgressMsg2() As String
		Get
			Return _ProgressMsg2
		End Get
		Set(ByVal value As String)
			If value <> _ProgressMsg2 Then
				_ProgressMsg2 = value
				OnPropertyChanged("ProgressMsg2")
			End If
		End Set
	End Property

	Private _ErrMsg As String
	''' <summary>
	''' Error Message displayed 
	''' </summary>
	Public Property ErrMsg() As String
		Get
			Return _ErrMsg
		End Get
		Set(ByVal value As String)
			If value <> _ErrMsg Then
				_ErrMsg = value
				OnPropertyChanged("ErrMsg")
			End If
		End Set
	End Property

	''' <summary>
	''' Raised the PropertyChanged-Event.
	''' </summary>
	''' <param name="info">Hands over the name of the changed Property</param>
	Private Sub OnPropertyChanged(ByVal info As String)
		' Raised synchronously on whichever thread set the property.
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
	End Sub
#End Region

	''' <summary>
	''' Returns True only if every company database was updated; an empty company table also yields
	''' True. doRepair is passed through unchanged to each UpdateFirmenDb call.
	''' </summary>
	Public Function PerformDBUpdate(ByVal velveLorDbSettings As DbSettings, ByVal doRepair As Boolean) As Boolean
		Dim dsFirmen As New DataSet
		Dim firmaDbSettings As DbSettings

		'**************************************
		' Einlesen der Firmendatenbanken
		Dim connectionString As String = velveLorDbSettings.GetConnectionString()
		Using dbCon As New SqlClient.SqlConnection(connectionString)
			Try
				ProgressMsg1 = "Verbindung zur Datenbank wird hergestellt ..."
				' Resets the step counter left over from an earlier run before the connection
				' attempt.
				CurrentStep = 0
				dbCon.Open()

				'Eigentliches Einlesen der FabrikenListe
				Dim cmd As SqlClient.SqlCommand
				Dim sqlCmd As String
				Dim da As SqlClient.SqlDataAdapter

				sqlCmd = "select * from Velvelor_Firma Order By RecordNr"
				cmd = New SqlClient.SqlCommand(sqlCmd, dbCon)
				da = New SqlClient.SqlDataAdapter(cmd)

				' Loads the whole company list into memory so the connection can be closed before
				' the per-company work opens its own connections.
				da.Fill(dsFirmen, "Velvelor_Firma")
			Catch ex As Exception
				' A failure to connect or to read the list ends the run before any company
				' database is touched.
				ErrMsg = "Die Verbindung mit der Datenbank ist fehlgeschlagen." + vbNewLine + vbNewLine + ex.Message
				ProgressMsg1 = ErrMsg
				Return False
			End Try
		End Using

		Dim firmenTable As DataTable = dsFirmen.Tables("Velvelor_Firma")
		Dim result As Boolean = True
		For rowIdx As Integer = 0 To firmenTable.Rows.Count - 1
			Dim rwFirma As DataRow = firmenTable.Rows(rowIdx)
			' Company databases are named from RecordNr padded to at least three digits, e.g.
			' 7 -> "velvelor007" and 1234 -> "velvelor1234".
			Dim dbName As String = "velvelor" + CType(rwFirma("RecordNr"), Integer).ToString("000")
			Dim firmenName As String = rwFirma("Firmenname").ToString

			ProgressMsg1 = "Akualisiere Firmen-Datenbank " + (rowIdx + 1).ToString + " von " + firmenTable.Rows.Count.ToString + " (Firma: " + firmenName + ")"

			' Each company gets a fresh copy of the central settings with only InitialDb replaced,
			' so the server and credentials stay those of the central database.
			firmaDbSettings = New DbSettings
			firmaDbSettings.Copy(velveLorDbSettings)
			firmaDbSettings.InitialDb = dbName
			result = UpdateFirmenDb(firmaDbSettings, doRepair)
			' Companies after a failed one are not processed; earlier companies keep their
			' committed changes.
			If result = False Then
				Exit For
			End If
		Next

		' Also set after a failure, so ErrMsg rather than this message tells the caller whether
		' the run succeeded.
		ProgressMsg1 = "Datenbank-Aktualisierung beendet."
		Return result
	End Function

	''' <summary>
	''' Everything written after BeginTransaction is either committed together or rolled back
	''' together. Errors before the transaction starts (opening the connection, the existence
	''' checks) only set ErrMsg.
	''' </summary>
	Public Function UpdateFirmenDb(ByVal firmaDbSettings As DbSettings, ByVal doRepair As Boolean) As Boolean
		Dim errText As String = ""
		Dim sqlCmd As String = ""

		Dim connectionString As String = firmaDbSettings.GetConnectionString()

		Dim CultureDE As CultureInfo = CultureInfo.CreateSpecificCulture("de-DE")
		Dim transaction As SqlClient.SqlTransaction = Nothing
		Using dbCon As New SqlClient.SqlConnection(connectionString)
			Try
				dbCon.Open()

				ProgressMsg2 = "Die Datenbank-Tabellen werden eingelesen..."

				'Test, ob die Spalten der Tabelle Projek_Position2 vorhanden sind
				Dim colExistsFertigstellungsGrad As Boolean = DbHelper.DoesColumnExist(dbCon, "Projek_Position2", "Fertigstellungsgrad")
				Dim colExistsRapport As Boolean = DbHelper.DoesColumnExist(dbCon, "Projek_Position2", "Rapport")
				Dim colExistsDatumVon As Boolean = DbHelper.DoesColumnExist(dbCon, "Projek_Position2", "DatumVon")
				Dim colExistsDatumBis As Boolean = DbHelper.DoesColumnExist(dbCon, "Projek_Position2", "DatumBis")

				' test, ob die beiden Tabellen existieren
				Dim tblExists As Boolean = DbHelper.DoesTableExist(dbCon, "Projek_AufmassPositionen")
				Dim tblMainExists As Boolean = DbHelper.DoesTableExist(dbCon, "Projek_Aufmass")

				'Der SqlCommand bekommt als Connection die Verbindung dbCon
				Dim cmd As New SqlClient.SqlCommand
				cmd.Connection = dbCon

				' Die Transaktion, die alle Schreibvorgänge beinhaltet
				transaction = dbCon.BeginTransaction
				'Der SqlCommand bekommt als Transaktion die transaction
				cmd.Transaction = transaction

				'' *** Änderungs-Logik ***
				'' 1) Ergänzen fehlender Spalten in der Tabelle Projek_Position2
				If Not colExistsFertigstellungsGrad Then
					sqlCmd = "ALTER TABLE Projek_Position2 ADD [Fertigstellungsgrad] [float] NULL"
					cmd.CommandText = sqlCmd
					cmd.ExecuteNonQuery()
				End If
				If Not colExistsRapport Then
					sqlCmd = "ALTER TABLE Projek_Position2 ADD [Rapport] [bit] NULL"
					cmd.CommandText = sqlCmd
					cmd.ExecuteNonQuery()
				End If
				If Not colExistsDatumVon Then
					sqlCmd = "ALTER TABLE Projek_Position2 ADD [DatumVon] [datetime] NULL"
					cmd.CommandText = sqlCmd
					cmd.ExecuteNonQuery()
				End If
				If Not colExistsDatumBis Then
					sqlCmd = "ALTER TABLE Projek_Position2 ADD [DatumBis] [datetime] NULL"
					cmd.CommandText = sqlCmd
					cmd.ExecuteNonQuery()
				End If

				'' 2) Einlesen aller Projektpositionen
				If (tblExists Or tblMainExists) And doRepair = False Then
					transaction.Commit()
					ProgressMsg2 = ""
					Return True
				End If

				' In repair mode both tables are dropped and rebuilt from scratch, discarding
				' their earlier contents.
				If tblExists Then
					sqlCmd = "DROP TABLE [Projek_AufmassPositionen]"
					cmd.CommandText = sqlCmd
					cmd.ExecuteNonQuery()
				End If
				If tblMainExists Then
					sqlCmd = "DROP TABLE [Projek_Aufmass]"
					cmd.CommandText = sqlCmd
					cmd.ExecuteNonQuery()
				End If

				sqlCmd = "CREATE TABLE [Projek_AufmassPositionen]("
				sqlCmd += "[RecordNr] [int] IDENTITY(1,1) NOT NULL,"
				sqlCmd += "[PrjNr] [nvarchar](8) NULL,"
				sqlCmd += "[AufmassNr] [int] NULL,"
				sqlCmd += "[Schluessel] [nvarchar](32) NULL,"
				sqlCmd += "[Zeile] [int] NULL,"
				sqlCmd += "[Bezeichnung] [ntext] NULL,"
				sqlCmd += "[Ort1] [nvarchar](40) NULL,"
				sqlCmd += "[Ort2] [nvarchar](40) NULL,"
				sqlCmd += "[Berechnung] [ntext] NULL,"
				sqlCmd += "[Benutzer] [nvarchar](50) NULL,"
				sqlCmd += "[DatumAenderung] [datetime] NULL)"
				cmd.CommandText = sqlCmd
				cmd.ExecuteNonQuery()

				sqlCmd = "CREATE TABLE [Projek_Aufmass]("
				sqlCmd += "[RecordNr] [int] IDENTITY(1,1) NOT NULL,"
				sqlCmd += "[PrjNr] [nvarchar](8) NULL,"
				sqlCmd += "[AufmassNr] [int] NULL,"
				sqlCmd += "[Bezeichnung] [nvarchar](40) NULL)"
				cmd.CommandText = sqlCmd
				cmd.ExecuteNonQuery()

				Dim dsPos As New DataSet
				' Runs after the ALTER statements in the same transaction, so Fertigstellungsgrad
				' is present even on a database that lacked it. Ordering by PrjNr groups each
				' project's rows together.
				sqlCmd = "SELECT RecordNr, PrjNr, Schluessel, IstMengentext, Fertigstellungsgrad FROM Projek_Position2 ORDER BY PrjNr"
				cmd.CommandText = sqlCmd
				Dim da As New SqlClient.SqlDataAdapter(cmd)
				da.Fill(dsPos, "Projek_Position2")
				Dim tblPos As DataTable = dsPos.Tables("Projek_Position2")
				da.Dispose()

				Dim istMengenZeile As String = ""
				Dim istMengenPrjNr As String = ""
				Dim aufmassZeile As Integer = 0
				CurrentStep = 0
				' Step count is per company, so the progress bar restarts for each database.
				StepsCount = tblPos.Rows.Count
				' Einlesen der ursprünglichen Projektdaten
				For Each rwPos As DataRow In tblPos.Rows
					CurrentStep += 1
					ProgressMsg2 = "Update Projekt Positionen: " + CurrentStep.ToString() + " von " + StepsCount.ToString()
					Dim fertigstellungsGrad As Double? = Nothing
					If IsDBNull(rwPos("IstMengentext")) = False AndAlso
					 Len(rwPos("IstMengentext")) > 0 Then
						' Because rows are sorted by PrjNr, one header row with AufmassNr 1 is
						' inserted per distinct project that has IstMengentext.
						If rwPos("PrjNr").ToString() <> istMengenPrjNr Then
							sqlCmd = "INSERT INTO Projek_Aufmass(PrjNr, AufmassNr, Bezeichnung)"
							sqlCmd += " VALUES(@PrjNr,1,'Aufmaß 1')"
							cmd.CommandText = sqlCmd
							cmd.Parameters.Clear()
							cmd.Parameters.AddWithValue("@PrjNr", rwPos("PrjNr").ToString())
							cmd.ExecuteNonQuery()
						End If

						istMengenPrjNr = rwPos("PrjNr").ToString()
						' The text is a sequence of segments separated by '|'.
						Dim arMengen() As String = Split(rwPos("IstMengenText").ToString(), "|")
						aufmassZeile = 0
						' The loop stops one short of UBound, so whatever follows the final '|' is
						' not visited.
						For idx As Integer = 0 To UBound(arMengen) - 1
							' A segment starting with Chr(187) is a label that becomes the
							' Bezeichnung of the next inserted line.
							If Left(arMengen(idx), 1) = Chr(187) Then
								istMengenZeile = Mid(arMengen(idx), 2)
							ElseIf Left(arMengen(idx), Len("Fertigstellung ")) = "Fertigstellung " Then
								' Drops the prefix and the last two characters, e.g.
								' "Fertigstellung 50,5 %" (21 chars) gives Mid(s, 16, 4) = "50,5",
								' which de-DE parses as 50.5.
								Dim istMengenText As String = Trim(Mid(arMengen(idx), Len("Fertigstellung ") + 1, Len(arMengen(idx)) - Len("Fertigstellung ") - 2))
								Dim number As Double
								If Double.TryParse(istMengenText, NumberStyles.Float, CultureDE, number) Then
									fertigstellungsGrad = number
								End If
							Else
								' Every other segment becomes a numbered measurement line; Zeile
								' restarts at 1 for each position.
								aufmassZeile += 1
								sqlCmd = "INSERT INTO Projek_AufmassPositionen (PrjNr, AufmassNr, Schluessel, Zeile, Bezeichnung, Berechnung, Benutzer, DatumAenderung)"
								sqlCmd += " VALUES (@PrjNr, @AufmassNr, @Schluessel, @Zeile, @Bezeichnung, @Berechnung, @Benutzer, @DatumAenderung)"
								cmd.CommandText = sqlCmd
								cmd.Parameters.Clear()
								cmd.Parameters.AddWithValue("@PrjNr", rwPos("PrjNr"))
								cmd.Parameters.AddWithValue("@AufmassNr", 1)
								cmd.Parameters.AddWithValue("@Schluessel", rwPos("Schluessel"))
								cmd.Parameters.AddWithValue("@Zeile", aufmassZeile)
								cmd.Parameters.AddWithValue("@Bezeichnung", istMengenZeile)
								cmd.Parameters.AddWithValue("@Berechnung", arMengen(idx))
								cmd.Parameters.AddWithValue("@Benutzer", "Update")
								cmd.Parameters.AddWithValue("@DatumAenderung", Now)
								cmd.ExecuteNonQuery()
								' The label is consumed by one line only; a label with no
								' following line carries over to the next position's first line.
								istMengenZeile = ""
							End If
						Next
					End If

					' Every position row is updated, with or without IstMengentext, and the
					' completion grade is written only when one was parsed.
					sqlCmd = "UPDATE Projek_Position2 SET ZuAbschlagBerücksichtigen = @ZuAbschlagBerücksichtigen"
					If IsNothing(fertigstellungsGrad) = False Then
						sqlCmd += ", FertigstellungsGrad = @FertigstellungsGrad"
					End If
					sqlCmd += " WHERE RecordNr = @RecordNr"
					cmd.CommandText = sqlCmd
					cmd.Parameters.Clear()
					cmd.Parameters.AddWithValue("@ZuAbschlagBerücksichtigen", True)
					If IsNothing(fertigstellungsGrad) = False Then
						cmd.Parameters.AddWithValue("@FertigstellungsGrad", fertigstellungsGrad)
					End If
					cmd.Parameters.AddWithValue("@RecordNr", rwPos("RecordNr"))
					cmd.ExecuteNonQuery()
				Next

				ProgressMsg2 = "Die Daten werden übertragen..."
				transaction.Commit()
			Catch ex As Exception
				errText = "Es ist ein Fehler bei der Aktualisierung der Datenbank '" + firmaDbSettings.InitialDb + "' aufgetreten."
				errText += vbNewLine + vbNewLine + ex.Message
				ErrMsg = errText

				ProgressMsg2 = "Der vorherige Datenbankinhalt wird wiederhergestellt..."
				' Null when the failure happened before BeginTransaction, in which case nothing
				' was written.
				If transaction IsNot Nothing Then
					transaction.Rollback()
				End If
				ProgressMsg2 = ""
				Return False
			End Try
		End Using
		ProgressMsg2 = ""
		Return True
	End Function
End Class
