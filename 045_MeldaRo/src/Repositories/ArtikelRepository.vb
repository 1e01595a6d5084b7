' Reads and writes article master rows of the "Stammdaten" table in the "SArtik" database,
' converting them to and from Artikel entities. The column lists of the insert, select and update
' statements all come from the shared DBColumnMapping, narrowed by the per-instance
' PropertiesFilter, and each built statement is cached until the filter changes. The select joins
' the image table and a per-user ordering table, and prefixes every result column with a table
' alias so that CreateEntityFromDataReader and the joined repositories' readers can find their own
' fields by name. The public query and write methods catch exceptions and return the message
' through a ByRef string.
Imports MeldaRo.Helpers
Imports MeldaRo.Entities
Imports MeldaRo.Interfaces
Imports EvbeRo

Namespace Repositories
    ''' <summary>
    ''' Each instance keeps its own PropertiesFilter and cached SQL strings. The column mapping,
    ''' names and alias are Shared, so all instances agree on them.
    ''' </summary>
    Public Class ArtikelRepository
        Implements IArtikelRepository

        ''' <summary>
        ''' Set only by the constructor and never replaced afterwards; the DataAccess object of
        ''' every statement is reached through it.
        ''' </summary>
        Private _DBConn As WDDBConnection
        Private ReadOnly Property DBConn() As WDDBConnection
            Get
                Return _DBConn
            End Get
        End Property

        ''' <summary>
        ''' Yields Nothing when the repository was built without a connection. Any statement
        ''' building or execution then throws, and the public methods' Catch blocks turn that into
        ''' prefstrErrMsg.
        ''' </summary>
        Private ReadOnly Property DA() As Common.Classes.DataAccess
            Get
                If Not IsNothing(DBConn) Then
                    Return DBConn.DataAccess
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Built on first access by DBColumnMapping and shared by all instances. Each key is both
        ''' the Artikel property name and the SQL parameter name; each value is the database column
        ''' name.
        ''' </summary>
        Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
        Public Shared ReadOnly Property DBColumnMapping() As Dictionary(Of String, String)
            Get
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String)
                    With _DBColumnMapping
                        ' Most entries map a name to the same column; only the entries whose
                        ' column contains a hyphen differ.
                        .Add("ArtikelNr", "ArtikelNr")
                        .Add("Kurztext", "Kurztext")
                        .Add("Warengruppe", "Warengruppe")
                        .Add("AngelegtWann", "AngelegtWann")
                        .Add("AngelegtWer", "AngelegtWer")
                        .Add("GeändertWann", "GeändertWann")
                        .Add("GeändertWer", "GeändertWer")
                        .Add("BewegungWann", "BewegungWann")
                        .Add("Rabatt", "Rabatt")
                        .Add("NettoEK", "NettoEK")
                        .Add("Mengeneinheit", "Mengeneinheit")
                        .Add("Preiseinheit", "Preiseinheit")
                        .Add("Rabattgruppe", "Rabattgruppe")
                        .Add("MatchCode", "MatchCode")
                        ' The key uses an underscore where the column has a hyphen. The key
                        ' becomes "@Alternativ_Artikelnummer" as a parameter, while the column is
                        ' written bracketed as "[Alternativ-Artikelnummer]", where the hyphen is
                        ' allowed.
                        .Add("Alternativ_Artikelnummer", "Alternativ-Artikelnummer")
                        .Add("Katalogseite", "Katalogseite")
                        .Add("Kupfer_Gewichtsmerker", "Kupfer-Gewichtsmerker")
                        .Add("Kupfer_Kennzahl", "Kupfer-Kennzahl")
                        .Add("Kupfer_Gewicht", "Kupfer-Gewicht")
                        .Add("EAN_Nummer", "EAN-Nummer")
                        .Add("Anbindungsnummer", "Anbindungsnummer")
                        .Add("W_Gruppe", "W-Gruppe")
                        .Add("Kostenart", "Kostenart")
                        .Add("Verpackungsmenge", "Verpackungsmenge")
                        .Add("Erstellerkürzel", "Erstellerkürzel")
                        .Add("Reverenznummer", "Reverenznummer")
                        .Add("Langtext", "Langtext")
                        .Add("Dimensionstext", "Dimensionstext")
                        .Add("Notizen", "Notizen")
                        .Add("Streckenpreis", "Streckenpreis")
                        .Add("Lagerpreis", "Lagerpreis")
                        .Add("Rechnungstext", "Rechnungstext")
                        .Add("Qualitätstext", "Qualitätstext")
                        .Add("Umsatz", "Umsatz")
                        .Add("UmsatzVorjahr", "UmsatzVorjahr")
                        .Add("Erlöskonto", "Erlöskonto")
                        .Add("Materialgruppe", "Materialgruppe")
                        .Add("Festpreis", "Festpreis")
                        .Add("Inventurkennzeichen", "Inventurkennzeichen")
                        .Add("Lieferkennzeichen", "Lieferkennzeichen")
                        .Add("Lohngruppe", "Lohngruppe")
                        .Add("Lohnminuten", "Lohnminuten")
                        .Add("LVNr", "LVNr")
                        .Add("MWSt", "MWSt")
                        .Add("Provision", "Provision")
                        .Add("Verwaltung", "Verwaltung")
                        .Add("Materialauflistung", "Materialauflistung")
                        .Add("ListenPreis", "ListenPreis")
                        .Add("ZuAbKalkulation", "ZuAbKalkulation")
                        .Add("Inventurmenge", "Inventurmenge")
                        .Add("WDMKennzeichen", "WDMKennzeichen")
                        .Add("BezugsKosten", "BezugsKosten")
                        .Add("KiloPreis", "KiloPreis")
                        .Add("Verschnitt", "Verschnitt")
                        .Add("GewichtProEinheit", "GewichtProEinheit")
                        .Add("Hilfsmittel", "Hilfsmittel")
                        .Add("MitZuschnitt", "MitZuschnitt")
                        .Add("VerschnittBezeichnung", "VerschnittBezeichnung")
                        ' RecordNr is kept in the mapping so selects return it. The insert and
                        ' update builders remove it again, because it is the identity and key
                        ' column.
                        .Add("RecordNr", "RecordNr")
                        .Add("KartonsProPalette", "KartonsProPalette")
                        .Add("ArtikelProKarton", "ArtikelProKarton")
                        .Add("EANNummer", "EANNummer")
                    End With
                End If

                Return _DBColumnMapping
            End Get
        End Property

        ''' <summary>
        ''' Passed as the database argument to every DataAccess call here and supplies the first six
        ''' characters of TableAlias.
        ''' </summary>
        Public Shared ReadOnly Property DBName() As String
            Get
                Return "SArtik"
            End Get
        End Property

        ''' <summary>
        ''' Names of Artikel properties to include; an empty collection means all mapped columns.
        ''' "ArtikelBild" and "Reihenfolge" in the filter control whether the joined repositories'
        ''' columns are selected. Names that are neither mapped nor one of these two have no effect.
        ''' </summary>
        Private _PropertiesFilter As New ObjectModel.ObservableCollection(Of String)
        Public ReadOnly Property PropertiesFilter As ObjectModel.ObservableCollection(Of String)
            Get
                Return _PropertiesFilter
            End Get
        End Property
        ''' <summary>
        ''' Clearing all three caches makes the next access of each SQL property rebuild its
        ''' statement against the new filter. Without this, a filter change would still use the old
        ''' column list while CreateParamsDictFromEntity already used the new one.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

        ''' <summary>
        ''' An empty string means "not built yet"; SQLInsertString fills it, and the filter change
        ''' handler empties it.
        ''' </summary>
        Private _SQLInsertString As String = ""
        Private ReadOnly Property SQLInsertString As String
            Get
                ' Built once per filter state and reused for every later Insert.
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim lstrSB As New System.Text.StringBuilder

                    Dim ldicColumns As New Dictionary(Of String, String)
                    For Each lkvp In DBColumnMapping
                        ' The same test is used in CreateParamsDictFromEntity, so every
                        ' placeholder in the statement has a matching parameter.
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(lkvp.Key) Then
                            ldicColumns.Add(lkvp.Key, lkvp.Value)
                        End If
                    Next

                    ' Die Spalte RecordNr ist als Identity-Spalte formatiert und kann daher in einem Insert nicht befüllt werden!
                    ldicColumns.Remove("RecordNr")

                    ' Column names and parameter names are taken from the same dictionary, so
                    ' position n of the column list pairs with position n of the values list.
                    Dim llstDBColumns As List(Of String) = ldicColumns.Values.ToList
                    Dim llstEntityProps As List(Of String) = ldicColumns.Keys.ToList

                    ' With the filter {"ArtikelNr", "Kurztext"} the result is "insert into <table>
                    ' ([ArtikelNr], [Kurztext]) values (@ArtikelNr, @Kurztext)".
                    lstrSB.Append("insert into " & DA.GetTableName(DBName, TableName))
                    lstrSB.Append(" ([" & String.Join("], [", llstDBColumns) & "])")
                    lstrSB.Append(" values (@" & String.Join(", @", llstEntityProps) & ")")
                    _SQLInsertString = lstrSB.ToString
                End If

                Return _SQLInsertString
            End Get
        End Property

        ''' <summary>
        ''' Cached select text and the user number it was built for; together they form a
        ''' single-entry cache.
        ''' </summary>
        Private _SQLSelectString As String = ""
        Private _SQLSelectBenutzerNr As Integer = 0
        ''' <summary>
        ''' The user number used in the ordering join depends on the two arguments, so the cached
        ''' text is valid only for one effective user number at a time.
        ''' </summary>
        Private ReadOnly Property SQLSelectString(pbolRhflgBenutzerSpez As Boolean, pintBenutzerNr As Integer) As String
            Get
                ' The effective number is pintBenutzerNr when the flag is set, else 0. For
                ' example, a call with (False, 7) caches the text for 0, and a following call with
                ' (True, 7) sees 7 ≠ 0 and rebuilds it. Alternating between users rebuilds the
                ' text on every call.
                If String.IsNullOrEmpty(_SQLSelectString) OrElse _SQLSelectBenutzerNr <> If(pbolRhflgBenutzerSpez, pintBenutzerNr, 0) Then
                    Dim lstrSB As New System.Text.StringBuilder

                    Dim ldicColumns As New Dictionary(Of String, String)
                    For Each lkvp In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(lkvp.Key) Then
                            ldicColumns.Add(lkvp.Key, lkvp.Value)
                        End If
                    Next

                    ' Each column is written as Alias.[Column] as [AliasKey]. For example,
                    ' "SArtikStammd.[Kupfer-Gewicht] as [SArtikStammdKupfer_Gewicht]" is later
                    ' matched in CreateEntityFromDataReader by TableAlias & "Kupfer_Gewicht".
                    lstrSB.Append("select ")
                    For Each lkvp In ldicColumns
                        lstrSB.Append(TableAlias & ".[" & lkvp.Value & "] as [" & TableAlias & lkvp.Key & "], ")
                    Next

                    ' lintColCount counts the tables whose columns are selected: 1 for the base
                    ' table, plus 1 each for image and ordering. It later decides whether the
                    ' first join gets parentheses.
                    Dim lintColCount As Integer = 1
                    ' The image columns carry the image repository's alias as prefix, so its
                    ' reader can tell them apart from this table's columns.
                    Dim lbolFlgBildRepColumns As Boolean = (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArtikelBild"))
                    If lbolFlgBildRepColumns Then
                        lintColCount += 1
                        ArtikelBildRepository.DBColumns.ForEach(Sub(strCol) lstrSB.Append(ArtikelBildRepository.TableAlias & ".[" & strCol & "] as [" & ArtikelBildRepository.TableAlias & strCol & "], "))
                    End If
                    ' Only the ordering columns depend on this flag. The ordering join itself is
                    ' appended further down whatever the flag says.
                    Dim lbolFlgReihenfolgeRepColumns As Boolean = (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Reihenfolge"))
                    If lbolFlgReihenfolgeRepColumns Then
                        lintColCount += 1
                        ArtikelReihenfolgeRepository.DBColumns.ForEach(Sub(strCol) lstrSB.Append(ArtikelReihenfolgeRepository.TableAlias & ".[" & strCol & "] as [" & ArtikelReihenfolgeRepository.TableAlias & strCol & "], "))
                    End If

                    ' Drops the ", " left after the last appended column.
                    lstrSB.Remove(lstrSB.Length - 2, 2)

                    ' lintColIdx becomes 2 when the image join is present. Parentheses are written
                    ' only when that is less than lintColCount, that is when both image and
                    ' ordering columns are selected.
                    Dim lintColIdx As Integer = 1
                    lstrSB.Append(" from ")
                    If lbolFlgBildRepColumns Then
                        lintColIdx += 1
                        ' With an empty filter on MSSQL, the count is 3 and the index is 2. The
                        ' text becomes "from (<table> as A left join <image> as B on ...) left
                        ' join <ordering> ...". With only "ArtikelBild" in the filter, the count
                        ' is 2 and no parentheses are written.
                        If DA.DBType = Common.Classes.DataAccess.EnumDBType.MSSQL And lintColIdx < lintColCount Then lstrSB.Append("(")
                    End If
                    ' The base table is always given the alias from TableAlias, which the where
                    ' clauses built in the Get methods refer to.
                    lstrSB.Append(DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                    If lbolFlgBildRepColumns Then
                        ' Left join, so articles without an image row are still returned, with the
                        ' image columns null.
                        lstrSB.Append(" left join " & DA.GetFullTableName(ArtikelBildRepository.DBName, ArtikelBildRepository.TableName) & " as " & ArtikelBildRepository.TableAlias & " on " & TableAlias & ".[ArtikelNr] = " & ArtikelBildRepository.TableAlias & ".[ArtikelNr]")
                        If DA.DBType = Common.Classes.DataAccess.EnumDBType.MSSQL And lintColIdx < lintColCount Then lstrSB.Append(")")
                    End If
                    ' This join is always emitted, so the order by in GetListByWarengruppe can use
                    ' the ordering alias even when the ordering columns are filtered out.
                    lstrSB.Append(" left join " & DA.GetFullTableName(ArtikelReihenfolgeRepository.DBName, ArtikelReihenfolgeRepository.TableName) & " as " & ArtikelReihenfolgeRepository.TableAlias & " on (" & TableAlias & ".[ArtikelNr] = " & ArtikelReihenfolgeRepository.TableAlias & ".[ArtikelNr]")
                    ' The user number is written into the SQL as an integer literal rather than a
                    ' parameter. This is why the cache above must be keyed on it.
                    Dim lintBenutzerNr As Integer = If(pbolRhflgBenutzerSpez, pintBenutzerNr, 0)
                    lstrSB.Append(" and " & ArtikelReihenfolgeRepository.TableAlias & ".BenutzerNr = " & lintBenutzerNr.ToString & ")")

                    _SQLSelectString = lstrSB.ToString
                    _SQLSelectBenutzerNr = lintBenutzerNr
                End If

                Return _SQLSelectString
            End Get
        End Property

        ''' <summary>
        ''' An empty string means "not built yet"; SQLUpdateString fills it, and the filter change
        ''' handler empties it. The where clause is not part of the cached text; Update appends it.
        ''' </summary>
        Private _SQLUpdateString As String = ""
        Private ReadOnly Property SQLUpdateString As String
            Get
                ' Built once per filter state and reused by every Update.
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim lstrSB As New System.Text.StringBuilder

                    Dim ldicColumns As New Dictionary(Of String, String)
                    For Each lkvp In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(lkvp.Key) Then
                            ldicColumns.Add(lkvp.Key, lkvp.Value)
                        End If
                    Next

                    ' Die Spalte RecordNr ist das Primary Key Feld! 
                    ' Diese dürfen nicht in einem Update geändert werden!
                    ldicColumns.Remove("RecordNr")

                    ' With the filter {"Kurztext", "RecordNr"} the result is "update <table> set
                    ' [Kurztext]=@Kurztext", because RecordNr was removed above.
                    lstrSB.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each lkvp In ldicColumns
                        lstrSB.Append("[" & lkvp.Value & "]=@" & lkvp.Key & ", ")
                    Next
                    ' Drops the ", " after the last assignment, so Update can append its where
                    ' clause directly.
                    lstrSB.Remove(lstrSB.Length - 2, 2)

                    _SQLUpdateString = lstrSB.ToString
                End If

                Return _SQLUpdateString
            End Get
        End Property


        ''' <summary>
        ''' Shared across instances and derived only from constants: Left("SArtik", 6) &amp;
        ''' Left("Stammdaten", 6) gives "SArtikStammd". It serves both as the SQL table alias and as
        ''' the prefix of every selected column name.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias() As String
            Get
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        ''' <summary>
        ''' Passed with DBName to DataAccess.GetTableName to get the table reference used in every
        ''' statement.
        ''' </summary>
        Public Shared ReadOnly Property TableName() As String
            Get
                Return "Stammdaten"
            End Get
        End Property

        ''' <summary>
        ''' The connection is stored once. Every later statement reaches DataAccess through it.
        ''' </summary>
        Public Sub New(pWDDBConnection As WDDBConnection)
            _DBConn = pWDDBConnection
            ' Removing before adding ensures the handler is attached only once. On a freshly
            ' created instance there is nothing to remove.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

        ''' <summary>
        ''' Shared so DataAccess.DBSelect can call it as a row factory. It reads only columns whose
        ''' names carry TableAlias as prefix, so it works for any column subset the select produced.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Artikel
            ' Builds the reader's column names in field order by projecting an index array of
            ' length FieldCount. FieldCount 0 gives an empty array and so an empty list.
            Dim larrCols As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(zero, index) pDataReader.GetName(index)).ToList

            Dim lobjEntity As New Artikel

            With lobjEntity
                Dim lintColIdx As Integer
                ' IndexOf does an exact, case-sensitive match against the alias built in
                ' SQLSelectString. A column left out by PropertiesFilter gives -1, and the
                ' property then keeps the value from the Artikel constructor.
                lintColIdx = larrCols.IndexOf(TableAlias & "ArtikelNr")
                ' Each value is converted with the DataAccess helper matching the property's type.
                ' Changing a property's type here must be mirrored in the helper used.
                If lintColIdx >= 0 Then .ArtikelNr = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Kurztext")
                If lintColIdx >= 0 Then .Kurztext = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Warengruppe")
                If lintColIdx >= 0 Then .Warengruppe = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "AngelegtWann")
                If lintColIdx >= 0 Then .AngelegtWann = Common.Classes.DataAccess.CDate(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "AngelegtWer")
                If lintColIdx >= 0 Then .AngelegtWer = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "GeändertWann")
                If lintColIdx >= 0 Then .GeändertWann = Common.Classes.DataAccess.CDate(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "GeändertWer")
                If lintColIdx >= 0 Then .GeändertWer = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "BewegungWann")
                If lintColIdx >= 0 Then .BewegungWann = Common.Classes.DataAccess.CDate(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Rabatt")
                If lintColIdx >= 0 Then .Rabatt = Common.Classes.DataAccess.CDbl(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "NettoEK")
                If lintColIdx >= 0 Then .NettoEK = Common.Classes.DataAccess.CDbl(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Mengeneinheit")
                If lintColIdx >= 0 Then .Mengeneinheit = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Preiseinheit")
                If lintColIdx >= 0 Then .Preiseinheit = Common.Classes.DataAccess.CInt(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Rabattgruppe")
                If lintColIdx >= 0 Then .Rabattgruppe = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "MatchCode")
                If lintColIdx >= 0 Then .MatchCode = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Alternativ_Artikelnummer")
                If lintColIdx >= 0 Then .Alternativ_Artikelnummer = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Katalogseite")
                If lintColIdx >= 0 Then .Katalogseite = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Kupfer_Gewichtsmerker")
                ' Read as a byte, as is Kostenart. A column type in the database that the byte
                ' helper cannot convert fails the whole row.
                If lintColIdx >= 0 Then .Kupfer_Gewichtsmerker = Common.Classes.DataAccess.CByte(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Kupfer_Kennzahl")
                If lintColIdx >= 0 Then .Kupfer_Kennzahl = Common.Classes.DataAccess.CInt(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Kupfer_Gewicht")
                If lintColIdx >= 0 Then .Kupfer_Gewicht = Common.Classes.DataAccess.CDbl(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "EAN_Nummer")
                If lintColIdx >= 0 Then .EAN_Nummer = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Anbindungsnummer")
                If lintColIdx >= 0 Then .Anbindungsnummer = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "W_Gruppe")
                If lintColIdx >= 0 Then .W_Gruppe = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Kostenart")
                If lintColIdx >= 0 Then .Kostenart = Common.Classes.DataAccess.CByte(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Verpackungsmenge")
                If lintColIdx >= 0 Then .Verpackungsmenge = Common.Classes.DataAccess.CInt(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Erstellerkürzel")
                If lintColIdx >= 0 Then .Erstellerkürzel = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Reverenznummer")
                If lintColIdx >= 0 Then .Reverenznummer = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Langtext")
                If lintColIdx >= 0 Then .Langtext = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Dimensionstext")
                If lintColIdx >= 0 Then .Dimensionstext = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Notizen")
                If lintColIdx >= 0 Then .Notizen = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Streckenpreis")
                If lintColIdx >= 0 Then .Streckenpreis = Common.Classes.DataAccess.CDbl(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Lagerpreis")
                If lintColIdx >= 0 Then .Lagerpreis = Common.Classes.DataAccess.CDbl(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Rechnungstext")
                If lintColIdx >= 0 Then .Rechnungstext = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Qualitätstext")
                If lintColIdx >= 0 Then .Qualitätstext = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Umsatz")
                If lintColIdx >= 0 Then .Umsatz = Common.Classes.DataAccess.CDbl(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "UmsatzVorjahr")
                If lintColIdx >= 0 Then .UmsatzVorjahr = Common.Classes.DataAccess.CDbl(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Erlöskonto")
                If lintColIdx >= 0 Then .Erlöskonto = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Materialgruppe")
                If lintColIdx >= 0 Then .Materialgruppe = Common.Classes.DataAccess.CInt(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Festpreis")
                If lintColIdx >= 0 Then .Festpreis = Common.Classes.DataAccess.CDbl(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Inventurkennzeichen")
                If lintColIdx >= 0 Then .Inventurkennzeichen = Common.Classes.DataAccess.CBool(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Lieferkennzeichen")
                If lintColIdx >= 0 Then .Lieferkennzeichen = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Lohngruppe")
                If lintColIdx >= 0 Then .Lohngruppe = Common.Classes.DataAccess.CInt(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Lohnminuten")
                If lintColIdx >= 0 Then .Lohnminuten = Common.Classes.DataAccess.CDbl(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "LVNr")
                If lintColIdx >= 0 Then .LVNr = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "MWSt")
                If lintColIdx >= 0 Then .MWSt = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Provision")
                If lintColIdx >= 0 Then .Provision = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Verwaltung")
                If lintColIdx >= 0 Then .Verwaltung = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Materialauflistung")
                If lintColIdx >= 0 Then .Materialauflistung = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "ListenPreis")
                If lintColIdx >= 0 Then .ListenPreis = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "ZuAbKalkulation")
                If lintColIdx >= 0 Then .ZuAbKalkulation = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Inventurmenge")
                If lintColIdx >= 0 Then .Inventurmenge = Common.Classes.DataAccess.CDbl(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "WDMKennzeichen")
                If lintColIdx >= 0 Then .WDMKennzeichen = Common.Classes.DataAccess.CBool(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "BezugsKosten")
                If lintColIdx >= 0 Then .BezugsKosten = Common.Classes.DataAccess.CDbl(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "KiloPreis")
                If lintColIdx >= 0 Then .KiloPreis = Common.Classes.DataAccess.CDbl(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Verschnitt")
                If lintColIdx >= 0 Then .Verschnitt = Common.Classes.DataAccess.CDbl(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "GewichtProEinheit")
                If lintColIdx >= 0 Then .GewichtProEinheit = Common.Classes.DataAccess.CDbl(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "Hilfsmittel")
                If lintColIdx >= 0 Then .Hilfsmittel = Common.Classes.DataAccess.CDbl(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "MitZuschnitt")
                If lintColIdx >= 0 Then .MitZuschnitt = Common.Classes.DataAccess.CBool(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "VerschnittBezeichnung")
                If lintColIdx >= 0 Then .VerschnittBezeichnung = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "RecordNr")
                ' RecordNr is read like any other column. This is how GetById results carry the
                ' key that Update later uses in its where clause.
                If lintColIdx >= 0 Then .RecordNr = Common.Classes.DataAccess.CInt(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "KartonsProPalette")
                If lintColIdx >= 0 Then .KartonsProPalette = Common.Classes.DataAccess.CInt(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "ArtikelProKarton")
                If lintColIdx >= 0 Then .ArtikelProKarton = Common.Classes.DataAccess.CInt(pDataReader(lintColIdx))
                lintColIdx = larrCols.IndexOf(TableAlias & "EANNummer")
                If lintColIdx >= 0 Then .EANNummer = Common.Classes.DataAccess.CStr(pDataReader(lintColIdx))


                ' Both nested entities are always assigned, even when their columns were not
                ' selected. What they contain then is decided by the image and ordering
                ' repositories' readers.
                .ArtikelBild = ArtikelBildRepository.CreateEntityFromDataReader(pDataReader)
                .Reihenfolge = ArtikelReihenfolgeRepository.CreateEntityFromDataReader(pDataReader)
            End With

            Return lobjEntity
        End Function

        ''' <summary>
        ''' Keys are the mapping keys and therefore the parameter names in the insert and update
        ''' text. The per-key filter test mirrors the one in the SQL builders, so both sides list
        ''' the same names.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As Artikel) As Dictionary(Of String, Object)
            Dim ldicParams As New Dictionary(Of String, Object)
            With ldicParams
                ' The pattern of this line repeats for every mapped property. A new mapping entry
                ' needs a matching line here and in CreateEntityFromDataReader, or its placeholder
                ' has no value.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArtikelNr") Then .Add("ArtikelNr", pEntity.ArtikelNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Kurztext") Then .Add("Kurztext", pEntity.Kurztext)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Warengruppe") Then .Add("Warengruppe", pEntity.Warengruppe)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWann") Then .Add("AngelegtWann", pEntity.AngelegtWann)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWer") Then .Add("AngelegtWer", pEntity.AngelegtWer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeändertWann") Then .Add("GeändertWann", pEntity.GeändertWann)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeändertWer") Then .Add("GeändertWer", pEntity.GeändertWer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BewegungWann") Then .Add("BewegungWann", pEntity.BewegungWann)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Rabatt") Then .Add("Rabatt", pEntity.Rabatt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("NettoEK") Then .Add("NettoEK", pEntity.NettoEK)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Mengeneinheit") Then .Add("Mengeneinheit", pEntity.Mengeneinheit)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Preiseinheit") Then .Add("Preiseinheit", pEntity.Preiseinheit)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Rabattgruppe") Then .Add("Rabattgruppe", pEntity.Rabattgruppe)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MatchCode") Then .Add("MatchCode", pEntity.MatchCode)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Alternativ_Artikelnummer") Then .Add("Alternativ_Artikelnummer", pEntity.Alternativ_Artikelnummer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Katalogseite") Then .Add("Katalogseite", pEntity.Katalogseite)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Kupfer_Gewichtsmerker") Then .Add("Kupfer_Gewichtsmerker", pEntity.Kupfer_Gewichtsmerker)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Kupfer_Kennzahl") Then .Add("Kupfer_Kennzahl", pEntity.Kupfer_Kennzahl)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Kupfer_Gewicht") Then .Add("Kupfer_Gewicht", pEntity.Kupfer_Gewicht)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("EAN_Nummer") Then .Add("EAN_Nummer", pEntity.EAN_Nummer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Anbindungsnummer") Then .Add("Anbindungsnummer", pEntity.Anbindungsnummer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("W_Gruppe") Then .Add("W_Gruppe", pEntity.W_Gruppe)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Kostenart") Then .Add("Kostenart", pEntity.Kostenart)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Verpackungsmenge") Then .Add("Verpackungsmenge", pEntity.Verpackungsmenge)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Erstellerkürzel") Then .Add("Erstellerkürzel", pEntity.Erstellerkürzel)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Reverenznummer") Then .Add("Reverenznummer", pEntity.Reverenznummer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Langtext") Then .Add("Langtext", pEntity.Langtext)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Dimensionstext") Then .Add("Dimensionstext", pEntity.Dimensionstext)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Notizen") Then .Add("Notizen", pEntity.Notizen)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Streckenpreis") Then .Add("Streckenpreis", pEntity.Streckenpreis)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lagerpreis") Then .Add("Lagerpreis", pEntity.Lagerpreis)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Rechnungstext") Then .Add("Rechnungstext", pEntity.Rechnungstext)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Qualitätstext") Then .Add("Qualitätstext", pEntity.Qualitätstext)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Umsatz") Then .Add("Umsatz", pEntity.Umsatz)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("UmsatzVorjahr") Then .Add("UmsatzVorjahr", pEntity.UmsatzVorjahr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Erlöskonto") Then .Add("Erlöskonto", pEntity.Erlöskonto)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Materialgruppe") Then .Add("Materialgruppe", pEntity.Materialgruppe)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Festpreis") Then .Add("Festpreis", pEntity.Festpreis)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Inventurkennzeichen") Then .Add("Inventurkennzeichen", pEntity.Inventurkennzeichen)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lieferkennzeichen") Then .Add("Lieferkennzeichen", pEntity.Lieferkennzeichen)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lohngruppe") Then .Add("Lohngruppe", pEntity.Lohngruppe)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lohnminuten") Then .Add("Lohnminuten", pEntity.Lohnminuten)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LVNr") Then .Add("LVNr", pEntity.LVNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MWSt") Then .Add("MWSt", pEntity.MWSt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Provision") Then .Add("Provision", pEntity.Provision)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Verwaltung") Then .Add("Verwaltung", pEntity.Verwaltung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Materialauflistung") Then .Add("Materialauflistung", pEntity.Materialauflistung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ListenPreis") Then .Add("ListenPreis", pEntity.ListenPreis)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbKalkulation") Then .Add("ZuAbKalkulation", pEntity.ZuAbKalkulation)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Inventurmenge") Then .Add("Inventurmenge", pEntity.Inventurmenge)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("WDMKennzeichen") Then .Add("WDMKennzeichen", pEntity.WDMKennzeichen)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BezugsKosten") Then .Add("BezugsKosten", pEntity.BezugsKosten)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KiloPreis") Then .Add("KiloPreis", pEntity.KiloPreis)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Verschnitt") Then .Add("Verschnitt", pEntity.Verschnitt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GewichtProEinheit") Then .Add("GewichtProEinheit", pEntity.GewichtProEinheit)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Hilfsmittel") Then .Add("Hilfsmittel", pEntity.Hilfsmittel)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MitZuschnitt") Then .Add("MitZuschnitt", pEntity.MitZuschnitt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("VerschnittBezeichnung") Then .Add("VerschnittBezeichnung", pEntity.VerschnittBezeichnung)
                ' Insert and Update both remove this entry again; Update then adds it back as the
                ' where parameter.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KartonsProPalette") Then .Add("KartonsProPalette", pEntity.KartonsProPalette)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArtikelProKarton") Then .Add("ArtikelProKarton", pEntity.ArtikelProKarton)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("EANNummer") Then .Add("EANNummer", pEntity.EANNummer)
            End With
            Return ldicParams
        End Function

        ''' <summary>
        ''' Returns Nothing when no row matches or an error occurs. Callers tell the two apart by
        ''' prefstrErrMsg being non-empty.
        ''' </summary>
        Public Function GetById(pintRecordNr As Integer, pbolRhflgBenutzerSpez As Boolean, pintBenutzerNr As Integer, ByRef prefstrErrMsg As String) As Artikel Implements IArtikelRepository.GetById
            Dim lobjEntity As Artikel = Nothing
            prefstrErrMsg = ""

            Try
                ' The where clause refers to the base table alias, because the joined tables may
                ' also contain columns of the same name.
                Dim lstrSQLWhereClause = "where " & TableAlias & ".[RecordNr] = @RecordNr"
                Dim ldicParams As New Dictionary(Of String, Object)
                With ldicParams
                    .Add("RecordNr", pintRecordNr)
                End With

                ' GetList catches its own errors, fills prefstrErrMsg and returns an empty list.
                ' Such a failure therefore ends here with Nothing and the message, not in the
                ' Catch below.
                Dim llstEntities = GetList(lstrSQLWhereClause, ldicParams, pbolRhflgBenutzerSpez, pintBenutzerNr, prefstrErrMsg)

                ' Should several rows come back, for example through several image rows joined to
                ' one article, only the first is returned.
                If llstEntities.Count > 0 Then
                    lobjEntity = llstEntities.Item(0)
                End If

            Catch ex As Exception
                prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, True)
            End Try

            Return lobjEntity
        End Function

        ''' <summary>
        ''' The same contract as GetById: Nothing for no match or an error, with the error text in
        ''' prefstrErrMsg.
        ''' </summary>
        Public Function GetByArtikelNr(pstrArtikelNr As String, pbolRhflgBenutzerSpez As Boolean, pintBenutzerNr As Integer, ByRef prefstrErrMsg As String) As Artikel Implements IArtikelRepository.GetByArtikelNr
            Dim lobjEntity As Artikel = Nothing
            prefstrErrMsg = ""

            Try
                ' For an empty or null number, the clause also matches rows whose ArtikelNr is
                ' null. For example, "" gives "where (SArtikStammd.[ArtikelNr] = @ArtikelNr or
                ' SArtikStammd.[ArtikelNr] is null)". A non-empty number gives only the equality
                ' inside the parentheses.
                Dim lstrSQLWhereClause = "where (" & TableAlias & ".[ArtikelNr] = @ArtikelNr" & If(String.IsNullOrEmpty(pstrArtikelNr), " or " & TableAlias & ".[ArtikelNr] is null)", ")")
                Dim ldicParams As New Dictionary(Of String, Object)
                With ldicParams
                    ' The parameter is added even in the null case, because the equality test
                    ' stays in the clause.
                    .Add("ArtikelNr", pstrArtikelNr)
                End With

                Dim llstEntities = GetList(lstrSQLWhereClause, ldicParams, pbolRhflgBenutzerSpez, pintBenutzerNr, prefstrErrMsg)

                If llstEntities.Count > 0 Then
                    lobjEntity = llstEntities.Item(0)
                End If

            Catch ex As Exception
                prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, True)
            End Try

            Return lobjEntity
        End Function

        ''' <summary>
        ''' Counts straight on the article table without the joins of SQLSelectString. The join rows
        ''' therefore do not inflate the number.
        ''' </summary>
        Public Function GetCountByWarengruppe(pstrWarengruppe As String, ByRef prefstrErrMsg As String) As Integer Implements IArtikelRepository.GetCountByWarengruppe
            Dim lintCount As Integer = 0
            prefstrErrMsg = ""

            Try
                ' Unlike GetListByWarengruppe, this clause has no "is null" branch and no table
                ' alias. An empty or null group counts only rows equal to the parameter.
                Dim lstrSQL As String = "select count(*) from " & DA.GetTableName(DBName, TableName) & " where Warengruppe=@Warengruppe"
                Dim ldicParams As New Dictionary(Of String, Object)
                ldicParams.Add("Warengruppe", pstrWarengruppe)
                Dim lobjResult As Object = DA.DBScalar(DBName, lstrSQL, ldicParams)
                ' count(*) always yields one row. A conversion failure is caught below, and the
                ' method then returns 0 with the message set.
                lintCount = CInt(lobjResult)

            Catch ex As Exception
                prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, True)
            End Try

            Return lintCount
        End Function

        ''' <summary>
        ''' Central read path. It prepends the cached select for the effective user to pstrAddSQL,
        ''' which may hold a where clause, an order by, both, or nothing. On any error it returns an
        ''' empty list and sets prefstrErrMsg, so an empty result alone does not mean "no rows".
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), pbolRhflgBenutzerSpez As Boolean, pintBenutzerNr As Integer, ByRef prefstrErrMsg As String) As List(Of Artikel)
            GetList = New List(Of Artikel)
            prefstrErrMsg = ""

            Try
                ' The single space separates the select's last join from the caller's clause. An
                ' empty pstrAddSQL leaves just a trailing space.
                Dim lstrSQL As String = SQLSelectString(pbolRhflgBenutzerSpez, pintBenutzerNr) & " " & pstrAddSQL
                ' CreateEntityFromDataReader builds one Artikel per row, and OfType(Of Artikel)
                ' turns DBSelect's result into a typed list.
                Dim llstEntities As List(Of Artikel) = DA.DBSelect(DBName, lstrSQL, pdicParams, AddressOf CreateEntityFromDataReader).OfType(Of Artikel).ToList
                GetList = llstEntities

            Catch ex As Exception
                prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, True)
            End Try

        End Function

        ''' <summary>
        ''' Reads all articles without a where clause or ordering and passes Nothing as the
        ''' parameter dictionary.
        ''' </summary>
        Public Function GetList(pbolRhflgBenutzerSpez As Boolean, pintBenutzerNr As Integer, ByRef prefstrErrMsg As String) As List(Of Artikel) Implements IArtikelRepository.GetList
            Return GetList("", Nothing, pbolRhflgBenutzerSpez, pintBenutzerNr, prefstrErrMsg)
        End Function

        ''' <summary>
        ''' Returns an empty list when nothing matches or on error. prefstrErrMsg distinguishes the
        ''' two.
        ''' </summary>
        Public Function GetListByWarengruppe(pstrWarengruppe As String, pbolRhflgBenutzerSpez As Boolean, pintBenutzerNr As Integer, ByRef prefstrErrMsg As String) As List(Of Artikel) Implements IArtikelRepository.GetListByWarengruppe
            GetListByWarengruppe = New List(Of Artikel)
            prefstrErrMsg = ""

            Try
                ' As in GetByArtikelNr, an empty or null group also matches rows whose Warengruppe
                ' is null.
                Dim lstrSQLWhereClause As String = "where (" & TableAlias & ".[Warengruppe] = @Warengruppe" & If(String.IsNullOrEmpty(pstrWarengruppe), " or " & TableAlias & ".[Warengruppe] is null)", ")")
                ' Sorts by the ordering number of the joined row for the effective user, then by
                ' article number. Articles without an ordering row have a null ReihenfolgeNr and
                ' sort wherever the database places nulls.
                lstrSQLWhereClause = lstrSQLWhereClause & " order by " & ArtikelReihenfolgeRepository.TableAlias & ".[ReihenfolgeNr], " & TableAlias & ".[ArtikelNr]"
                Dim ldicParams As New Dictionary(Of String, Object)
                With ldicParams
                    .Add("Warengruppe", pstrWarengruppe)
                End With

                Dim llstEntities = GetList(lstrSQLWhereClause, ldicParams, pbolRhflgBenutzerSpez, pintBenutzerNr, prefstrErrMsg)

                GetListByWarengruppe = llstEntities

            Catch ex As Exception
                prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, True)
            End Try

        End Function

        ''' <summary>
        ''' Errors do not throw but come back in prefstrErrMsg. The statement and parameter set both
        ''' follow the current PropertiesFilter.
        ''' </summary>
        Public Sub Insert(pEntity As Artikel, ByRef prefstrErrMsg As String) Implements IArtikelRepository.Insert
            prefstrErrMsg = ""

            Try
                ' Uses the cached statement. It must be read under the same filter state as the
                ' parameters built on the next line, or placeholders and values stop matching.
                Dim lstrSQL As String = SQLInsertString
                ' With an empty filter, the dictionary holds every mapped property, including
                ' RecordNr.
                Dim ldicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)

                ' Die Spalte RecordNr ist als Identity-Spalte formatiert und kann daher in einem Insert nicht befüllt werden!
                ldicParams.Remove("RecordNr")

                ' The identity value assigned by the database is not read back, so
                ' pEntity.RecordNr stays unchanged after the insert.
                DA.DBNonQuery(DBName, lstrSQL, ldicParams)

            Catch ex As Exception
                prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Updates exactly one row, identified by pEntity.RecordNr. Only the columns allowed by
        ''' PropertiesFilter are written.
        ''' </summary>
        Public Sub Update(pEntity As Artikel, ByRef prefstrErrMsg As String) Implements IArtikelRepository.Update
            prefstrErrMsg = ""

            Try
                Dim lstrSQL As String = SQLUpdateString
                ' The cached text ends with the last assignment, so the key condition is appended
                ' per call rather than stored in the cache.
                lstrSQL &= " where [RecordNr] = @RecordNr"

                ' Built with the same filter as SQLUpdateString, so each @name in the set list has
                ' a value.
                Dim ldicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)

                ' Die Spalte RecordNr ist das Primary Key Feld! 
                ' Diese dürfen nicht in einem Update geändert werden!
                ldicParams.Remove("RecordNr")

                ' The new dictionary holds all set values first, with RecordNr added last as the
                ' key for the where clause.
                Dim ldicWhereParams As New Dictionary(Of String, Object)
                ldicParams.ToList.ForEach(Sub(kvp) ldicWhereParams.Add(kvp.Key, kvp.Value))
                ' Added even when PropertiesFilter excludes RecordNr, because the where clause
                ' always needs it. A RecordNr of 0 updates only a row whose key is 0.
                ldicWhereParams.Add("RecordNr", pEntity.RecordNr)

                ' No affected-row count is checked, so an update that matches no row still leaves
                ' prefstrErrMsg empty.
                DA.DBNonQuery(DBName, lstrSQL, ldicWhereParams)

            Catch ex As Exception
                prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub


    End Class
End Namespace
