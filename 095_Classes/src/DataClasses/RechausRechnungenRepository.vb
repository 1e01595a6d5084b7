' Maps RechausRechnungen objects to the "Rechnungen" table of the "Rechaus" database, going
' through the DataAccess instance given to the constructor. The select, insert and update texts
' are built from the shared DBColumns list on first use and cached in Static locals, so DBColumns
' fixes both column order and parameter names. All reads go through the private GetList: it
' appends a where clause to the cached select, and DA.DBSelect calls CreateEntityFromDataReader
' once per row. Writes fill named parameters through CreateParamsDictFromEntity. The data methods
' catch exceptions and report them through a ByRef message string, which they first clear to "",
' instead of throwing.
Imports System.Text
Imports System.Text.RegularExpressions
Imports Classes.DataClasses
Imports Common.VB.Classes

Namespace DataClasses
Public Class RechausRechnungenRepository

#Region "Declares"
    ''' <summary>
    ''' Set once by the constructor through the backing field _DA; every table name lookup and every
    ''' statement goes through this instance.
    ''' </summary>
    Private ReadOnly Property DA As DataAccess

    Public Shared ReadOnly Property DBColumns As List(Of String)
        Get
            ' A Static local in a Shared property is built once on first access and then kept for
            ' all instances. Callers get the cached list itself, so changing its entries alters
            ' any SQL text built afterwards.
            Static _DBColumns As List(Of String) = Nothing

            If IsNothing(_DBColumns) Then
                _DBColumns = New List(Of String)
                With _DBColumns
                    .Add("RecordNr")
                    .Add("Datum")
                    .Add("Kundennr")
                    .Add("KundenName")
                    .Add("KundenOrt")
                    .Add("RechAdr")
                    .Add("RepPrj")
                    .Add("RepPrjNr")
                    .Add("RechnungsNr")
                    .Add("Rechnungsart")
                    .Add("Nettobetrag")
                    .Add("MWSt")
                    .Add("LoeschMarker")
                End With
            End If

            Return _DBColumns
        End Get
    End Property

    Public Shared ReadOnly Property DBName As String
        Get
            Return "Rechaus"
        End Get
    End Property

    Private ReadOnly Property SQLInsertString As String
        Get
            ' A Static local in an instance property is kept per repository instance, so each
            ' instance builds this text once and reuses it on later calls.
            Static strSQLInsertString As String = ""
            If String.IsNullOrEmpty(strSQLInsertString) Then
                Dim strSQL As New StringBuilder
                Dim lstColumns As New List(Of String)
                lstColumns.AddRange(DBColumns)
                ' RecordNr is dropped from the columns, so the insert never sets it; Insert
                ' removes the matching parameter to keep the two lists aligned.
                lstColumns.Remove("RecordNr")
                Dim lstReplacedColumns As New List(Of String)
                ' Parameter names replace spaces and hyphens with underscores while the bracketed
                ' column names keep them. A column "Kunden Ort" would become [Kunden Ort] bound to
                ' @Kunden_Ort; none of the current columns contain either character, so the names
                ' come out identical.
                lstColumns.ForEach(Sub(col) lstReplacedColumns.Add(col.Replace(" ", "_").Replace("-", "_")))

                strSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
                strSQL.Append(" ([" & String.Join("], [", lstColumns) & "])")
                ' The result has the form "insert into <table> ([Datum], [Kundennr], ...,
                ' [LoeschMarker]) values (@Datum, @Kundennr, ..., @LoeschMarker)", with the
                ' placeholders in DBColumns order.
                strSQL.Append(" values (@" & String.Join(", @", lstReplacedColumns) & ")")

                strSQLInsertString = strSQL.ToString
            End If

            Return strSQLInsertString
        End Get
    End Property

    Private ReadOnly Property SQLSelectString As String
        Get
            Static strSQLSelectString As String = ""
            If String.IsNullOrEmpty(strSQLSelectString) Then

                Dim strSQL As New StringBuilder

                strSQL.Append("select ")
                DBColumns.ForEach(Sub(strCol As String)
                                      ' Each column is selected under an alias made of TableAlias
                                      ' plus the column name. With TableAlias "RechauRechnu",
                                      ' Datum becomes "RechauRechnu.[Datum] as
                                      ' [RechauRechnuDatum]", which is the name
                                      ' CreateEntityFromDataReader later reads.
                                      strSQL.Append(TableAlias & ".[" & strCol.ToString & "] as [" & TableAlias & strCol.ToString & "], ")
                                  End Sub)
                ' Cuts the ", " left after the last column so the from clause follows directly.
                strSQL.Remove(strSQL.Length - 2, 2)
                strSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

                strSQLSelectString = strSQL.ToString
            End If

            Return strSQLSelectString
        End Get
    End Property

    Private ReadOnly Property SQLUpdateString As String
        Get
            Static strSQLUpdateString As String = ""
            If String.IsNullOrEmpty(strSQLUpdateString) Then
                Dim strSQL As New StringBuilder
                Dim lstColumns As New List(Of String)

                lstColumns.AddRange(DBColumns)
                lstColumns.Remove("RecordNr")
                ' Produces "update <table> set [Datum]=@Datum, ..., [LoeschMarker]=@LoeschMarker"
                ' without a where clause; Update appends the RecordNr condition on each call, so
                ' this cached text never carries a row filter.
                strSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                lstColumns.ForEach(Sub(strColName As String)
                                       strSQL.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", ")
                                   End Sub)
                strSQL.Remove(strSQL.Length - 2, 2)

                strSQLUpdateString = strSQL.ToString
            End If

            Return strSQLUpdateString
        End Get
    End Property

    ''' <summary>
    ''' Left returns the whole string when it is shorter than 6 characters. Here "Rechaus" gives
    ''' "Rechau" and "Rechnungen" gives "Rechnu", so the alias is "RechauRechnu".
    ''' </summary>
    Friend ReadOnly Property TableAlias As String
        Get
            ' Datenbanknamen = max 6 Zeichen
            ' Tabellennamen = max 6 Zeichen

            Return Left(DBName, 6) & Left(TableName, 6)
        End Get
    End Property

    Public Shared ReadOnly Property TableName As String
        Get
            Return "Rechnungen"
        End Get
    End Property
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Stores the DataAccess without checking it; a Nothing argument surfaces only when the first
    ''' statement is built or run, and is then reported as an error message.
    ''' </summary>
    Public Sub New(pDA As DataAccess)
        _DA = pDA
    End Sub
