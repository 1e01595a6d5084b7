Imports System.Text
Imports MeldaRo.Entities
Imports MeldaRo.Interfaces
Imports Common.Classes

Namespace Repositories
	''' <summary>
	''' Repository Class to handle Waren Entities in database WLGruppe table
	''' </summary>
	''' <remarks></remarks>
	Public Class WLGruppeRepository
		Implements IWLGruppeRepository

		''' <summary>
		''' TableName and DBName are combined by GetTableName into the qualified name used in every
		''' statement, and DBName also selects the database for DBSelect and DBNonQuery.
		''' </summary>
		Public ReadOnly Property TableName As String
			Get
				Return "WLGruppe"
			End Get
		End Property

		Public ReadOnly Property DBName As String
			Get
				Return "Waren"
			End Get
		End Property
		''' <summary>
		''' List of database column names for WLGruppe table in database
		''' </summary>
		''' <remarks></remarks>
		Public ReadOnly Property DBColumns As List(Of String)
			Get
				' A Static local in an instance property lives per instance. This order fixes the
				' column order of the select, insert and update statements. Zaehler must stay in
				' the list because the select reads it and Insert and Update remove it by name.
				Static _DBColumns As List(Of String) = Nothing
				If IsNothing(_DBColumns) Then
					_DBColumns = New List(Of String)
					With _DBColumns
						.Add("Zaehler")
						.Add("Gruppe")
						.Add("Bezeichnung")
						.Add("Hauptgruppe")
						.Add("LieferantNr")
						.Add("Untergruppen")
						.Add("Bild")
					End With
				End If
				Return _DBColumns
			End Get
		End Property

		Private _DA As DataAccess = Nothing

		''' <summary>
		''' create a new instance of WLGruppeRepository class
		''' </summary>
		''' <param name="pWDDBConnection">database connection to be used for queries</param>
		''' <remarks></remarks>
		Public Sub New(pWDDBConnection As WDDBConnection)
			Me._DA = pWDDBConnection.DataAccess
		End Sub

		''' <summary>
		''' Creates an instance of the entity class WLGruppe from a datareader filled with data from WLGruppe table from database
		''' </summary>
		''' <param name="pDataReader">datareader containing data from WLGruppe table from database</param>
		''' <returns>the created wLGruppe entity class instance</returns>
		''' <remarks></remarks>
		Friend Overloads Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As WLGruppe
			Dim lwLGruppe As New WLGruppe
			With lwLGruppe
				' Field names must match DBColumns, as the reader only holds the selected columns.
				.Zaehler = DataAccess.CInt(pDataReader("Zaehler"))
				.Gruppe = DataAccess.CStr(pDataReader("Gruppe"))
				.Bezeichnung = DataAccess.CStr(pDataReader("Bezeichnung"))
				.Hauptgruppe = DataAccess.CStr(pDataReader("Hauptgruppe"))
				.LieferantNr = DataAccess.CStr(pDataReader("LieferantNr"))
				.Untergruppen = DataAccess.CBool(pDataReader("Untergruppen"))
				.Bild = DataAccess.CStr(pDataReader("Bild"))
			End With
			Return lwLGruppe
		End Function

		Private ReadOnly Property SQLSelectString As String
			Get
				Static _SQLSelectString As String = ""
				If String.IsNullOrEmpty(_SQLSelectString) Then
					' Cached after the first call, giving "select Zaehler, Gruppe, Bezeichnung,
					' Hauptgruppe, LieferantNr, Untergruppen, Bild from" plus the qualified table
					' name.
					_SQLSelectString = "select " & String.Join(", ", DBColumns)
					_SQLSelectString &= " from " & _DA.GetTableName(Me.DBName, Me.TableName)
				End If
				Return _SQLSelectString
			End Get
		End Property

		''' <summary>
		''' Creates a dictionary containing the values for the database columns of WLGruppe table to be used as params in dbcommand
		''' </summary>
		''' <param name="pEntity">Entity to create params dictionary from</param>
		''' <returns>the created dictionary</returns>
		''' <remarks></remarks>
		Private Function CreateParamsDictFromEntity(pEntity As WLGruppe) As Dictionary(Of String, Object)
			' Keys double as column and parameter names, so they must equal the DBColumns entries.
			' Zaehler is always added here, and Insert and Update remove it where it is not
			' wanted.
			Dim lDBDict As New Dictionary(Of String, Object)
			With lDBDict
				.Add("Zaehler", pEntity.Zaehler)
				.Add("Gruppe", pEntity.Gruppe)
				.Add("Bezeichnung", pEntity.Bezeichnung)
				.Add("Hauptgruppe", pEntity.Hauptgruppe)
				.Add("LieferantNr", pEntity.LieferantNr)
				.Add("Untergruppen", pEntity.Untergruppen)
				.Add("Bild", pEntity.Bild)
			End With
			Return lDBDict
		End Function

		Private ReadOnly Property SQLInsertString As String
			Get
				Static _SQLInsertString As String = ""
				If String.IsNullOrEmpty(_SQLInsertString) Then
					Dim lCols As New List(Of String)
					lCols.AddRange(DBColumns)
					' Zaehler is never written by the insert, which gives "insert into <table>
					' (Gruppe, Bezeichnung, Hauptgruppe, LieferantNr, Untergruppen, Bild) values
					' (@Gruppe, @Bezeichnung, @Hauptgruppe, @LieferantNr, @Untergruppen, @Bild)".
					lCols.Remove("Zaehler")
					_SQLInsertString = "insert into " & _DA.GetTableName(Me.DBName, Me.TableName)
					_SQLInsertString &= " (" & String.Join(", ", lCols) & ")"
					_SQLInsertString &= " values (@" & String.Join(", @", lCols) & ")"
				End If
				Return _SQLInsertString
			End Get
		End Property

		Private ReadOnly Property SQLUpdateString As String
			Get
				Static _SQLUpdateString As String = ""
				If String.IsNullOrEmpty(_SQLUpdateString) Then
					Dim lSB As New StringBuilder
					Dim lCols As New List(Of String)
					lCols.AddRange(DBColumns)
					lCols.Remove("Zaehler")
					lSB.Append("update " & _DA.GetTableName(Me.DBName, Me.TableName) & " set ")
					lCols.ForEach(Sub(strColName)
														' Columns are bracketed, but in parameter names
														' spaces and hyphens become underscores. No current
														' column has either, so parameter names equal the
														' dictionary keys, and a column with such a
														' character would need a matching key.
														lSB.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", ")
												End Sub)
					' Drops the trailing ", ". The cached string has no where clause and would
					' touch every row as it stands, so Update appends one per call.
					lSB.Remove(lSB.Length - 2, 2)
					_SQLUpdateString = lSB.ToString
				End If
				Return _SQLUpdateString
			End Get
		End Property

		''' <summary>
		''' Deletes a WLGruppe Entity by Id in database
		''' </summary>
		''' <param name="pintZaehler"></param>
		''' <param name="prefstrErrMsg">will contain error message on return if error occured</param>
		''' <remarks></remarks>
		Public Sub Delete(pintZaehler As Integer, ByRef prefstrErrMsg As String) Implements IWLGruppeRepository.Delete
			prefstrErrMsg = ""

			Try
				' An unknown Zaehler returns without deleting and without a message, while a
				' failed load returns with the message set by GetById.
				Dim lWLGruppe As WLGruppe = GetById(pintZaehler, prefstrErrMsg)
				If IsNothing(lWLGruppe) Then Return

				'Untergruppen prüfen
				Dim lHauptGruppe As WLGruppe = Nothing
				' Top-level groups have an empty Hauptgruppe and skip the flag check, so the
				' appended root entry from GetList is never updated.
				If Not String.IsNullOrEmpty(lWLGruppe.Hauptgruppe) Then
					lHauptGruppe = GetByGruppe(lWLGruppe.Hauptgruppe, prefstrErrMsg)
				End If
				If Not IsNothing(lHauptGruppe) Then
					'wenn Hauptgruppe nach dem löschen keine Untergruppen mehr hat hier Flag zurücksetzen
					If lHauptGruppe.UnterWLGruppen.Count <= 1 Then
						' UnterWLGruppen still contains the group being deleted, so a count of 1
						' means it is the last subgroup. For example, with subgroups A and B,
						' deleting A sees 2 and keeps the flag, and deleting B next sees 1 and
						' clears it. The flag is written before the delete runs.
						lHauptGruppe.Untergruppen = False
						Update(lHauptGruppe, prefstrErrMsg)
						If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return
					End If
				End If

				Dim lDBDict As New Dictionary(Of String, Object)
				Dim lSQL As String = "delete from " & _DA.GetTableName(Me.DBName, Me.TableName) & " where Zaehler = @Zaehler"
				lDBDict.Add("Zaehler", pintZaehler)
				' This also deletes rows whose Hauptgruppe equals this Gruppe, one level only.
				' Subgroups of those subgroups are not removed.
				If Not String.IsNullOrEmpty(lWLGruppe.Gruppe) Then
					lSQL &= " or Hauptgruppe = @Gruppe"
					lDBDict.Add("Gruppe", lWLGruppe.Gruppe)
				End If

				_DA.DBNonQuery(Me.DBName, lSQL, lDBDict)

			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
			End Try

		End Sub

		''' <summary>
		''' Gets a WLGruppe Entity by Id from database
		''' </summary>
		''' <param name="pintZaehler">Id to search for</param>
		''' <param name="prefstrErrMsg">will contain error message on return if error occured</param>
		''' <returns>found entity or nothing</returns>
		''' <remarks></remarks>
		Public Function GetById(pintZaehler As Integer, ByRef prefstrErrMsg As String) As WLGruppe Implements IWLGruppeRepository.GetById

			Dim lWLGruppe As WLGruppe = Nothing
			prefstrErrMsg = ""

			Try
				' Each lookup reloads the whole table through GetList. On a load error the list is
				' empty and Nothing is returned with the message set.
				Dim lWLGruppen As List(Of WLGruppe) = GetList(prefstrErrMsg)
				lWLGruppe = lWLGruppen.
					FirstOrDefault(Function(wlg) wlg.Zaehler = pintZaehler)

			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
			End Try

			Return lWLGruppe
		End Function
		''' <summary>
		''' Gets a WLGruppe Entity by Gruppe from database
		''' </summary>
		''' <param name="pstrGruppe">Gruppe to search for</param>
		''' <param name="prefstrErrMsg">will contain error message on return if error occured</param>
		''' <returns>found entity or nothing</returns>
		''' <remarks></remarks>
		Public Function GetByGruppe(pstrGruppe As String, ByRef prefstrErrMsg As String) As WLGruppe Implements IWLGruppeRepository.GetByGruppe

			Dim lWLGruppe As WLGruppe = Nothing
			prefstrErrMsg = ""

			Try
				Dim lWLGruppen As List(Of WLGruppe) = GetList(prefstrErrMsg)
				' Compared case-insensitively but untrimmed, unlike the parent links in GetList.
				' An empty value matches the appended root entry unless a stored row with an empty
				' Gruppe comes first.
				lWLGruppe = lWLGruppen.
					FirstOrDefault(Function(wlg) String.Equals(wlg.Gruppe, pstrGruppe, StringComparison.InvariantCultureIgnoreCase))

			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
			End Try

			Return lWLGruppe
		End Function

		''' <summary>
		''' Gets all WLGruppe Entities from database incl. Hauptgruppe und Untergruppen
		''' </summary>
		''' <param name="prefstrErrMsg">will contain error message on return if error occured</param>
		''' <returns>list found WLGruppe Entities</returns>
		''' <remarks></remarks>
		Public Function GetList(ByRef prefstrErrMsg As String) As List(Of WLGruppe) Implements IWLGruppeRepository.GetList

			Dim lWLGruppen As List(Of WLGruppe) = New List(Of WLGruppe)
			prefstrErrMsg = ""

			Try
				Dim lSQL As String = SQLSelectString

				' dies ist nur wg. performance; wenn eigentliche Daten als Collection aus SQL kommen wird 
				'	genug Konvertierbedarf sein, so dass Cast und ToList sowieso komplett gelaufen sind

				Dim lDBWLGruppen As List(Of WLGruppe) = CType(_DA.DBSelect(Me.DBName, lSQL, Nothing, AddressOf CreateEntityFromDataReader), List(Of Object)) _
														 .OfType(Of WLGruppe).ToList

				' This is a synthetic root that is never stored, with an empty Gruppe and
				' Untergruppen True. Rows with an empty or missing Hauptgruppe link to it as their
				' HauptWLGruppe, and its own empty Hauptgruppe links it to itself unless a stored
				' row with an empty Gruppe comes first.
				lDBWLGruppen.Add(New WLGruppe With {.Gruppe = "", .Hauptgruppe = "", .Bezeichnung = "Warengruppe", .Untergruppen = True})

				'restliche Daten Alpha
				For Each lWLGruppe In lDBWLGruppen
					' Links trim both sides and ignore case, so a Hauptgruppe of " ab" finds group
					' "AB". Entities are new on every call, so these links are a snapshot of this
					' load.
					lWLGruppe.HauptWLGruppe = lDBWLGruppen.FirstOrDefault(Function(wlg) String.Equals(Trim(wlg.Gruppe), Trim(lWLGruppe.Hauptgruppe), StringComparison.InvariantCultureIgnoreCase))
					'nach Flag gehen i.S.v. Ummanteln auch für statische Entities wichtig
					lWLGruppe.UnterWLGruppen = lDBWLGruppen.Where(Function(wlg) (String.Equals(Trim(wlg.Hauptgruppe), Trim(lWLGruppe.Gruppe), StringComparison.InvariantCultureIgnoreCase)) _
																															And (Not String.IsNullOrEmpty(wlg.Gruppe))).ToList
				Next

				lWLGruppen = lDBWLGruppen

			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
			End Try

			Return lWLGruppen
		End Function

		''' <summary>
		''' Inserts a new WLGruppe Entity in database; when empty fields were inserted, it will be filled with default values
		''' </summary>
		''' <param name="pEntity">the Entity to be inserted</param>
		''' <param name="prefstrErrMsg">will contain error message on return if error occured</param>
		''' <remarks></remarks>
		Public Sub Insert(pEntity As WLGruppe, ByRef prefstrErrMsg As String) Implements IWLGruppeRepository.Insert
			prefstrErrMsg = ""

			Try
				'gemäß Vermutung der früheren Errorhandler, dass die Existenz einer Leeren Gruppe programmgesteuert verhindert wurde
				If String.IsNullOrEmpty(pEntity.Gruppe) Then
					' Checked before any database access, so a null or empty Gruppe never reaches
					' the insert.
					prefstrErrMsg = "Leere Gruppe darf nicht in Datenbank eingefügt werden."
					Return
				End If

				'Hauptgruppe prüfen, falls angegeben, und ggf. Untergruppenflag setzen
				If Not String.IsNullOrEmpty(pEntity.Hauptgruppe) Then
					Dim lOberBRC As WLGruppe = GetByGruppe(pEntity.Hauptgruppe, prefstrErrMsg)
					If IsNothing(lOberBRC) Then
						'	6571: use proper msg if Hauptgruppe is nonexistent instead of performing Insert with a Hauptgruppe-key constraint error
						prefstrErrMsg = "Hauptgruppe '" & pEntity.Hauptgruppe & "' existiert nicht."
						Return
					End If
					' The flag is written only when not yet set, and before the insert, so a
					' failed flag update skips the insert.
					If Not lOberBRC.Untergruppen Then
						lOberBRC.Untergruppen = True
						Update(lOberBRC, prefstrErrMsg)
						If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return
					End If
				End If

				Dim lSQL As String = SQLInsertString
				Dim lDBDict As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
				' Removed so the dictionary holds exactly the parameters of the insert string.
				lDBDict.Remove("Zaehler")

				_DA.DBNonQuery(Me.DBName, lSQL, lDBDict)

			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
			End Try

		End Sub

		''' <summary>
		''' Updates an existing WLGruppe Entity in database
		''' </summary>
		''' <param name="pEntity">the Entity to be updated</param>
		''' <param name="prefstrErrMsg">will contain error message on return if error occured</param>
		''' <remarks></remarks>
		Public Sub Update(pEntity As WLGruppe, ByRef prefstrErrMsg As String) Implements IWLGruppeRepository.Update
			prefstrErrMsg = ""

			Try
				Dim lSQL As String = SQLUpdateString

				' Appended per call, so the cached string stays without a where clause.
				lSQL &= " where [Zaehler] = @Zaehler"

				Dim lDBDict As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
				lDBDict.Remove("Zaehler")

				Dim lActDBParams As New Dictionary(Of String, Object)

				lDBDict.ToList.ForEach(Sub(kvp)
																 lActDBParams.Add(kvp.Key, kvp.Value)
															 End Sub)

				' Zaehler moves from first to last place, matching where @Zaehler appears in the
				' statement after the set list.
				lActDBParams.Add("Zaehler", pEntity.Zaehler)

				_DA.DBNonQuery(Me.DBName, lSQL, lActDBParams)

			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
			End Try

		End Sub

	End Class
End Namespace
