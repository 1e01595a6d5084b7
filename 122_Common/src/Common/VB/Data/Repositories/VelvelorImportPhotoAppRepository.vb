' Builds and caches SQL statements for the ImportPhotoApp table and runs them through DataAccess.
' The statements come from a shared map of entity property names to column names, optionally
' narrowed by PropertiesFilter. Any change to that filter clears all three cached statements
' through a CollectionChanged handler wired in the constructor, so the next access rebuilds them.
' Reads append caller SQL to the aliased select text and let DataAccess call
' CreateEntityFromDataReader for each row. Inserts pair the insert text with a parameter
' dictionary whose keys match its @ placeholders. Deletes by import date range build their own
' statement.
#Region "Imports"

Option Explicit On
Imports System.Text
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

#End Region

Namespace Common.VB.Data.Repositories

    ''' <summary>
    ''' Reads and writes rows of the ImportPhotoApp table in the Velvelor database. Errors are
    ''' returned through prefstrErrMsg rather than thrown.
    ''' </summary>
    Public Class VelvelorImportPhotoAppRepository

#Region "Properties"

        ''' <summary>
        ''' Set only by the constructor; every statement run and every table name lookup goes
        ''' through this instance.
        ''' </summary>
        Private _DA As DataAccess
        ''' <summary>
        ''' The three SQL caches use an empty string to mean "rebuild on next read"; the filter
        ''' change handler resets them to that state.
        ''' </summary>
        Private _SQLInsertString As String = ""
        Private _SQLSelectString As String = ""
        Private _SQLUpdateString As String = ""
        ''' <summary>
        ''' Built lazily on first access and shared by all instances; keys are entity property and
        ''' parameter names, values are column names.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary (Of String, String) = Nothing
        Private ReadOnly Property DA() As DataAccess
            Get
                Return _DA
            End Get
        End Property
        Public Shared ReadOnly Property DBColumnMapping() As Dictionary(Of String, String)
            Get
                ' Every key here equals its column name, so the generated SQL uses the same word
                ' on both sides, for example "[PrjNr]=@PrjNr".
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary (Of String, String)

                    With _DBColumnMapping
                        .Add("PrjNr", "PrjNr")
                        .Add("PrjSuchbegriff", "PrjSuchbegriff")
                        .Add("Reparatur", "Reparatur")
                        .Add("KundeNr", "KundeNr")
                        .Add("KundeName", "KundeName")
                        .Add("ZusatzInfo", "ZusatzInfo")
                        .Add("FileName", "FileName")
                        .Add("GeraeteName", "GeraeteName")
                        .Add("Latitude", "Latitude")
                        .Add("Longitude", "Longitude")
                        .Add("ImportDatum", "ImportDatum")
                        .Add("AufnahmeDatum", "AufnahmeDatum")
                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property
        Public Shared ReadOnly Property DBName() As String
            Get
                Return "Velvelor"
            End Get
        End Property
        ''' <summary>
        ''' When empty, every mapped property takes part in insert, select, update and parameters;
        ''' otherwise only mapped properties listed here do, and unknown names are ignored.
        ''' </summary>
        Public ReadOnly Property PropertiesFilter As New ObjectModel.ObservableCollection (Of String)
        Private ReadOnly Property SQLInsertString() As String
            Get
                ' With a filter of PrjNr and FileName this yields "insert into <table> ([PrjNr],
                ' [FileName]) values (@PrjNr, @FileName)", with the table text supplied by
                ' DA.GetTableName.
                If String.IsNullOrEmpty(_SQLInsertString) = True Then
                    Dim bld As New StringBuilder
                    Dim columns As New Dictionary(Of String, String) 'Propertyname Entity; Datenbankspalte

                    For Each column As KeyValuePair(Of String, String) In DBColumnMapping
                        ' The loop walks the mapping and not the filter, so a name listed twice in
                        ' the filter still produces one column.
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(column.Key) Then columns.Add(column.Key, column.Value)
                    Next
                    ' Values and Keys of the same dictionary enumerate in matching order, so the
                    ' nth column lines up with the nth parameter.
                    Dim liststrDBColumnNames = columns.Values.ToList
                    Dim liststrInsertProps = columns.Keys.ToList

                    bld.Append("insert into " & DA.GetTableName(VelvelorImportPhotoAppRepository.DBName, VelvelorImportPhotoAppRepository.TableName))
                    bld.Append(" ([" & String.Join("], [", liststrDBColumnNames) & "])")
                    bld.Append(" values (@" & String.Join(", @", liststrInsertProps) & ")")
                    _SQLInsertString = bld.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property
        Private ReadOnly Property SQLSelectString() As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) = True Then
                    Dim bld As New StringBuilder
                    Dim columns As New Dictionary(Of String, String) 'Propertyname Entity, Datenbankspalte

                    For Each column As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(column.Key) Then columns.Add(column.Key, column.Value)
                    Next

                    bld.Append("select ")
                    For Each column As KeyValuePair(Of String, String) In columns
                        ' Each column is aliased as TableAlias plus the entity property name, e.g.
                        ' "VelvelorImportPrjNr". CreateEntityFromDataReader looks the columns up by
                        ' exactly these names.
                        bld.Append(TableAlias & ".[" & column.Value & "] as [" & TableAlias & column.Key & "], ")
                    Next
                    ' Cuts the ", " left after the last column.
                    bld.Remove(bld.Length - 2, 2)

                    ' The same alias qualifies each column and prefixes its output name, giving
                    ' for example "VelvelorImport.[FileName] as [VelvelorImportFileName]".
                    bld.Append(" from " & DA.GetTableName(VelvelorImportPhotoAppRepository.DBName, VelvelorImportPhotoAppRepository.TableName) & " as " & TableAlias)
                    _SQLSelectString = bld.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property
        Private ReadOnly Property SQLUpdateString() As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) = True Then
                    Dim bld As New StringBuilder
                    Dim columns As New Dictionary(Of String, String) 'Propertyname Entity; Datenbankspalte

                    For Each column As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(column.Key) Then columns.Add(column.Key, column.Value)
                    Next

                    ' Produces "update <table> set [Col1]=@Key1, [Col2]=@Key2" for the filtered
                    ' columns; this text ends after the last assignment.
                    bld.Append("update " & DA.GetTableName(VelvelorImportPhotoAppRepository.DBName, VelvelorImportPhotoAppRepository.TableName) & " set ")
                    For Each column As KeyValuePair(Of String, String) In columns
                        bld.Append("[" & column.Value & "]=" & "@" & column.Key & ", ")
                    Next
                    ' Cuts the ", " left after the last assignment.
                    bld.Remove(bld.Length - 2, 2)
                    _SQLUpdateString = bld.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property
        Friend Shared ReadOnly Property TableAlias() As String
            Get
                ' The alias is the first 6 characters of DBName followed by the first 6 of
                ' TableName: "Velvelor" & "Import" gives "VelvelorImport".
                Return Left(VelvelorImportPhotoAppRepository.DBName, 6) & Left(VelvelorImportPhotoAppRepository.TableName, 6)
            End Get
        End Property
        Public Shared ReadOnly Property TableName() As String
            Get
                Return "ImportPhotoApp"
            End Get
        End Property

#End Region

#Region "CodeSnippets"

#End Region

#Region "Eventhandling"

        ''' <summary>
        ''' Clearing the caches here means every statement built later reflects the current filter,
        ''' so parameter names and placeholders stay in step.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

