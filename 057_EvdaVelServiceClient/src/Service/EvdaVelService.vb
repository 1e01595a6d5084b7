' Maps the tables of the cloud database to typed public methods, which all end in Execute. Execute
' opens a new SqlConnection for each statement, binds the values by position as @p0, @p1 and so
' on, and hands the command to a callback. Delete, Count, Select, Insert and Update build the SQL
' from a table name and a WHERE fragment, and the writes also use the properties found by
' reflection, so the placeholder numbers in a WHERE must follow the order of the values passed.
' The class keeps only the connection string, and no transaction spans two calls.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Reflection
Imports EvdaVel.Service.Data.Entities

Namespace Global.EvdaVel.Service
''' <summary>
''' Data access of the EvdaVel cloud database (schema db/EvdaVelCloud.sql): one table per Web* row
''' class, columns named as its properties. Every value goes in as a parameter (@p0, @p1, ...).
''' </summary>
Public Class EvdaVelService
    ''' <summary>
    ''' Set once in the constructor. Each Execute opens and closes its own connection with it.
    ''' </summary>
    Private ReadOnly _ConnectionString As String

    Public Sub New(pstrConnectionString As String)
        _ConnectionString = pstrConnectionString
    End Sub

#Region "Data access"
    Private Function Execute(Of T)(pstrSQL As String, plisParams As IEnumerable(Of Object), pfunc As Func(Of SqlCommand, T)) As T
        Using con As New SqlConnection(_ConnectionString)
            con.Open()
            Using cmd As New SqlCommand(pstrSQL, con)
                Dim i As Integer = 0
                For Each value In plisParams
                    ' A date never set (Date.MinValue, e.g. WebZeitwert.LastUpdate) is stored as NULL.
                    If TypeOf value Is Date AndAlso CDate(value) = Date.MinValue Then value = Nothing
                    ' Nothing is sent as DBNull.Value, because SqlClient reports a parameter whose
                    ' value is Nothing as not supplied.
                    Dim par = cmd.Parameters.AddWithValue("@p" & i, If(value, DBNull.Value))
                    ' A byte array is typed as VarBinary explicitly rather than left to inference.
                    If TypeOf value Is Byte() Then par.SqlDbType = SqlDbType.VarBinary
                    i += 1
                Next
                ' pfunc runs while the connection and the command are still open, and its result
                ' is returned after both are disposed.
                Return pfunc(cmd)
            End Using
        End Using
    End Function

    Private Sub Delete(pstrTable As String, pstrWhere As String, ParamArray pParams As Object())
        ' pParams is a ParamArray, so the values follow the WHERE text in the same order as its @p
        ' numbers.
        Execute($"DELETE FROM [{pstrTable}] WHERE {pstrWhere}", pParams, Function(cmd) cmd.ExecuteNonQuery())
    End Sub

    Private Function Count(pstrTable As String, pstrWhere As String, ParamArray pParams As Object()) As Integer
        ' ExecuteScalar returns the count as an Object, which Convert.ToInt32 turns into an
        ' Integer.
        Return Convert.ToInt32(Execute($"SELECT COUNT(*) FROM [{pstrTable}] WHERE {pstrWhere}", pParams, Function(cmd) cmd.ExecuteScalar()))
    End Function

    ''' <summary>The rows as T; a column without a property of its name, and NULL, are left out.</summary>
    Private Function [Select](Of T As New)(pstrTable As String, pstrWhere As String, ParamArray pParams As Object()) As List(Of T)
        Return Execute($"SELECT * FROM [{pstrTable}] WHERE {pstrWhere}", pParams,
            Function(cmd)
                Dim lisResult As New List(Of T)
                Using rdr = cmd.ExecuteReader()
                    While rdr.Read()
                        ' Each row gets a new T through the New constraint, so a property without
                        ' a column keeps its default.
                        Dim entity As New T
                        For i As Integer = 0 To rdr.FieldCount - 1
                            ' GetProperty matches the column name exactly, case included, so a
                            ' column spelled differently from its property is skipped.
                            Dim pi As PropertyInfo = GetType(T).GetProperty(rdr.GetName(i))
                            If pi Is Nothing OrElse Not pi.CanWrite OrElse rdr.IsDBNull(i) Then Continue For
                            Dim value As Object = rdr.GetValue(i)
                            ' A byte array is assigned unchanged. Any other value is converted to
                            ' the property type, or to the underlying type of a Nullable property,
                            ' so an int column filling an Integer? property is converted to
                            ' Integer first. A value that cannot be converted throws and ends the
                            ' whole Select.
                            pi.SetValue(entity, If(pi.PropertyType Is GetType(Byte()), value, Convert.ChangeType(value, If(Nullable.GetUnderlyingType(pi.PropertyType), pi.PropertyType))))
                        Next
                        lisResult.Add(entity)
                    End While
                End Using
                Return lisResult
            End Function)
    End Function

    Private Shared Function Columns(pEntity As Object) As List(Of PropertyInfo)
        ' Only properties that can be both read and written count as columns, so read-only
        ' properties are never sent. Insert and Update take the names and the values from this one
        ' list, so they stay in the same order.
        Return pEntity.GetType().GetProperties().Where(Function(pi) pi.CanRead AndAlso pi.CanWrite).ToList()
    End Function

    ''' <summary>Inserts all columns but the identity pstrIdentity (Nothing for tables without one).</summary>
    Private Sub Insert(pstrTable As String, pEntity As Object, Optional pstrIdentity As String = Nothing)
        ' When pstrIdentity is Nothing, VB compares it as an empty string, so every property name
        ' differs from it and all columns are inserted.
        Dim lisColumns = Columns(pEntity).Where(Function(pi) pi.Name <> pstrIdentity).ToList()
        ' For columns A and B this builds INSERT INTO [T] ([A], [B]) VALUES (@p0, @p1); the
        ' indexed Select numbers the placeholders in column order.
        Dim strSQL = $"INSERT INTO [{pstrTable}] ({String.Join(", ", lisColumns.Select(Function(pi) $"[{pi.Name}]"))}) VALUES ({String.Join(", ", lisColumns.Select(Function(pi, i) "@p" & i))})"
        ' The values are read in the order of lisColumns, so each @pN meets the value of its own
        ' column.
        Execute(strSQL, lisColumns.Select(Function(pi) pi.GetValue(pEntity)), Function(cmd) cmd.ExecuteNonQuery())
    End Sub

    ''' <summary>Updates the row with the key pstrKey; an empty filter writes all columns, else only those named in it.</summary>
    Private Sub Update(pstrTable As String, pEntity As Object, pstrKey As String, plisPropertiesFilter As List(Of String))
        ' The key column is never in SET; it only picks the row. A filter naming only the key, or
        ' only unknown names, leaves no columns.
        Dim lisColumns = Columns(pEntity).Where(Function(pi) pi.Name <> pstrKey AndAlso (plisPropertiesFilter Is Nothing OrElse plisPropertiesFilter.Count = 0 OrElse plisPropertiesFilter.Contains(pi.Name))).ToList()
        ' With no column to write, no statement is sent.
        If lisColumns.Count = 0 Then Exit Sub
        ' The key takes the next free number: with three columns in SET, using @p0 to @p2, the key
        ' is @p3.
        Dim strSQL = $"UPDATE [{pstrTable}] SET {String.Join(", ", lisColumns.Select(Function(pi, i) $"[{pi.Name}] = @p{i}"))} WHERE [{pstrKey}] = @p{lisColumns.Count}"
        Dim lisParams = lisColumns.Select(Function(pi) pi.GetValue(pEntity)).ToList()
        ' Added last so that it matches @p{lisColumns.Count}. The entity type must have a property
        ' named pstrKey.
        lisParams.Add(pEntity.GetType().GetProperty(pstrKey).GetValue(pEntity))
        Execute(strSQL, lisParams, Function(cmd) cmd.ExecuteNonQuery())
    End Sub

    ''' <summary>"@pN, @pN+1, ..." for the values of a list, numbered from pintFirst.</summary>
    Private Shared Function InList(pintCount As Integer, Optional pintFirst As Integer = 0) As String
        ' InList(3, 2) gives "@p2, @p3, @p4". A count of 0 gives an empty string, so the callers
        ' with ID lists return early when the list is empty.
        Return String.Join(", ", Enumerable.Range(pintFirst, pintCount).Select(Function(i) "@p" & i))
    End Function
#End Region

#Region "Arbeitsfortschritte"
    Public Sub ArbeitsfortschritteDelete(pintArbeitsfortschrittID As Integer)
        Delete("Arbeitsfortschritte", "ID_Arbeitsfortschritt = @p0", pintArbeitsfortschrittID)
    End Sub
    Public Sub ArbeitsfortschritteDeleteByFirmenNr(pstrKundeNr As String, pintFirmenNr As Integer)
        Delete("Arbeitsfortschritte", "KundeNr = @p0 AND FirmenNr = @p1", pstrKundeNr, pintFirmenNr)
    End Sub
    Public Function ArbeitsfortschritteGetListByFirmenNr(pstrKundeNr As String, pintFirmenNr As Integer) As List(Of WebArbeitsfortschritt)
        Return [Select](Of WebArbeitsfortschritt)("Arbeitsfortschritte", "KundeNr = @p0 AND FirmenNr = @p1", pstrKundeNr, pintFirmenNr)
    End Function
    ''' <summary>The progress of the positions of the project.</summary>
    Public Function ArbeitsfortschritteGetListByProjektID(pintProjektID As Integer) As List(Of WebArbeitsfortschritt)
        ' The match runs through Positionen: a progress row is returned when its ID_Position
        ' belongs to a position with this ID_Projekt.
        Return [Select](Of WebArbeitsfortschritt)("Arbeitsfortschritte", "ID_Position IN (SELECT ID_Position FROM Positionen WHERE ID_Projekt = @p0)", pintProjektID)
    End Function
    Public Sub ArbeitsfortschritteInsert(pEntity As WebArbeitsfortschritt)
        ' ID_Arbeitsfortschritt is left out of the INSERT, so the value of the entity is not sent
        ' and the database supplies it.
        Insert("Arbeitsfortschritte", pEntity, "ID_Arbeitsfortschritt")
    End Sub
    Public Sub ArbeitsfortschritteUpdate(pEntity As WebArbeitsfortschritt, plisPropertiesFilter As List(Of String))
        ' A filter that is Nothing or empty writes every column except the ID.
        Update("Arbeitsfortschritte", pEntity, "ID_Arbeitsfortschritt", plisPropertiesFilter)
    End Sub
