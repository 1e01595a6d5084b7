' Maps employee rows between the database and Mitarbeiter entities through a DataAccess instance
' handed to the constructor. A shared dictionary from entity property names to column names drives
' three SQL statements: select, insert and update. Each is built on first use and cached. The same
' property names serve as parameter names and as the suffix of every column alias.
' PropertiesFilter narrows all statements and parameter sets to the names it lists, and any change
' to it clears the cached statements so they are rebuilt. Reads go through the private GetList,
' which appends a WHERE fragment to the select statement and turns each reader row into an entity
' with CreateEntityFromDataReader. Writes pair a cached statement with a parameter dictionary
' built by CreateParamsDictFromEntity.
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports System.Collections.ObjectModel
Imports System.Threading

''' <summary>
''' Reads and writes rows of the Mitarbeiter table in the Velvelor database. SQL is built from
''' DBColumnMapping and limited by PropertiesFilter. Public methods never throw. They return
''' error text through the ByRef message, which is reset to "" at the start, so a non-empty
''' message means failure.
''' </summary>
Public Class VelvelorMitarbeiterRepository

#Region "Fields"

	''' <summary>
	''' Set only by the constructor. Every statement runs through this instance, and it also
	''' resolves the full table name and supplies FirmenNr for GetByNummer.
	''' </summary>
	Private _DA As DataAccess
	Private ReadOnly Property DA() As DataAccess
		Get
			Return _DA
		End Get
	End Property

	Private ReadOnly Property SQLInsertString() As String
		Get
			If String.IsNullOrEmpty(_SQLInsertString) = True Then
				Dim strSQL As New Text.StringBuilder
				Dim dicFields As Dictionary(Of String, String) = New Dictionary(Of String, String)
				For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
					' An empty filter means every mapped property; otherwise only keys listed in
					' the filter count. Matching is exact and case-sensitive, so a filter entry
					' spelled as the column name "Aktiv" matches nothing.
					If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) = True Then
						dicFields.Add(kvp.Key, kvp.Value)
					End If
				Next
				' RecordNr never appears in the insert column list, whatever the filter holds. If
				' the filter already left it out, Remove simply finds nothing.
				dicFields.Remove("RecordNr")
				Dim fieldList As List(Of String) = dicFields.Values.ToList
				Dim fieldParamsList As List(Of String) = dicFields.Keys.ToList
				' Example: with filter {"Name1", "Ort"} this yields "insert into <table> ([Name1],
				' [Ort]) values (@Name1, @Ort)", where <table> is whatever DA.GetTableName
				' returns. Keys and Values of one dictionary enumerate in the same order, so each
				' column lines up with its parameter.
				strSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
				strSQL.Append(" ([" & String.Join("], [", fieldList) & "])")
				strSQL.Append(" values (@" & String.Join(", @", fieldParamsList) & ")")
				_SQLInsertString = strSQL.ToString
			End If
			Return _SQLInsertString
		End Get
	End Property
	''' <summary>
	''' An empty string marks the statement as not yet built. The filter handler resets it to that
	''' state.
	''' </summary>
	Dim _SQLInsertString As String = ""
	''' <summary>
	''' Built once per filter state like the insert statement. Unlike insert and update, RecordNr
	''' stays in the select list, so every read entity carries its key.
	''' </summary>
	Private ReadOnly Property SQLSelectString() As String
		Get
			If String.IsNullOrEmpty(_SQLSelectString) = True Then
				Dim strSQL As New Text.StringBuilder
				Dim dicFields As Dictionary(Of String, String) = New Dictionary(Of String, String)
				For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
					If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) = True Then
						dicFields.Add(kvp.Key, kvp.Value)
					End If
				Next
				strSQL.Append("select ")
				For Each kvp As KeyValuePair(Of String, String) In dicFields
					' Each column is aliased as TableAlias plus the mapping key, so "Name1" is
					' read as [VelvelorMitarbName1]. CreateEntityFromDataReader looks columns up
					' by exactly this name. The key "AktivInPlanBZP" selects the database
					' column "Aktiv" under the alias [VelvelorMitarbAktivInPlanBZP].
					strSQL.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
				Next
				' Drops the trailing ", " left after the last column.
				strSQL.Remove(strSQL.Length - 2, 2)
				' The table gets the same alias that prefixes the column aliases, so WHERE
				' fragments appended by GetList callers refer to columns as VelvelorMitarb.[Name].
				strSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
				_SQLSelectString = strSQL.ToString
			End If
			Return _SQLSelectString
		End Get
	End Property
	Dim _SQLSelectString As String = ""

	Private ReadOnly Property SQLUpdateString() As String
		Get
			If String.IsNullOrEmpty(_SQLUpdateString) = True Then
				Dim strSQL As New Text.StringBuilder
				Dim dicFields As Dictionary(Of String, String) = New Dictionary(Of String, String)
				For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
					If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) = True Then
						dicFields.Add(kvp.Key, kvp.Value)
					End If
				Next
				' Keeping RecordNr out of SET means the key column is never rewritten. It
				' reappears only as the WHERE parameter added by Update.
				dicFields.Remove("RecordNr")
				strSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
				For Each kvp As KeyValuePair(Of String, String) In dicFields
					strSQL.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
				Next
				' Drops the trailing ", " after the last assignment.
				strSQL.Remove(strSQL.Length - 2, 2)
				_SQLUpdateString = strSQL.ToString
			End If
			Return _SQLUpdateString
		End Get
	End Property
	Dim _SQLUpdateString As String = ""