#End Region

#Region "CreateEntityFromDataReader"
    '*** create Entity from DataReader ***************************************************************

    Friend Function CreateEntityFromDataReader(pDataReader As IDataReader) As RechausRechnungen
        ' Reads each aliased column through the DataAccess conversion helpers (CInt, CDate, CStr,
        ' CDbl) and assigns it to the new object. The setters fire change notifications here, but
        ' nothing can be subscribed to a freshly created object yet.
        Dim RechausRechnungen As New RechausRechnungen

        ' Datenabruf für Standard TableAlias 

        RechausRechnungen.RecordNr = DataAccess.CInt(pDataReader(TableAlias & "RecordNr"))
        RechausRechnungen.Datum = DataAccess.CDate(pDataReader(TableAlias & "Datum"))
        RechausRechnungen.Kundennr = DataAccess.CStr(pDataReader(TableAlias & "KundenNr"))
        RechausRechnungen.KundenName = DataAccess.CStr(pDataReader(TableAlias & "KundenName"))
        RechausRechnungen.KundenOrt = DataAccess.CStr(pDataReader(TableAlias & "KundenOrt"))
        RechausRechnungen.RechAdr = DataAccess.CStr(pDataReader(TableAlias & "RechAdr"))
        RechausRechnungen.RepPrj = DataAccess.CStr(pDataReader(TableAlias & "RepPrj"))
        RechausRechnungen.RepPrjNr = DataAccess.CStr(pDataReader(TableAlias & "RepPrjNr"))
        RechausRechnungen.RechnungsNr = DataAccess.CStr(pDataReader(TableAlias & "RechnungsNr"))
        RechausRechnungen.Rechnungsart = DataAccess.CStr(pDataReader(TableAlias & "Rechnungsart"))
        RechausRechnungen.Nettobetrag = DataAccess.CDbl(pDataReader(TableAlias & "Nettobetrag"))
        RechausRechnungen.MWSt = DataAccess.CDbl(pDataReader(TableAlias & "MWSt"))
        RechausRechnungen.LoeschMarker = DataAccess.CInt(pDataReader(TableAlias & "LoeschMarker"))

        Return RechausRechnungen
    End Function

#End Region