#End Region

#Region "Counts by project"
    ''' <summary>
    ''' Each count is one COUNT(*) over the rows of the project in that table, so a project without
    ''' rows gives 0.
    ''' </summary>
    Public Function ArbeitsnotizGetCountByProjektID(pintProjektID As Integer) As Integer
        Return Count("Arbeitsnotiz", "ID_Projekt = @p0", pintProjektID)
    End Function
    Public Function BilderGetCountByProjektID(pintProjektID As Integer) As Integer
        Return Count("Bilder", "ID_Projekt = @p0", pintProjektID)
    End Function
    Public Function DokumenteGetCountByProjektID(pintProjektID As Integer) As Integer
        Return Count("Dokumente", "ID_Projekt = @p0", pintProjektID)
    End Function
    Public Function DokumenteGetCountByProjektIDAktualisierung(pintProjektID As Integer, pbolAktualisierung As Boolean) As Integer
        ' Aktualisierung goes in as a Boolean parameter alongside the project ID.
        Return Count("Dokumente", "ID_Projekt = @p0 AND Aktualisierung = @p1", pintProjektID, pbolAktualisierung)
    End Function
    Public Function LohnwerteGetCountByProjektID(pintProjektID As Integer) As Integer
        Return Count("Lohnwerte", "ID_Projekt = @p0", pintProjektID)
    End Function
    Public Function ProjektPositionenGetCountByProjektID(pintProjektID As Integer) As Integer
        Return Count("Positionen", "ID_Projekt = @p0", pintProjektID)
    End Function
    Public Function ZeitwerteGetCountByProjektID(pintProjektID As Integer) As Integer
        Return Count("Zeitwerte", "ID_Projekt = @p0", pintProjektID)
    End Function