#End Region

#Region "Methods"

        Public Sub New(pDA As DataAccess)
            _DA = pDA

            ' Removing before adding keeps at most one subscription of this handler on the
            ' collection.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

        ''' <summary>
        ''' Shared so it can be passed as a row callback; it matches reader fields by alias plus
        ''' property name, and a property with no matching field, for example one left out by the
        ''' filter, keeps its default value.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As VelvelorImportPhotoApp
            ' Field names are collected once per call, and IndexOf returns -1 for a name that is
            ' not present, which the checks below treat as absent.
            Dim alllistColumns As List (Of String) = (From index In Enumerable.Range(0, pDataReader.FieldCount) Select pDataReader.GetName(index)).ToList
            Dim intOrdinal As Integer
            Dim rstEntity As New VelvelorImportPhotoApp

            With rstEntity
                intOrdinal = alllistColumns.IndexOf(VelvelorImportPhotoAppRepository.TableAlias & "PrjNr")
                If intOrdinal >= 0 Then .PrjNr = DataAccess.CStr(pDataReader(intOrdinal))

                intOrdinal = alllistColumns.IndexOf(VelvelorImportPhotoAppRepository.TableAlias & "PrjSuchbegriff")
                If intOrdinal >= 0 Then .PrjSuchbegriff = DataAccess.CStr(pDataReader(intOrdinal))

                intOrdinal = alllistColumns.IndexOf(VelvelorImportPhotoAppRepository.TableAlias & "Reparatur")
                ' Reparatur is read as a Boolean, Latitude and Longitude as Double, and the two
                ' Datum fields as Date; every other field is read as a string.
                If intOrdinal >= 0 Then .Reparatur = DataAccess.CBool(pDataReader(intOrdinal))

                intOrdinal = alllistColumns.IndexOf(VelvelorImportPhotoAppRepository.TableAlias & "KundeNr")
                If intOrdinal >= 0 Then .KundeNr = DataAccess.CStr(pDataReader(intOrdinal))

                intOrdinal = alllistColumns.IndexOf(VelvelorImportPhotoAppRepository.TableAlias & "KundeName")
                If intOrdinal >= 0 Then .KundeName = DataAccess.CStr(pDataReader(intOrdinal))

                intOrdinal = alllistColumns.IndexOf(VelvelorImportPhotoAppRepository.TableAlias & "ZusatzInfo")
                If intOrdinal >= 0 Then .ZusatzInfo = DataAccess.CStr(pDataReader(intOrdinal))

                intOrdinal = alllistColumns.IndexOf(VelvelorImportPhotoAppRepository.TableAlias & "FileName")
                If intOrdinal >= 0 Then .FileName = DataAccess.CStr(pDataReader(intOrdinal))

                intOrdinal = alllistColumns.IndexOf(VelvelorImportPhotoAppRepository.TableAlias & "GeraeteName")
                If intOrdinal >= 0 Then .GeraeteName = DataAccess.CStr(pDataReader(intOrdinal))

                intOrdinal = alllistColumns.IndexOf(VelvelorImportPhotoAppRepository.TableAlias & "Latitude")
                If intOrdinal >= 0 Then .Latitude = DataAccess.CDbl(pDataReader(intOrdinal))

                intOrdinal = alllistColumns.IndexOf(VelvelorImportPhotoAppRepository.TableAlias & "Longitude")
                If intOrdinal >= 0 Then .Longitude = DataAccess.CDbl(pDataReader(intOrdinal))

                intOrdinal = alllistColumns.IndexOf(VelvelorImportPhotoAppRepository.TableAlias & "ImportDatum")
                If intOrdinal >= 0 Then .ImportDatum = DataAccess.CDate(pDataReader(intOrdinal))

                intOrdinal = alllistColumns.IndexOf(VelvelorImportPhotoAppRepository.TableAlias & "AufnahmeDatum")
                If intOrdinal >= 0 Then .AufnahmeDatum = DataAccess.CDate(pDataReader(intOrdinal))

            End With

            Return rstEntity
        End Function

        ''' <summary>
        ''' Applies the same filter rule as the SQL builders, so the keys produced match the @
        ''' placeholders of the current insert or update text; this list has to be kept in line with
        ''' DBColumnMapping by hand.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As VelvelorImportPhotoApp) As Dictionary(Of String, Object)
            Dim dicParameters As New Dictionary(Of String, Object)

            With dicParameters

                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjNr") Then .Add("PrjNr", pEntity.PrjNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjSuchbegriff") Then .Add("PrjSuchbegriff", pEntity.PrjSuchbegriff)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Reparatur") Then .Add("Reparatur", pEntity.Reparatur)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KundeNr") Then .Add("KundeNr", pEntity.KundeNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KundeName") Then .Add("KundeName", pEntity.KundeName)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZusatzInfo") Then .Add("ZusatzInfo", pEntity.ZusatzInfo)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("FileName") Then .Add("FileName", pEntity.FileName)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeraeteName") Then .Add("GeraeteName", pEntity.GeraeteName)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Latitude") Then .Add("Latitude", pEntity.Latitude)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Longitude") Then .Add("Longitude", pEntity.Longitude)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ImportDatum") Then .Add("ImportDatum", pEntity.ImportDatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufnahmeDatum") Then .Add("AufnahmeDatum", pEntity.AufnahmeDatum)

            End With

            Return dicParameters
        End Function

        ''' <summary>
        ''' If both bounds are Nothing, nothing is run and the message stays empty; either bound
        ''' alone limits only that side of the range.
        ''' </summary>
        Public Sub DeleteByImportZeitraum(pdatDatumVon As Date?, pdatDatumBis As Date?,
                                          ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""

            Try
                If pdatDatumVon.HasValue Or pdatDatumBis.HasValue Then
                    ' "where 1=1" lets each optional condition start with "and", whichever of them
                    ' are present.
                    Dim strSql As String = "delete from " & DA.GetTableName(VelvelorImportPhotoAppRepository.DBName, VelvelorImportPhotoAppRepository.TableName) & " where 1=1 "
                    Dim dicParams As New Dictionary (Of String, Object)

                    If pdatDatumVon.HasValue Then
                        ' The start bound is cut back to midnight and is inclusive, so a start
                        ' given with a time of day still covers that whole day.
                        dicParams.Add("DatumVon", pdatDatumVon.Value.Date)
                        strSql &= "and ImportDatum >= @DatumVon "
                    End If

                    If pdatDatumBis.HasValue Then
                        ' The end bound becomes midnight of the following day and is exclusive; an
                        ' end given as 14:30 on some day still deletes rows stamped 23:59 on that
                        ' day.
                        dicParams.Add("DatumBis", pdatDatumBis.Value.Date.AddDays(1))
                        strSql &= "and ImportDatum < @DatumBis"
                    End If

                    ' Runs with the parameters that were added, either DatumVon, DatumBis, or
                    ' both.
                    DA.DBNonQuery(VelvelorImportPhotoAppRepository.DBName, strSql, dicParams)
                End If

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try

        End Sub

        ''' <summary>
        ''' pstrAddSQL is appended after a space to the aliased select, so any where or order by
        ''' clause it holds must use the alias-qualified columns; on an exception the empty list
        ''' made above is returned.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object),
                                 ByRef prefstrErrMsg As String) As List(Of VelvelorImportPhotoApp)
            Dim rstList As New List (Of VelvelorImportPhotoApp)
            Dim strSql As String

            prefstrErrMsg = ""

            Try
                ' Reading SQLSelectString here rebuilds the select text first if the filter
                ' changed since it was last cached.
                strSql = SQLSelectString & " " & pstrAddSQL
                ' Only VelvelorImportPhotoApp items returned by the reader callback are kept.
                rstList = DA.DBSelect(VelvelorImportPhotoAppRepository.DBName, strSql, pdicParams,
                                      AddressOf CreateEntityFromDataReader, Nothing).
                                       OfType(Of VelvelorImportPhotoApp).ToList

            Catch ex As Exception
                ' On any exception during the select, the list returned to the caller stays empty.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try

            Return rstList
        End Function

        Public Function GetList(ByRef prefstrErrMsg As String) As List (Of VelvelorImportPhotoApp)
            ' With no extra SQL and no parameters, the select returns every row of the table.
            Return GetList("", Nothing, prefstrErrMsg)
        End Function

        ''' <summary>
        ''' The insert text and its parameters are both built from the current filter at call time,
        ''' so the columns not in the filter are left out of the insert statement.
        ''' </summary>
        Public Sub Insert(pEntity As VelvelorImportPhotoApp, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""

            Try
                Dim strSql As String = SQLInsertString
                Dim dicParams As Dictionary (Of String, Object)

                dicParams = CreateParamsDictFromEntity(pEntity)
                DA.DBNonQuery(VelvelorImportPhotoAppRepository.DBName, strSql, dicParams)

            Catch ex As Exception
                ' Errors from building the parameters or from running the statement end up here.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

#End Region

    End Class

End Namespace
