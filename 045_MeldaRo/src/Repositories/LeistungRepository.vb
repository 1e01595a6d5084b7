' Reads, counts, inserts, updates and deletes rows of the Stammdaten table in the SLeist database,
' and converts them to and from Entities.Leistung. The shared DBColumnMapping pairs each entity
' property name with its real column name. The insert, select and update statements are built from
' that mapping on first use and cached per instance, and a non-empty PropertiesFilter narrows
' every statement and parameter set to the listed properties. Every read goes through the private
' GetList, which runs the cached select plus an extra where/order clause, turns each reader row
' into an entity, then attaches calculation groups and pictures from other repositories. Changing
' PropertiesFilter clears the cached statements so the next call rebuilds them, and failures reach
' callers only as text in the ByRef message argument, which is empty on success.
Imports MeldaRo.Interfaces

Namespace Repositories
''' <summary>
''' Each instance keeps its own filter and statement caches, while the column mapping, names and
''' alias are shared by all instances.
''' </summary>
Public Class LeistungRepository
    Implements ILeistungRepository

#Region "Fields"

    ''' <summary>
    ''' Connection given by the caller. DA reaches the database through it, and GetList hands it
    ''' unchanged to the LohnKalk, MatKalk, FremdKalk and LeistungBild repositories it creates.
    ''' </summary>
    Private _DBConn As WDDBConnection
    ''' <summary>
    ''' Holds entity property names, that is DBColumnMapping keys, that restrict every statement and
    ''' parameter set. Empty means all mapped columns. A name that is not a mapping key matches
    ''' nothing and so adds nothing.
    ''' </summary>
    Private _PropertiesFilter As New ObjectModel.ObservableCollection(Of String)

#End Region 'Fields

#Region "Constructors"

    ''' <summary>
    ''' Takes the connection as given; with Nothing the instance can be built, but every later
    ''' database call ends in an error message.
    ''' </summary>
    Public Sub New(ByVal pWDDBConnection As WDDBConnection)
        _DBConn = pWDDBConnection
        ' Event an Class-Level registrieren
        RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        ' Removing before adding leaves exactly one subscription of the handler on this instance's
        ' own collection. Each change to the filter therefore clears the three cached SQL strings
        ' once.
        AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
    End Sub

#End Region 'Constructors

#Region "Properties"

    ''' <summary>
    ''' Nothing marks the mapping as not yet built. After the first access it is filled once and
    ''' then shared by every instance.
    ''' </summary>
    Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
    ''' <summary>
    ''' The key is the entity property name; it is also the SQL parameter name and the suffix of the
    ''' select alias. The value is the column name. The two differ only where the column holds a
    ''' hyphen, e.g. key Kupfer_Gewicht for column Kupfer-Gewicht, because a hyphen cannot appear in
    ''' a property or parameter name. A new column needs an entry here and matching lines in
    ''' CreateEntityFromDataReader and CreateParamsDictFromEntity.
    ''' </summary>
    Public Shared ReadOnly Property DBColumnMapping() As Dictionary(Of String, String)
        Get
            If IsNothing(_DBColumnMapping) Then
                'Datenbanktabellenfelder festlegen
                _DBColumnMapping = New Dictionary(Of String, String)
                With _DBColumnMapping
                    .Add("LeistNr", "LeistNr") 'BENA, Erfasst in PA, Pflicht, Vorlage ist Artikelnummer in PA, ohne Namen nicht möglich
                    .Add("Kurztext", "Kurztext") '   , Erfasst in PA, Optional
                    .Add("Warengruppe", "Warengruppe") ' , Erfasst in PA nur in Korrespondenz, Optional
                    .Add("AngelegtWann", "AngelegtWann") ' - ohne Importfunktion
                    .Add("AngelegtWer", "AngelegtWer") '  , Standardbenutzer für Import, Optional, Vorlage ist Benutzer von PA, ohne Namen nicht möglich
                    .Add("GeändertWann", "GeändertWann") '  - ohne Importfunktion
                    .Add("GeändertWer", "GeändertWer") '  - ohne Importfunktion
                    .Add("BewegungWann", "BewegungWann") '  - ohne Importfunktion
                    .Add("LohnWert", "LohnWert") '  - ohne Importfunktion
                    .Add("MatKosten", "MatKosten") '       Übernehme EK in PA, wenn vorhanden, Optional
                    .Add("MatKostenVK", "MatKostenVK") ' vom Lieferanten, Optional
                    .Add("MatWert", "MatWert") ' - ohne Importfunktion
                    .Add("NettoEK", "NettoEK") ' - ohne Importfunktion
                    .Add("Mengeneinheit", "Mengeneinheit") 'Vorlage ist ME von PA, Optional
                    .Add("Preiseinheit", "Preiseinheit") 'Pflicht, Vorlage ist Stückpreis, Pro1, Pro100 oder Pro1000 von PA, ohne Namen nicht möglich
                    .Add("Rabattgruppe", "Rabattgruppe") ' , Nur aus PA exportieren, wenn nicht in VK-Preis enthalten, Optional
                    .Add("MatchCode", "MatchCode") ' - ohne Importfunktion
                    .Add("Alternativ_Artikelnummer", "Alternativ-Artikelnummer") 'Vorlage aus PA, Optional
                    .Add("Katalogseite", "Katalogseite") ' - ohne Importfunktion
                    .Add("Kupfer_Gewichtsmerker", "Kupfer-Gewichtsmerker") ' - ohne Importfunktion
                    .Add("Kupfer_Kennzahl", "Kupfer-Kennzahl") '- ohne Importfunktion
                    .Add("Kupfer_Gewicht", "Kupfer-Gewicht") '  - ohne Importfunktion
                    .Add("EAN_Nummer", "EAN-Nummer") '- ohne Importfunktion
                    .Add("Anbindungsnummer", "Anbindungsnummer") '- ohne Importfunktion
                    .Add("W_Gruppe", "W-Gruppe") ' - ohne Importfunktion
                    .Add("Kostenart", "Kostenart") '- ohne Importfunktion
                    .Add("Verpackungsmenge", "Verpackungsmenge") '- ohne Importfunktion
                    .Add("Erstellerkürzel", "Erstellerkürzel") '- ohne Importfunktion
                    .Add("Reverenznummer", "Reverenznummer") '- ohne Importfunktion
                    .Add("Langtext", "Langtext") ' , Erfasst in PA, Optional, Wenn fehlt Kurztext verwenden, dann weitere Option 'Kurztext verwenden?'
                    .Add("Dimensionstext", "Dimensionstext") ' - ohne Importfunktion
                    .Add("Notizen", "Notizen") ' - ohne Importfunktion
                    .Add("Streckenpreis", "Streckenpreis") ' - ohne Importfunktion
                    .Add("Lagerpreis", "Lagerpreis") ' - ohne Importfunktion
                    .Add("Rechnungstext", "Rechnungstext") ' - ohne Importfunktion
                    .Add("Qualitätstext", "Qualitätstext") ' - ohne Importfunktion
                    .Add("Umsatz", "Umsatz") ' - ohne Importfunktion
                    .Add("UmsatzVorjahr", "UmsatzVorjahr") ' - ohne Importfunktion
                    .Add("Erlöskonto", "Erlöskonto") ' - ohne Importfunktion
                    .Add("Materialgruppe", "Materialgruppe") ' - ohne Importfunktion
                    .Add("Festpreis", "Festpreis") ' - ohne Importfunktion
                    .Add("Inventurkennzeichen", "Inventurkennzeichen") ' - ohne Importfunktion
                    .Add("Lieferkennzeichen", "Lieferkennzeichen") ' - ohne Importfunktion
                    .Add("Lohngruppe", "Lohngruppe") ' - ohne Importfunktion
                    .Add("Lohnminuten", "Lohnminuten") ' - ohne Importfunktion
                    .Add("LVNr", "LVNr") ' - ohne Importfunktion
                    .Add("MWSt", "MWSt") ' - ohne Importfunktion
                    .Add("Provision", "Provision") ' - ohne Importfunktion
                    .Add("Verwaltung", "Verwaltung") ' - ohne Importfunktion
                    .Add("Materialauflistung", "Materialauflistung") ' - ohne Importfunktion
                    .Add("ListenPreis", "ListenPreis") ' - ohne Importfunktion
                    .Add("ZuAbKalkulation", "ZuAbKalkulation") ' - ohne Importfunktion
                    .Add("AssistentZeile", "AssistentZeile") ' - ohne Importfunktion
                    .Add("Fremdkosten", "Fremdkosten") ' - ohne Importfunktion
                    .Add("Fremdgruppe", "Fremdgruppe") ' - ohne Importfunktion
                    .Add("Fremdminuten", "Fremdminuten") ' - ohne Importfunktion
                    .Add("FertigungMinuten", "FertigungMinuten") ' - ohne Importfunktion
                    ' RecordNr is read by the select but taken out of the insert and update column
                    ' lists, where it serves only as the row key.
                    .Add("RecordNr", "RecordNr") ' - ohne Importfunktion
                    .Add("SubunternehmerNr", "SubunternehmerNr") ' - ohne Importfunktion
                    .Add("EANNummer", "EANNummer") ' - ohne Importfunktion
                    .Add("Variante", "Variante") ' - ohne Importfunktion

                End With
            End If
            Return _DBColumnMapping
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when no connection was supplied. Any statement built afterwards then fails
    ''' with a NullReferenceException inside the calling method's Try, and the text ends up in its
    ''' error message.
    ''' </summary>
    Private ReadOnly Property DA() As Common.Classes.DataAccess
        Get
            If IsNothing(DBConn) Then
                Return Nothing
            Else
                Return DBConn.DataAccess
            End If
        End Get
    End Property

    Private ReadOnly Property DBConn() As WDDBConnection
        Get
            Return _DBConn
        End Get
    End Property

    ''' <summary>
    ''' Database name passed to every DA call. Its first six characters also form the first half of
    ''' TableAlias.
    ''' </summary>
    Public Shared ReadOnly Property DBName() As String
        Get
            Return "SLeist"
        End Get
    End Property

    ''' <summary>
    ''' Hands out the collection itself so callers add or remove property names directly. Each such
    ''' change raises CollectionChanged and invalidates the cached statements.
    ''' </summary>
    Public ReadOnly Property PropertiesFilter As ObjectModel.ObservableCollection(Of String)
        Get
            Return _PropertiesFilter
        End Get
    End Property

    ''' <summary>
    ''' Cached insert statement. Empty means it must be rebuilt, which happens on first use and
    ''' after any filter change.
    ''' </summary>
    Private _SQLInsertString As String = ""
    Private ReadOnly Property SQLInsertString() As String
        Get
            If String.IsNullOrEmpty(_SQLInsertString) Then
                'String zum Einfügen der Daten
                Dim sb As New System.Text.StringBuilder
                ' Applies the same filter test as CreateParamsDictFromEntity, so each placeholder
                ' produced here gets a parameter of the same name.
                Dim colDBCols As New Dictionary(Of String, String)
                For Each colDBColProp As KeyValuePair(Of String, String) In DBColumnMapping
                    'Alle Felder oder getroffene Selektion
                    If (PropertiesFilter.Count = 0) OrElse (PropertiesFilter.Contains(colDBColProp.Key)) Then
                        colDBCols.Add(colDBColProp.Key, colDBColProp.Value)
                    End If
                Next
                ' Removed after filtering, so it is left out whether or not the filter names it.
                ' Insert drops the same key from its parameters to keep both sides in step.
                colDBCols.Remove("RecordNr") 'Autovalue

                ' The Values and Keys of one dictionary enumerate in the same order, so the n-th
                ' column lines up with the n-th parameter.
                Dim listCols As List(Of String) = colDBCols.Values.ToList
                Dim listProps As List(Of String) = colDBCols.Keys.ToList

                ' Example with filter LeistNr and Kurztext: insert into <table> ([LeistNr],
                ' [Kurztext]) values (@LeistNr, @Kurztext). A hyphenated column such as
                ' Alternativ-Artikelnummer pairs with @Alternativ_Artikelnummer.
                sb.Append(String.Format("insert into {0}", DA.GetTableName(DBName, TableName)))
                sb.Append(String.Format(" ([{0}])", String.Join("], [", listCols)))
                sb.Append(String.Format(" values (@{0})", String.Join(", @", listProps)))

                _SQLInsertString = sb.ToString
            End If
            Return _SQLInsertString
        End Get
    End Property

    ''' <summary>
    ''' Cached select text plus the effective user number it was built for. The number is written
    ''' into the join as a literal, so the text is only valid for that one number.
    ''' </summary>
    Private _SQLSelectString As String = ""
    Private _SQLSelectBenutzerNr As Integer = 0
    ''' <summary>
    ''' The effective user number is pintBenutzerNr when pbolRhflgBenutzerSpez is True, otherwise 0.
    ''' It decides which order rows are joined.
    ''' </summary>
    Private ReadOnly Property SQLSelectString(pbolRhflgBenutzerSpez As Boolean, pintBenutzerNr As Integer) As String
        Get
            ' Example: text cached for 0. A call with True and 7 gives 7, so the cache is cleared
            ' and rebuilt. A call with False and 7 gives 0 and reuses the cached text.
            If If(pbolRhflgBenutzerSpez = True, pintBenutzerNr, 0) <> _SQLSelectBenutzerNr Then _SQLSelectString = String.Empty
            If String.IsNullOrEmpty(_SQLSelectString) Then
                'String zum Lesen der Daten
                Dim sb As New System.Text.StringBuilder
                Dim colDBCols As New Dictionary(Of String, String)
                ' Same filter rule as for insert and update, but RecordNr stays in the list so
                ' read entities carry their key.
                For Each colDBColProp As KeyValuePair(Of String, String) In DBColumnMapping
                    'Alle Felder oder getroffene Selektion
                    If (PropertiesFilter.Count = 0) OrElse (PropertiesFilter.Contains(colDBColProp.Key)) Then
                        colDBCols.Add(colDBColProp.Key, colDBColProp.Value)
                    End If
                Next

                sb.Append("select ")
                'Fields
                For Each colDBCol As KeyValuePair(Of String, String) In colDBCols
                    ' Each column gets TableAlias plus the property name as alias, e.g.
                    ' SLeistStammd.[Alternativ-Artikelnummer] as
                    ' [SLeistStammdAlternativ_Artikelnummer]. This is exactly the name
                    ' CreateEntityFromDataReader looks up.
                    sb.Append(String.Format("{0}.[{1}] as [{0}{2}], ", TableAlias, colDBCol.Value, colDBCol.Key))
                Next

                'Subtable-Fields
                LeistungReihenfolgeRepository.DBColumns.ForEach(Sub(strCol) sb.Append(String.Format("{0}.[{1}] as [{0}{1}], ", LeistungReihenfolgeRepository.TableAlias, strCol)))
                ' Drops the trailing ", " left by the last field. The filter limits only
                ' main-table columns; the LeistungReihenfolgeRepository columns are always
                ' selected, under that repository's alias plus the column name.
                sb.Remove(sb.Length - 2, 2) 'letztes Komma entfernen

                'From + Left Join
                sb.Append(String.Format(" from {0} as {1}", DA.GetTableName(DBName, TableName), TableAlias))
                ' The left join keeps every main row even when no order row exists for this
                ' LeistNr and user number; such rows get null order columns.
                sb.Append(String.Format(" left join {0} as {1}", DA.GetFullTableName(LeistungReihenfolgeRepository.DBName, LeistungReihenfolgeRepository.TableName), LeistungReihenfolgeRepository.TableAlias))
                sb.Append(String.Format(" on ({0}.[LeistNr] = {1}.[LeistNr]", TableAlias, LeistungReihenfolgeRepository.TableAlias))
                ' Recomputes the same effective number as the cache check at the top, so the value
                ' stored below matches the text just built.
                Dim intBenutzerNr% = If(pbolRhflgBenutzerSpez = True, pintBenutzerNr, 0)
                ' With user number 7 the join ends in: and <order alias>.BenutzerNr = 7).
                sb.Append(String.Format(" and {1}.BenutzerNr = {0})", intBenutzerNr.ToString, LeistungReihenfolgeRepository.TableAlias))

                _SQLSelectString = sb.ToString
                ' Stored together with the text so the next call can tell whether the cached join
                ' still fits.
                _SQLSelectBenutzerNr = intBenutzerNr
            End If
            Return _SQLSelectString
        End Get
    End Property

    ''' <summary>
    ''' Cached update prefix without a where clause. Update appends the RecordNr condition each
    ''' time, so the cache never depends on the row.
    ''' </summary>
    Private _SQLUpdateString As String = ""
    Private ReadOnly Property SQLUpdateString() As String
        Get
            If String.IsNullOrEmpty(_SQLUpdateString) Then
                'String zum Ändern der Daten
                Dim sb As New System.Text.StringBuilder
                Dim colDBCols As New Dictionary(Of String, String)
                For Each colDBColProp As KeyValuePair(Of String, String) In DBColumnMapping
                    'Alle Felder oder getroffene Selektion
                    If (PropertiesFilter.Count = 0) OrElse (PropertiesFilter.Contains(colDBColProp.Key)) Then
                        colDBCols.Add(colDBColProp.Key, colDBColProp.Value)
                    End If
                Next
                ' RecordNr is the row key used in the where clause, never a column to set.
                colDBCols.Remove("RecordNr") 'Autovalue

                sb.Append(String.Format("update {0} set ", DA.GetTableName(DBName, TableName)))
                For Each kvp As KeyValuePair(Of String, String) In colDBCols
                    ' Example with filter Kurztext only: update <table> set [Kurztext]=@Kurztext,
                    ' with the trailing comma removed just below.
                    sb.Append(String.Format("[{0}]=@{1}, ", kvp.Value, kvp.Key))
                Next
                sb.Remove(sb.Length - 2, 2) 'letztes Komma entfernen
                _SQLUpdateString = sb.ToString
            End If
            Return _SQLUpdateString
        End Get
    End Property

    ''' <summary>
    ''' Gives SLeistStammd, the first six characters of SLeist and of Stammdaten. It prefixes
    ''' columns in the select, in the reader lookup and in the where clauses of the Get methods, so
    ''' all of them must use this same property.
    ''' </summary>
    Public Shared ReadOnly Property TableAlias() As String
        Get
            Return Left(DBName, 6) & Left(TableName, 6)
        End Get
    End Property

    Public Shared ReadOnly Property TableName() As String
        Get
            Return "Stammdaten"
        End Get
    End Property