#End Region

#Region "ArtikelLeistungen"
    Public Sub ArtikelLeistungDeleteByFirmenNrPosArtGruppe(pstrKundeNr As String, pintFirmenNr As Integer, pstrPosArt As String, pstrGruppe As String)
        Delete("ArtikelLeistungen", "KundeNr = @p0 AND FirmenNr = @p1 AND PosArt = @p2 AND Gruppe = @p3", pstrKundeNr, pintFirmenNr, pstrPosArt, pstrGruppe)
    End Sub
    Public Sub ArtikelLeistungInsert(pEntity As WebArtikelLeistung)
        Insert("ArtikelLeistungen", pEntity, "ID_ArtikelLeistung")
    End Sub
    Public Sub ArtikelLeistungInsertList(plisEntities As List(Of WebArtikelLeistung))
        ' Each entity takes its own statement and connection, with no transaction, so a failure
        ' partway leaves the earlier rows inserted.
        plisEntities.ForEach(AddressOf ArtikelLeistungInsert)
    End Sub
#End Region

#Region "GeraetMitarbeiter, KundeLogo, Lohnarten, Mitarbeiter, Sichten"
    Public Sub GeraetMitarbeiterDeleteAll(pstrKundeNr As String)
        ' Removes the rows of the customer in every company, while the ByFirmenNr variant keeps
        ' the other companies.
        Delete("GeraetMitarbeiter", "KundeNr = @p0", pstrKundeNr)
    End Sub
    Public Sub GeraetMitarbeiterDeleteByFirmenNr(pstrKundeNr As String, pintFirmenNr As Integer)
        Delete("GeraetMitarbeiter", "KundeNr = @p0 AND FirmenNr = @p1", pstrKundeNr, pintFirmenNr)
    End Sub
    Public Function GeraetMitarbeiterGetListByFirmenNr(pstrKundeNr As String, pintFirmenNr As Integer) As List(Of WebGeraetMitarbeiter)
        Return [Select](Of WebGeraetMitarbeiter)("GeraetMitarbeiter", "KundeNr = @p0 AND FirmenNr = @p1", pstrKundeNr, pintFirmenNr)
    End Function
    Public Sub GeraetMitarbeiterInsert(pEntity As WebGeraetMitarbeiter)
        ' No identity is named, so every readable and writable property, any ID included, is
        ' inserted.
        Insert("GeraetMitarbeiter", pEntity)
    End Sub

    Public Sub KundeLogoDeleteAll(pstrKundeNr As String)
        Delete("KundeLogo", "KundeNr = @p0", pstrKundeNr)
    End Sub
    Public Sub KundeLogoInsert(pEntity As WebKundeLogo)
        ' The identity column of this table is called Id.
        Insert("KundeLogo", pEntity, "Id")
    End Sub

    Public Sub LohnartenDeleteAll(pstrKundeNr As String)
        Delete("Lohnarten", "KundeNr = @p0", pstrKundeNr)
    End Sub
    Public Sub LohnartenDeleteByFirmenNr(pstrKundeNr As String, pintFirmenNr As Integer)
        Delete("Lohnarten", "KundeNr = @p0 AND FirmenNr = @p1", pstrKundeNr, pintFirmenNr)
    End Sub
    Public Sub LohnartenInsert(pEntity As WebLohnart)
        Insert("Lohnarten", pEntity)
    End Sub

    Public Sub MitarbeiterDeleteAll(pstrKundeNr As String)
        Delete("Mitarbeiter", "KundeNr = @p0", pstrKundeNr)
    End Sub
    Public Sub MitarbeiterDeleteByFirmenNr(pstrKundeNr As String, pintFirmenNr As Integer)
        Delete("Mitarbeiter", "KundeNr = @p0 AND FirmenNr = @p1", pstrKundeNr, pintFirmenNr)
    End Sub
    Public Function MitarbeiterGetByNummerFirmenNr(pstrKundeNr As String, pstrNummer As String, pintFirmenNr As Integer) As WebMitarbeiter
        ' FirstOrDefault gives Nothing when no employee matches, and the first row returned when
        ' several do.
        Return [Select](Of WebMitarbeiter)("Mitarbeiter", "KundeNr = @p0 AND Nummer = @p1 AND FirmenNr = @p2", pstrKundeNr, pstrNummer, pintFirmenNr).FirstOrDefault()
    End Function
    Public Sub MitarbeiterInsert(pEntity As WebMitarbeiter)
        Insert("Mitarbeiter", pEntity, "ID_Mitarbeiter")
    End Sub

    Public Sub SichtenDeleteAll(pstrKundeNr As String)
        Delete("Sichten", "KundeNr = @p0", pstrKundeNr)
    End Sub
    Public Sub SichtenDeleteByFirmenNr(pstrKundeNr As String, pintFirmenNr As Integer)
        Delete("Sichten", "KundeNr = @p0 AND FirmenNr = @p1", pstrKundeNr, pintFirmenNr)
    End Sub
    Public Function SichtenGetList(pstrKundeNr As String) As List(Of WebSicht)
        Return [Select](Of WebSicht)("Sichten", "KundeNr = @p0", pstrKundeNr)
    End Function
    Public Sub SichtenInsert(pEntity As WebSicht)
        Insert("Sichten", pEntity, "ID_Sicht")
    End Sub
