' Reads and writes image records for a service number in the "Bilder2" table of the "SLeist"
' database, mapping each row to a LeistungBild entity. All SQL is assembled from the shared
' DBColumns list, and the SELECT, INSERT and UPDATE texts are built on first use and then cached.
' Reads go through the private GetList, which runs the aliased SELECT plus a WHERE suffix and
' turns each row into an entity with CreateEntityFromDataReader. Every public member catches
' exceptions and reports them through the ByRef message, which is set to "" on success.
Option Explicit On
Option Strict On

Imports System.Text
Imports Common.Classes
Imports MeldaRo.Entities
Imports MeldaRo.Interfaces

Namespace Repositories
    Public Class LeistungBildRepository
        Implements ILeistungBildRepository

#Region "Private Properties"
        ''' <summary>
        ''' Connection passed to the constructor; when it is Nothing, DA returns Nothing and any
        ''' later call fails inside its Try block, so the failure shows up only in the error
        ''' message.
        ''' </summary>
        Private _DBConn As WDDBConnection

        Private ReadOnly Property DBConn As WDDBConnection
            Get
                Return _DBConn
            End Get
        End Property
        Private ReadOnly Property DA As DataAccess
            Get
                If Not IsNothing(DBConn) Then
                    Return DBConn.DataAccess
                Else
                    Return Nothing
                End If
            End Get
        End Property
#End Region

#Region "Public Shared Properties"
        ''' <summary>
        ''' Column order here drives the select list, the insert column list and the update set
        ''' list, and every name must also be a key in CreateParamsDictFromEntity.
        ''' </summary>
        Public Shared ReadOnly Property DBColumns As List(Of String)
            Get
                ' Static local in a Shared property, so a single list is built once and shared by
                ' all instances.
                Static lstDBColumns As List(Of String) = Nothing

                If IsNothing(lstDBColumns) Then
                    lstDBColumns = New List(Of String)
                    With lstDBColumns
                        .Add("RecordNr")
                        .Add("LeistNr")
                        .Add("BildPfad")
                        .Add("Notizen")
                    End With
                End If

                Return lstDBColumns
            End Get
        End Property

        Public Shared ReadOnly Property DBName As String
            Get
                Return "SLeist"
            End Get
        End Property

        Friend Shared ReadOnly Property TableAlias As String
            Get
                ' Both names are cut to six characters, so "SLeist" and "Bilder2" give the alias
                ' "SLeistBilder".
                Return Left(LeistungBildRepository.DBName, 6) & Left(TableName, 6)
            End Get
        End Property
        Public Shared ReadOnly Property TableName As String
            Get
                Return "Bilder2"
            End Get
        End Property
#End Region

#Region "Public Functions"
        Public Sub New(pWDDBConnection As WDDBConnection)
            _DBConn = pWDDBConnection
        End Sub
#End Region

#Region "Create Entity from Datareader using Alias"
        ''' <summary>
        ''' Reads columns under the aliased names that SQLSelectString produces, so "RecordNr" is
        ''' read as "SLeistBilderRecordNr". Renaming a column in DBColumns without changing it here
        ''' breaks the mapping.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As LeistungBild
            Dim tmpEntity As New LeistungBild

            With tmpEntity
                .RecordNr = DataAccess.CInt(pDataReader(TableAlias & "RecordNr"))
                .LeistNr = DataAccess.CStr(pDataReader(TableAlias & "LeistNr"))
                .BildPfad = DataAccess.CStr(pDataReader(TableAlias & "BildPfad"))
                .Notizen = DataAccess.CStr(pDataReader(TableAlias & "Notizen"))
            End With
            Return tmpEntity
        End Function
#End Region

#Region "CreateParameterDictionary"
        ''' <summary>
        ''' Keys must match the parameter names in the insert and update texts, which are the column
        ''' names with spaces and hyphens turned into underscores.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As LeistungBild) As Dictionary(Of String, Object)
            Dim tmpDict As New Dictionary(Of String, Object)
            With tmpDict
                .Add("RecordNr", pEntity.RecordNr)
                .Add("LeistNr", pEntity.LeistNr)
                .Add("BildPfad", pEntity.BildPfad)
                .Add("Notizen", pEntity.Notizen)
            End With

            Return tmpDict
        End Function
#End Region