#Region "CreateParams"
    '*** create List-of-Params from Entity ******************************************************************************

    Private Function CreateParamsDictFromEntity(pEntity As RechausRechnungen) As Dictionary(Of String, Object)
        ' Keys are the column names used as placeholders, and all 13 fields are included. RecordNr
        ' goes in too, so Insert removes it, while Update removes it and then adds it back at the
        ' end.
        Dim dicParams As New Dictionary(Of String, Object)

        dicParams.Add("RecordNr", pEntity.RecordNr)

        dicParams.Add("Datum", pEntity.Datum)
        dicParams.Add("KundenNr", pEntity.Kundennr)
        dicParams.Add("KundenName", pEntity.KundenName)
        dicParams.Add("KundenOrt", pEntity.KundenOrt)
        dicParams.Add("RechAdr", pEntity.RechAdr)
        dicParams.Add("RepPrj", pEntity.RepPrj)
        dicParams.Add("RepPrjNr", pEntity.RepPrjNr)
        dicParams.Add("RechnungsNr", pEntity.RechnungsNr)
        dicParams.Add("Rechnungsart", pEntity.Rechnungsart)
        dicParams.Add("Nettobetrag", pEntity.Nettobetrag)
        dicParams.Add("MWSt", pEntity.MWSt)
        dicParams.Add("LoeschMarker", pEntity.LoeschMarker)

        Return dicParams
    End Function

#End Region

