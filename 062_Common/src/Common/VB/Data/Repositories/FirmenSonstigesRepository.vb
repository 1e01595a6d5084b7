' Reads and writes the single row of the table that DA.GetTableName names from Firmen and
' Sonstiges, using the DataAccess object given to the constructor. DBColumns is the one column
' list from which the insert, select and update SQL are built once and then reused.
' CreateEntityFromDataReader and CreateParamsDictFromEntity must name the same columns, so a new
' column needs entries in all three places. Every public method catches exceptions and hands them
' back through the ByRef error string, which is empty on success. Insert refuses a second row,
' while Update and Delete have no condition and act on every row.
Imports Common.VB.Data
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports System.Text

Namespace Common.VB.Data.Repositories
Public Class FirmenSonstigesRepository
    ''' <summary>
    ''' Set only by the constructor; every SQL call goes through it by way of DA.
    ''' </summary>
    Private _DA As DataAccess
    Private ReadOnly Property DA As DataAccess
        Get
            DA = _DA
        End Get
    End Property
    ''' <summary>
    ''' Shared list, filled on first read and kept for the life of the process; its order fixes the
    ''' column order of the generated insert, select and update statements. Callers receive this
    ''' same list instance, so adding to it would change any statement built afterwards.
    ''' </summary>
    Public Shared ReadOnly Property DBColumns() As List(Of String)
        Get
            Static _DBColumns As List(Of String) = Nothing
            If IsNothing(_DBColumns) Then
                _DBColumns = New List(Of String)
                With _DBColumns
                    .Add("ProjektNr")
                    .Add("AuftragsNr")
                    .Add("RechnungsNr")
                    .Add("GutschriftNr")
                    .Add("Währung")
                    .Add("StdTag")
                    .Add("Prozent")
                    ' This column name starts with a digit; the entity holds it as
                    ' ZweiStellenPflegen, and the @2StellenPflegen parameter must match the
                    ' dictionary key used in CreateParamsDictFromEntity.
                    .Add("2StellenPflegen")
                    .Add("Akkordlohn")
                    .Add("BestellNr")
                    .Add("MareonUNR")
                    .Add("SteuerBezeichnung")
                    .Add("SteuerNr")
                    .Add("ScheckOrt")
                    .Add("ScheckUnterschrift")
                    .Add("ScheckNr")
                    .Add("Scheckbuch")
                    .Add("ScheckBlanko")
                    .Add("RechNrJahrFortlaufend")
                    .Add("RechNrMonatPflegen")
                    .Add("RechNrAnzFixeStellenJahr")
                    .Add("RechNrAnzStellenVor")
                    .Add("GutschriftGleicheEinstellung")
                    .Add("TeilRechNrFreiWaehlen")
                    .Add("TeilRechNrAnzStellenVor")
                    .Add("TeilRechnungsNr")
                End With
            End If
            DBColumns = _DBColumns
        End Get
    End Property
    Public Shared ReadOnly Property DBName() As String
        Get
            DBName = "Firmen"
        End Get
    End Property
    ''' <summary>
    ''' Built on first read per repository instance and cached in the Static local. Parameter names
    ''' are the column names with spaces and hyphens turned into underscores; none of the current
    ''' columns contains either, so each parameter name equals its column name and the matching key
    ''' from CreateParamsDictFromEntity.
    ''' </summary>
    Private ReadOnly Property SQLInsertString() As String
        Get
            Static _sql As String = ""
            If String.IsNullOrEmpty(_sql) Then
                Dim strSQL As New StringBuilder
                Dim cols As New List(Of String)
                cols.AddRange(DBColumns)
                Dim vals As New List(Of String)
                cols.ForEach(Sub(col) vals.Add(col.Replace(" ", "_").Replace("-", "_")))

                strSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
                strSQL.Append(" ([" & String.Join("], [", cols) & "])")
                strSQL.Append(" values (@" & String.Join(", @", vals) & ")")

                _sql = strSQL.ToString
            End If
            SQLInsertString = _sql
        End Get
    End Property

    ''' <summary>
    ''' Every column is aliased with the TableAlias prefix, e.g. ProjektNr becomes
    ''' FirmenSonsti.[ProjektNr] as [FirmenSonstiProjektNr]; CreateEntityFromDataReader reads each
    ''' value back by that alias.
    ''' </summary>
    Private ReadOnly Property SQLSelectString() As String
        Get
            Static _sql As String = ""
            If String.IsNullOrEmpty(_sql) Then
                Dim strSQL As New StringBuilder
                strSQL.Append("select ")
                DBColumns.ForEach(Sub(strCol) strSQL.Append(TableAlias & ".[" & strCol & "] as [" & TableAlias & strCol & "], "))
                ' Drops the trailing comma and space left after the last column.
                strSQL.Remove(strSQL.Length - 2, 2)
                strSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                _sql = strSQL.ToString
            End If
            SQLSelectString = _sql
        End Get
    End Property

    ''' <summary>
    ''' No where clause is appended, so the statement sets every row of the table; because Insert
    ''' keeps the table to one row, this acts as a single-record update.
    ''' </summary>
    Private ReadOnly Property SQLUpdateString() As String
        Get
            Static _sql As String = ""
            If String.IsNullOrEmpty(_sql) Then

                Dim strSQL As New StringBuilder

                Dim cols As New List(Of String)
                cols.AddRange(DBColumns)

                strSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                cols.ForEach(Sub(strColName) strSQL.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", "))
                strSQL.Remove(strSQL.Length - 2, 2)

                _sql = strSQL.ToString
            End If
            SQLUpdateString = _sql
        End Get
    End Property

    ''' <summary>
    ''' Six leading characters of each name: Left("Firmen",6) &amp; Left("Sonstiges",6) gives
    ''' FirmenSonsti. It serves as the table alias and as the prefix of every selected column alias.
    ''' </summary>
    Friend Shared ReadOnly Property TableAlias() As String
        Get
            TableAlias = Left(DBName, 6) & Left(TableName, 6)
        End Get
    End Property
    Public Shared ReadOnly Property TableName() As String
        Get
            TableName = "Sonstiges"
        End Get
    End Property
    ''' <summary>
    ''' The DataAccess passed here serves every query; the repository never replaces it.
    ''' </summary>
    Public Sub New(pDA As DataAccess)
        _DA = pDA
    End Sub

    ''' <summary>
    ''' Passed to DBSelect as the row mapper in GetList, so it expects a reader positioned on a row
    ''' from SQLSelectString; each value is read by its prefixed alias and converted with the
    ''' DataAccess helper that matches the property type.
    ''' </summary>
    Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As FirmenSonstiges
        Dim obj As New FirmenSonstiges
        With obj
            .ProjektNr = DataAccess.CStr(pDataReader(TableAlias & "ProjektNr"))
            .AuftragsNr = DataAccess.CStr(pDataReader(TableAlias & "AuftragsNr"))
            .RechnungsNr = DataAccess.CStr(pDataReader(TableAlias & "RechnungsNr"))
            .GutschriftNr = DataAccess.CStr(pDataReader(TableAlias & "GutschriftNr"))
            .Währung = DataAccess.CStr(pDataReader(TableAlias & "Währung"))
            .StdTag = DataAccess.CDbl(pDataReader(TableAlias & "StdTag"))
            .Prozent = DataAccess.CDbl(pDataReader(TableAlias & "Prozent"))
            .ZweiStellenPflegen = DataAccess.CInt(pDataReader(TableAlias & "2StellenPflegen"))
            .Akkordlohn = DataAccess.CBool(pDataReader(TableAlias & "Akkordlohn"))
            .BestellNr = DataAccess.CStr(pDataReader(TableAlias & "BestellNr"))
            .MareonUNR = DataAccess.CStr(pDataReader(TableAlias & "MareonUNR"))
            .SteuerBezeichnung = DataAccess.CStr(pDataReader(TableAlias & "SteuerBezeichnung"))
            .SteuerNr = DataAccess.CStr(pDataReader(TableAlias & "SteuerNr"))
            .ScheckOrt = DataAccess.CStr(pDataReader(TableAlias & "ScheckOrt"))
            .ScheckUnterschrift = DataAccess.CStr(pDataReader(TableAlias & "ScheckUnterschrift"))
            .ScheckNr = DataAccess.CInt(pDataReader(TableAlias & "ScheckNr"))
            .Scheckbuch = DataAccess.CBool(pDataReader(TableAlias & "Scheckbuch"))
            .ScheckBlanko = DataAccess.CBool(pDataReader(TableAlias & "ScheckBlanko"))
            .RechNrJahrFortlaufend = DataAccess.CInt(pDataReader(TableAlias & "RechNrJahrFortlaufend"))
            .RechNrMonatPflegen = DataAccess.CBool(pDataReader(TableAlias & "RechNrMonatPflegen"))
            .RechNrAnzFixeStellenJahr = DataAccess.CInt(pDataReader(TableAlias & "RechNrAnzFixeStellenJahr"))
            .RechNrAnzStellenVor = DataAccess.CInt(pDataReader(TableAlias & "RechNrAnzStellenVor"))
            .GutschriftGleicheEinstellung = DataAccess.CBool(pDataReader(TableAlias & "GutschriftGleicheEinstellung"))
            .TeilRechNrFreiWaehlen = DataAccess.CBool(pDataReader(TableAlias & "TeilRechNrFreiWaehlen"))
            .TeilRechNrAnzStellenVor = DataAccess.CInt(pDataReader(TableAlias & "TeilRechNrAnzStellenVor"))
            .TeilRechnungsNr = DataAccess.CStr(pDataReader(TableAlias & "TeilRechnungsNr"))
        End With

        CreateEntityFromDataReader = obj
    End Function
    ''' <summary>
    ''' Keys are the column names, which equal the parameter names in the insert and update SQL;
    ''' Dictionary.Add throws on a duplicate key, so each column may appear only once.
    ''' </summary>
    Private Function CreateParamsDictFromEntity(pEntity As FirmenSonstiges) As Dictionary(Of String, Object)
        Dim params As New Dictionary(Of String, Object)
        With params
            .Add("ProjektNr", pEntity.ProjektNr)
            .Add("AuftragsNr", pEntity.AuftragsNr)
            .Add("RechnungsNr", pEntity.RechnungsNr)
            .Add("GutschriftNr", pEntity.GutschriftNr)
            .Add("Währung", pEntity.Währung)
            .Add("StdTag", pEntity.StdTag)
            .Add("Prozent", pEntity.Prozent)
            .Add("2StellenPflegen", pEntity.ZweiStellenPflegen)
            .Add("Akkordlohn", pEntity.Akkordlohn)
            .Add("BestellNr", pEntity.BestellNr)
            .Add("MareonUNR", pEntity.MareonUNR)
            .Add("SteuerBezeichnung", pEntity.SteuerBezeichnung)
            .Add("SteuerNr", pEntity.SteuerNr)
            .Add("ScheckOrt", pEntity.ScheckOrt)
            .Add("ScheckUnterschrift", pEntity.ScheckUnterschrift)
            .Add("ScheckNr", pEntity.ScheckNr)
            .Add("Scheckbuch", pEntity.Scheckbuch)
            .Add("ScheckBlanko", pEntity.ScheckBlanko)
            .Add("RechNrJahrFortlaufend", pEntity.RechNrJahrFortlaufend)
            .Add("RechNrMonatPflegen", pEntity.RechNrMonatPflegen)
            .Add("RechNrAnzFixeStellenJahr", pEntity.RechNrAnzFixeStellenJahr)
            .Add("RechNrAnzStellenVor", pEntity.RechNrAnzStellenVor)
            .Add("GutschriftGleicheEinstellung", pEntity.GutschriftGleicheEinstellung)
            .Add("TeilRechNrFreiWaehlen", pEntity.TeilRechNrFreiWaehlen)
            .Add("TeilRechNrAnzStellenVor", pEntity.TeilRechNrAnzStellenVor)
            .Add("TeilRechnungsNr", pEntity.TeilRechnungsNr)
        End With
        CreateParamsDictFromEntity = params
    End Function

    ''' <summary>
    ''' Removes every row of the table, since no condition is given; a failure leaves its message in
    ''' prefstrErrMsg.
    ''' </summary>
    Public Sub Delete(ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName)
            DA.DBNonQuery(DBName, strSQL, Nothing)
        Catch e As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(e, True)
        End Try
    End Sub

    ''' <summary>
    ''' pstrAddSQL is appended after the select, so it must begin with a clause such as where or
    ''' order by, and pdicParams supplies its parameters. The result of DBSelect is cast to List(Of
    ''' Object) and filtered to FirmenSonstiges. On any exception the empty list is returned and
    ''' prefstrErrMsg holds the message, so callers must check the string, not the list, to tell an
    ''' error from an empty table.
    ''' </summary>
    Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of FirmenSonstiges)
        Dim lst As New List(Of FirmenSonstiges)
        prefstrErrMsg = ""
        Try
            Dim strSQL As String = SQLSelectString & " " & pstrAddSQL

            Dim newlst As List(Of FirmenSonstiges) = DirectCast(DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing), List(Of Object)).OfType(Of FirmenSonstiges)().ToList
            lst = newlst

        Catch e As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(e, True)
        End Try

        GetList = lst
    End Function
    ''' <summary>
    ''' Returns all rows, unfiltered.
    ''' </summary>
    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of FirmenSonstiges)
        GetList = GetList("", Nothing, prefstrErrMsg)
    End Function
    ''' <summary>
    ''' Counts the existing rows first; when one or more exist, the InvalidOperationException thrown
    ''' here is caught below and only its message reaches the caller, so nothing is inserted.
    ''' </summary>
    Public Sub Insert(pEntity As FirmenSonstiges, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim intCount As Integer = DataAccess.CInt(DA.DBScalar(DBName, "select count(*) from " & DA.GetTableName(DBName, TableName), Nothing))
            If intCount > 0 Then Throw New InvalidOperationException("Der Tabelle " & DBName & "_" & TableName & " darf nur ein einziger Datensatz hinzugefügt werden.")

            Dim strSQL As String = SQLInsertString
            Dim params As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            DA.DBNonQuery(DBName, strSQL, params)
        Catch e As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(e, True)
        End Try
    End Sub
    ''' <summary>
    ''' Writes every column of pEntity to every row, since the update SQL has no where clause.
    ''' </summary>
    Public Sub Update(pEntity As FirmenSonstiges, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim strSQL As String = SQLUpdateString

            Dim params As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)

            DA.DBNonQuery(DBName, strSQL, params)
        Catch e As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(e, True)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the first row read, or Nothing when the table is empty or reading failed; because
    ''' GetList catches its own exceptions, its error message reaches the caller through
    ''' prefstrErrMsg unchanged.
    ''' </summary>
    Public Function [Get](ByRef prefstrErrMsg As String) As FirmenSonstiges
        [Get] = Nothing
        prefstrErrMsg = ""
        Try
            Dim lst As List(Of FirmenSonstiges) = GetList("", Nothing, prefstrErrMsg)
            If lst.Count > 0 Then
                [Get] = lst(0)
            End If
        Catch e As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(e, True)
        End Try
    End Function
End Class
End Namespace
