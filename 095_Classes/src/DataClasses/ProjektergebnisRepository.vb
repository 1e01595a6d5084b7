' Reads, inserts, updates and deletes Projektergebnis rows keyed by the PrjNr column, using the
' DataAccess object passed to the constructor. The single column list in DBColumns drives the
' cached insert, select and update SQL, and the entity-to-parameter and reader-to-entity mappings
' must keep the same names. Every read goes through the private GetList, which puts the aliased
' select in front of an optional where clause and lets DA.DBSelect call CreateEntityFromDataReader
' for each row. Writes go through DA.DBNonQuery. Each public method catches its exceptions and
' reports them through the ByRef message string instead of throwing.
Imports System.Text
Imports Common.VB.Classes

Namespace DataClasses
    Public Class ProjektergebnisRepository

        ''' <summary>
        ''' Set only by the constructor through the backing field _DA. Every SQL builder and query
        ''' goes through this instance to resolve the table name and run the statement.
        ''' </summary>
        Private ReadOnly Property DA As Common.VB.Classes.DataAccess

        ''' <summary>
        ''' The one list of the 36 stored columns. The insert, select and update strings are all
        ''' built from it, so a new column must be added here, in CreateEntityFromDataReader and in
        ''' CreateParamsDictFromEntity.
        ''' </summary>
        Public Shared ReadOnly Property DBColumns As List(Of String)
            Get
                ' A Static local in a Shared property exists once for the whole class. The list is
                ' filled on the first call, and every later caller gets the same List instance, so
                ' adding to it from outside would change all SQL built afterwards.
                Static lstColumns As List(Of String) = Nothing

                If IsNothing(lstColumns) Then
                    lstColumns = New List(Of String)
                    With lstColumns

                        .Add("PrjNr")

                        .Add("Soll_StdProjekt")
                        .Add("Soll_TageProjekt")

                        .Add("Soll_KostenLohn")
                        .Add("Soll_KostenMaterial")
                        .Add("Soll_KostenFremd")
                        .Add("Soll_KostenGesamt")
                        .Add("Soll_GewinnLohn")
                        .Add("Soll_GewinnMaterial")
                        .Add("Soll_GewinnFremd")
                        .Add("Soll_GewinnGesamt")

                        .Add("Soll_LohnGemeinkosten")
                        .Add("Soll_MaterialGemeinkosten")
                        .Add("Soll_FremdGemeinkosten")

                        .Add("Ist_StdProjekt")
                        .Add("Ist_TageProjekt")

                        .Add("Ist_KostenLohn")
                        .Add("Ist_KostenMaterial")
                        .Add("Ist_KostenFremd")
                        .Add("Ist_KostenGesamt")
                        .Add("Ist_GewinnLohn")
                        .Add("Ist_GewinnMaterial")
                        .Add("Ist_GewinnFremd")
                        .Add("Ist_GewinnGesamt")

                        .Add("Ist_LohnGemeinkosten")
                        .Add("Ist_MaterialGemeinkosten")
                        .Add("Ist_FremdGemeinkosten")

                        .Add("HauptLVWert")
                        .Add("NachtragsWert")

                        .Add("Ausloese")
                        .Add("PauschPreis")

                        .Add("KalkPreis")
                        .Add("Ist_Ausloese")
                        .Add("Soll_Ausloese")
                        .Add("Lohnanteil")

                        .Add("Mitarbeiter")

                    End With
                End If
                Return lstColumns
            End Get
        End Property
        ''' <summary>
        ''' Passed to DA as the database key for every table lookup and statement. Its first six
        ''' characters also start TableAlias.
        ''' </summary>
        Public Shared ReadOnly Property DBName As String
            Get
                Return "Projek"
            End Get
        End Property

        ''' <summary>
        ''' Built once per repository instance, because a Static local in an instance member lives
        ''' with that instance. The table name is resolved through DA only on the first call.
        ''' </summary>
        Private ReadOnly Property SQLInsertString As String
            Get
                Static strSQLInsert As String = ""
                If String.IsNullOrEmpty(strSQLInsert) Then
                    Dim sb As New StringBuilder
                    Dim strColumns As New List(Of String)
                    Dim strValues As List(Of String)

                    strColumns.AddRange(DBColumns)

                    strValues = New List(Of String)
                    ' Parameter names are the column names with spaces and hyphens turned into
                    ' underscores. No current column contains either, so each name equals its
                    ' column name and matches a key from CreateParamsDictFromEntity.
                    strColumns.ForEach(Sub(col) strValues.Add(col.Replace(" ", "_").Replace("-", "_")))

                    sb.Append("insert into " & DA.GetTableName(DBName, TableName))
                    sb.Append(" ([" & String.Join("], [", strColumns) & "])")
                    sb.Append(" values (@" & String.Join(", @", strValues) & ")")

                    strSQLInsert = sb.ToString
                End If
                Return strSQLInsert
            End Get
        End Property
        ''' <summary>
        ''' Every column is aliased as TableAlias plus its name, e.g. ProjekProjek.[PrjNr] as
        ''' [ProjekProjekPrjNr]. CreateEntityFromDataReader reads these aliased names, so it only
        ''' works on readers produced from this select.
        ''' </summary>
        Private ReadOnly Property SQLSelectString As String
            Get
                Static strSQLSelect As String = ""
                If String.IsNullOrEmpty(strSQLSelect) Then
                    Dim sb As New StringBuilder

                    sb.Append("select ")

                    DBColumns.ForEach(Sub(strCol) sb.Append(TableAlias & ".[" & strCol & "] as [" & TableAlias & strCol & "], "))
                    ' Cuts the ", " left after the last column. This relies on DBColumns holding
                    ' at least one entry.
                    sb.Remove(sb.Length - 2, 2)

                    sb.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

                    strSQLSelect = sb.ToString
                End If
                Return strSQLSelect
            End Get
        End Property
        ''' <summary>
        ''' Produces only the set part, assigning every column including PrjNr from its parameter.
        ''' The where clause is added per call in Update, which is why this cached text has no
        ''' filter.
        ''' </summary>
        Private ReadOnly Property SQLUpdateString As String
            Get
                Static strSQLUpdate As String = ""
                If String.IsNullOrEmpty(strSQLUpdate) Then
                    Dim sb As New StringBuilder
                    Dim strColumns As New List(Of String)

                    strColumns.AddRange(DBColumns)

                    sb.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    strColumns.ForEach(Sub(strColName) sb.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", "))
                    ' Drops the ", " after the last assignment, the same as in the select builder.
                    sb.Remove(sb.Length - 2, 2)

                    strSQLUpdate = sb.ToString
                End If
                Return strSQLUpdate
            End Get
        End Property

        Friend Shared ReadOnly Property TableAlias As String
            Get
                ' With the current names this is Left("Projek", 6) & Left("Projektergebnis", 6) =
                ' "ProjekProjek". The prefix is used both as the table alias in SQL and as the
                ' start of each result column name.
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property
        Public Shared ReadOnly Property TableName As String
            Get
                Return "Projektergebnis"
            End Get
        End Property

        Sub New(pDA As Common.VB.Classes.DataAccess)
            _DA = pDA
        End Sub

        ''' <summary>
        ''' Maps one reader row to a new entity. Each value is looked up by its aliased column name
        ''' and converted with DataAccess.CStr, CDbl or CInt, matching the type of the entity
        ''' property. It is handed to DA.DBSelect as the row callback.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Projektergebnis
            Dim prjerg As New Projektergebnis

            prjerg.PrjNr = DataAccess.CStr(pDataReader.Item(TableAlias & "PrjNr"))

            prjerg.Soll_StdProjekt = DataAccess.CDbl(pDataReader.Item(TableAlias & "Soll_StdProjekt"))
            prjerg.Soll_TageProjekt = DataAccess.CDbl(pDataReader.Item(TableAlias & "Soll_TageProjekt"))

            prjerg.Soll_KostenLohn = DataAccess.CDbl(pDataReader.Item(TableAlias & "Soll_KostenLohn"))
            prjerg.Soll_KostenMaterial = DataAccess.CDbl(pDataReader.Item(TableAlias & "Soll_KostenMaterial"))
            prjerg.Soll_KostenFremd = DataAccess.CDbl(pDataReader.Item(TableAlias & "Soll_KostenFremd"))
            prjerg.Soll_KostenGesamt = DataAccess.CDbl(pDataReader.Item(TableAlias & "Soll_KostenGesamt"))
            prjerg.Soll_GewinnLohn = DataAccess.CDbl(pDataReader.Item(TableAlias & "Soll_GewinnLohn"))
            prjerg.Soll_GewinnMaterial = DataAccess.CDbl(pDataReader.Item(TableAlias & "Soll_GewinnMaterial"))
            prjerg.Soll_GewinnFremd = DataAccess.CDbl(pDataReader.Item(TableAlias & "Soll_GewinnFremd"))
            prjerg.Soll_GewinnGesamt = DataAccess.CDbl(pDataReader.Item(TableAlias & "Soll_GewinnGesamt"))
            prjerg.Soll_LohnGemeinkosten = DataAccess.CDbl(pDataReader.Item(TableAlias & "Soll_LohnGemeinkosten"))
            prjerg.Soll_MaterialGemeinkosten = DataAccess.CDbl(pDataReader.Item(TableAlias & "Soll_MaterialGemeinkosten"))
            prjerg.Soll_FremdGemeinkosten = DataAccess.CDbl(pDataReader.Item(TableAlias & "Soll_FremdGemeinkosten"))

            prjerg.Ist_StdProjekt = DataAccess.CDbl(pDataReader.Item(TableAlias & "Ist_StdProjekt"))
            prjerg.Ist_TageProjekt = DataAccess.CDbl(pDataReader.Item(TableAlias & "Ist_TageProjekt"))

            prjerg.Ist_KostenLohn = DataAccess.CDbl(pDataReader.Item(TableAlias & "Ist_KostenLohn"))
            prjerg.Ist_KostenMaterial = DataAccess.CDbl(pDataReader.Item(TableAlias & "Ist_KostenMaterial"))
            prjerg.Ist_KostenFremd = DataAccess.CDbl(pDataReader.Item(TableAlias & "Ist_KostenFremd"))
            prjerg.Ist_KostenGesamt = DataAccess.CDbl(pDataReader.Item(TableAlias & "Ist_KostenGesamt"))
            prjerg.Ist_GewinnLohn = DataAccess.CDbl(pDataReader.Item(TableAlias & "Ist_GewinnLohn"))
            prjerg.Ist_GewinnMaterial = DataAccess.CDbl(pDataReader.Item(TableAlias & "Ist_GewinnMaterial"))
            prjerg.Ist_GewinnFremd = DataAccess.CDbl(pDataReader.Item(TableAlias & "Ist_GewinnFremd"))
            prjerg.Ist_GewinnGesamt = DataAccess.CDbl(pDataReader.Item(TableAlias & "Ist_GewinnGesamt"))

            prjerg.Ist_LohnGemeinkosten = DataAccess.CDbl(pDataReader.Item(TableAlias & "Ist_LohnGemeinkosten"))
            prjerg.Ist_MaterialGemeinkosten = DataAccess.CDbl(pDataReader.Item(TableAlias & "Ist_MaterialGemeinkosten"))
            prjerg.Ist_FremdGemeinkosten = DataAccess.CDbl(pDataReader.Item(TableAlias & "Ist_FremdGemeinkosten"))

            prjerg.HauptLVWert = DataAccess.CDbl(pDataReader.Item(TableAlias & "HauptLVWert"))
            prjerg.NachtragsWert = DataAccess.CDbl(pDataReader.Item(TableAlias & "NachtragsWert"))

            prjerg.Ausloese = DataAccess.CDbl(pDataReader.Item(TableAlias & "Ausloese"))
            prjerg.PauschPreis = DataAccess.CDbl(pDataReader.Item(TableAlias & "PauschPreis"))

            prjerg.KalkPreis = DataAccess.CDbl(pDataReader.Item(TableAlias & "KalkPreis"))
            prjerg.Ist_Ausloese = DataAccess.CDbl(pDataReader.Item(TableAlias & "Ist_Ausloese"))
            prjerg.Soll_Ausloese = DataAccess.CDbl(pDataReader.Item(TableAlias & "Soll_Ausloese"))
            prjerg.Lohnanteil = DataAccess.CDbl(pDataReader.Item(TableAlias & "Lohnanteil"))

            prjerg.Mitarbeiter = DataAccess.CInt(pDataReader.Item(TableAlias & "Mitarbeiter"))

            Return prjerg
        End Function
        Private Function CreateParamsDictFromEntity(pEntity As Projektergebnis) As Dictionary(Of String, Object)
            Dim prmDict As New Dictionary(Of String, Object)

            prmDict.Add("PrjNr", pEntity.PrjNr)

            prmDict.Add("Soll_StdProjekt", pEntity.Soll_StdProjekt)
            prmDict.Add("Soll_TageProjekt", pEntity.Soll_TageProjekt)

            prmDict.Add("Soll_KostenLohn", pEntity.Soll_KostenLohn)
            prmDict.Add("Soll_KostenMaterial", pEntity.Soll_KostenMaterial)
            prmDict.Add("Soll_KostenFremd", pEntity.Soll_KostenFremd)
            prmDict.Add("Soll_KostenGesamt", pEntity.Soll_KostenGesamt)
            prmDict.Add("Soll_GewinnLohn", pEntity.Soll_GewinnLohn)
            prmDict.Add("Soll_GewinnMaterial", pEntity.Soll_GewinnMaterial)
            prmDict.Add("Soll_GewinnFremd", pEntity.Soll_GewinnFremd)
            prmDict.Add("Soll_GewinnGesamt", pEntity.Soll_GewinnGesamt)

            prmDict.Add("Soll_LohnGemeinkosten", pEntity.Soll_LohnGemeinkosten)
            prmDict.Add("Soll_MaterialGemeinkosten", pEntity.Soll_MaterialGemeinkosten)
            prmDict.Add("Soll_FremdGemeinkosten", pEntity.Soll_FremdGemeinkosten)

            prmDict.Add("Ist_StdProjekt", pEntity.Ist_StdProjekt)
            prmDict.Add("Ist_TageProjekt", pEntity.Ist_TageProjekt)

            prmDict.Add("Ist_KostenLohn", pEntity.Ist_KostenLohn)
            prmDict.Add("Ist_KostenMaterial", pEntity.Ist_KostenMaterial)
            prmDict.Add("Ist_KostenFremd", pEntity.Ist_KostenFremd)
            prmDict.Add("Ist_KostenGesamt", pEntity.Ist_KostenGesamt)
            prmDict.Add("Ist_GewinnLohn", pEntity.Ist_GewinnLohn)
            prmDict.Add("Ist_GewinnMaterial", pEntity.Ist_GewinnMaterial)
            prmDict.Add("Ist_GewinnFremd", pEntity.Ist_GewinnFremd)
            prmDict.Add("Ist_GewinnGesamt", pEntity.Ist_GewinnGesamt)

            prmDict.Add("Ist_LohnGemeinkosten", pEntity.Ist_LohnGemeinkosten)
            prmDict.Add("Ist_MaterialGemeinkosten", pEntity.Ist_MaterialGemeinkosten)
            prmDict.Add("Ist_FremdGemeinkosten", pEntity.Ist_FremdGemeinkosten)

            prmDict.Add("HauptLVWert", pEntity.HauptLVWert)
            prmDict.Add("NachtragsWert", pEntity.NachtragsWert)

            prmDict.Add("Ausloese", pEntity.Ausloese)
            prmDict.Add("PauschPreis", pEntity.PauschPreis)

            prmDict.Add("KalkPreis", pEntity.KalkPreis)
            prmDict.Add("Ist_Ausloese", pEntity.Ist_Ausloese)
            prmDict.Add("Soll_Ausloese", pEntity.Soll_Ausloese)
            prmDict.Add("Lohnanteil", pEntity.Lohnanteil)

            prmDict.Add("Mitarbeiter", pEntity.Mitarbeiter)

            Return prmDict
        End Function

        ''' <summary>
        ''' Removes every row whose PrjNr equals the argument. On failure prefstrErrMsg holds the
        ''' message from ErrorHelper.GetErrMsg, and it is empty on success.
        ''' </summary>
        Public Sub Delete(pstrPrjNr As String, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim SQLString As String
                ' When the number is Nothing or empty, the filter becomes "([PrjNr] = @PrjNr or
                ' [PrjNr] is null)". Rows holding an empty string or null are then both deleted.
                SQLString = "delete from " & DA.GetTableName(DBName, TableName) &
                    " where ([PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pstrPrjNr), " or [PrjNr] is null)", ")")

                Dim prmDict As New Dictionary(Of String, Object)
                prmDict.Add("PrjNr", pstrPrjNr)

                DA.DBNonQuery(DBName, SQLString, prmDict)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub
        ''' <summary>
        ''' Returns Nothing rather than an empty list when no row matches or an error occurs. The
        ''' list needs at least one entry, because the trim below assumes a trailing " or " to
        ''' remove.
        ''' </summary>
        ''' <summary>
        ''' The result of one project (WinReport's PDF forms), Nothing if it has none.
        ''' </summary>
        Public Function GetByPrjNr(pstrPrjNr As String, ByRef prefstrErrMsg As String) As Projektergebnis
            ' Wraps the single number in a one-item list. Since the select has no order by,
            ' several rows with this number leave it open which one FirstOrDefault returns.
            Dim lst = GetByPrjNrList(New List(Of String) From {pstrPrjNr}, prefstrErrMsg)
            Return If(lst Is Nothing, Nothing, lst.FirstOrDefault())
        End Function

        ''' <summary>
        ''' Any error message set by GetList passes straight through the shared ByRef argument. In
        ''' that case GetList yields an empty list, and this function returns Nothing with the
        ''' message filled in.
        ''' </summary>
        Public Function GetByPrjNrList(pstrPrjNrList As List(Of String), ByRef prefstrErrMsg As String) As List(Of Projektergebnis)
            Dim lst As List(Of Projektergebnis) = Nothing
            prefstrErrMsg = ""
            Try
                Dim prmDict As New Dictionary(Of String, Object)
                Dim SQLString As String
                Dim i As Integer

                SQLString = "where ("
                i = 0
                ' Numbers the parameters from 1 so that each list entry gets its own name. For
                ' {"A", "B"} this builds "where (ProjekProjek.[PrjNr] = @PrjNr1 or
                ' ProjekProjek.[PrjNr] = @PrjNr2 or " with PrjNr1 = "A" and PrjNr2 = "B".
                For Each strPrjNr As String In pstrPrjNrList
                    i = i + 1
                    SQLString = SQLString & TableAlias & ".[PrjNr] = @PrjNr" & i.ToString & " or "
                    prmDict.Add("PrjNr" & i.ToString, strPrjNr)
                Next
                ' Removes the trailing " or " (four characters) and closes the bracket, so the
                ' example ends in "@PrjNr2)".
                SQLString = SQLString.Substring(0, SQLString.Length - 4) & ")"

                Dim lst1 As List(Of Projektergebnis)
                lst1 = GetList(SQLString, prmDict, prefstrErrMsg)

                ' Turns an empty result into Nothing, so callers test for Nothing rather than for
                ' a count of zero.
                If lst1.Count > 0 Then
                    lst = lst1
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return lst
        End Function

        ''' <summary>
        ''' Joins the cached select with the extra SQL text, which is expected to be a where clause
        ''' written against TableAlias. It returns an empty list, never Nothing, when the query
        ''' fails; the failure shows only in prefstrErrMsg.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Projektergebnis)
            Dim lstProjektergebnis As New List(Of Projektergebnis)
            prefstrErrMsg = ""
            Try

                Dim SQLString As String
                SQLString = SQLSelectString & " " & pstrAddSQL

                Dim rec = DA.DBSelect(DBName, SQLString, pdicParams,
                                      AddressOf CreateEntityFromDataReader, Nothing)
                ' OfType keeps only the items that are Projektergebnis and skips null entries, so
                ' anything else DBSelect returns is dropped.
                lstProjektergebnis = rec.OfType(Of Projektergebnis).ToList

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return lstProjektergebnis
        End Function
        ''' <summary>
        ''' An empty extra clause and no parameters select every row of the table.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Projektergebnis)
            Return GetList("", Nothing, prefstrErrMsg)
        End Function

        ''' <summary>
        ''' Writes all 36 columns from the entity through the cached insert statement. Nothing
        ''' checks for an existing row with the same PrjNr first.
        ''' </summary>
        Public Sub Insert(pEntity As Projektergebnis, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim SQLString As String = SQLInsertString
                Dim prmDict As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)

                DA.DBNonQuery(DBName, SQLString, prmDict)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Overwrites every column of the rows matching the entity's PrjNr with the entity's
        ''' values. An entity with an empty or missing PrjNr also updates rows whose PrjNr is null,
        ''' as in Delete.
        ''' </summary>
        Public Sub Update(pEntity As Projektergebnis, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim SQLString As String = SQLUpdateString
                SQLString = SQLString & " where ([PrjNr] = @PrjNr" &
                    If(String.IsNullOrEmpty(pEntity.PrjNr), " or [PrjNr] is null)", ")")
                Dim prmDict As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)

                DA.DBNonQuery(DBName, SQLString, prmDict)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

    End Class
End Namespace
