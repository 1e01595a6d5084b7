' Builds, caches and runs parameterized insert, select and update SQL for the Baustellen table
' through DataAccess, and also runs deletes. It turns reader rows into Baustelle entities and
' entities into parameter dictionaries. The address group given to the constructor fixes DBName,
' which every DataAccess call receives and which also starts the table alias. DBColumnMapping and
' PropertiesFilter together decide which columns take part, and an empty filter means all mapped
' properties. Changing the filter clears the three cached SQL strings through the
' CollectionChanged handler, and the parameter dictionary applies the same filter rule so its keys
' match the @ placeholders.
Imports System.Text

Namespace Common.VB.Data.Repositories
''' <summary>
''' Repository class die CRUD-Logik inkapsuliert. ( Die Datenbankabfragen werden zentral in DataAccess ausgeführt )
''' </summary>
Public Class BaustelleRepository

	''' <summary>
	''' Set only in the constructor; it drives DBName, TableAlias and the Adressgruppe stamped onto
	''' each entity read back.
	''' </summary>
	Private _Adressgruppe As Entities.EnumAdressgruppe
	Private ReadOnly Property Adressgruppe As Entities.EnumAdressgruppe
		Get
			Return Me._Adressgruppe
		End Get
	End Property

	''' <summary>
	''' Set only in the constructor; every SQL statement here is executed through this object, and
	''' table names are resolved by its GetTableName.
	''' </summary>
	Private _DA As Classes.DataAccess
	Private ReadOnly Property DA As Classes.DataAccess
		Get
			Return Me._DA
		End Get
	End Property

	''' <summary>
	''' Shared across all instances and built lazily on first access; the SQL builders iterate it,
	''' so a property missing here never appears in any generated insert, select or update.
	''' </summary>
	Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
	Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
		Get
			If IsNothing(_DBColumnMapping) Then
				_DBColumnMapping = New Dictionary(Of String, String)
				With _DBColumnMapping
					' Abbildung der Property-Namen der Entity auf die DB-Column-Namen der korrespondierenden DB-Tabellen-Columns
					' Wird u.a. benötigt für den korrekten Datenbankzugriff und mappen der zurückgelieferten Query-Ergebnisse.
					.Add("RecordNr", "RecordNr")
					.Add("BaustellenNr", "BaustellenNr")
					.Add("KundenNr", "KundenNr")
					.Add("Name", "Name")
					.Add("Suchwort", "Suchwort")
					.Add("Bauleiter", "Bauleiter")
					.Add("Straße", "Straße")
					.Add("Land", "Land")
					.Add("PLZ", "PLZ")
					.Add("Ort", "Ort")
					.Add("Telefon1", "Telefon1")
					.Add("Telefon2", "Telefon2")
					.Add("Telefax", "Telefax")
					.Add("Bemerkungen", "Bemerkungen")
					.Add("Datum", "Datum")
					.Add("AngelegtWann", "AngelegtWann")
					.Add("AngelegtWer", "AngelegtWer")
					.Add("GeändertWann", "GeändertWann")
					.Add("GeändertWer", "GeändertWer")
				End With
			End If
			Return _DBColumnMapping
		End Get
	End Property

	''' <summary>
	''' Every DataAccess call passes this value as its first argument, and its first six characters
	''' start TableAlias; an address group not listed falls to Case Else and yields an empty string.
	''' </summary>
	Public ReadOnly Property DBName As String
		Get
			Select Case Me.Adressgruppe
				Case Entities.EnumAdressgruppe.Kunde
					Return "SKunde"
				Case Entities.EnumAdressgruppe.Interessent
					Return "SInter"
				Case Entities.EnumAdressgruppe.Lieferant
					Return "SLiefe"
				Case Entities.EnumAdressgruppe.Architekt
					Return "SArchi"
				Case Entities.EnumAdressgruppe.Sonstige
					Return "SAdres"
				Case Else
					Return ""
			End Select
		End Get
	End Property

	''' <summary>
	''' An empty collection means all mapped properties; any entry restricts the SQL strings and the
	''' parameter dictionary to those property names, and any change clears the cached SQL through
	''' the handler wired in the constructor.
	''' </summary>
	Private _PropertiesFilter As New ObjectModel.ObservableCollection(Of String)
	Public ReadOnly Property PropertiesFilter As ObjectModel.ObservableCollection(Of String)
		Get
			Return Me._PropertiesFilter
		End Get
	End Property

	''' <summary>
	''' Empty means not yet built or invalidated by a PropertiesFilter change; the property below
	''' rebuilds it on demand.
	''' </summary>
	Private _SQLInsertString As String = ""

	Private ReadOnly Property SQLInsertString As String
		Get
			' Example with filter {"Name","Ort"}: "insert into <table> ([Name], [Ort]) values
			' (@Name, @Ort)". Column names come from the mapping values, and placeholders come
			' from the keys, which Insert's parameter dictionary also uses.
			If String.IsNullOrEmpty(Me._SQLInsertString) Then
				Dim sb As New StringBuilder
				Dim dicDBColumnMapping As New Dictionary(Of String, String)
				' PropertiesFilter auswerten ( sofern gefüllt )
				For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
					' The same filter rule appears in the select and update builders and in
					' CreateParamsDictFromEntity; changing it in only one place would leave
					' placeholders without matching parameters.
					If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(kvp.Key) Then
						dicDBColumnMapping.Add(kvp.Key, kvp.Value)
					End If
				Next
				' Der RecordNr-Key und -Value wird nicht benötigt, da der DB-Provider den Wert automatisch liefert ( Identity-Column )
				dicDBColumnMapping.Remove("RecordNr")
				' Values and Keys are read from the same dictionary with no change in between, so
				' the column list and the placeholder list stay in matching order.
				Dim lstDBColumnNames As List(Of String) = dicDBColumnMapping.Values.ToList
				Dim lstPropertyNames As List(Of String) = dicDBColumnMapping.Keys.ToList

				' Definitions-Teil des SQL-Strings ( Felder )
				sb.Append("insert into " & Me.DA.GetTableName(Me.DBName, TableName))
				sb.Append(" ([" & String.Join("], [", lstDBColumnNames) & "])")

				' Values-Teil des SQL-Strings ( Param-Values )
				sb.Append(" values (@" & String.Join(", @", lstPropertyNames) & ")")

				Me._SQLInsertString = sb.ToString
			End If

			Return Me._SQLInsertString
		End Get
	End Property

	Private _SQLSelectString As String = ""

	Private ReadOnly Property SQLSelectString As String
		Get
			' Each column is selected under an alias-prefixed name, so CreateEntityFromDataReader
			' can find it even when joined tables share column names. For DBName "SKunde" the
			' alias is "SKundeBauste", and Name becomes SKundeBauste.[Name] as [SKundeBausteName].
			If String.IsNullOrEmpty(Me._SQLSelectString) Then
				Dim sb As New StringBuilder
				Dim dicDBColumnMapping As New Dictionary(Of String, String)
				' PropertiesFilter auswerten ( sofern gefüllt )
				For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
					' RecordNr is kept here, unlike insert and update, so read entities carry
					' their key.
					If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(kvp.Key) Then
						dicDBColumnMapping.Add(kvp.Key, kvp.Value)
					End If
				Next

				sb.Append("select ")
				For Each kvp As KeyValuePair(Of String, String) In dicDBColumnMapping
					sb.Append(Me.TableAlias & ".[" & kvp.Value & "] as [" & Me.TableAlias & kvp.Key & "], ")
				Next
				' letztes Komma und Leerzeichen entfernen
				sb.Remove(sb.Length - 2, 2)

				' The alias is appended after the table name so that the column references built
				' above resolve against this table.
				sb.Append(" from " & Me.DA.GetTableName(Me.DBName, TableName) & " as " & Me.TableAlias)

				Me._SQLSelectString = sb.ToString
			End If

			Return Me._SQLSelectString
		End Get
	End Property

	Private _SQLUpdateString As String = ""

	Private ReadOnly Property SQLUpdateString As String
		Get
			' Produces only "update <table> set [Col]=@Key, ..." without a where clause; Update
			' appends the RecordNr condition to a local copy, so the cached string never contains
			' it.
			If String.IsNullOrEmpty(Me._SQLUpdateString) Then
				Dim sb As New StringBuilder
				Dim dicDBColumnMapping As New Dictionary(Of String, String)
				' PropertiesFilter auswerten ( sofern gefüllt )
				For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
					If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(kvp.Key) Then
						dicDBColumnMapping.Add(kvp.Key, kvp.Value)
					End If
				Next
				' Der RecordNr-Key und -Value wird nicht benötigt, da die eindeutige Adressdatensatz im Where über den RecordNr-Key gekennzeichnet wird.
				dicDBColumnMapping.Remove("RecordNr")

				sb.Append("update " & Me.DA.GetTableName(Me.DBName, TableName) & " set ")
				For Each kvp As KeyValuePair(Of String, String) In dicDBColumnMapping
					sb.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
				Next
				' letztes Komma und Leerzeichen entfernen
				sb.Remove(sb.Length - 2, 2)

				Me._SQLUpdateString = sb.ToString
			End If

			Return Me._SQLUpdateString
		End Get
	End Property


	' Mit diesem Alias identifiziert sich der DataReader als Quelle aller Spalten für die Entity, damit
	' sichergestellt wird, dass ggf. mehrere Spalten aus verschiedenen Tabellen mit gleichem Namen
	' die Mapping-Aktion zwischen DataReader und Entity nicht stört.
	Friend ReadOnly Property TableAlias As String
		Get
			' Left returns the whole string when it is shorter than six characters, so an empty
			' DBName gives the alias "Bauste".
			Return Left(Me.DBName, 6) & Left(TableName, 6)
		End Get
	End Property

	''' <summary>
	''' Shared constant passed with DBName to DA.GetTableName; its first six characters also form
	''' the second half of TableAlias.
	''' </summary>
	Public Shared ReadOnly Property TableName As String
		Get
			Return "Baustellen"
		End Get
	End Property

	''' <summary>
	''' Clears all three caches at once, whatever kind of change occurred, so the next access to
	''' each SQL property rebuilds it with the current filter.
	''' </summary>
	Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
		Me._SQLInsertString = String.Empty
		Me._SQLSelectString = String.Empty
		Me._SQLUpdateString = String.Empty
	End Sub

	''' <summary>
	''' The address group cannot change later, so DBName and TableAlias stay fixed for the lifetime
	''' of the instance.
	''' </summary>
	Public Sub New(pDA As Classes.DataAccess, penuAdressgruppe As Entities.EnumAdressgruppe)
		Me._DA = pDA
		Me._Adressgruppe = penuAdressgruppe

		' Das CollectionChanged-Event wird benötigt, um die SQL-Strings automatisch neu zu erstellen, wenn die
		' PropertiesFilter-Collection sich ändert.
		RemoveHandler Me.PropertiesFilter.CollectionChanged, AddressOf Me.Evt_PropertiesFilter_CollectionChanged
		' Removing first keeps at most one subscription of this handler, so one filter change
		' never runs the reset twice.
		AddHandler Me.PropertiesFilter.CollectionChanged, AddressOf Me.Evt_PropertiesFilter_CollectionChanged
	End Sub

	''' <summary>
	''' Interne Funktion, die aus dem aktuellem Datenbank-Datensatz den Datenbestand für eine Entity-Instanz ermittelt.
	''' </summary>
	''' <param name="pDataReader"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Function CreateEntityFromDataReader(pDataReader As IDataReader) As Entities.Baustelle

		' DataReader-Felder, die in der Entity eine Entsprechung finden
		Dim lstDBColumnNames As List(Of String) = (From intIndex In Enumerable.Range(0, pDataReader.FieldCount)
								  Select pDataReader.GetName(intIndex)).ToList

		' The reader's column names are collected once into a list; each lookup below searches
		' that list, and -1 means the column was left out, for example by PropertiesFilter, so
		' that property keeps its default.
		Dim intFieldIndex As Integer

		' Adressgruppe is not a database column; it comes from this repository's constructor
		' argument.
		Dim objEntity As New Entities.Baustelle With {
			.Adressgruppe = Me.Adressgruppe
		}

		' The lookups expect the alias-prefixed names produced by SQLSelectString, so a query
		' built elsewhere must use the same "as [alias + property]" naming or these properties
		' stay unset.
		intFieldIndex = lstDBColumnNames.IndexOf(Me.TableAlias & "RecordNr")
		If intFieldIndex >= 0 Then objEntity.RecordNr = Classes.DataAccess.CInt(pDataReader(intFieldIndex))

		intFieldIndex = lstDBColumnNames.IndexOf(Me.TableAlias & "BaustellenNr")
		If intFieldIndex >= 0 Then objEntity.BaustellenNr = Classes.DataAccess.CInt(pDataReader(intFieldIndex))

		intFieldIndex = lstDBColumnNames.IndexOf(Me.TableAlias & "KundenNr")
		If intFieldIndex >= 0 Then objEntity.KundenNr = Classes.DataAccess.CStr(pDataReader(intFieldIndex))

		intFieldIndex = lstDBColumnNames.IndexOf(Me.TableAlias & "Name")
		If intFieldIndex >= 0 Then objEntity.Name = Classes.DataAccess.CStr(pDataReader(intFieldIndex))

		intFieldIndex = lstDBColumnNames.IndexOf(Me.TableAlias & "Suchwort")
		If intFieldIndex >= 0 Then objEntity.Suchwort = Classes.DataAccess.CStr(pDataReader(intFieldIndex))

		intFieldIndex = lstDBColumnNames.IndexOf(Me.TableAlias & "Bauleiter")
		If intFieldIndex >= 0 Then objEntity.Bauleiter = Classes.DataAccess.CStr(pDataReader(intFieldIndex))

		intFieldIndex = lstDBColumnNames.IndexOf(Me.TableAlias & "Straße")
		If intFieldIndex >= 0 Then objEntity.Straße = Classes.DataAccess.CStr(pDataReader(intFieldIndex))

		intFieldIndex = lstDBColumnNames.IndexOf(Me.TableAlias & "Land")
		If intFieldIndex >= 0 Then objEntity.Land = Classes.DataAccess.CStr(pDataReader(intFieldIndex))

		intFieldIndex = lstDBColumnNames.IndexOf(Me.TableAlias & "PLZ")
		If intFieldIndex >= 0 Then objEntity.PLZ = Classes.DataAccess.CStr(pDataReader(intFieldIndex))

		intFieldIndex = lstDBColumnNames.IndexOf(Me.TableAlias & "Ort")
		If intFieldIndex >= 0 Then objEntity.Ort = Classes.DataAccess.CStr(pDataReader(intFieldIndex))

		intFieldIndex = lstDBColumnNames.IndexOf(Me.TableAlias & "Telefon1")
		If intFieldIndex >= 0 Then objEntity.Telefon1 = Classes.DataAccess.CStr(pDataReader(intFieldIndex))

		intFieldIndex = lstDBColumnNames.IndexOf(Me.TableAlias & "Telefon2")
		If intFieldIndex >= 0 Then objEntity.Telefon2 = Classes.DataAccess.CStr(pDataReader(intFieldIndex))

		intFieldIndex = lstDBColumnNames.IndexOf(Me.TableAlias & "Telefax")
		If intFieldIndex >= 0 Then objEntity.Telefax = Classes.DataAccess.CStr(pDataReader(intFieldIndex))

		intFieldIndex = lstDBColumnNames.IndexOf(Me.TableAlias & "Bemerkungen")
		If intFieldIndex >= 0 Then objEntity.Bemerkungen = Classes.DataAccess.CStr(pDataReader(intFieldIndex))

		intFieldIndex = lstDBColumnNames.IndexOf(Me.TableAlias & "Datum")
		If intFieldIndex >= 0 Then objEntity.Datum = Classes.DataAccess.CInt(pDataReader(intFieldIndex))

		intFieldIndex = lstDBColumnNames.IndexOf(Me.TableAlias & "AngelegtWann")
		If intFieldIndex >= 0 Then objEntity.AngelegtWann = Classes.DataAccess.CStr(pDataReader(intFieldIndex))

		intFieldIndex = lstDBColumnNames.IndexOf(Me.TableAlias & "AngelegtWer")
		If intFieldIndex >= 0 Then objEntity.AngelegtWer = Classes.DataAccess.CStr(pDataReader(intFieldIndex))

		intFieldIndex = lstDBColumnNames.IndexOf(Me.TableAlias & "GeändertWann")
		If intFieldIndex >= 0 Then objEntity.GeändertWann = Classes.DataAccess.CStr(pDataReader(intFieldIndex))

		intFieldIndex = lstDBColumnNames.IndexOf(Me.TableAlias & "GeändertWer")
		If intFieldIndex >= 0 Then objEntity.GeändertWer = Classes.DataAccess.CStr(pDataReader(intFieldIndex))

		Return objEntity
	End Function

	''' <summary>
	''' CreateParamsDictFromEntity
	''' Erstellt eine Auflistung der Insert/Update-Parameter aus der Entity-Instanz, die die Basis-Werte liefert.
	''' </summary>
	''' <param name="pEntity"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function CreateParamsDictFromEntity(pEntity As Entities.Baustelle) As Dictionary(Of String, Object)

		' Uses the same filter rule as the SQL builders, so the keys line up with the @
		' placeholders of the cached insert or update string; RecordNr is included here and left
		' for the caller to remove or replace.
		Dim dicParams As New Dictionary(Of String, Object)

		With dicParams
			If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("RecordNr")) Then .Add("RecordNr", pEntity.RecordNr)
			If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("BaustellenNr")) Then .Add("BaustellenNr", pEntity.BaustellenNr)
			If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("KundenNr")) Then .Add("KundenNr", pEntity.KundenNr)
			If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Name")) Then .Add("Name", pEntity.Name)
			If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Suchwort")) Then .Add("Suchwort", pEntity.Suchwort)
			If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Bauleiter")) Then .Add("Bauleiter", pEntity.Bauleiter)
			If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Straße")) Then .Add("Straße", pEntity.Straße)
			If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Land")) Then .Add("Land", pEntity.Land)
			If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("PLZ")) Then .Add("PLZ", pEntity.PLZ)
			If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Ort")) Then .Add("Ort", pEntity.Ort)
			If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Telefon1")) Then .Add("Telefon1", pEntity.Telefon1)
			If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Telefon2")) Then .Add("Telefon2", pEntity.Telefon2)
			If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Telefax")) Then .Add("Telefax", pEntity.Telefax)
			If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Bemerkungen")) Then .Add("Bemerkungen", pEntity.Bemerkungen)
			If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Datum")) Then .Add("Datum", pEntity.Datum)
			If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("AngelegtWann")) Then .Add("AngelegtWann", pEntity.AngelegtWann)
			If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("AngelegtWer")) Then .Add("AngelegtWer", pEntity.AngelegtWer)
			If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("GeändertWann")) Then .Add("GeändertWann", pEntity.GeändertWann)
			If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("GeändertWer")) Then .Add("GeändertWer", pEntity.GeändertWer)

		End With

		Return dicParams
	End Function

	''' <summary>
	''' The message is reset to "" on entry, so an empty string after the call means the delete ran
	''' without an exception; a RecordNr matching no row still leaves it empty.
	''' </summary>
	Public Sub Delete(pintRecordNr As Integer,
					  ByRef prefstrErrMsg As String)
		prefstrErrMsg = ""

		Try
			' SQL-Query-Zeichenfolge
			Dim strDeleteSQLString As String = "delete from " & Me.DA.GetTableName(Me.DBName, TableName) &
													   " where [RecordNr] = @RecordNr"

			' Parameterdictionary aufbauen für die Query-Params
			Dim dicQueryParams As New Dictionary(Of String, Object)
			' Add-Methode benötigt einen gültigen non-null String als Key-Wert, also keine Nothings erlaubt, aber Value darf ' Nothing' sein.
			dicQueryParams.Add("RecordNr", pintRecordNr)

			' The delete statement is built on each call and bypasses PropertiesFilter and the
			' cached strings.
			Me.DA.DBNonQuery(Me.DBName, strDeleteSQLString, dicQueryParams)

		Catch ex As Exception
			prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
		End Try

	End Sub

	''' <summary>
	''' Holt einen Datensatz nach der BaustellenNr-KundenNr-Paar.
	''' Ist der Datensatz nicht vorhanden, ist das Rückgabeobjekt NOTHING
	''' </summary>
	''' <param name="pintBaustellenNr"></param>
	''' <param name="pstrKundenNr"></param>
	''' <param name="prefstrErrMsg"></param>
	''' <returns></returns>
	Public Function GetByBaustellenNrKundenNr(pintBaustellenNr As Integer, pstrKundenNr As String, ByRef prefstrErrMsg As String) As Entities.Baustelle

		' Stays Nothing when no row matches or when GetList or this method catches an exception;
		' prefstrErrMsg tells these cases apart.
		Dim objEntity As Entities.Baustelle = Nothing
		prefstrErrMsg = ""

		Try
			' Zero or an empty KundenNr also match NULL columns. For 0 and "" the clause reads
			' "where (A.[BaustellenNr] = @BaustellenNr or A.[BaustellenNr] is null) and
			' (A.[KundenNr] = @KundenNr or A.[KundenNr] is null)"; for 5 and "K1" the "or ... is
			' null" parts are absent.
			Dim strAddSQL As String = "where (" & Me.TableAlias & ".[BaustellenNr] = @BaustellenNr" & If(pintBaustellenNr = 0, " or " & Me.TableAlias & ".[BaustellenNr] is null)", ")")
			strAddSQL = strAddSQL & " and (" & Me.TableAlias & ".[KundenNr] = @KundenNr" & If(String.IsNullOrEmpty(pstrKundenNr), " or " & Me.TableAlias & ".[KundenNr] is null)", ")")
			Dim dicParams As New Dictionary(Of String, Object)
			dicParams.Add("BaustellenNr", pintBaustellenNr)
			dicParams.Add("KundenNr", pstrKundenNr)
			' GetList writes its own caught error into prefstrErrMsg and returns an empty list, so
			' a failed query comes back here as Nothing with the message kept.
			Dim lstEntity As List(Of Entities.Baustelle) = Me.GetList(strAddSQL, dicParams, prefstrErrMsg)
			' If several rows match, the first one returned by the reader is taken.
			If lstEntity.Count > 0 Then
				objEntity = lstEntity(0)
			End If

		Catch ex As Exception
			prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
		End Try

		Return objEntity
	End Function

	''' <summary>
	''' Holt einen Datensatz nach der RecordNr.
	''' Ist der Datensatz nicht vorhanden, ist das Rückgabeobjekt NOTHING
	''' </summary>
	''' <param name="pintRecordNr"></param>
	''' <param name="prefstrErrMsg"></param>
	''' <returns></returns>
	Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Entities.Baustelle

		Dim objEntity As Entities.Baustelle = Nothing
		prefstrErrMsg = ""

		Try
			' The alias prefix is required because SQLSelectString names the table by TableAlias.
			Dim strAddSQL As String = "where " & Me.TableAlias & ".[RecordNr] = @RecordNr"
			Dim dicParams As New Dictionary(Of String, Object)
			dicParams.Add("RecordNr", pintRecordNr)
			Dim lstEntity As List(Of Entities.Baustelle) = Me.GetList(strAddSQL, dicParams, prefstrErrMsg)
			If lstEntity.Count > 0 Then
				objEntity = lstEntity(0)
			End If

		Catch ex As Exception
			prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
		End Try

		Return objEntity
	End Function

	''' <summary>
	''' Liefert die Datensatzliste.
	''' Der Parameter pstrAddSQL spezifiziert den Filter auf die Datensatzmenge.
	''' </summary>
	''' <param name="pstrAddSQL"></param>
	''' <param name="pdicParams"></param>
	''' <param name="prefstrErrMsg"></param>
	''' <returns></returns>
	Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Entities.Baustelle)
		' Created before the Try, so on an exception the caller gets an empty list rather than
		' Nothing.
		Dim lstEntities As New List(Of Entities.Baustelle)
		prefstrErrMsg = ""

		' pstrAddSQL is appended after a single space and may hold a where clause built with
		' TableAlias; its @ names must match the keys of pdicParams.
		Try
			' SQL-Query-Zeichenfolge
			Dim strSelectSQLString As String = Me.SQLSelectString & " " & pstrAddSQL
			' DBQuery
			lstEntities = Me.DA.DBSelect(Me.DBName, strSelectSQLString, pdicParams, AddressOf Me.CreateEntityFromDataReader, New Threading.CancellationToken).OfType(Of Entities.Baustelle).ToList
		Catch ex As Exception
			prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
		End Try

		Return lstEntities
	End Function

	''' <summary>
	''' Passes an empty filter and no parameters, so every row of the table is returned, restricted
	''' to the columns allowed by PropertiesFilter.
	''' </summary>
	Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.Baustelle)
		Return Me.GetList("", Nothing, prefstrErrMsg)
	End Function

	''' <summary>
	''' SQLInsertString omits RecordNr, so the database must supply that value; pEntity.RecordNr is
	''' not updated by this method.
	''' </summary>
	Public Sub Insert(pEntity As Entities.Baustelle, ByRef prefstrErrMsg As String)
		prefstrErrMsg = ""

		Try
			' SQL Insert-String erstellen.
			Dim strInsertSQLString As String = Me.SQLInsertString

			' Parameterdictionary aufbauen
			Dim dicParams As Dictionary(Of String, Object) = Me.CreateParamsDictFromEntity(pEntity)
			' Der RecordNr-Key wird nicht benötigt, da der DB-Provider den Wert automatisch liefert ( Identity-Column )
			dicParams.Remove("RecordNr")
			' After RecordNr is removed, the keys match the placeholders of SQLInsertString one to
			' one, because both were built with the same filter.
			Me.DA.DBNonQuery(Me.DBName, strInsertSQLString, dicParams)

		Catch ex As Exception
			prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
		End Try

	End Sub

	''' <summary>
	''' The where clause always uses pEntity.RecordNr, even when PropertiesFilter leaves RecordNr
	''' out of the set columns.
	''' </summary>
	Public Sub Update(pEntity As Entities.Baustelle, ByRef prefstrErrMsg As String)
		prefstrErrMsg = ""

		Try
			' SQL Update-String erstellen
			Dim strUpdateSQLString As String = Me.SQLUpdateString

			' Appended to the local copy only; the cached SQLUpdateString stays without a where
			' clause for later calls.
			strUpdateSQLString &= " where [RecordNr] = @RecordNr"

			' Parameterdictionary aufbauen
			Dim dicParams As Dictionary(Of String, Object) = Me.CreateParamsDictFromEntity(pEntity)
			' Der RecordNr-Key wird nicht benötigt, da die eindeutige Adressdatensatz im Where über den RecordNr-Key gekennzeichnet wird.
			dicParams.Remove("RecordNr")

			' Einen Eintrag hinzufügen für das Recordnr
			Dim dicQueryParamsWithRecordNr As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
			' RecordNr was removed just before, so the Add below cannot hit a duplicate key.
			dicParams.ToList.ForEach(Sub(kvp) dicQueryParamsWithRecordNr.Add(kvp.Key, kvp.Value))
			' Supplies the @RecordNr of the where clause appended above; without it the statement
			' would reference a parameter that was never passed.
			dicQueryParamsWithRecordNr.Add("RecordNr", pEntity.RecordNr)

			' DBNonQuery ausführen
			Me.DA.DBNonQuery(Me.DBName, strUpdateSQLString, dicQueryParamsWithRecordNr)

		Catch ex As Exception
			' Any exception from building or running the update ends up here as a message; a
			' RecordNr with no matching row raises none and leaves the message empty.
			prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
		End Try
	End Sub

End Class
End Namespace
