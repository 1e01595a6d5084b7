' Reads and writes rows of the Materialwerte table in the Nachka database through a DataAccess
' object and maps each row to a Materialwerte entity. The insert, select and update SQL texts are
' built on first use from DBColumnMapping, limited to the names in PropertiesFilter when it is not
' empty, and cached until the filter changes. The constructor subscribes to the filter's
' CollectionChanged event, which clears those caches. Reads go through GetList, which appends
' caller SQL to the cached select and lets DA.DBSelect build entities with
' CreateEntityFromDataReader. Writes use CreateParamsDictFromEntity, whose keys match the @
' parameter names in the cached texts. Every public operation catches exceptions and reports them
' through its ByRef message argument.
Option Strict On
Option Explicit On
Option Infer On

Imports Entities
Imports Interfaces
Imports Common.VB.Classes
Imports System.Text

Namespace Repositories
    Public Class MaterialwerteRepository
        Implements IMaterialwerteRepository

        ''' <summary>
        ''' Set once in the constructor; used to resolve the physical table name and to run every
        ''' command.
        ''' </summary>
        Private ReadOnly _DA As DataAccess
        Private ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

        'Itemname of IMaterialwerte -> Name of Database Column
        Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get
                ' Built on first access and shared by all instances. Each key is a property name
                ' that also serves as the SQL parameter name and as the suffix of the select
                ' alias, and each value is the column name. A changed value renames only the
                ' column, while a changed key must also be changed in CreateEntityFromDataReader
                ' and CreateParamsDictFromEntity.
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String) From {
                        {"RecordNr", "RecordNr"},
                        {"Datum", "Datum"},
                        {"PrjNr", "PrjNr"},
                        {"Nr", "Nr"},
                        {"PosArt", "PosArt"},
                        {"Langtext", "Langtext"},
                        {"VK", "VK"},
                        {"Rabatt", "Rabatt"},
                        {"EK", "EK"},
                        {"Menge", "Menge"},
                        {"MengenEinheit", "MengenEinheit"},
                        {"Summe", "Summe"},
                        {"ImpoFIBU", "ImpoFIBU"},
                        {"Titel", "Titel"},
                        {"PosNr", "PosNr"},
                        {"PrjRecNr", "PrjRecNr"},
                        {"ImportDatum", "ImportDatum"},
                        {"ImportFirma", "ImportFirma"},
                        {"Reparatur", "Reparatur"},
                        {"Preiseinheit", "Preiseinheit"},
                        {"Rapport", "Rapport"},
                        {"ArchivDMSGUID", "ArchivDMSGUID"},
                        {"PosNrNeu", "PosNrNeu"},
                        {"OPLieferantenBuchungsNr", "OPLieferantenBuchungsNr"}
                        }
                End If
                Return _DBColumnMapping
            End Get
        End Property
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
        ''' <summary>
        ''' Passed to DA both to resolve the table name and to choose where each command runs.
        ''' </summary>
        Public Shared ReadOnly Property DBName As String
            Get
                Return "Nachka"
            End Get
        End Property

        ''' <summary>
        ''' An empty collection means all mapped columns are used. Otherwise only the mapping keys
        ''' listed here are used, and names that are not in DBColumnMapping have no effect on the
        ''' SQL texts.
        ''' </summary>
        Private _PropertiesFilter As New ObjectModel.ObservableCollection(Of String)
        Public ReadOnly Property PropertiesFilter As ObjectModel.ObservableCollection(Of String)
            Get
                Return _PropertiesFilter
            End Get
        End Property

        Private _SQLInsertString As String = ""
        Private ReadOnly Property SQLInsertString As String
            Get
                ' The cached text is rebuilt only while it is empty, which is the state after
                ' construction and after any filter change.
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim lstr As New StringBuilder
                    Dim ldic As New Dictionary(Of String, String)

                    For Each lkvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(lkvp.Key) Then
                            ldic.Add(lkvp.Key, lkvp.Value)
                        End If
                    Next

                    ' RecordNr is never part of the insert column list. Insert removes the same
                    ' key from its parameters, so columns and parameters stay in step.
                    ldic.Remove("RecordNr")
                    ' Keys and Values of one Dictionary enumerate in the same order, so column i
                    ' pairs with parameter i. For example, the filter {"Datum","Menge"} gives
                    ' "insert into <table> ([Datum], [Menge]) values (@Datum, @Menge)".
                    Dim lstrCols = ldic.Values.ToList
                    Dim lstrPars = ldic.Keys.ToList

                    lstr.Append("insert into " & DA.GetTableName(DBName, TableName))
                    lstr.Append(" ([" & String.Join("], [", lstrCols) & "])")
                    lstr.Append(" values (@" & String.Join(", @", lstrPars) & ")")

                    _SQLInsertString = lstr.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property

        Private _SQLSelectString As String = ""
        Private ReadOnly Property SQLSelectString As String
            Get
                ' Same filtering as the insert, but RecordNr is kept so reads can return the key.
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim lstr As New StringBuilder
                    Dim ldic As New Dictionary(Of String, String)

                    For Each lkvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(lkvp.Key) Then
                            ldic.Add(lkvp.Key, lkvp.Value)
                        End If
                    Next

                    lstr.Append("select ")
                    ' Each column is aliased as TableAlias plus the mapping key, for example
                    ' [NachkaMateriDatum]. CreateEntityFromDataReader looks up exactly these alias
                    ' names.
                    For Each lkvp As KeyValuePair(Of String, String) In ldic
                        lstr.Append(TableAlias & ".[" & lkvp.Value & "] as [" & TableAlias & lkvp.Key & "], ")
                    Next
                    ' Drops the trailing ", " that was appended after the last column.
                    lstr.Remove(lstr.Length - 2, 2)
                    ' The table is aliased, so any SQL that callers append in GetList must qualify
                    ' columns with TableAlias, as GetByRecordNr does.
                    lstr.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

                    _SQLSelectString = lstr.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property

        Private _SQLUpdateString As String = ""
        Private ReadOnly Property SQLUpdateString As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim lstr As New StringBuilder
                    Dim ldic As New Dictionary(Of String, String)

                    For Each lkvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(lkvp.Key) Then
                            ldic.Add(lkvp.Key, lkvp.Value)
                        End If
                    Next

                    ' RecordNr is left out of the set list because it identifies the row; Update
                    ' appends the where clause that uses it.
                    ldic.Remove("RecordNr")

                    lstr.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each lkvp As KeyValuePair(Of String, String) In ldic
                        ' Produces one "[column]=@key, " entry per column, for example
                        ' "[Menge]=@Menge, ".
                        lstr.Append("[" & lkvp.Value & "]=@" & lkvp.Key & ", ")
                    Next
                    ' The text ends after the last assignment, without a where clause; Update adds
                    ' that clause.
                    lstr.Remove(lstr.Length - 2, 2)

                    _SQLUpdateString = lstr.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property

        Friend Shared ReadOnly Property TableAlias As String
            Get
                ' Takes the first six characters of each name: "Nachka" and "Materi" give
                ' "NachkaMateri". The select text and the reader mapping both depend on this
                ' value.
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        Public Shared ReadOnly Property TableName As String
            Get
                Return "Materialwerte"
            End Get
        End Property

        ''' <summary>
        ''' Clearing the three caches makes the next access to each SQL property rebuild it with the
        ''' new filter.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
            'Falls sich der Filter der Datenbankfelder ändert müssen die SQL-Strings neu erzeugt werden
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

        ''' <summary>
        ''' The given DataAccess is kept for the lifetime of the repository.
        ''' </summary>
        Sub New(ByVal pDA As DataAccess)
            _DA = pDA

            ' Removing before adding keeps the handler attached at most once.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged

        End Sub


        'Neue Version mit DA.DBSelect
        Friend Shared Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As Materialwerte

            'Für Eigenschaften die in Abhängigkeit eines Filters nicht immer zurückgegeben werden ist die Abfrage erforderlich, ob diese retourniert wurden, d.h. ihr Index >= 0 ist.
            'Hier werden zunächst alle Namen der Datenfelder des Datareader abgefragt
            Dim lintFieldCount = pDataReader.FieldCount - 1
            ' Collects the field names by ordinal, so IndexOf returns the ordinal needed by the
            ' reader indexer, or -1 when a field is absent.
            Dim lcolCols = (From l In Enumerable.Range(0, lintFieldCount + 1) Select pDataReader.GetName(l)).ToList

            Dim lintIdx As Integer  'in dieser Variablen wird der jeweilige Index des Feldnamens gespeichert

            ' Shared, so it cannot see an instance's PropertiesFilter. It decides what to set only
            ' from the field names present in the reader.
            Dim lobjRet = New Materialwerte
            With lobjRet
                ' Each property is assigned only when its aliased field is present. Properties of
                ' columns excluded by the filter keep the values that New Materialwerte gives
                ' them.
                lintIdx = lcolCols.IndexOf(TableAlias & "RecordNr")
                If lintIdx >= 0 Then .RecordNr = DataAccess.CInt(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "Datum")
                If lintIdx >= 0 Then .Datum = DataAccess.CDate(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "PrjNr")
                If lintIdx >= 0 Then .PrjNr = DataAccess.CStr(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "Nr")
                If lintIdx >= 0 Then .Nr = DataAccess.CStr(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "PosArt")
                If lintIdx >= 0 Then .PosArt = DataAccess.CStr(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "Langtext")
                If lintIdx >= 0 Then .Langtext = DataAccess.CStr(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "VK")
                If lintIdx >= 0 Then .VK = DataAccess.CDbl(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "Rabatt")
                If lintIdx >= 0 Then .Rabatt = DataAccess.CDbl(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "EK")
                If lintIdx >= 0 Then .EK = DataAccess.CDbl(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "Menge")
                If lintIdx >= 0 Then .Menge = DataAccess.CDbl(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "MengenEinheit")
                If lintIdx >= 0 Then .MengenEinheit = DataAccess.CStr(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "Summe")
                If lintIdx >= 0 Then .Summe = DataAccess.CDbl(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "ImpoFIBU")
                If lintIdx >= 0 Then .ImpoFIBU = DataAccess.CBool(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "Titel")
                If lintIdx >= 0 Then .Titel = DataAccess.CStr(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "PosNr")
                If lintIdx >= 0 Then .PosNr = DataAccess.CStr(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "PrjRecNr")
                If lintIdx >= 0 Then .PrjRecNr = DataAccess.CInt(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "ImportDatum")
                ' ImportDatum is read with the string conversion, unlike Datum, which is read as a
                ' date.
                If lintIdx >= 0 Then .ImportDatum = DataAccess.CStr(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "ImportFirma")
                If lintIdx >= 0 Then .ImportFirma = DataAccess.CInt(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "Reparatur")
                If lintIdx >= 0 Then .Reparatur = DataAccess.CBool(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "Preiseinheit")
                If lintIdx >= 0 Then .Preiseinheit = DataAccess.CInt(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "Rapport")
                If lintIdx >= 0 Then .Rapport = DataAccess.CBool(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "ArchivDMSGUID")
                If lintIdx >= 0 Then .ArchivDMSGUID = DataAccess.CStr(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "PosNrNeu")
                If lintIdx >= 0 Then .PosNrNeu = DataAccess.CStr(pDataReader(lintIdx))
                lintIdx = lcolCols.IndexOf(TableAlias & "OPLieferantenBuchungsNr")
                If lintIdx >= 0 Then .OPLieferantenBuchungsNr = DataAccess.CInt(pDataReader(lintIdx))

            End With

            Return lobjRet

        End Function

        ''' <summary>
        ''' Applies the same filter test as the SQL builders, so the parameter keys match the @
        ''' names in the cached texts. RecordNr is included whenever the filter allows it, and both
        ''' Insert and Update remove it.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(ByVal pEntity As Materialwerte) As Dictionary(Of String, Object)
            Dim larrWhereParams As New Dictionary(Of String, Object)

            With larrWhereParams
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Datum") Then .Add("Datum", pEntity.Datum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjNr") Then .Add("PrjNr", pEntity.PrjNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Nr") Then .Add("Nr", pEntity.Nr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PosArt") Then .Add("PosArt", pEntity.PosArt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Langtext") Then .Add("Langtext", pEntity.Langtext)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("VK") Then .Add("VK", pEntity.VK)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Rabatt") Then .Add("Rabatt", pEntity.Rabatt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("EK") Then .Add("EK", pEntity.EK)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Menge") Then .Add("Menge", pEntity.Menge)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MengenEinheit") Then .Add("MengenEinheit", pEntity.MengenEinheit)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Summe") Then .Add("Summe", pEntity.Summe)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ImpoFIBU") Then .Add("ImpoFIBU", pEntity.ImpoFIBU)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Titel") Then .Add("Titel", pEntity.Titel)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PosNr") Then .Add("PosNr", pEntity.PosNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjRecNr") Then .Add("PrjRecNr", pEntity.PrjRecNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ImportDatum") Then .Add("ImportDatum", pEntity.ImportDatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ImportFirma") Then .Add("ImportFirma", pEntity.ImportFirma)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Reparatur") Then .Add("Reparatur", pEntity.Reparatur)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Preiseinheit") Then .Add("Preiseinheit", pEntity.Preiseinheit)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Rapport") Then .Add("Rapport", pEntity.Rapport)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArchivDMSGUID") Then .Add("ArchivDMSGUID", pEntity.ArchivDMSGUID)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PosNrNeu") Then .Add("PosNrNeu", pEntity.PosNrNeu)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("OPLieferantenBuchungsNr") Then .Add("OPLieferantenBuchungsNr", pEntity.OPLieferantenBuchungsNr)
            End With

            Return larrWhereParams

        End Function

        ''' <summary>
        ''' Deletes by key regardless of PropertiesFilter. On failure, the message is set and
        ''' nothing is thrown.
        ''' </summary>
        Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String) Implements IMaterialwerteRepository.Delete
            prefstrErrMsg = ""

            Try
                Dim lstrSql As String = ""
                Dim larrParamsDict = New Dictionary(Of String, Object)


                ' Uses the plain table name without the alias, so the column is not qualified.
                lstrSql = "delete from " & DA.GetTableName(DBName, TableName) &
                         " where [RecordNr] = @RecordNr"

                With larrParamsDict
                    .Add("RecordNr", pintRecordNr)
                End With

                DA.DBNonQuery(DBName, lstrSql, larrParamsDict)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)

            End Try

        End Sub

        ''' <summary>
        ''' Returns the first matching row, or Nothing when none matches or an error occurs.
        ''' </summary>
        Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Materialwerte Implements IMaterialwerteRepository.GetByRecordNr
            Dim lobjRet As Materialwerte = Nothing

            prefstrErrMsg = ""

            Try
                ' A key of 0 also matches rows whose RecordNr is null. With 0 the clause becomes
                ' "where (NachkaMateri.[RecordNr] = @RecordNr or NachkaMateri.[RecordNr] is
                ' null)", and with 5 it is "where (NachkaMateri.[RecordNr] = @RecordNr)".
                Dim lstrSqlWhere = "where (" & TableAlias & ".[RecordNr] = @RecordNr" &
                    If(pintRecordNr = 0, " or " & TableAlias & ".[RecordNr] is null)", ")")
                Dim larrParamsDict = New Dictionary(Of String, Object)
                larrParamsDict.Add("RecordNr", pintRecordNr)

                ' GetList catches its own errors and fills prefstrErrMsg, so in that case lcol is
                ' empty and lobjRet stays Nothing.
                Dim lcol = GetList(lstrSqlWhere, larrParamsDict, prefstrErrMsg)

                ' The where clause has no order by, so when the null case matches several rows,
                ' which one comes first is up to the database.
                If lcol.Count > 0 Then lobjRet = lcol(0)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)

            End Try

            Return lobjRet

        End Function

        ''' <summary>
        ''' pstrAddSQL follows the cached select after one space and may hold a where or order
        ''' clause written against TableAlias. pdicParams supplies the values for its @ names.
        ''' </summary>
        Public Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Materialwerte) Implements IMaterialwerteRepository.GetList
            Dim lcolRet = New List(Of Materialwerte)
            prefstrErrMsg = ""

            Try
                Dim lstrSql As String = SQLSelectString & " " & pstrAddSQL
                ' OfType keeps only Materialwerte results from DBSelect. On an exception, lcolRet
                ' stays the empty list created above.
                lcolRet = DA.DBSelect(DBName, lstrSql, pdicParams, AddressOf CreateEntityFromDataReader).OfType(Of Materialwerte).ToList

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)

            End Try

            Return lcolRet

        End Function

        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Materialwerte) Implements IMaterialwerteRepository.GetList
            ' Passes no extra SQL and Nothing for the parameters, so it selects every row of the
            ' table with the current column filter.
            Return GetList("", Nothing, prefstrErrMsg)

        End Function

        ''' <summary>
        ''' Inserts the filtered columns of pEntity. Properties outside the filter are not written.
        ''' </summary>
        Public Sub Insert(pEntity As Materialwerte, ByRef prefstrErrMsg As String) Implements IMaterialwerteRepository.Insert
            prefstrErrMsg = ""

            Try

                Dim lstrSql As String = SQLInsertString
                Dim larrParamsDict = CreateParamsDictFromEntity(pEntity)

                ' The insert text omits RecordNr, so its parameter must be removed as well.
                larrParamsDict.Remove("RecordNr")

                DA.DBNonQuery(DBName, lstrSql, larrParamsDict)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)

            End Try

        End Sub

        ''' <summary>
        ''' Updates the filtered columns of the row whose RecordNr equals pEntity.RecordNr.
        ''' </summary>
        Public Sub Update(pEntity As Materialwerte, ByRef prefstrErrMsg As String) Implements IMaterialwerteRepository.Update
            prefstrErrMsg = ""

            Try
                Dim lstrSql As String = ""

                lstrSql = SQLUpdateString
                lstrSql += " where [RecordNr] = @RecordNr"

                Dim larrParamsDict = CreateParamsDictFromEntity(pEntity)
                ' The filtered RecordNr parameter is removed here and added back below. This keeps
                ' @RecordNr present for the where clause even when the filter excludes RecordNr,
                ' and keeps it from being added twice when the filter includes it.
                larrParamsDict.Remove("RecordNr")
                Dim larrParams = New Dictionary(Of String, Object)
                ' Copies the remaining parameters into a new dictionary so that RecordNr is added
                ' after all set-list parameters.
                larrParamsDict.ToList.ForEach(Sub(kvp) larrParams.Add(kvp.Key, kvp.Value))
                larrParams.Add("RecordNr", pEntity.RecordNr)

                DA.DBNonQuery(DBName, lstrSql, larrParams)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)

            End Try

        End Sub

    End Class
End Namespace