#End Region 'Properties

#Region "Methods"

    'Setzt die SQLStrings zurück
    Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        ' Clears all three caches so the next access rebuilds them with the new filter.
        ' _SQLSelectBenutzerNr needs no reset, because an empty select string already forces a
        ' rebuild.
        _SQLInsertString = String.Empty
        _SQLSelectString = String.Empty
        _SQLUpdateString = String.Empty
    End Sub

    ''' <summary>
    ''' DA.DBSelect calls this through a delegate for each row. A property is set only when its
    ''' aliased column is in the result, so with a filter the unselected properties keep the values
    ''' a new Leistung starts with.
    ''' </summary>
    Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Entities.Leistung
        Dim intIdx As Integer
        ' Lists the result's column names by position. The zero-filled array only supplies
        ' FieldCount indices to Select; e.g. FieldCount 3 yields the names at 0, 1 and 2.
        Dim colFieldNames As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(intZero, intIndex) pDataReader.GetName(intIndex)).ToList
        Dim objEntity As New Entities.Leistung
        With objEntity
            ' Looks up TableAlias plus the property name, matching the alias written by
            ' SQLSelectString. A missing column gives -1, and the property is skipped.
            intIdx = colFieldNames.IndexOf(TableAlias & "LeistNr")
            ' The DataAccess helper used for each property follows the type of the entity
            ' property: CStr for texts, CDbl for amounts and minutes, CInt or CByte for numbers
            ' and markers, CDate for timestamps.
            If intIdx >= 0 Then .LeistNr = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Kurztext")
            If intIdx >= 0 Then .Kurztext = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Warengruppe")
            If intIdx >= 0 Then .Warengruppe = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "AngelegtWann")
            If intIdx >= 0 Then .AngelegtWann = Common.Classes.DataAccess.CDate(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "AngelegtWer")
            If intIdx >= 0 Then .AngelegtWer = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "GeändertWann")
            If intIdx >= 0 Then .GeändertWann = Common.Classes.DataAccess.CDate(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "GeändertWer")
            If intIdx >= 0 Then .GeändertWer = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "BewegungWann")
            If intIdx >= 0 Then .BewegungWann = Common.Classes.DataAccess.CDate(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "LohnWert")
            If intIdx >= 0 Then .LohnWert = Common.Classes.DataAccess.CDbl(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "MatKosten")
            If intIdx >= 0 Then .MatKosten = Common.Classes.DataAccess.CDbl(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "MatKostenVK")
            If intIdx >= 0 Then .MatKostenVK = Common.Classes.DataAccess.CDbl(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "MatWert")
            If intIdx >= 0 Then .MatWert = Common.Classes.DataAccess.CDbl(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "NettoEK")
            If intIdx >= 0 Then .NettoEK = Common.Classes.DataAccess.CDbl(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Mengeneinheit")
            If intIdx >= 0 Then .Mengeneinheit = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Preiseinheit")
            If intIdx >= 0 Then .Preiseinheit = Common.Classes.DataAccess.CInt(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Rabattgruppe")
            If intIdx >= 0 Then .Rabattgruppe = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "MatchCode")
            If intIdx >= 0 Then .MatchCode = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Alternativ_Artikelnummer")
            If intIdx >= 0 Then .Alternativ_Artikelnummer = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Katalogseite")
            If intIdx >= 0 Then .Katalogseite = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Kupfer_Gewichtsmerker")
            If intIdx >= 0 Then .Kupfer_Gewichtsmerker = Common.Classes.DataAccess.CByte(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Kupfer_Kennzahl")
            If intIdx >= 0 Then .Kupfer_Kennzahl = Common.Classes.DataAccess.CInt(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Kupfer_Gewicht")
            If intIdx >= 0 Then .Kupfer_Gewicht = Common.Classes.DataAccess.CDbl(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "EAN_Nummer")
            If intIdx >= 0 Then .EAN_Nummer = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Anbindungsnummer")
            If intIdx >= 0 Then .Anbindungsnummer = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "W_Gruppe")
            If intIdx >= 0 Then .W_Gruppe = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Kostenart")
            If intIdx >= 0 Then .Kostenart = Common.Classes.DataAccess.CByte(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Verpackungsmenge")
            If intIdx >= 0 Then .Verpackungsmenge = Common.Classes.DataAccess.CInt(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Erstellerkürzel")
            If intIdx >= 0 Then .Erstellerkürzel = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Reverenznummer")
            If intIdx >= 0 Then .Reverenznummer = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Langtext")
            If intIdx >= 0 Then .Langtext = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Dimensionstext")
            If intIdx >= 0 Then .Dimensionstext = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Notizen")
            If intIdx >= 0 Then .Notizen = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Streckenpreis")
            If intIdx >= 0 Then .Streckenpreis = Common.Classes.DataAccess.CDbl(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Lagerpreis")
            If intIdx >= 0 Then .Lagerpreis = Common.Classes.DataAccess.CDbl(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Rechnungstext")
            If intIdx >= 0 Then .Rechnungstext = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Qualitätstext")
            If intIdx >= 0 Then .Qualitätstext = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Umsatz")
            If intIdx >= 0 Then .Umsatz = Common.Classes.DataAccess.CDbl(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "UmsatzVorjahr")
            If intIdx >= 0 Then .UmsatzVorjahr = Common.Classes.DataAccess.CDbl(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Erlöskonto")
            If intIdx >= 0 Then .Erlöskonto = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Materialgruppe")
            If intIdx >= 0 Then .Materialgruppe = Common.Classes.DataAccess.CInt(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Festpreis")
            If intIdx >= 0 Then .Festpreis = Common.Classes.DataAccess.CDbl(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Inventurkennzeichen")
            If intIdx >= 0 Then .Inventurkennzeichen = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Lieferkennzeichen")
            If intIdx >= 0 Then .Lieferkennzeichen = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Lohngruppe")
            If intIdx >= 0 Then .Lohngruppe = Common.Classes.DataAccess.CInt(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Lohnminuten")
            If intIdx >= 0 Then .Lohnminuten = Common.Classes.DataAccess.CDbl(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "LVNr")
            If intIdx >= 0 Then .LVNr = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "MWSt")
            If intIdx >= 0 Then .MWSt = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Provision")
            If intIdx >= 0 Then .Provision = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Verwaltung")
            If intIdx >= 0 Then .Verwaltung = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Materialauflistung")
            If intIdx >= 0 Then .Materialauflistung = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "ListenPreis")
            If intIdx >= 0 Then .ListenPreis = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "ZuAbKalkulation")
            If intIdx >= 0 Then .ZuAbKalkulation = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "AssistentZeile")
            If intIdx >= 0 Then .AssistentZeile = Common.Classes.DataAccess.CInt(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Fremdkosten")
            If intIdx >= 0 Then .Fremdkosten = Common.Classes.DataAccess.CDbl(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Fremdgruppe")
            If intIdx >= 0 Then .Fremdgruppe = Common.Classes.DataAccess.CInt(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Fremdminuten")
            If intIdx >= 0 Then .Fremdminuten = Common.Classes.DataAccess.CDbl(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "FertigungMinuten")
            If intIdx >= 0 Then .FertigungMinuten = Common.Classes.DataAccess.CDbl(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "RecordNr")
            If intIdx >= 0 Then .RecordNr = Common.Classes.DataAccess.CInt(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "SubunternehmerNr")
            If intIdx >= 0 Then .SubunternehmerNr = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "EANNummer")
            If intIdx >= 0 Then .EANNummer = Common.Classes.DataAccess.CStr(pDataReader(intIdx))
            intIdx = colFieldNames.IndexOf(TableAlias & "Variante")
            If intIdx >= 0 Then .Variante = Common.Classes.DataAccess.CInt(pDataReader(intIdx))
            ' The order columns of the same row are read by LeistungReihenfolgeRepository under
            ' its own alias, so one reader row fills both objects.
            .Reihenfolge = LeistungReihenfolgeRepository.CreateEntityFromDataReader(pDataReader)
        End With
        ' The entity still lacks its calculation groups and pictures; GetList attaches them
        ' afterwards.
        Return objEntity
    End Function

    Private Function CreateParamsDictFromEntity(pEntity As Entities.Leistung) As Dictionary(Of String, Object)
        Dim colParams As New Dictionary(Of String, Object)
        With colParams
            ' NameOf yields the bare property name, e.g. LeistNr. Renaming a property therefore
            ' changes the parameter name and needs the same change in the mapping key.
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.LeistNr))) Then .Add(NameOf(pEntity.LeistNr), pEntity.LeistNr)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Kurztext))) Then .Add(NameOf(pEntity.Kurztext), pEntity.Kurztext)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Warengruppe))) Then .Add(NameOf(pEntity.Warengruppe), pEntity.Warengruppe)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.AngelegtWann))) Then .Add(NameOf(pEntity.AngelegtWann), pEntity.AngelegtWann)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.AngelegtWer))) Then .Add(NameOf(pEntity.AngelegtWer), pEntity.AngelegtWer)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.GeändertWann))) Then .Add(NameOf(pEntity.GeändertWann), pEntity.GeändertWann)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.GeändertWer))) Then .Add(NameOf(pEntity.GeändertWer), pEntity.GeändertWer)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.BewegungWann))) Then .Add(NameOf(pEntity.BewegungWann), pEntity.BewegungWann)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.LohnWert))) Then .Add(NameOf(pEntity.LohnWert), pEntity.LohnWert)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.MatKosten))) Then .Add(NameOf(pEntity.MatKosten), pEntity.MatKosten)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.MatKostenVK))) Then .Add(NameOf(pEntity.MatKostenVK), pEntity.MatKostenVK)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.MatWert))) Then .Add(NameOf(pEntity.MatWert), pEntity.MatWert)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.NettoEK))) Then .Add(NameOf(pEntity.NettoEK), pEntity.NettoEK)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Mengeneinheit))) Then .Add(NameOf(pEntity.Mengeneinheit), pEntity.Mengeneinheit)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Preiseinheit))) Then .Add(NameOf(pEntity.Preiseinheit), pEntity.Preiseinheit)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Rabattgruppe))) Then .Add(NameOf(pEntity.Rabattgruppe), pEntity.Rabattgruppe)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.MatchCode))) Then .Add(NameOf(pEntity.MatchCode), pEntity.MatchCode)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Alternativ_Artikelnummer))) Then .Add(NameOf(pEntity.Alternativ_Artikelnummer), pEntity.Alternativ_Artikelnummer)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Katalogseite))) Then .Add(NameOf(pEntity.Katalogseite), pEntity.Katalogseite)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Kupfer_Gewichtsmerker))) Then .Add(NameOf(pEntity.Kupfer_Gewichtsmerker), pEntity.Kupfer_Gewichtsmerker)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Kupfer_Kennzahl))) Then .Add(NameOf(pEntity.Kupfer_Kennzahl), pEntity.Kupfer_Kennzahl)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Kupfer_Gewicht))) Then .Add(NameOf(pEntity.Kupfer_Gewicht), pEntity.Kupfer_Gewicht)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.EAN_Nummer))) Then .Add(NameOf(pEntity.EAN_Nummer), pEntity.EAN_Nummer)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Anbindungsnummer))) Then .Add(NameOf(pEntity.Anbindungsnummer), pEntity.Anbindungsnummer)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.W_Gruppe))) Then .Add(NameOf(pEntity.W_Gruppe), pEntity.W_Gruppe)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Kostenart))) Then .Add(NameOf(pEntity.Kostenart), pEntity.Kostenart)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Verpackungsmenge))) Then .Add(NameOf(pEntity.Verpackungsmenge), pEntity.Verpackungsmenge)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Erstellerkürzel))) Then .Add(NameOf(pEntity.Erstellerkürzel), pEntity.Erstellerkürzel)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Reverenznummer))) Then .Add(NameOf(pEntity.Reverenznummer), pEntity.Reverenznummer)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Langtext))) Then .Add(NameOf(pEntity.Langtext), pEntity.Langtext)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Dimensionstext))) Then .Add(NameOf(pEntity.Dimensionstext), pEntity.Dimensionstext)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Notizen))) Then .Add(NameOf(pEntity.Notizen), pEntity.Notizen)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Streckenpreis))) Then .Add(NameOf(pEntity.Streckenpreis), pEntity.Streckenpreis)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Lagerpreis))) Then .Add(NameOf(pEntity.Lagerpreis), pEntity.Lagerpreis)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Rechnungstext))) Then .Add(NameOf(pEntity.Rechnungstext), pEntity.Rechnungstext)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Qualitätstext))) Then .Add(NameOf(pEntity.Qualitätstext), pEntity.Qualitätstext)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Umsatz))) Then .Add(NameOf(pEntity.Umsatz), pEntity.Umsatz)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.UmsatzVorjahr))) Then .Add(NameOf(pEntity.UmsatzVorjahr), pEntity.UmsatzVorjahr)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Erlöskonto))) Then .Add(NameOf(pEntity.Erlöskonto), pEntity.Erlöskonto)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Materialgruppe))) Then .Add(NameOf(pEntity.Materialgruppe), pEntity.Materialgruppe)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Festpreis))) Then .Add(NameOf(pEntity.Festpreis), pEntity.Festpreis)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Inventurkennzeichen))) Then .Add(NameOf(pEntity.Inventurkennzeichen), pEntity.Inventurkennzeichen)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Lieferkennzeichen))) Then .Add(NameOf(pEntity.Lieferkennzeichen), pEntity.Lieferkennzeichen)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Lohngruppe))) Then .Add(NameOf(pEntity.Lohngruppe), pEntity.Lohngruppe)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Lohnminuten))) Then .Add(NameOf(pEntity.Lohnminuten), pEntity.Lohnminuten)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.LVNr))) Then .Add(NameOf(pEntity.LVNr), pEntity.LVNr)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.MWSt))) Then .Add(NameOf(pEntity.MWSt), pEntity.MWSt)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Provision))) Then .Add(NameOf(pEntity.Provision), pEntity.Provision)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Verwaltung))) Then .Add(NameOf(pEntity.Verwaltung), pEntity.Verwaltung)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Materialauflistung))) Then .Add(NameOf(pEntity.Materialauflistung), pEntity.Materialauflistung)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.ListenPreis))) Then .Add(NameOf(pEntity.ListenPreis), pEntity.ListenPreis)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.ZuAbKalkulation))) Then .Add(NameOf(pEntity.ZuAbKalkulation), pEntity.ZuAbKalkulation)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.AssistentZeile))) Then .Add(NameOf(pEntity.AssistentZeile), pEntity.AssistentZeile)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Fremdkosten))) Then .Add(NameOf(pEntity.Fremdkosten), pEntity.Fremdkosten)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Fremdgruppe))) Then .Add(NameOf(pEntity.Fremdgruppe), pEntity.Fremdgruppe)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Fremdminuten))) Then .Add(NameOf(pEntity.Fremdminuten), pEntity.Fremdminuten)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.FertigungMinuten))) Then .Add(NameOf(pEntity.FertigungMinuten), pEntity.FertigungMinuten)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.RecordNr))) Then .Add(NameOf(pEntity.RecordNr), pEntity.RecordNr)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.SubunternehmerNr))) Then .Add(NameOf(pEntity.SubunternehmerNr), pEntity.SubunternehmerNr)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.EANNummer))) Then .Add(NameOf(pEntity.EANNummer), pEntity.EANNummer)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Variante))) Then .Add(NameOf(pEntity.Variante), pEntity.Variante)

        End With
        Return colParams
    End Function

    ''' <summary>
    ''' Deletes by RecordNr together with the rows in three related tables. The result shows only in
    ''' prefstrErrMsg.
    ''' </summary>
    Public Sub Delete(ByVal pintRecordNr As Integer, ByRef prefstrErrMsg As String) Implements ILeistungRepository.Delete
        prefstrErrMsg = ""
        Try
            ' The record is fetched first because the related tables are keyed by LeistNr, not by
            ' RecordNr.
            Dim objEntity As Entities.Leistung = Me.GetById(pintRecordNr, prefstrErrMsg)
            ' A missing record ends the call with an empty message, so deleting an unknown
            ' RecordNr is silent. An error from GetById is passed on unchanged.
            If IsNothing(objEntity) Or Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub

            ' Matches on LeistNr, so every main row with this LeistNr is removed, not only the one
            ' with the given RecordNr.
            Dim sqlDelString As String = String.Format("delete from {0} where [LeistNr] = @LeistNr", DA.GetTableName(DBName, TableName))
            Dim colParams As New Dictionary(Of String, Object)
            colParams.Add(NameOf(objEntity.LeistNr), objEntity.LeistNr)
            DA.DBNonQuery(DBName, sqlDelString, colParams)

            ' Rows in Materialauflistung, Bilder2 and Reihenfolge of the same database follow,
            ' each as its own statement. An exception skips the remaining statements and is
            ' reported through prefstrErrMsg.
            sqlDelString = String.Format("delete from {0} where [LeistNr] = @LeistNr", DA.GetTableName(DBName, "Materialauflistung"))
            colParams.Clear()
            colParams.Add(NameOf(objEntity.LeistNr), objEntity.LeistNr)
            DA.DBNonQuery(DBName, sqlDelString, colParams)

            sqlDelString = String.Format("delete from {0} where [LeistNr] = @LeistNr", DA.GetTableName(DBName, "Bilder2"))
            colParams.Clear()
            colParams.Add(NameOf(objEntity.LeistNr), objEntity.LeistNr)
            DA.DBNonQuery(DBName, sqlDelString, colParams)

            sqlDelString = String.Format("delete from {0} where [LeistNr] = @LeistNr", DA.GetTableName(DBName, "Reihenfolge"))
            colParams.Clear()
            colParams.Add(NameOf(objEntity.LeistNr), objEntity.LeistNr)
            DA.DBNonQuery(DBName, sqlDelString, colParams)

        Catch ex As Exception
            prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Liest einen Datensatz nach LeistNr. Gibt Nothing zurück, wenn kein Datensatz gefunden wurde.
    ''' </summary>
    ''' <param name="prefstrErrMsg">Enthält eine Fehlermeldung, wenn ein Fehler auftritt, sonst einen Leerstring.</param>
    Public Function GetByLeistNr(ByVal pstrLeistNr As String, ByRef prefstrErrMsg As String) As Entities.Leistung Implements ILeistungRepository.GetByLeistNr
        Dim objEntity As Entities.Leistung = Nothing
        prefstrErrMsg = ""
        Try
            ' Example: "A1" gives where (SLeistStammd.[LeistNr] = @LeistNr). An empty or Nothing
            ' value gives where (SLeistStammd.[LeistNr] = @LeistNr or SLeistStammd.[LeistNr] is
            ' null), so rows without a LeistNr match too. The inner format uses only its {1}, the
            ' alias.
            Dim strAddSQL As String = String.Format("where ({1}.[LeistNr] = @LeistNr{0}",
                                                    If(String.IsNullOrEmpty(pstrLeistNr), String.Format(" or {1}.[LeistNr] is null)", pstrLeistNr, TableAlias), ")"),
                                                    TableAlias)
            Dim params As New Dictionary(Of String, Object)
            ' The parameter is added even when empty, because the clause always references
            ' @LeistNr.
            params.Add("LeistNr", pstrLeistNr)
            ' Called without user specifics, so the order join uses BenutzerNr 0. On an error
            ' GetList returns an empty list, and its message is already in prefstrErrMsg.
            Dim colEntities As List(Of Entities.Leistung) = Me.GetList(strAddSQL, params, False, 0, prefstrErrMsg)
            ' With no order by, the database decides which row comes first when several match.
            If colEntities.Count > 0 Then
                objEntity = colEntities.Item(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, True)
        End Try
        Return objEntity
    End Function

    ''' <summary>
    ''' Liest einen Datensatz nach RecordNr. Gibt Nothing zurück, wenn kein Datensatz gefunden wurde.
    ''' </summary>
    ''' <param name="prefstrErrMsg">Enthält eine Fehlermeldung, wenn ein Fehler auftritt, sonst einen Leerstring.</param>
    Public Function GetById(ByVal pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Entities.Leistung Implements ILeistungRepository.GetById
        Dim objEntity As Entities.Leistung = Nothing
        prefstrErrMsg = ""
        Try
            ' RecordNr is qualified with the alias, as the joined order table is also part of the
            ' select.
            Dim strAddSQL As String = String.Format("where {0}.[RecordNr] = @RecordNr", TableAlias)
            Dim params As New Dictionary(Of String, Object)
            params.Add("RecordNr", pintRecordNr)
            Dim colEntities As List(Of Entities.Leistung) = Me.GetList(strAddSQL, params, False, 0, prefstrErrMsg)
            If colEntities.Count > 0 Then
                objEntity = colEntities.Item(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, True)
        End Try
        Return objEntity
    End Function

    ''' <summary>
    ''' Counts directly on the table, without alias, join or filter. Returns 0 when an error
    ''' occurred, with the text in prefstrErrMsg.
    ''' </summary>
    Public Function GetCountByWarengruppe(ByVal pstrWarengruppe As String, ByRef prefstrErrMsg As String) As Integer Implements ILeistungRepository.GetCountByWarengruppe
        Dim intCount As Integer = 0
        prefstrErrMsg = ""
        Try
            ' Unlike GetListByWarengruppe, an empty value gets no extra null test here.
            Dim sqlSelString As String = String.Format("select count(*) from {0} where Warengruppe=@Warengruppe", DA.GetTableName(DBName, TableName))
            Dim colParams As New Dictionary(Of String, Object)
            colParams.Add("Warengruppe", pstrWarengruppe)
            Dim objCount As Object = DA.DBScalar(DBName, sqlSelString, colParams)
            intCount = CInt(objCount)
        Catch ex As Exception
            prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, True)
        End Try
        Return intCount
    End Function

    ''' <summary>
    ''' Core read path for all public Get methods. It runs the cached select plus pstrAddSQL, then
    ''' attaches the labour, material and external calculation groups and the pictures to each
    ''' entity.
    ''' </summary>
    Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), pbolRhflgBenutzerSpez As Boolean, pintBenutzerNr As Integer, ByRef prefstrErrMsg As String) As List(Of Entities.Leistung)
        Dim col As New List(Of Entities.Leistung)
        prefstrErrMsg = ""
        Try
            ' The select text ends with the join, so pstrAddSQL must begin with a where or order
            ' by clause. An empty string leaves the result unfiltered and unsorted.
            Dim sqlSelectString As String = String.Format("{0} {1}", Me.SQLSelectString(pbolRhflgBenutzerSpez, pintBenutzerNr), pstrAddSQL)
            ' DA.DBSelect calls CreateEntityFromDataReader for each row, and OfType keeps only
            ' Leistung results.
            Dim colLst As List(Of Entities.Leistung) =
            DA.DBSelect(DBName, sqlSelectString, pdicParams, AddressOf CreateEntityFromDataReader).OfType(Of Entities.Leistung).ToList
            ' The lookup lists are loaded only when at least one row came back, and once per call
            ' rather than once per entity.
            If colLst.Count > 0 Then
                ' On an error in any of these loads the method returns the still empty col, never
                ' the partly filled colLst.
                Dim ColLohnKalk = New LohnKalkRepository(_DBConn).GetList(prefstrErrMsg) : If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return col
                ' The entry flagged as default is the fallback for entities whose group number
                ' matches no entry.
                Dim DefaultLohnKalk = ColLohnKalk.FirstOrDefault(Function(k) k.DefaultLohngruppe = True)
                Dim ColMatkalk = New MatKalkRepository(_DBConn).GetList(prefstrErrMsg) : If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return col
                Dim DefaultMatKalk = ColMatkalk.FirstOrDefault(Function(k) k.DefaultMatgruppe = True)
                Dim ColFremdKalk = New FremdKalkRepository(_DBConn).GetList(prefstrErrMsg) : If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return col
                Dim DefaultFremdKalk = ColFremdKalk.FirstOrDefault(Function(k) k.DefaultFremdgruppe = True)

                Dim objBildRepo As New LeistungBildRepository(_DBConn)

                ' Besides the three group lookups, pictures are fetched per entity with one
                ' GetListByLeistNr call each. An error there also returns the empty col.
                For Each objLstgEntity In colLst

                    ' Example: Lohngruppe 5, no LohnKalk numbered 5 and a default numbered 1 gives
                    ' that default, and Lohngruppe is rewritten to 1. With no default either, a
                    ' new LohnKalk is attached and Lohngruppe takes its Nummer. Material and
                    ' external groups follow the same three steps.
                    objLstgEntity.LohnKalk = ColLohnKalk.FirstOrDefault(Function(k) k.Nummer = objLstgEntity.Lohngruppe)
                    If IsNothing(objLstgEntity.LohnKalk) Then objLstgEntity.LohnKalk = DefaultLohnKalk
                    If IsNothing(objLstgEntity.LohnKalk) Then objLstgEntity.LohnKalk = New Entities.LohnKalk
                    ' Writing the resolved number back keeps the group field consistent with the
                    ' attached object, so a later Update stores the fallback number.
                    objLstgEntity.Lohngruppe = objLstgEntity.LohnKalk.Nummer

                    objLstgEntity.MatKalk = ColMatkalk.FirstOrDefault(Function(k) k.Nummer = objLstgEntity.Materialgruppe)
                    If IsNothing(objLstgEntity.MatKalk) Then objLstgEntity.MatKalk = DefaultMatKalk
                    If IsNothing(objLstgEntity.MatKalk) Then objLstgEntity.MatKalk = New Entities.MatKalk
                    objLstgEntity.Materialgruppe = objLstgEntity.MatKalk.Nummer

                    objLstgEntity.FremdKalk = ColFremdKalk.FirstOrDefault(Function(k) k.Nummer = objLstgEntity.Fremdgruppe)
                    If IsNothing(objLstgEntity.FremdKalk) Then objLstgEntity.FremdKalk = DefaultFremdKalk
                    If IsNothing(objLstgEntity.FremdKalk) Then objLstgEntity.FremdKalk = New Entities.FremdKalk
                    objLstgEntity.Fremdgruppe = objLstgEntity.FremdKalk.Nummer

                    'einfügen der zugeordneten Bilder
                    objLstgEntity.Bilder = objBildRepo.GetListByLeistNr(objLstgEntity.LeistNr, prefstrErrMsg) : If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return col
                Next
            End If
            ' Reached only when every load succeeded, so callers get either all entities with
            ' their groups and pictures or an empty list.
            col = colLst
        Catch ex As Exception
            prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, True)
        End Try
        Return col
    End Function

    ''' <summary>
    ''' Returns all rows; no extra clause and no parameters, so no sort order is set.
    ''' </summary>
    Public Function GetList(pbolRhflgBenutzerSpez As Boolean, pintBenutzerNr As Integer, ByRef prefstrErrMsg As String) As System.Collections.Generic.List(Of Entities.Leistung) Implements ILeistungRepository.GetList
        Return Me.GetList("", Nothing, pbolRhflgBenutzerSpez, pintBenutzerNr, prefstrErrMsg)
    End Function

    ''' <summary>
    ''' Returns the rows of one Warengruppe, sorted by the order rows of the effective user number.
    ''' </summary>
    Public Function GetListByWarengruppe(pstrWarengruppe As String, pbolRhflgBenutzerSpez As Boolean, pintBenutzerNr As Integer, ByRef prefstrErrMsg As String) As System.Collections.Generic.List(Of Entities.Leistung) Implements ILeistungRepository.GetListByWarengruppe
        Dim colLst As New List(Of Entities.Leistung)
        prefstrErrMsg = ""
        Try
            ' Example for "10": where (SLeistStammd.[Warengruppe] = @Warengruppe) order by <order
            ' alias>.[ReihenfolgeNr], SLeistStammd.[LeistNr]. An empty value also matches a null
            ' Warengruppe. LeistNr breaks ties, including between rows without an order entry.
            Dim strAddSQL As String = String.Format("where ({1}.[Warengruppe] = @Warengruppe{0} order by {2}.[ReihenfolgeNr], {1}.[LeistNr]",
                                                    If(String.IsNullOrEmpty(pstrWarengruppe), String.Format(" or {1}.[Warengruppe] is null)", pstrWarengruppe, TableAlias), ")"),
                                                    TableAlias, LeistungReihenfolgeRepository.TableAlias)
            Dim params As New Dictionary(Of String, Object)
            params.Add("Warengruppe", pstrWarengruppe)
            ' The user flag and number pass through, so the join and the sort follow that user's
            ' order rows.
            colLst = Me.GetList(strAddSQL, params, pbolRhflgBenutzerSpez, pintBenutzerNr, prefstrErrMsg)
        Catch ex As Exception
            prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, True)
        End Try
        Return colLst
    End Function

    ''' <summary>
    ''' Inserts one row with the filtered columns. RecordNr is left for the database to assign.
    ''' </summary>
    Public Sub Insert(ByVal pEntity As Entities.Leistung, ByRef prefstrErrMsg As String) Implements ILeistungRepository.Insert
        prefstrErrMsg = ""
        Try
            ' Taken before the parameters. The filter must not change between the two, or
            ' statement and parameters would cover different properties.
            Dim sqlInsString As String = SQLInsertString
            Dim colParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            ' RecordNr is not in the column list of SQLInsertString, so its parameter is dropped
            ' as well.
            colParams.Remove(NameOf(pEntity.RecordNr)) 'Autovalue
            DA.DBNonQuery(DBName, sqlInsString, colParams)
        Catch ex As Exception
            prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the filtered columns of the row whose RecordNr equals pEntity.RecordNr. A RecordNr
    ''' that matches no row changes nothing and raises no message here.
    ''' </summary>
    Public Sub Update(ByVal pEntity As Entities.Leistung, ByRef prefstrErrMsg As String) Implements ILeistungRepository.Update
        prefstrErrMsg = ""
        Try
            Dim sqlUpdString As String = Me.SQLUpdateString
            'String zum Upton
            sqlUpdString = String.Format("{0} where [RecordNr] = @RecordNr", sqlUpdString)
            'Parameder verwenen
            Dim colParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            ' Must come first: RecordNr is added again below, and Add would throw on a duplicate
            ' key if it were still present. The remaining entries match the set list of
            ' SQLUpdateString.
            colParams.Remove(NameOf(pEntity.RecordNr))
            Dim params As New Dictionary(Of String, Object)
            colParams.ToList.ForEach(Sub(kvp) params.Add(kvp.Key, kvp.Value))
            ' Added regardless of the filter, because the where clause always needs @RecordNr.
            params.Add(NameOf(pEntity.RecordNr), pEntity.RecordNr)

            ' The same DBName and DA path as Insert and Delete. Any exception, including a missing
            ' connection, becomes the text in prefstrErrMsg.
            DA.DBNonQuery(DBName, sqlUpdString, params)
        Catch ex As Exception
            prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub

#End Region 'Methods


End Class
End Namespace
