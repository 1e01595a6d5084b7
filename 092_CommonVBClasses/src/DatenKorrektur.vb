''' <summary>
''' Removes duplicate rows and selected master data rows for one FirmenNr or for all of them,
''' through a DataAccess passed in by the caller. DatenKorrigieren chooses the numbers and then runs
''' the same fixed sequence of steps for each one: drop the RecordNr index and column, remove
''' duplicates in four tables, then delete rows matched by number prefix and AngelegtWer. Each step
''' builds its own DataAccess with the connection settings of _DA and FirmenNr set to the current
''' number, so _DA is not changed here. Several steps do something only when DBType is SQL.
''' </summary>
Public Class DatenKorrektur
    Private ReadOnly _DA As DataAccess
    Public Sub New(ByVal pDA As DataAccess)
        _DA = pDA
    End Sub

    Public Sub DatenKorrigieren(ByVal pintFirmenNr As Integer)
        Dim lisFirmenNr As List(Of Integer)
        ' Zero means "all": the list comes from the Firma table. Any other value is processed
        ' alone, even if that number does not exist there.
        If pintFirmenNr = 0 Then
            lisFirmenNr = GetAlleFirmenNr()
        Else
            lisFirmenNr = New List(Of Integer) From {pintFirmenNr}
        End If
        For Each FirmenNummer In lisFirmenNr
            ' Runs before the duplicate check on the same Materialauflistung table.
            LoescheSpalteRecordNrPLeistMatauf(FirmenNummer)
            VerdoppelungNachtraegeLoeschen(FirmenNummer)
            VerdopplungMaterialauflistungLoeschen(FirmenNummer)
            VerdoppelungDruckparameterLoeschen(FirmenNummer)
            VerdoppelungProjektAufgabenLoeschen(FirmenNummer)
            LoescheVeluxLeistungenArtikelCodexKatalog(FirmenNummer)
        Next
    End Sub

    Private Function GetAlleFirmenNr() As List(Of Integer)


        ' Uses _DA directly, without a per-firm copy, because this reads the shared Firma table.
        Dim strSQL As String = $"SELECT RecordNr FROM {_DA.GetTableName("Velvelor", "Firma")}"
        Dim ds As DataSet = _DA.DBSelectDS("Velvelor", strSQL, Nothing)

        Dim lisFirmenNr As New List(Of Integer)
        For Each row As DataRow In ds.Tables(0).Rows
            Dim intFirmenNr As Integer = DataAccess.CInt(row("RecordNr"))
            lisFirmenNr.Add(intFirmenNr)
        Next

        Return lisFirmenNr

    End Function

    ''' <summary>
    ''' Finds groups of rows that are equal in every column of plisUniqueColumns and deletes the
    ''' surplus. On SQL, TOP(n-1) keeps one row per group. On JET the DELETE has no TOP, so every
    ''' row of the group goes, which is why JET runs only when pbolBeiJetAllesLoeschen is True.
    ''' </summary>
    Private Sub VerdopplungLoeschen(ByVal pintFirmenNr As Integer,
                                    ByVal pbolBeiJetAllesLoeschen As Boolean,
                                    ByVal pstrDbName As String,
                                    ByVal pstrTableName As String,
                                    ByVal plisUniqueColumns As List(Of String))
        ' With SQL the step always runs. With JET it runs only when the caller allows deleting
        ' whole groups. Other database types skip it.
        If _DA.DBType = DataAccess.EnumDBType.SQL Or (_DA.DBType = DataAccess.EnumDBType.JET And pbolBeiJetAllesLoeschen) Then
            Dim objDA As New DataAccess() With {
                    .DBType = _DA.DBType,
                    .DatabasePath = _DA.DatabasePath,
                    .Server = _DA.Server,
                    .User = _DA.User,
                    .Password = _DA.Password,
                    .FirmenNr = pintFirmenNr
                }

            Dim strColumns As String = String.Join(", ", plisUniqueColumns)

            ' Only groups with more than one row come back, and Anz holds the size of each group.
            Dim strSQL As String = $"SELECT COUNT(*) AS Anz, {strColumns} FROM {objDA.GetTableName(pstrDbName, pstrTableName)} GROUP BY {strColumns} HAVING COUNT(*) > 1"

            Dim ds As DataSet = objDA.DBSelectDS(pstrDbName, strSQL, Nothing)

            For Each row As DataRow In ds.Tables(0).Rows
                Dim intAnz As Integer = DataAccess.CInt(row("Anz"))
                ' A NULL column needs "IS NULL" because "=@col" never matches NULL, and for that
                ' reason no parameter is added for it below.
                Dim strWhere As String = String.Join(" AND ", plisUniqueColumns.Select(Function(col) If(IsDBNull(row(col)), $"[{col}] IS NULL", $"[{col}]=@{col}")))

                ' Example: a group with Anz=3 becomes "DELETE TOP(2) FROM … WHERE …", which leaves
                ' exactly one of the three rows.
                strSQL = $"DELETE {If(objDA.DBType = DataAccess.EnumDBType.SQL, $"TOP({intAnz - 1})", "")}" &
                         $" FROM {objDA.GetTableName(pstrDbName, pstrTableName)} WHERE {strWhere}"
                Dim par As New Dictionary(Of String, Object)
                ' Parameters are named after the columns and match the @col placeholders in
                ' strWhere; NULL columns are left out.
                plisUniqueColumns.ForEach(Sub(col As String)
                                              If Not IsDBNull(row(col)) Then par.Add(col, row(col))
                                          End Sub)
                objDA.DBNonQuery(pstrDbName, strSQL, par)
            Next
        End If
    End Sub
    ''' <summary>
    ''' löscht doppelte Nachträge
    ''' </summary>
    Private Sub VerdoppelungNachtraegeLoeschen(ByVal pintFirmenNr As Integer)
        ' Two Nachtrag rows count as duplicates when PrjNr and NachtragNr are both equal.
        Dim lisUniqueColumns As New List(Of String) From {"PrjNr", "NachtragNr"}
        VerdopplungLoeschen(pintFirmenNr, True, "Projek", "Nachtrag", lisUniqueColumns)
    End Sub

    Private Sub VerdopplungMaterialauflistungLoeschen(ByVal pintFirmenNr As Integer)
        ' Duplicates here must match in all listed columns. The False flag means this table is
        ' cleaned only on SQL and never on JET.
        Dim lisUniqueColumns As New List(Of String) From {"LeistNr", "PosNr", "ArtikelNr", "Bezeichnung", "Menge", "Rabatt", "NettoEK", "Preis", "Lohnminuten", "Einheit", "GeändertWann", "KiloPreis", "Verschnitt", "GewichtProEinheit", "Hilfsmittel", "MitZuschnitt", "BezugsKosten", "Preiseinheit", "LieferantenNr", "Verschnittbezeichnung", "VerschnittAufMenge", "Variante"}
        VerdopplungLoeschen(pintFirmenNr, False, "PLeist", "Materialauflistung", lisUniqueColumns)
    End Sub

    Private Sub VerdoppelungDruckparameterLoeschen(ByVal pintFirmenNr As Integer)
        Dim lisUniqueColumns As New List(Of String) From {"PrjNr", "VariantenNr"}
        VerdopplungLoeschen(pintFirmenNr, True, "Projek", "Druckparameter2", lisUniqueColumns)
    End Sub

    Private Sub VerdoppelungProjektAufgabenLoeschen(ByVal pintFirmenNr As Integer)
        Dim lisUniqueColumns As New List(Of String) From {"PrjNr"}
        ' With PrjNr as the only key, each project keeps at most one Aufgaben row on SQL, and on
        ' JET every row of a project that has more than one is deleted.
        VerdopplungLoeschen(pintFirmenNr, True, "Projek", "Aufgaben", lisUniqueColumns)
    End Sub

    Private Sub LoescheSpalteRecordNrPLeistMatauf(ByVal pintFirmenNr As Integer)
        ' Only for SQL, since the statements use SQL Server functions (IndexProperty, COL_LENGTH).
        If _DA.DBType = DataAccess.EnumDBType.SQL Then
            Dim objDA As New DataAccess() With {
                .DBType = _DA.DBType,
                .DatabasePath = _DA.DatabasePath,
                .Server = _DA.Server,
                .User = _DA.User,
                .Password = _DA.Password,
                .FirmenNr = pintFirmenNr
            }
            Dim par As New Dictionary(Of String, Object)
            ' Each statement checks first whether the index or column exists, so running it again
            ' does nothing.
            Dim sql As String =
                    $"IF IndexProperty(Object_Id('{objDA.GetTableName("PLeist", "Materialauflistung")}'), 'RecordNr', 'IndexID') IS NOT NULL
            DROP INDEX [RecordNr] ON [{objDA.GetTableName("PLeist", "Materialauflistung")}]"
            Dim strSqlDropColumn As String =
                $"IF COL_LENGTH (N'{objDA.GetTableName("PLeist", "Materialauflistung")}', N'RecordNr') IS NOT NULL 
            ALTER TABLE [{objDA.GetTableName("PLeist", "Materialauflistung")}] DROP COLUMN [RecordNr]"

            ' The index must be dropped first, because SQL Server refuses to drop a column that an
            ' index still uses.
            objDA.DBNonQuery("PLeist", sql, par)
            objDA.DBNonQuery("PLeist", strSqlDropColumn, par)
        End If
    End Sub
    ''' <summary>
    ''' Deletes articles and services whose number starts with 'V', whose AngelegtWer starts with
    ''' 'Katalog' and whose four characters from position 8 (right after 'Katalog') are not '2024'.
    ''' Only on SQL.
    ''' </summary>
    Private Sub LoescheVeluxLeistungenArtikelCodexKatalog(ByVal pintFirmenNr As Integer)
        If _DA.DBType = DataAccess.EnumDBType.SQL Then
            Dim objDA As New DataAccess() With {
                .DBType = _DA.DBType,
                .DatabasePath = _DA.DatabasePath,
                .Server = _DA.Server,
                .User = _DA.User,
                .Password = _DA.Password,
                .FirmenNr = pintFirmenNr
            }
            Dim par As New Dictionary(Of String, Object)

            ' Supplier rows are selected through a join with Stammdaten, so they have to be
            ' deleted while the matching Stammdaten rows still exist.
            Dim sqlVeluxLieferantenArtikel As String = $"DELETE FROM {objDA.GetTableName("SArtik", "Lieferantendaten")} WHERE " &
                $" {objDA.GetTableName("SArtik", "Lieferantendaten")}.Artikelnr in " &
                $"(SELECT {objDA.GetTableName("SArtik", "Lieferantendaten")}.ArtikelNr from {objDA.GetTableName("SArtik", "Lieferantendaten")} inner join {objDA.GetTableName("SArtik", "Stammdaten")} " &
                $"on {objDA.GetTableName("SArtik", "Lieferantendaten")}.ArtikelNr={objDA.GetTableName("SArtik", "Stammdaten")}.ArtikelNr " &
                $"WHERE {objDA.GetTableName("SArtik", "Stammdaten")}.ArtikelNr like 'V%' and " &
                $"({objDA.GetTableName("SArtik", "Stammdaten")}.AngelegtWer Like 'Katalog%' and not SUBSTRING({objDA.GetTableName("SArtik", "Stammdaten")}.AngelegtWer,8,4)='2024'))"

            Dim sqlVeluxArtikel As String = $"DELETE FROM {objDA.GetTableName("SArtik", "Stammdaten")} where ArtikelNr like 'V%' and (AngelegtWer like 'Katalog%' and not SUBSTRING(AngelegtWer,8,4)='2024')"

            Dim sqlVeluxLieferantenLeistungenArtikel As String = $"DELETE FROM {objDA.GetTableName("SLeist", "Materialauflistung")} WHERE " &
                $" {objDA.GetTableName("SLeist", "Materialauflistung")}.LeistNr in " &
                $"(SELECT {objDA.GetTableName("SLeist", "Materialauflistung")}.LeistNr from {objDA.GetTableName("SLeist", "Materialauflistung")} inner join {objDA.GetTableName("SLeist", "Stammdaten")} " &
                $"on {objDA.GetTableName("SLeist", "Materialauflistung")}.LeistNr={objDA.GetTableName("SLeist", "Stammdaten")}.LeistNr " &
                $"WHERE {objDA.GetTableName("SLeist", "Stammdaten")}.LeistNr like 'V%' and " &
                $"({objDA.GetTableName("SLeist", "Stammdaten")}.AngelegtWer Like 'Katalog%' and not SUBSTRING({objDA.GetTableName("SLeist", "Stammdaten")}.AngelegtWer,8,4)='2024'))"

            Dim sqlVeluxLeistungenArtikel As String = $"DELETE FROM {objDA.GetTableName("SLeist", "Stammdaten")} where LeistNr like 'V%' and (AngelegtWer like 'Katalog%' and not SUBSTRING(AngelegtWer,8,4)='2024')"
            ' The order matters: dependent rows (Lieferantendaten, Materialauflistung) go before
            ' their Stammdaten rows. Otherwise the subqueries would find no matches and the
            ' dependent rows would remain.
            objDA.DBNonQuery("SArtik", sqlVeluxLieferantenArtikel, par)
            objDA.DBNonQuery("SArtik", sqlVeluxArtikel, par)
            objDA.DBNonQuery("SLeist", sqlVeluxLieferantenLeistungenArtikel, par)
            objDA.DBNonQuery("SLeist", sqlVeluxLeistungenArtikel, par)

        End If
    End Sub
End Class