#Region "Select"
        Private ReadOnly Property SQLSelectString As String
            Get
                ' Static local in an instance property, so each repository instance builds its own
                ' text once and then reuses it, including the table name that DA.GetTableName
                ' returned at that time.
                Static strSQLSelect As String = ""

                If String.IsNullOrEmpty(strSQLSelect) Then
                    Dim tmpStringBuilder As New System.Text.StringBuilder
                    tmpStringBuilder.Append("select ")

                    ' Each column becomes, for example, "SLeistBilder.[LeistNr] as
                    ' [SLeistBilderLeistNr], ".
                    DBColumns.ForEach(Sub(strCol) tmpStringBuilder.Append(TableAlias & ".[" & strCol & "] as [" & TableAlias & strCol & "], "))
                    ' Drops the trailing ", " that the last column leaves behind.
                    tmpStringBuilder.Remove(tmpStringBuilder.Length - 2, 2)

                    tmpStringBuilder.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

                    strSQLSelect = tmpStringBuilder.ToString
                End If

                Return strSQLSelect
            End Get
        End Property

        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of LeistungBild)
            Dim tmpList As New List(Of LeistungBild)

            prefstrErrMsg = ""

            Try
                ' The suffix must start with a clause such as "where"; an empty suffix selects
                ' every row.
                Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
                ' DirectCast throws if DBSelect does not return a List(Of Object), and OfType then
                ' keeps only LeistungBild items.
                Dim lstEntities As List(Of LeistungBild) = DirectCast(DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader), List(Of Object)).OfType(Of LeistungBild).ToList

                tmpList = lstEntities
            Catch ex As Exception
                ' On any failure the caller gets an empty list and the message, not Nothing.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try

            Return tmpList
        End Function

        Public Function GetByLeistNrBildPfad(pstrLeistNr As String, pstrBildPfad As String, ByRef prefstrErrMsg As String) As LeistungBild Implements ILeistungBildRepository.GetByLeistNrBildPfad
            Dim tmpEntity As LeistungBild = Nothing
            prefstrErrMsg = ""

            Try
                ' When the number is Nothing or "", rows whose LeistNr is null also match. For
                ' example, "" yields "where (SLeistBilder.[LeistNr] = @LeistNr or
                ' SLeistBilder.[LeistNr] is null)".
                Dim strSQL As String = "where (" & TableAlias & ".[LeistNr] = @LeistNr" & If(String.IsNullOrEmpty(pstrLeistNr), " or " & TableAlias & ".[LeistNr] is null)", ")")
                strSQL = strSQL & " and (" & TableAlias & ".[BildPfad] = @BildPfad" & If(String.IsNullOrEmpty(pstrBildPfad), " or " & TableAlias & ".[BildPfad] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)

                dicParams.Add("LeistNr", pstrLeistNr)
                dicParams.Add("BildPfad", pstrBildPfad)

                ' GetList resets the message to "" and fills it on failure, so this method passes
                ' that text on unchanged.
                Dim lstEntities As List(Of LeistungBild) = GetList(strSQL, dicParams, prefstrErrMsg)

                ' Several matching rows are possible, and only the first one returned is used.
                ' Without a match the result stays Nothing.
                If lstEntities.Count > 0 Then
                    tmpEntity = lstEntities.Item(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try

            Return tmpEntity
        End Function

        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of LeistungBild) Implements ILeistungBildRepository.GetList
            ' Passes no parameters and no filter, so every row of the table is read.
            Return GetList("", Nothing, prefstrErrMsg)
        End Function

        Public Function GetListByLeistNr(pstrLeistNr As String, ByRef prefstrErrMsg As String) As List(Of LeistungBild) Implements ILeistungBildRepository.GetListByLeistNr
            Dim tmpList As New List(Of LeistungBild)

            prefstrErrMsg = ""

            Try
                Dim strSQL As String = "where (" & TableAlias & ".[LeistNr] = @LeistNr" & If(String.IsNullOrEmpty(pstrLeistNr), " or " & TableAlias & ".[LeistNr] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)

                dicParams.Add("LeistNr", pstrLeistNr)

                tmpList = GetList(strSQL, dicParams, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try

            Return tmpList
        End Function
#End Region

#Region "Save"
        Private ReadOnly Property SQLInsertString As String
            Get
                Static strSQLInsert As String = ""

                If String.IsNullOrEmpty(strSQLInsert) Then
                    Dim tmpStringBuilder As New System.Text.StringBuilder
                    Dim tmpColList As New List(Of String)
                    tmpColList.AddRange(DBColumns)

                    Dim tmpParamList As New List(Of String)
                    ' Parameter names replace spaces and hyphens with underscores, because a bare
                    ' column name with those characters is not a valid parameter name.
                    tmpColList.ForEach(Sub(col As String) tmpParamList.Add(col.Replace(" ", "_").Replace("-", "_")))

                    tmpStringBuilder.Append("insert into " & DA.GetTableName(DBName, TableName))
                    tmpStringBuilder.Append(" ([" & String.Join("], [", tmpColList) & "])")
                    ' Builds "insert into <table> ([RecordNr], [LeistNr], [BildPfad], [Notizen])
                    ' values (@RecordNr, @LeistNr, @BildPfad, @Notizen)". RecordNr is written
                    ' explicitly from the entity.
                    tmpStringBuilder.Append(" values (@" & String.Join(", @", tmpParamList) & ")")

                    strSQLInsert = tmpStringBuilder.ToString
                End If

                Return strSQLInsert
            End Get
        End Property

        Public Sub Insert(pEntity As LeistungBild, ByRef prefstrErrMsg As String) Implements ILeistungBildRepository.Insert
            prefstrErrMsg = ""

            Try
                Dim strSQL As String = SQLInsertString
                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)

                DA.DBNonQuery(DBName, strSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        Private ReadOnly Property SQLUpdateString As String
            Get
                Static strSQLUpdate As String = ""

                If String.IsNullOrEmpty(strSQLUpdate) Then
                    Dim tmpStringBuilder As New System.Text.StringBuilder
                    Dim tmpColList As New List(Of String)
                    tmpColList.AddRange(DBColumns)

                    tmpStringBuilder.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    ' Every column is set, including RecordNr and the two key columns.
                    tmpColList.ForEach(Sub(strColName) tmpStringBuilder.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", "))
                    ' Removes the final ", " after the last assignment.
                    tmpStringBuilder.Remove(tmpStringBuilder.Length - 2, 2)

                    strSQLUpdate = tmpStringBuilder.ToString
                End If

                Return strSQLUpdate
            End Get
        End Property

        Public Sub Update(pEntity As LeistungBild, ByRef prefstrErrMsg As String) Implements ILeistungBildRepository.Update
            prefstrErrMsg = ""

            Try
                Dim strSQL As String = SQLUpdateString
                Dim dicParams As Dictionary(Of String, Object)

                ' The UPDATE text has no alias, so the filter uses bare column names. The key
                ' values come from the entity itself, so only rows that already hold this LeistNr
                ' and BildPfad are changed, and all such rows are changed.
                strSQL = strSQL & " where ([LeistNr] = @LeistNr" & If(String.IsNullOrEmpty(pEntity.LeistNr), " or [LeistNr] is null)", ")")
                strSQL = strSQL & " and ([BildPfad] = @BildPfad" & If(String.IsNullOrEmpty(pEntity.BildPfad), " or [BildPfad] is null)", ")")

                ' The same parameters feed both the SET list and the WHERE filter.
                dicParams = CreateParamsDictFromEntity(pEntity)

                DA.DBNonQuery(DBName, strSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub
#End Region

#Region "Delete"
        Public Sub Delete(pstrLeistNr As String, pstrBildPfad As String, ByRef prefstrErrMsg As String) Implements ILeistungBildRepository.Delete
            prefstrErrMsg = ""

            Try
                Dim strSQL As String
                ' Delete is not cached, since its text depends on which keys are empty.
                strSQL = "delete from " & DA.GetTableName(DBName, TableName)
                ' As in Update, an empty or Nothing key also removes rows where that column is
                ' null, and every matching row is deleted.
                strSQL = strSQL & " where ([LeistNr] = @LeistNr" & If(String.IsNullOrEmpty(pstrLeistNr), " or [LeistNr] is null)", ")")
                strSQL = strSQL & " and ([BildPfad] = @BildPfad" & If(String.IsNullOrEmpty(pstrBildPfad), " or [BildPfad] is null)", ")")

                Dim dicParams As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
                dicParams.Add("LeistNr", pstrLeistNr)
                dicParams.Add("BildPfad", pstrBildPfad)

                DA.DBNonQuery(DBName, strSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub
#End Region
    End Class
End Namespace