#End Region

#Region "Properties"

	''' <summary>
	''' Shared by all instances and filled on first access. Keys are entity property names, reused
	''' as SQL parameter names and alias suffixes; values are database column names. Only
	''' "AktivInPlanBZP" maps to a differently named column, "Aktiv". A key added here also needs
	''' matching lines in CreateEntityFromDataReader and CreateParamsDictFromEntity. Otherwise a
	''' selected column is never read, or a statement names a parameter that is never supplied.
	''' </summary>
	Public Shared ReadOnly Property DBColumnMapping() As Dictionary(Of String, String)
		Get
			If IsNothing(_DBColumnMapping) = True Then
				_DBColumnMapping = New Dictionary(Of String, String)
				With _DBColumnMapping
					.Add("RecordNr", "RecordNr")
					.Add("MitarbeiterGUID", "MitarbeiterGUID")
					.Add("FirmenNr", "FirmenNr")
					.Add("Nummer", "Nummer")
					.Add("Personalnummer", "Personalnummer")
					.Add("Name1", "Name1")
					.Add("Name2", "Name2")
					.Add("Name3", "Name3")
					.Add("Name4", "Name4")
					.Add("AdressAnrede", "AdressAnrede")
					.Add("BriefAnsprech", "BriefAnsprech")
					.Add("Strasse", "Strasse")
					.Add("Postfach", "Postfach")
					.Add("NKZ", "NKZ")
					.Add("PLZ1", "PLZ1")
					.Add("Ort", "Ort")
					.Add("PLZ2", "PLZ2")
					.Add("Telefon1", "Telefon1")
					.Add("Telefon2", "Telefon2")
					.Add("Telefax", "Telefax")
					.Add("NotizenAdresse", "NotizenAdresse")
					.Add("eMail1", "eMail1")
					.Add("eMail2", "eMail2")
					.Add("Mobil1", "Mobil1")
					.Add("Mobil2", "Mobil2")
					.Add("Geburtstag", "Geburtstag")
					.Add("DatumEintritt", "DatumEintritt")
					.Add("DatumAustritt", "DatumAustritt")
					.Add("Status", "Status")
					.Add("ExportLohn", "ExportLohn")
					.Add("CardID", "CardID")
					.Add("ScanndyID", "ScanndyID")
					.Add("LeistNr", "LeistNr")
					.Add("TomTomID", "TomTomID")
					.Add("SBSFirmenNr", "SBSFirmenNr")
					.Add("AngelegtWer", "AngelegtWer")
					.Add("AngelegtWann", "AngelegtWann")
					.Add("GeaendertWer", "GeaendertWer")
					.Add("GeaendertWann", "GeaendertWann")
					.Add("AktivInPlanBZP", "Aktiv")
					.Add("Fuehrerschein", "Fuehrerschein")
					.Add("SteuerIdentNr", "SteuerIdentNr")
					.Add("BildPfad", "BildPfad")
					.Add("NotizenPerson", "NotizenPerson")
					.Add("Kontonummer", "Kontonummer")
					.Add("Bankleitzahl", "Bankleitzahl")
					.Add("BankName", "BankName")
					.Add("IBAN", "IBAN")
					.Add("BIC", "BIC")
					.Add("Steuerklasse", "Steuerklasse")
					.Add("Kirchensteuer", "Kirchensteuer")
					.Add("AnzahlKinder", "AnzahlKinder")
					.Add("Familienstand", "Familienstand")
					.Add("BerufErlernt", "BerufErlernt")
					.Add("Geburtsort", "Geburtsort")
					.Add("Krankenkasse", "Krankenkasse")
					.Add("UrlaubGesamt", "UrlaubGesamt")
					.Add("UrlaubGenommen", "UrlaubGenommen")
					.Add("UrlaubRestVorjahr", "UrlaubRestVorjahr")
					.Add("KrankTage", "KrankTage")
					.Add("VWL", "VWL")
					.Add("Nationalitaet", "Nationalitaet")
					.Add("RentenVersNr", "RentenVersNr")
					.Add("ArbeitszeitWoche", "ArbeitszeitWoche")
					.Add("BRZBetrieb", "BRZBetrieb")
					.Add("AktivInZeitApp", "AktivInZeitApp")
					.Add("LohnartZeitAppAbweichend", "LohnartZeitAppAbweichend")
					.Add("BildArchivDMSGUID", "BildArchivDMSGUID")
					.Add("ArbeitszeitGruppenGuid", "ArbeitszeitGruppenGuid")
					.Add("AuslastungPlaner", "AuslastungPlaner")
				End With
			End If
			Return _DBColumnMapping
		End Get
	End Property
	''' <summary>
	''' Stays Nothing until DBColumnMapping is first read.
	''' </summary>
	Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

	''' <summary>
	''' Passed as the database name to every DA call and shortened into TableAlias.
	''' </summary>
	Public Shared ReadOnly Property DBName() As String
		Get
			Return "Velvelor"
		End Get
	End Property

	''' <summary>
	''' The property returns the same collection for the repository's lifetime, and callers change
	''' its contents directly. Every Add, Remove or Clear raises CollectionChanged, which discards
	''' the cached SQL.
	''' </summary>
	Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String)
		Get
			Return _PropertiesFilter
		End Get
	End Property
	Dim _PropertiesFilter As New ObservableCollection(Of String)

	''' <summary>
	''' Evaluates to "VelvelorMitarb": the first 6 characters of "Velvelor" and of "Mitarbeiter".
	''' The same value prefixes both the table alias and every column alias. WHERE clauses
	''' passed to GetList must qualify columns with it.
	''' </summary>
	Friend Shared ReadOnly Property TableAlias() As String
		Get
			Return Left(DBName, 6) & Left(TableName, 6)
		End Get
	End Property

	''' <summary>
	''' Combined with DBName by DA.GetTableName for every statement, and shortened into TableAlias.
	''' </summary>
	Public Shared ReadOnly Property TableName() As String
		Get
			Return "Mitarbeiter"
		End Get
	End Property