#End Region

#Region "Projekte"
    Public Sub ProjekteDelete(pintProjektID As Integer)
        Delete("Projekte", "ID_Projekt = @p0", pintProjektID)
    End Sub
    Public Function ProjekteGetByPrjNr(pstrKundeNr As String, pintFirmenNr As Integer, pstrPrjNr As String, pbolReparatur As Boolean) As WebProjekt
        ' Returns Nothing when no project has this number, company and repair flag.
        Return [Select](Of WebProjekt)("Projekte", "KundeNr = @p0 AND FirmenNr = @p1 AND PrjNr = @p2 AND Reparatur = @p3", pstrKundeNr, pintFirmenNr, pstrPrjNr, pbolReparatur).FirstOrDefault()
    End Function
    Public Function ProjekteGetByProjektID(pintProjektID As Integer) As WebProjekt
        Return [Select](Of WebProjekt)("Projekte", "ID_Projekt = @p0", pintProjektID).FirstOrDefault()
    End Function
    Public Function ProjekteGetList(pstrKundeNr As String) As List(Of WebProjekt)
        Return [Select](Of WebProjekt)("Projekte", "KundeNr = @p0", pstrKundeNr)
    End Function
    Public Function ProjekteGetListByFirmenNr(pstrKundeNr As String, pintFirmenNr As Integer) As List(Of WebProjekt)
        Return [Select](Of WebProjekt)("Projekte", "KundeNr = @p0 AND FirmenNr = @p1", pstrKundeNr, pintFirmenNr)
    End Function
    Public Function ProjekteGetListByFirmenNrReparatur(pstrKundeNr As String, pintFirmenNr As Integer, pbolReparatur As Boolean) As List(Of WebProjekt)
        Return [Select](Of WebProjekt)("Projekte", "KundeNr = @p0 AND FirmenNr = @p1 AND Reparatur = @p2", pstrKundeNr, pintFirmenNr, pbolReparatur)
    End Function
    Public Function ProjekteGetListByProjektIDs(plisProjektIDs As List(Of Integer)) As List(Of WebProjekt)
        ' An empty list would produce IN (), which SQL Server rejects, so it returns an empty list
        ' without a query.
        If plisProjektIDs Is Nothing OrElse plisProjektIDs.Count = 0 Then Return New List(Of WebProjekt)
        ' Cast to Object so that each ID fills the ParamArray as its own value, matching @p0 to
        ' @pN-1.
        Return [Select](Of WebProjekt)("Projekte", $"ID_Projekt IN ({InList(plisProjektIDs.Count)})", plisProjektIDs.Cast(Of Object).ToArray())
    End Function
    ''' <summary>0 when there is no such project.</summary>
    Public Function ProjekteGetProjektIDByPrjNr(pstrKundeNr As String, pintFirmenNr As Integer, pstrPrjNr As String, pbolReparatur As Boolean) As Integer
        ' ?. yields Nothing for a missing project, which If turns into 0.
        Return If(ProjekteGetByPrjNr(pstrKundeNr, pintFirmenNr, pstrPrjNr, pbolReparatur)?.ID_Projekt, 0)
    End Function
    Public Sub ProjekteInsert(pEntity As WebProjekt)
        Insert("Projekte", pEntity, "ID_Projekt")
    End Sub
    Public Sub ProjekteUpdate(pEntity As WebProjekt, plisPropertiesFilter As List(Of String))
        Update("Projekte", pEntity, "ID_Projekt", plisPropertiesFilter)
    End Sub
#End Region

#Region "ProjektPositionen"
    Public Sub ProjektPositionenDelete(pintPositionID As Integer)
        Delete("Positionen", "ID_Position = @p0", pintPositionID)
    End Sub
    Public Sub ProjektPositionenDeleteByProjektID(pintProjektID As Integer)
        ' Removes all positions of the project; their progress rows are not removed by this call.
        Delete("Positionen", "ID_Projekt = @p0", pintProjektID)
    End Sub
    Public Function ProjektPositionenGetListByProjektID(pintProjektID As Integer) As List(Of WebPosition)
        Return [Select](Of WebPosition)("Positionen", "ID_Projekt = @p0", pintProjektID)
    End Function
    Public Sub ProjektPositionenInsert(pEntity As WebPosition)
        Insert("Positionen", pEntity, "ID_Position")
    End Sub
    Public Sub ProjektPositionenUpdate(pEntity As WebPosition, plisPropertiesFilter As List(Of String))
        ' The position is found by ID_Position, and only the filtered columns change.
        Update("Positionen", pEntity, "ID_Position", plisPropertiesFilter)
    End Sub
#End Region

#Region "Registrierung"
    ''' <summary>Active registrations of the customer, of the given app codes when there are any.</summary>
    Private Function WhereAktivAppCodes(plisAppCodes As List(Of String)) As String
        ' The app codes start at @p2 because @p0 and @p1 hold the customer and the active flag, so
        ' two codes add AND AppCode IN (@p2, @p3). An empty list adds nothing, so any app code
        ' matches.
        Return "KundeNr = @p0 AND Aktiv = @p1" & If(plisAppCodes.Count = 0, "", $" AND AppCode IN ({InList(plisAppCodes.Count, 2)})")
    End Function
    ''' <summary>True when an active registration of the customer holds the key (and one of the app codes, if given).</summary>
    Public Function RegistrierungCheckRegKeyCode(pstrRegKeyCode As String, pstrKundeNr As String, plisAppCodes As List(Of String)) As Boolean
        Dim lisParams As New List(Of Object) From {pstrKundeNr, True}
        ' The app codes follow the two fixed values in the order in which WhereAktivAppCodes
        ' numbered them.
        lisParams.AddRange(plisAppCodes)
        lisParams.Add(pstrRegKeyCode)
        ' The key comes last, so its number is Count - 1: with two app codes the list holds five
        ' values and the key is @p4.
        Return Count("Registrierung", WhereAktivAppCodes(plisAppCodes) & $" AND RegKeyCode = @p{lisParams.Count - 1}", lisParams.ToArray()) > 0
    End Function
    Public Sub RegistrierungDelete(pstrGeräteID As String)
        ' Matches the device ID alone, so the row goes whichever customer it belongs to.
        Delete("Registrierung", "[GeräteID] = @p0", pstrGeräteID)
    End Sub
    Public Function RegistrierungGetList(pstrKundeNr As String) As List(Of WebRegistrierung)
        Return [Select](Of WebRegistrierung)("Registrierung", "KundeNr = @p0", pstrKundeNr)
    End Function
    Public Function RegistrierungGetListByAktivAppCodes(pstrKundeNr As String, pbolAktiv As Boolean, plisAppCodes As List(Of String)) As List(Of WebRegistrierung)
        ' The active flag comes from the caller here, so inactive registrations can be listed as
        ' well.
        Dim lisParams As New List(Of Object) From {pstrKundeNr, pbolAktiv}
        lisParams.AddRange(plisAppCodes)
        Return [Select](Of WebRegistrierung)("Registrierung", WhereAktivAppCodes(plisAppCodes), lisParams.ToArray())
    End Function
    Public Sub RegistrierungInsert(pEntity As WebRegistrierung)
        ' No identity is excluded, so GeräteID is written from the entity.
        Insert("Registrierung", pEntity)
    End Sub
    Public Sub RegistrierungUpdate(pEntity As WebRegistrierung, plisPropertiesFilter As List(Of String))
        ' GeräteID is the key, so an update never changes it.
        Update("Registrierung", pEntity, "GeräteID", plisPropertiesFilter)
    End Sub
#End Region

#Region "Tagesplanung"
    Public Sub TagesplanungDeleteByFirmenNr(pstrKundeNr As String, pintFirmenNr As Integer)
        Delete("Tagesplanung", "KundeNr = @p0 AND FirmenNr = @p1", pstrKundeNr, pintFirmenNr)
    End Sub
    Public Sub TagesplanungInsert(pEntity As WebTagesplanung)
        Insert("Tagesplanung", pEntity, "ID_Tagesplanung")
    End Sub
    Public Sub TagesplanungInsertList(plisEntities As List(Of WebTagesplanung))
        ' Each entity is inserted on its own, as in ArtikelLeistungInsertList.
        plisEntities.ForEach(AddressOf TagesplanungInsert)
    End Sub
#End Region

#Region "Zeitwerte"
    Public Sub ZeitwerteDelete(pintZeitwertID As Integer)
        Delete("Zeitwerte", "ID_Zeitwert = @p0", pintZeitwertID)
    End Sub
    Public Sub ZeitwerteDeleteByZeitwertIDs(plisZeitwertIDs As List(Of Integer))
        If plisZeitwertIDs Is Nothing OrElse plisZeitwertIDs.Count = 0 Then Exit Sub
        ' One DELETE removes all the IDs, bound as @p0 onward in list order.
        Delete("Zeitwerte", $"ID_Zeitwert IN ({InList(plisZeitwertIDs.Count)})", plisZeitwertIDs.Cast(Of Object).ToArray())
    End Sub
    Public Function ZeitwerteGetListByFirmenNr(pstrKundenNr As String, pintFirmenNr As Integer) As List(Of WebZeitwert)
        ' The customer column of Zeitwerte is KundenNr, unlike KundeNr in the other tables.
        Return [Select](Of WebZeitwert)("Zeitwerte", "KundenNr = @p0 AND FirmenNr = @p1", pstrKundenNr, pintFirmenNr)
    End Function
    Public Function ZeitwerteGetListByFirmenNrReparatur(pstrKundenNr As String, pintFirmenNr As Integer, pbolReparatur As Boolean) As List(Of WebZeitwert)
        Return [Select](Of WebZeitwert)("Zeitwerte", "KundenNr = @p0 AND FirmenNr = @p1 AND Reparatur = @p2", pstrKundenNr, pintFirmenNr, pbolReparatur)
    End Function
    Public Function ZeitwerteGetListByFirmenNrReparaturPrjNr(pstrKundenNr As String, pintFirmenNr As Integer, pbolReparatur As Boolean, pstrPrjNr As String) As List(Of WebZeitwert)
        ' All four filters must match; PrjNr is compared as text.
        Return [Select](Of WebZeitwert)("Zeitwerte", "KundenNr = @p0 AND FirmenNr = @p1 AND Reparatur = @p2 AND PrjNr = @p3", pstrKundenNr, pintFirmenNr, pbolReparatur, pstrPrjNr)
    End Function
    Public Sub ZeitwerteInsert(pEntity As WebZeitwert)
        Insert("Zeitwerte", pEntity, "ID_Zeitwert")
    End Sub
    Public Sub ZeitwerteUpdate(pEntity As WebZeitwert, plisPropertiesFilter As List(Of String))
        ' With a filter, only the named columns change and the rest of the row keeps its stored
        ' values.
        Update("Zeitwerte", pEntity, "ID_Zeitwert", plisPropertiesFilter)
    End Sub
#End Region
End Class
End Namespace
