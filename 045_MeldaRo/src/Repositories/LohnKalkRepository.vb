' Reads and writes rows of the LohnKalk table in the Firmen database through the DataAccess object
' of the connection passed to the constructor. Every SQL statement is assembled from the single
' DBColumns list. The select aliases each column as TableAlias plus column name, which is the key
' CreateEntityFromDataReader reads back, while insert and update use parameters named after the
' columns and filled by CreateParamsDictFromEntity. Statement texts are built on first use and
' then kept. Each public method clears prefstrErrMsg, catches any exception and reports it there
' instead of throwing, and treats key 0 as also matching rows whose Nummer is null.
Imports System.Text
Imports Common.Classes
Imports MeldaRo.Entities
Imports MeldaRo.Interfaces

Namespace Repositories
''' <summary>
'''     Repository für Lohnkalkulationsstaffelung; entspricht der Tabelle "LohnKalk"
''' </summary>
Public Class LohnKalkRepository : Implements ILohnKalkRepository

    ''' <summary>
    ''' Set only by the constructor; it is the sole source of DA, and no method replaces it.
    ''' </summary>
    Private _DBConn As WDDBConnection

    Private ReadOnly Property DBConn As WDDBConnection
        Get
            Return _DBConn
        End Get
    End Property

    Private ReadOnly Property DA As DataAccess
        Get
            ' Without a connection DA is Nothing; any later call on it then throws inside the
            ' caller's Try and ends up in prefstrErrMsg.
            If Not IsNothing(DBConn) Then
                Return DBConn.DataAccess
            End If
            Return Nothing
        End Get
    End Property

    Public Sub New(pWDDBConnection As WDDBConnection)
        _DBConn = pWDDBConnection
    End Sub


    ''' <summary>
    '''     Erzeugt Entity-Objekt aus Datenbankabfrage.
    ''' </summary>
    ''' <param name="pDataReader">Datenbankabfrage</param>
    ''' <returns>Gefülltes Entity-Objekt</returns>
    Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As LohnKalk
        Dim objEntity As New LohnKalk
        With objEntity
            ' Each field is read under TableAlias & column, e.g. FirmenLohnKaNummer, a name that
            ' exists only because SQLSelectString aliases every column that way; a column added to
            ' DBColumns also needs a line here and in CreateParamsDictFromEntity.
            .Nummer = DataAccess.CInt(pDataReader(TableAlias & "Nummer"))
            .Bezeichnung = DataAccess.CStr(pDataReader(TableAlias & "Bezeichnung"))
            .BezLohn = DataAccess.CDbl(pDataReader(TableAlias & "BezLohn"))
            .Gemeinkosten = DataAccess.CDbl(pDataReader(TableAlias & "Gemeinkosten"))
            .FixeLGK = DataAccess.CDbl(pDataReader(TableAlias & "FixeLGK"))
            .Gewinn = DataAccess.CDbl(pDataReader(TableAlias & "Gewinn"))
            .VerLohn = DataAccess.CDbl(pDataReader(TableAlias & "VerLohn"))
            .DefaultLohngruppe = DataAccess.CBool(pDataReader(TableAlias & "DefaultLohngruppe"))
            .AuslTag = DataAccess.CDbl(pDataReader(TableAlias & "AuslTag"))
        End With
        Return objEntity
    End Function

    ''' <summary>
    '''     Füllt ein Parameter-Dictionary mit den Feldern aus einem Entity-Objekt.
    ''' </summary>
    ''' <param name="pEntity">Entity-Objekt</param>
    ''' <returns>Gefülltes Dictionary</returns>
    Private Function CreateParamsDictFromEntity(pEntity As LohnKalk) As Dictionary(Of String, Object)
        Dim dicParams As New Dictionary(Of String, Object)
        With dicParams
            ' Keys equal the column names, and the SQL parameter names are the column names with
            ' spaces and hyphens turned into underscores, which leaves all of these unchanged.
            ' Nummer is included, so inserts write the key explicitly and updates reuse it as
            ' @Nummer in the where clause.
            .Add("Nummer", pEntity.Nummer)
            .Add("Bezeichnung", pEntity.Bezeichnung)
            .Add("BezLohn", pEntity.BezLohn)
            .Add("Gemeinkosten", pEntity.Gemeinkosten)
            .Add("FixeLGK", pEntity.FixeLGK)
            .Add("Gewinn", pEntity.Gewinn)
            .Add("VerLohn", pEntity.VerLohn)
            .Add("DefaultLohngruppe", pEntity.DefaultLohngruppe)
            .Add("AuslTag", pEntity.AuslTag)
        End With
        Return dicParams
    End Function

    ''' <summary>
    '''     Löscht einen Eintrag.
    ''' </summary>
    ''' <param name="pintNummer">Nummer-Schlüssel des Eintrages.</param>
    ''' <param name="prefstrErrMsg">Fehlermeldung (falls Fehler)</param>
    Public Sub Delete(pintNummer As Integer, ByRef prefstrErrMsg As String) Implements ILohnKalkRepository.Delete

        prefstrErrMsg = ""
        Try
            ' For pintNummer = 5 the clause is where ([Nummer] = @Nummer); for 0 it becomes where
            ' ([Nummer] = @Nummer or [Nummer] is null), so deleting key 0 also removes rows
            ' without a key. Every matching row is deleted.
            Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName) &
                                    " where ([Nummer] = @Nummer" & If(pintNummer = 0, " or [Nummer] is null)", ")")
            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("Nummer", pintNummer)

            DA.DBNonQuery(DBName, strSQL, dicParams)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try

    End Sub

    ''' <summary>
    '''     Sucht eine bestimmtes Element in der Tabelle anhand seines Nummer-Schlüssels.
    ''' </summary>
    ''' <param name="pintNummer">Nummer-Schlüssel des Eintrages.</param>
    ''' <param name="prefstrErrMsg">Fehlermeldung (falls Fehler)</param>
    ''' <returns>Gefundenes Element; Nothing, falls nicht gefunden.</returns>
    Public Function GetByNummer(pintNummer As Integer, ByRef prefstrErrMsg As String) As LohnKalk Implements ILohnKalkRepository.GetByNummer

        Dim objEntity As LohnKalk = Nothing
        prefstrErrMsg = ""
        Try
            ' Same key rule as Delete, but qualified with the alias because the select names the
            ' table FirmenLohnKa.
            Dim strSQLAdd As String = "where (" & TableAlias & ".[Nummer] = @Nummer" &
                                        If(pintNummer = 0, " or " & TableAlias & ".[Nummer] is null)", ")")
            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("Nummer", pintNummer)

            ' The inner GetList catches its own errors, sets prefstrErrMsg and returns an empty
            ' list, so a failure leaves objEntity as Nothing; if several rows match, e.g. key 0
            ' plus rows with a null Nummer, the first one returned wins.
            Dim lstResult As List(Of LohnKalk) = GetList(strSQLAdd, dicParams, prefstrErrMsg)
            If lstResult.Count > 0 Then
                objEntity = lstResult(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
        Return objEntity

    End Function

    ''' <summary>
    '''     Gibt Liste der Einträge in Tabelle zurück, eingeschränkt durch den SQL-Zusatz.
    ''' </summary>
    ''' <returns>Liste mit den gefundenen Einträgen.</returns>
    Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of LohnKalk)

        Dim lstEntities As New List(Of LohnKalk)
        prefstrErrMsg = ""
        Try
            ' pstrAddSQL is appended after the from clause unchanged, so it must be a complete
            ' where clause that uses the alias, or empty for all rows.
            Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
            ' DBSelect receives CreateEntityFromDataReader as its mapper; the result is cast to
            ' List(Of Object) and OfType keeps only LohnKalk items. A failed cast throws, is
            ' caught below and leaves the empty list.
            Dim lstResult As List(Of LohnKalk) = CType(DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader), List(Of Object)).OfType(Of LohnKalk).ToList
            lstEntities = lstResult
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
        Return lstEntities

    End Function

    ''' <summary>
    '''     Gibt vollständige Liste aller Einträge in Tabelle zurück.
    ''' </summary>
    ''' <returns>Liste mit allen Einträgen.</returns>
    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of LohnKalk) Implements ILohnKalkRepository.GetList

        ' No extra clause and no parameters, so every row is returned in whatever order the
        ' database delivers.
        Return GetList("", Nothing, prefstrErrMsg)

    End Function

    ''' <summary>
    '''     Alias der Tabelle in SQL-Abfragen.
    ''' </summary>
    ''' <returns>Tabellenalias</returns>
    Friend Shared ReadOnly Property TableAlias As String
        Get
            ' Takes up to six characters of each name: Firmen and LohnKalk give FirmenLohnKa.
            Return Left(DBName, 6) & Left(TableName, 6)
        End Get
    End Property

    ''' <summary>
    '''     SQL-String, mit dem alle Werte der DB hinzugefügt werden.
    ''' </summary>
    ''' <returns>SQL-String</returns>
    Private ReadOnly Property SQLInsertString As String
        Get
            ' A Static local in an instance property is kept per repository instance, so each
            ' instance builds this text once on first use and reuses it afterwards.
            Static strSQL As String = ""
            If String.IsNullOrEmpty(strSQL) Then

                Dim sql As New StringBuilder
                Dim lstCols As New List(Of String)
                lstCols.AddRange(DBColumns)
                Dim lstParVarNames As New List(Of String)
                lstCols.ForEach(Sub(col)
                                    ' Parameter names must match the keys from
                                    ' CreateParamsDictFromEntity; replacing spaces and hyphens
                                    ' keeps them valid names after the @.
                                    lstParVarNames.Add(col.Replace(" ", "_").Replace("-", "_"))
                                End Sub)
                sql.Append("insert into " & DA.GetTableName(DBName, TableName))
                sql.Append(" ([" & String.Join("], [", lstCols) & "])")
                ' With the current columns this yields insert into the table ([Nummer],
                ' [Bezeichnung], ...) values (@Nummer, @Bezeichnung, ...), in DBColumns order.
                sql.Append(" values (@" & String.Join(", @", lstParVarNames) & ")")

                strSQL = sql.ToString
            End If
            Return strSQL
        End Get
    End Property

    ''' <summary>
    '''     SQL-String, mit dem Einträge gesucht werden.
    ''' </summary>
    ''' <returns>SQL-String</returns>
    Private ReadOnly Property SQLSelectString As String
        Get
            Static strSQL As String = ""
            If String.IsNullOrEmpty(strSQL) Then
                Dim sql As New StringBuilder()
                sql.Append("select ")
                DBColumns.ForEach(Sub(strCol As String)
                                      ' Each column appears as FirmenLohnKa.[Nummer] as
                                      ' [FirmenLohnKaNummer]; that prefixed name is what
                                      ' CreateEntityFromDataReader expects.
                                      sql.Append(TableAlias & ".[" & strCol & "] as [" & TableAlias & strCol & "], ")
                                  End Sub)
                ' Drops the comma and space left after the last column.
                sql.Remove(sql.Length - 2, 2)
                sql.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                strSQL = sql.ToString
            End If
            Return strSQL
        End Get
    End Property

    ''' <summary>
    '''     SQL-String, mit dem Einträge aktualisiert werden.
    ''' </summary>
    ''' <returns>SQL-String</returns>
    Private ReadOnly Property SQLUpdateString As String
        Get
            Static strSQL As String = ""
            If String.IsNullOrEmpty(strSQL) Then
                Dim sql As New StringBuilder()
                sql.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                DBColumns.ForEach(Sub(strColName As String)
                                      ' Sets every column, Nummer included, and carries no where
                                      ' clause, so this text must always be followed by the key
                                      ' condition that Update appends.
                                      sql.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", ")
                                  End Sub)
                sql.Remove(sql.Length - 2, 2)

                strSQL = sql.ToString
            End If
            Return strSQL
        End Get
    End Property

    ''' <summary>
    '''     Fügt einen neuen Satz in die DB ein.
    ''' </summary>
    ''' <param name="pEntity">Einzufügendes Entity-Objekt</param>
    ''' <param name="prefstrErrMsg">Fehlermeldung; falls Fehler; andernfalls leer.</param>
    Public Sub Insert(pEntity As LohnKalk, ByRef prefstrErrMsg As String) Implements ILohnKalkRepository.Insert

        prefstrErrMsg = ""
        Try
            Dim strSQL As String = SQLInsertString
            Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)

            DA.DBNonQuery(DBName, strSQL, dicParams)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try

    End Sub

    ''' <summary>
    '''     Aktualisiert einen bestimmten Satz in der DB.
    ''' </summary>
    ''' <param name="pEntity">Zu aktualisierendes Entity-Objekt</param>
    ''' <param name="prefstrErrMsg">Fehlermeldung; falls Fehler; andernfalls leer.</param>
    Public Sub Update(pEntity As LohnKalk, ByRef prefstrErrMsg As String) Implements ILohnKalkRepository.Update

        prefstrErrMsg = ""

        Try
            Dim strSQL As String = SQLUpdateString
            ' The key rule matches Delete; because Nummer is also in the set list, updating entity
            ' key 0 writes 0 into a matched row whose Nummer was null.
            strSQL &= " where ([Nummer] = @Nummer" & If(pEntity.Nummer = 0, " or [Nummer] is null)", ")")
            Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)

            DA.DBNonQuery(DBName, strSQL, dicParams)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try

    End Sub

#Region "Meta"

    ''' <summary>
    '''     Liste mit Namen der Spalten in der DB, die ausgelesen oder hinzugefügt werden sollen.
    ''' </summary>
    ''' <returns>Spaltenliste</returns>
    Public Shared ReadOnly Property DBColumns As List(Of String)
        Get
            ' Shared list built once for all instances and returned by reference; its order fixes
            ' the column order of the select, insert and update texts.
            Static lstColumnNames As List(Of String) = Nothing
            If IsNothing(lstColumnNames) Then
                lstColumnNames = New List(Of String)
                With lstColumnNames
                    .Add("Nummer")
                    .Add("Bezeichnung")
                    .Add("BezLohn")
                    .Add("Gemeinkosten")
                    .Add("FixeLGK")
                    .Add("Gewinn")
                    .Add("VerLohn")
                    .Add("DefaultLohngruppe")
                    .Add("AuslTag")
                End With
            End If
            Return lstColumnNames
        End Get
    End Property

    ''' <summary>
    '''     Name der Datenbank
    ''' </summary>
    Public Shared ReadOnly Property DBName As String
        Get
            ' Also feeds TableAlias, so changing it changes the aliased field names the reader
            ' expects.
            Return "Firmen"
        End Get
    End Property

    ''' <summary>
    '''     Name der Tabelle
    ''' </summary>
    Public Shared ReadOnly Property TableName As String
        Get
            Return "LohnKalk"
        End Get
    End Property

#End Region

End Class
End Namespace