#End Region

#Region "Methods"

	''' <summary>
	''' Clearing all three caches makes the next read of each SQL property rebuild it from the
	''' current filter. Statements and the dictionaries from CreateParamsDictFromEntity, which apply
	''' the same filter test, then cover the same properties.
	''' </summary>
	Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
		_SQLInsertString = String.Empty
		_SQLSelectString = String.Empty
		_SQLUpdateString = String.Empty
	End Sub

	''' <summary>
	''' The DataAccess instance is kept for the life of the repository and is not replaced
	''' afterwards.
	''' </summary>
	Public Sub New(pDA As DataAccess)
		MyBase.New()
		_DA = pDA
		' Removing before adding leaves the handler attached exactly once, so each filter change
		' clears the caches a single time.
		RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
		AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
	End Sub

#Region "Datenobjekt <> Datareader"

	''' <summary>
	''' Ein Entity-Objekt wird aus dem aktuellen Datensatz befüllt.
	''' </summary>
	''' <param name="pDataReader">Datareader, mit dem aktuell ausgewählten Datensatz, der in ein Datenobjekt umgewandelt werden soll.</param>
	''' <returns>Datenobjekt aus dem aktuellen Datensatz.</returns>
	Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Mitarbeiter
		' Builds the reader's column names by projecting the indexes 0 to FieldCount-1 through
		' GetName; the array's own elements are ignored. For a reader with 3 columns the array has
		' indexes 0, 1 and 2, giving three names in reader order. A reader with no columns gives
		' an empty list.
		Dim colNames As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(zero As Integer, idx As Integer) pDataReader.GetName(idx)).ToList
		Dim iColIdx As Integer
		' Starts from a new entity. Each property below is set only when its aliased column is
		' present, so properties excluded by PropertiesFilter keep Mitarbeiter's default values.
		Dim objEntity As New Mitarbeiter
		With objEntity
			' Lookups use the alias names produced by SQLSelectString, here
			' "VelvelorMitarbRecordNr". IndexOf compares case-sensitively and returns -1 for a
			' missing column, which skips the assignment.
			iColIdx = colNames.IndexOf(TableAlias & "RecordNr")
			If iColIdx >= 0 Then .RecordNr = DataAccess.CInt(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "MitarbeiterGUID")
			If iColIdx >= 0 Then .MitarbeiterGUID = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "FirmenNr")
			If iColIdx >= 0 Then .FirmenNr = DataAccess.CInt(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Nummer")
			If iColIdx >= 0 Then .Nummer = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Personalnummer")
			If iColIdx >= 0 Then .Personalnummer = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Name1")
			If iColIdx >= 0 Then .Name1 = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Name2")
			If iColIdx >= 0 Then .Name2 = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Name3")
			If iColIdx >= 0 Then .Name3 = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Name4")
			If iColIdx >= 0 Then .Name4 = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "AdressAnrede")
			If iColIdx >= 0 Then .AdressAnrede = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "BriefAnsprech")
			If iColIdx >= 0 Then .BriefAnsprech = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Strasse")
			If iColIdx >= 0 Then .Strasse = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Postfach")
			If iColIdx >= 0 Then .Postfach = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "NKZ")
			If iColIdx >= 0 Then .NKZ = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "PLZ1")
			If iColIdx >= 0 Then .PLZ1 = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Ort")
			If iColIdx >= 0 Then .Ort = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "PLZ2")
			If iColIdx >= 0 Then .PLZ2 = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Telefon1")
			If iColIdx >= 0 Then .Telefon1 = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Telefon2")
			If iColIdx >= 0 Then .Telefon2 = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Telefax")
			If iColIdx >= 0 Then .Telefax = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "NotizenAdresse")
			If iColIdx >= 0 Then .NotizenAdresse = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "eMail1")
			If iColIdx >= 0 Then .eMail1 = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "eMail2")
			If iColIdx >= 0 Then .eMail2 = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Mobil1")
			If iColIdx >= 0 Then .Mobil1 = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Mobil2")
			If iColIdx >= 0 Then .Mobil2 = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Geburtstag")
			If iColIdx >= 0 Then .Geburtstag = DataAccess.CDate(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "DatumEintritt")
			If iColIdx >= 0 Then .DatumEintritt = DataAccess.CDate(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "DatumAustritt")
			If iColIdx >= 0 Then .DatumAustritt = DataAccess.CDate(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Status")
			If iColIdx >= 0 Then .Status = DataAccess.CByte(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "ExportLohn")
			If iColIdx >= 0 Then .ExportLohn = DataAccess.CBool(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "CardID")
			If iColIdx >= 0 Then .CardID = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "ScanndyID")
			If iColIdx >= 0 Then .ScanndyID = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "LeistNr")
			If iColIdx >= 0 Then .LeistNr = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "TomTomID")
			If iColIdx >= 0 Then .TomTomID = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "SBSFirmenNr")
			If iColIdx >= 0 Then .SBSFirmenNr = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "AngelegtWer")
			If iColIdx >= 0 Then .AngelegtWer = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "AngelegtWann")
			If iColIdx >= 0 Then .AngelegtWann = DataAccess.CDate(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "GeaendertWer")
			If iColIdx >= 0 Then .GeaendertWer = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "GeaendertWann")
			If iColIdx >= 0 Then .GeaendertWann = DataAccess.CDate(pDataReader(iColIdx))
			' The alias suffix is the mapping key, not the column name, so this reads the database
			' column "Aktiv".
			iColIdx = colNames.IndexOf(TableAlias & "AktivInPlanBZP")
			If iColIdx >= 0 Then .AktivInPlanBZP = DataAccess.CBool(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Fuehrerschein")
			If iColIdx >= 0 Then .Fuehrerschein = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "SteuerIdentNr")
			If iColIdx >= 0 Then .SteuerIdentNr = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "BildPfad")
			If iColIdx >= 0 Then .BildPfad = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "NotizenPerson")
			If iColIdx >= 0 Then .NotizenPerson = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Kontonummer")
			If iColIdx >= 0 Then .Kontonummer = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Bankleitzahl")
			If iColIdx >= 0 Then .Bankleitzahl = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "BankName")
			If iColIdx >= 0 Then .BankName = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "IBAN")
			If iColIdx >= 0 Then .IBAN = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "BIC")
			If iColIdx >= 0 Then .BIC = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Steuerklasse")
			If iColIdx >= 0 Then .Steuerklasse = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Kirchensteuer")
			If iColIdx >= 0 Then .Kirchensteuer = DataAccess.CBool(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "AnzahlKinder")
			If iColIdx >= 0 Then .AnzahlKinder = DataAccess.CInt(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Familienstand")
			If iColIdx >= 0 Then .Familienstand = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "BerufErlernt")
			If iColIdx >= 0 Then .BerufErlernt = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Geburtsort")
			If iColIdx >= 0 Then .Geburtsort = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Krankenkasse")
			If iColIdx >= 0 Then .Krankenkasse = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "UrlaubGesamt")
			If iColIdx >= 0 Then .UrlaubGesamt = DataAccess.CDbl(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "UrlaubGenommen")
			If iColIdx >= 0 Then .UrlaubGenommen = DataAccess.CDbl(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "UrlaubRestVorjahr")
			If iColIdx >= 0 Then .UrlaubRestVorjahr = DataAccess.CDbl(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "KrankTage")
			If iColIdx >= 0 Then .KrankTage = DataAccess.CDbl(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "VWL")
			If iColIdx >= 0 Then .VWL = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "Nationalitaet")
			If iColIdx >= 0 Then .Nationalitaet = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "RentenVersNr")
			If iColIdx >= 0 Then .RentenVersNr = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "ArbeitszeitWoche")
			If iColIdx >= 0 Then .ArbeitszeitWoche = DataAccess.CDbl(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "BRZBetrieb")
			If iColIdx >= 0 Then .BRZBetrieb = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "AktivInZeitApp")
			If iColIdx >= 0 Then .AktivInZeitApp = DataAccess.CBool(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "LohnartZeitAppAbweichend")
			If iColIdx >= 0 Then .LohnartZeitAppAbweichend = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "BildArchivDMSGUID")
			If iColIdx >= 0 Then .BildArchivDMSGUID = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "ArbeitszeitGruppenGuid")
			If iColIdx >= 0 Then .ArbeitszeitGruppenGuid = DataAccess.CStr(pDataReader(iColIdx))
			iColIdx = colNames.IndexOf(TableAlias & "AuslastungPlaner")
			If iColIdx >= 0 Then .AuslastungPlaner = DataAccess.CInt(pDataReader(iColIdx))
		End With
		' One entity is produced per call, from the reader's current row. GetList hands this
		' function to DA.DBSelect as the row converter.
		Return objEntity
	End Function

	''' <summary>
	''' Ein Datenobjekt wird als Dictionary(Of String, Object) zurückgegeben, so dass es direkt übergeben werden kann als Parameterliste an die Datenzugriffsschicht.
	''' </summary>
	''' <param name="pEntity">Datenobjekt, das in das ParamDict konvertiert werden soll.</param>
	''' <returns>Datenobjekt, als Parameterliste.</returns>
	Private Function CreateParamsDictFromEntity(pEntity As Mitarbeiter) As Dictionary(Of String, Object)
		' Keys are mapping keys, the same @ names used in SQLInsertString and SQLUpdateString.
		' Each entry uses the same filter test as the statement builders, so a filtered statement
		' and its parameters name the same properties.
		Dim dicParams As New Dictionary(Of String, Object)
		With dicParams
			' RecordNr is added when the filter allows it, but Insert and Update both remove it
			' again. Update then supplies it separately for the key condition.
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") = True Then
				.Add("RecordNr", pEntity.RecordNr)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MitarbeiterGUID") = True Then
				.Add("MitarbeiterGUID", pEntity.MitarbeiterGUID)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("FirmenNr") = True Then
				.Add("FirmenNr", pEntity.FirmenNr)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Nummer") = True Then
				.Add("Nummer", pEntity.Nummer)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Personalnummer") = True Then
				.Add("Personalnummer", pEntity.Personalnummer)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Name1") = True Then
				.Add("Name1", pEntity.Name1)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Name2") = True Then
				.Add("Name2", pEntity.Name2)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Name3") = True Then
				.Add("Name3", pEntity.Name3)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Name4") = True Then
				.Add("Name4", pEntity.Name4)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AdressAnrede") = True Then
				.Add("AdressAnrede", pEntity.AdressAnrede)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BriefAnsprech") = True Then
				.Add("BriefAnsprech", pEntity.BriefAnsprech)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Strasse") = True Then
				.Add("Strasse", pEntity.Strasse)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Postfach") = True Then
				.Add("Postfach", pEntity.Postfach)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("NKZ") = True Then
				.Add("NKZ", pEntity.NKZ)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PLZ1") = True Then
				.Add("PLZ1", pEntity.PLZ1)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Ort") = True Then
				.Add("Ort", pEntity.Ort)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PLZ2") = True Then
				.Add("PLZ2", pEntity.PLZ2)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Telefon1") = True Then
				.Add("Telefon1", pEntity.Telefon1)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Telefon2") = True Then
				.Add("Telefon2", pEntity.Telefon2)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Telefax") = True Then
				.Add("Telefax", pEntity.Telefax)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("NotizenAdresse") = True Then
				.Add("NotizenAdresse", pEntity.NotizenAdresse)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("eMail1") = True Then
				.Add("eMail1", pEntity.eMail1)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("eMail2") = True Then
				.Add("eMail2", pEntity.eMail2)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Mobil1") = True Then
				.Add("Mobil1", pEntity.Mobil1)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Mobil2") = True Then
				.Add("Mobil2", pEntity.Mobil2)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Geburtstag") = True Then
				.Add("Geburtstag", pEntity.Geburtstag)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DatumEintritt") = True Then
				.Add("DatumEintritt", pEntity.DatumEintritt)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DatumAustritt") = True Then
				.Add("DatumAustritt", pEntity.DatumAustritt)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Status") = True Then
				.Add("Status", pEntity.Status)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ExportLohn") = True Then
				.Add("ExportLohn", pEntity.ExportLohn)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("CardID") = True Then
				.Add("CardID", pEntity.CardID)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ScanndyID") = True Then
				.Add("ScanndyID", pEntity.ScanndyID)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LeistNr") = True Then
				.Add("LeistNr", pEntity.LeistNr)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TomTomID") = True Then
				.Add("TomTomID", pEntity.TomTomID)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SBSFirmenNr") = True Then
				.Add("SBSFirmenNr", pEntity.SBSFirmenNr)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWer") = True Then
				.Add("AngelegtWer", pEntity.AngelegtWer)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWann") = True Then
				.Add("AngelegtWann", pEntity.AngelegtWann)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeaendertWer") = True Then
				.Add("GeaendertWer", pEntity.GeaendertWer)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeaendertWann") = True Then
				.Add("GeaendertWann", pEntity.GeaendertWann)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AktivInPlanBZP") = True Then
				.Add("AktivInPlanBZP", pEntity.AktivInPlanBZP)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Fuehrerschein") = True Then
				.Add("Fuehrerschein", pEntity.Fuehrerschein)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SteuerIdentNr") = True Then
				.Add("SteuerIdentNr", pEntity.SteuerIdentNr)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BildPfad") = True Then
				.Add("BildPfad", pEntity.BildPfad)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("NotizenPerson") = True Then
				.Add("NotizenPerson", pEntity.NotizenPerson)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Kontonummer") = True Then
				.Add("Kontonummer", pEntity.Kontonummer)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bankleitzahl") = True Then
				.Add("Bankleitzahl", pEntity.Bankleitzahl)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BankName") = True Then
				.Add("BankName", pEntity.BankName)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("IBAN") = True Then
				.Add("IBAN", pEntity.IBAN)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BIC") = True Then
				.Add("BIC", pEntity.BIC)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Steuerklasse") = True Then
				.Add("Steuerklasse", pEntity.Steuerklasse)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Kirchensteuer") = True Then
				.Add("Kirchensteuer", pEntity.Kirchensteuer)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnzahlKinder") = True Then
				.Add("AnzahlKinder", pEntity.AnzahlKinder)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Familienstand") = True Then
				.Add("Familienstand", pEntity.Familienstand)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BerufErlernt") = True Then
				.Add("BerufErlernt", pEntity.BerufErlernt)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Geburtsort") = True Then
				.Add("Geburtsort", pEntity.Geburtsort)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Krankenkasse") = True Then
				.Add("Krankenkasse", pEntity.Krankenkasse)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("UrlaubGesamt") = True Then
				.Add("UrlaubGesamt", pEntity.UrlaubGesamt)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("UrlaubGenommen") = True Then
				.Add("UrlaubGenommen", pEntity.UrlaubGenommen)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("UrlaubRestVorjahr") = True Then
				.Add("UrlaubRestVorjahr", pEntity.UrlaubRestVorjahr)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KrankTage") = True Then
				.Add("KrankTage", pEntity.KrankTage)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("VWL") = True Then
				.Add("VWL", pEntity.VWL)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Nationalitaet") = True Then
				.Add("Nationalitaet", pEntity.Nationalitaet)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RentenVersNr") = True Then
				.Add("RentenVersNr", pEntity.RentenVersNr)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArbeitszeitWoche") = True Then
				.Add("ArbeitszeitWoche", pEntity.ArbeitszeitWoche)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BRZBetrieb") = True Then
				.Add("BRZBetrieb", pEntity.BRZBetrieb)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AktivInZeitApp") = True Then
				.Add("AktivInZeitApp", pEntity.AktivInZeitApp)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LohnartZeitAppAbweichend") = True Then
				.Add("LohnartZeitAppAbweichend", pEntity.LohnartZeitAppAbweichend)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BildArchivDMSGUID") = True Then
				.Add("BildArchivDMSGUID", pEntity.BildArchivDMSGUID)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArbeitszeitGruppenGuid") = True Then
				.Add("ArbeitszeitGruppenGuid", pEntity.ArbeitszeitGruppenGuid)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AuslastungPlaner") = True Then
				.Add("AuslastungPlaner", pEntity.AuslastungPlaner)
			End If
		End With
		' With an empty filter the dictionary holds one entry for every mapping key, RecordNr
		' included.
		Return dicParams
	End Function

#End Region

#Region "CRUD: Create, Read, Update, Delete"

	''' <summary>
	''' Builds its own statement instead of using a cached one, so PropertiesFilter has no effect on
	''' it. This method reads back no row count, so a RecordNr that matches no row still leaves the
	''' message empty.
	''' </summary>
	Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
		prefstrErrMsg = ""
		Dim strSQL As String
		Dim dicParams As Dictionary(Of String, Object)
		Try
			' No alias here; the key column is referenced directly in the table's own name.
			strSQL = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
			dicParams = New Dictionary(Of String, Object)
			dicParams.Add("RecordNr", pintRecordNr)
			DA.DBNonQuery(DBName, strSQL, dicParams)
		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
		Finally
		End Try
	End Sub

	''' <summary>
	''' Einzelnes Datenobjekt über die Nummer laden
	''' </summary>
	''' <returns>Datenobjekt aus den Daten der entsprechenden Datenbankzeile.</returns>
	Public Function GetByNummer(pstrNummer As String, ByRef prefstrErrMsg As String) As Mitarbeiter
		Dim objEntity As Mitarbeiter = Nothing
		Dim lstEntities As List(Of Mitarbeiter)
		Dim strAddSQL As String
		Dim dicParams As Dictionary(Of String, Object)
		' Reset before any work, so a message left from an earlier call cannot be mistaken for a
		' failure of this one.
		prefstrErrMsg = ""
		Try
			' An empty or Nothing argument also matches rows whose Nummer is NULL. "K17" gives
			' "where (VelvelorMitarb.[Nummer] = @Nummer)". An empty string gives "where
			' (VelvelorMitarb.[Nummer] = @Nummer or VelvelorMitarb.[Nummer] is null)".
			strAddSQL = "where (" & TableAlias & ".[Nummer] = @Nummer" & If(String.IsNullOrEmpty(pstrNummer) = True, " or " & TableAlias & ".[Nummer] is null)", ")")
			dicParams = New Dictionary(Of String, Object)
			dicParams.Add("Nummer", pstrNummer)
			' GetList catches its own errors, reports them through the same ByRef message and
			' returns an empty list. The Catch below handles only failures outside that call.
			lstEntities = GetList(strAddSQL, dicParams, prefstrErrMsg)
			' Each entity found gets FirmenNr replaced with DA.FirmenNr, whatever the column held.
			' GetByRecordNr does not do this.
			lstEntities.ForEach(Sub(m) m.FirmenNr = DA.FirmenNr)
			' Several rows can match a Nummer. Only the first one returned is used, and since
			' there is no ORDER BY, the database decides which one that is. With no rows the
			' result stays Nothing.
			If lstEntities.Count > 0 Then
				objEntity = lstEntities(0)
			End If
		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
		Finally
		End Try
		Return objEntity
	End Function

	''' <summary>
	''' Returns Nothing when no row matches. Nothing with an empty message means not found; Nothing
	''' with a message means the query failed.
	''' </summary>
	Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Mitarbeiter
		Dim objEntity As Mitarbeiter = Nothing
		Dim lstEntities As List(Of Mitarbeiter)
		Dim strAddSQL As String
		Dim dicParams As Dictionary(Of String, Object)
		prefstrErrMsg = ""
		Try
			' Qualified with TableAlias because the fragment is appended to the aliased select
			' statement.
			strAddSQL = "where " & TableAlias & ".[RecordNr] = @RecordNr"
			dicParams = New Dictionary(Of String, Object)
			dicParams.Add("RecordNr", pintRecordNr)
			lstEntities = GetList(strAddSQL, dicParams, prefstrErrMsg)
			If lstEntities.Count > 0 Then
				objEntity = lstEntities(0)
			End If
		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
		Finally
		End Try
		Return objEntity
	End Function

	''' <summary>
	''' List of Datenobjekte holen
	''' </summary>
	Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Mitarbeiter)
		' Created before the Try, so a failure returns an empty list rather than Nothing. Callers
		' can then test Count without a null check.
		Dim lstEntities As New List(Of Mitarbeiter)
		Dim strSQL As String
		prefstrErrMsg = ""
		Try
			' pstrAddSQL is appended verbatim after a space. It must be a complete clause, use
			' TableAlias-qualified columns and name only parameters present in pdicParams.
			' Example: "... from <table> as VelvelorMitarb where VelvelorMitarb.[RecordNr] =
			' @RecordNr".
			strSQL = SQLSelectString & " " & pstrAddSQL
			' OfType keeps only the Mitarbeiter results and drops any Nothing, so the list holds
			' only entities the converter actually produced.
			lstEntities = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, CancellationToken.None).OfType(Of Mitarbeiter).ToList
		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
		Finally
		End Try
		Return lstEntities
	End Function

	''' <summary>
	''' List of Datenobjekte holen
	''' </summary>
	Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Mitarbeiter)
		' Passes no WHERE fragment and no parameters, so the result is every row, limited to the
		' columns the filter allows.
		Return Me.GetList("", Nothing, prefstrErrMsg)
	End Function

	''' <summary>
	''' Datenobjekt einfügen
	''' </summary>
	Public Sub Insert(pEntity As Mitarbeiter, ByRef prefstrErrMsg As String)
		prefstrErrMsg = ""
		Try
			' The statement and the parameter dictionary below are both derived from the current
			' filter state, so their property sets agree.
			Dim strSQL As String = SQLInsertString
			Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
			' The insert statement has no @RecordNr, so the entity's key is dropped here. This
			' method does not write any value back into pEntity.RecordNr.
			dicParams.Remove("RecordNr")
			DA.DBNonQuery(DBName, strSQL, dicParams)
		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
		Finally
		End Try
	End Sub

	''' <summary>
	''' Datenobjekt aktualisieren
	''' </summary>
	Public Sub Update(pEntity As Mitarbeiter, ByRef prefstrErrMsg As String)
		prefstrErrMsg = ""
		Try
			' Reads the cached SET list into a local string. Appending the WHERE clause creates a
			' new string and leaves the cache unchanged.
			Dim strSQL As String = SQLUpdateString
			strSQL &= " where [RecordNr] = @RecordNr"
			Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
			' RecordNr is removed here and added again at the end directly from pEntity. That way
			' @RecordNr is always supplied even when the filter excludes it, and Dictionary.Add
			' does not throw on a duplicate key when the filter includes it. Example: filter
			' {"Name1"} gives parameters Name1 and RecordNr for "update <table> set [Name1]=@Name1
			' where [RecordNr] = @RecordNr".
			dicParams.Remove("RecordNr")
			Dim dicMergedParams As New Dictionary(Of String, Object)
			' Copies the remaining parameters into a fresh dictionary before the key is added as
			' its last entry.
			dicParams.ToList.ForEach(Sub(kvp) dicMergedParams.Add(kvp.Key, kvp.Value))
			dicMergedParams.Add("RecordNr", pEntity.RecordNr)
			DA.DBNonQuery(DBName, strSQL, dicMergedParams)
		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
		Finally
		End Try
	End Sub

#End Region

#End Region

End Class