#Region "Methods"
    '*** Methods ********************************************************************************************************

    Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
        ' No row count is checked, so deleting a RecordNr that does not exist leaves prefstrErrMsg
        ' empty, exactly as a successful delete would.
        prefstrErrMsg = ""
        Try
            Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
            Dim dicParams As New Dictionary(Of String, Object)

            dicParams.Add("RecordNr", pintRecordNr)
            DA.DBNonQuery(DBName, strSQL, dicParams)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub

    Public Function GetByKundenNr(ByVal pstrKundenNr As String, ByRef prefstrErrMsg As String) As RechausRechnungen
        GetByKundenNr = Nothing
        prefstrErrMsg = ""

        Try
            Dim strAddSQL As String
            Dim dicParams As Dictionary(Of String, Object)
            Dim entRechausRechnungensList As List(Of RechausRechnungen)

            ' For an empty or Nothing number the clause also matches rows whose KundenNr is null.
            ' "" gives "where (RechauRechnu.[KundenNr] = @KundenNr or RechauRechnu.[KundenNr] is
            ' null)"; "K1" gives only the equality test in parentheses.
            strAddSQL = "where (" & TableAlias & ".[KundenNr] = @KundenNr" &
              If(String.IsNullOrEmpty(pstrKundenNr), " or " & TableAlias & ".[KundenNr] is null)", ")")

            dicParams = New Dictionary(Of String, Object)
            dicParams.Add("KundenNr", pstrKundenNr)

            ' There is no order by clause, so the row returned when several share a number depends
            ' on the database. If GetList fails, it returns an empty list with the message set,
            ' and the function returns Nothing.
            entRechausRechnungensList = GetList(strAddSQL, dicParams, prefstrErrMsg)
            If entRechausRechnungensList.Count > 0 Then
                Return entRechausRechnungensList.Item(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Function

    Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As RechausRechnungen
        ' Returns Nothing both when no row has this RecordNr and when the query fails;
        ' prefstrErrMsg is the only way to tell the two apart.
        GetByRecordNr = Nothing
        prefstrErrMsg = ""

        Try
            Dim strAddSQL As String
            Dim dicParams As Dictionary(Of String, Object)
            Dim entRechausRechnungensList As List(Of RechausRechnungen)

            strAddSQL = "where " & TableAlias & ".[RecordNr] = @RecordNr"
            dicParams = New Dictionary(Of String, Object)

            dicParams.Add("RecordNr", pintRecordNr)

            entRechausRechnungensList = GetList(strAddSQL, dicParams, prefstrErrMsg)
            If entRechausRechnungensList.Count > 0 Then
                Return entRechausRechnungensList.Item(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Function

    Public Function GetByDatum(ByVal pdatVon As Date, pdatBis As Date, ByRef prefstrErrMsg As String, Optional pbolReparatur As Boolean? = Nothing) As List(Of RechausRechnungen)
        ' Unlike the other Get methods, this one starts with an empty list and returns it on no
        ' match or on error, so callers never receive Nothing from it.
        GetByDatum = New List(Of RechausRechnungen)
        prefstrErrMsg = ""

        Try
            Dim dicParams As New Dictionary(Of String, Object)
            Dim strAddSQL As String

            ' Both bounds are inclusive, so a row dated exactly pdatVon or pdatBis is included.
            strAddSQL = "where " & TableAlias & ".[Datum] >= @DatumVon and " & TableAlias & ".[Datum] <= @DatumBis"
            dicParams.Add("DatumVon", pdatVon)
            dicParams.Add("DatumBis", pdatBis)

            If pbolReparatur.HasValue Then
                strAddSQL &= " and " & TableAlias & ".[RepPrj] = @RepPrj"
                ' True filters RepPrj on "R", False on "P", and an omitted argument adds no
                ' filter, so rows of both kinds come back.
                dicParams.Add("RepPrj", If(pbolReparatur, "R", "P"))
            End If

            Dim entRechausRechnungenList As List(Of RechausRechnungen) = GetList(strAddSQL, dicParams, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try

            If entRechausRechnungenList.Count > 0 Then
                Return entRechausRechnungenList
            End If
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Function

    Public Function GetByPrjNrList(pstrPrjNrList As List(Of String), pstrOrderBy As String, ByRef prefstrErrMsg As String) As List(Of RechausRechnungen)
        ' Returns Nothing when no rows match or an error occurs.
        GetByPrjNrList = Nothing
        prefstrErrMsg = ""

        Try
            Dim dicParams As New Dictionary(Of String, Object)
            Dim strAddSQL As String
            Dim i As Integer = 0

            strAddSQL = "where ("
            For Each strPrjNr In pstrPrjNrList
                i += 1
                ' Each entry gets its own numbered parameter. {"A", "B"} gives "where
                ' (RechauRechnu.[RepPrjNr] = @RepPrjNr1 or RechauRechnu.[RepPrjNr] = @RepPrjNr2)"
                ' with RepPrjNr1 = "A" and RepPrjNr2 = "B".
                strAddSQL &= TableAlias & ".[RepPrjNr] = @RepPrjNr" & i.ToString & " or "
                dicParams.Add("RepPrjNr" & i.ToString, strPrjNr)
            Next
            ' Drops the trailing " or " (4 characters) and closes the parenthesis.
            strAddSQL = strAddSQL.Substring(0, strAddSQL.Length - 4) & ")"
            If Not String.IsNullOrEmpty(pstrOrderBy) Then
                ' The sort text is inserted into the SQL verbatim, so it may contain only word
                ' characters, dots, brackets, whitespace and commas, as in "RechauRechnu.[Datum]
                ' desc, RechauRechnuRechnungsNr". Anything else, such as quotes, semicolons,
                ' parentheses or hyphens, raises ArgumentException, which the Catch below turns
                ' into the error message.
                If Not Regex.IsMatch(pstrOrderBy, "^[\w\.\[\]\s,]+$") Then
                    Throw New ArgumentException("Ungültige Sortierung", NameOf(pstrOrderBy))
                End If
                strAddSQL &= " order by " & pstrOrderBy
            End If

            Dim RechausRechnungensList As List(Of RechausRechnungen) = GetList(strAddSQL, dicParams, prefstrErrMsg)
            If RechausRechnungensList.Count > 0 Then
                Return RechausRechnungensList
            End If
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Function

    Private Function GetList(ByVal pstrAddSQL As String, ByVal pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of RechausRechnungen)
        Dim entRechausRechnungenList As New List(Of RechausRechnungen)
        prefstrErrMsg = ""

        Try
            ' The extra clause follows the cached select after a single space, so callers pass
            ' text starting with "where".
            Dim strSQL As String = SQLSelectString & " " & pstrAddSQL

            ' DBSelect receives CreateEntityFromDataReader as its row factory, and OfType keeps
            ' only RechausRechnungen items from what it returns. On an exception the list stays
            ' empty and the message is set.
            entRechausRechnungenList = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of RechausRechnungen)().ToList()
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try

        Return entRechausRechnungenList
    End Function

    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of RechausRechnungen)
        ' Passes no where clause and no parameters, so every row in the table is returned,
        ' whatever its LoeschMarker.
        Return GetList("", Nothing, prefstrErrMsg)
    End Function

    Public Sub Insert(pEntity As RechausRechnungen, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim strSQL As String = SQLInsertString
            Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)

            ' The cached insert text has no @RecordNr placeholder, so the parameter is removed to
            ' match it.
            dicParams.Remove("RecordNr")
            DA.DBNonQuery(DBName, strSQL, dicParams)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub

    Public Sub Update(pEntity As RechausRechnungen, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""

        Try
            Dim strSQL As String = SQLUpdateString
            ' Appended per call to a local copy; the cached update text itself stays without a
            ' where clause.
            strSQL &= " where [RecordNr] = @RecordNr"
            Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)

            dicParams.Remove("RecordNr")
            Dim dicUpdateParams As New Dictionary(Of String, Object)
            ' The copy holds the column parameters first, and RecordNr is added after them,
            ' matching the order in which the placeholders appear in the statement.
            dicParams.ToList.ForEach(Sub(kvp) dicUpdateParams.Add(kvp.Key, kvp.Value))
            dicUpdateParams.Add("RecordNr", pEntity.RecordNr)
            DA.DBNonQuery(DBName, strSQL, dicUpdateParams)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub
#End Region
End Class

End Namespace
