' Maps FremdKalk entities to rows of the FremdKalk table in the Firmen database through the
' DataAccess object taken from the WDDBConnection at construction. The five names in DBColumns
' drive the cached select, insert and update texts, and the same names reappear as parameter keys
' in CreateParamsDictFromEntity and as aliased reader fields in CreateEntityFromDataReader, so all
' three places must change together. Reads hand CreateEntityFromDataReader to DBSelect as the row
' mapper, while writes hand a parameter dictionary to DBNonQuery. Each repository method first
' clears the by-reference error text and, on an exception, fills it from ErrorHelper instead of
' throwing.
Imports System.Text

Imports Common.Classes

Imports MeldaRo.Interfaces

Namespace Repositories

    Public Class FremdKalkRepository

        Implements IFremdKalkRepository

#Region "Declarations"
        ''' <summary>
        ''' Set once in the constructor; the SQL text properties call GetTableName on it, so they
        ''' only work after construction.
        ''' </summary>
        Private _DA As DataAccess = Nothing
#End Region

#Region "Properties"
        ''' <summary>
        ''' Columns of the table
        ''' </summary>
        Public Shared ReadOnly Property DBColumns As List(Of String)
            Get
                ' The Static local survives between calls, so the list is built on the first read
                ' and then reused.
                Static colDBColumns As List(Of String) = Nothing
                If IsNothing(colDBColumns) Then
                    colDBColumns = New List(Of String)
                    With colDBColumns
                        .Add("Nummer")
                        .Add("Bezeichnung")
                        .Add("Gemeinkosten")
                        .Add("Gewinn")
                        .Add("DefaultFremdgruppe")
                    End With
                End If
                Return colDBColumns
            End Get
        End Property

        Public Shared ReadOnly Property DBName As String
            Get
                Return "Firmen"
            End Get
        End Property

        Private ReadOnly Property SQLInsertString As String
            Get
                ' A Static local in an instance property is kept per instance, so each repository
                ' builds this text once from its own _DA and reuses it afterwards.
                Static strSQLInsert As String = ""
                If String.IsNullOrEmpty(strSQLInsert) Then
                    Dim colColumns As List(Of String) = New List(Of String)
                    colColumns.AddRange(DBColumns)
                    Dim colParams As List(Of String) = New List(Of String)
                    ' Parameter names swap spaces and hyphens for underscores because an @name
                    ' cannot hold them; the current columns contain neither, so each parameter
                    ' equals its column name, which is what the keys in CreateParamsDictFromEntity
                    ' rely on.
                    colColumns.ForEach(Sub(col) colParams.Add(col.Replace(" ", "_").Replace("-", "_")))
                    strSQLInsert = "insert into " & _DA.GetTableName(DBName, TableName)
                    strSQLInsert = strSQLInsert & " ([" & String.Join("], [", colColumns) & "])"
                    ' Result: "insert into <table> ([Nummer], [Bezeichnung], [Gemeinkosten],
                    ' [Gewinn], [DefaultFremdgruppe]) values (@Nummer, @Bezeichnung,
                    ' @Gemeinkosten, @Gewinn, @DefaultFremdgruppe)".
                    strSQLInsert = strSQLInsert & " values (@" & String.Join(", @", colParams) & ")"
                End If
                Return strSQLInsert
            End Get
        End Property

        Private ReadOnly Property SQLSelectString As String
            Get
                Static strSQLSelect As String = ""
                Dim sbSQL As StringBuilder
                Dim intIndex As Integer
                If String.IsNullOrEmpty(strSQLSelect) Then
                    sbSQL = New StringBuilder
                    sbSQL.Append("select ")
                    For intIndex = 0 To DBColumns.Count - 1
                        With sbSQL
                            ' Every column is renamed with the TableAlias prefix, e.g. [Nummer] as
                            ' [FirmenFremdKNummer]; CreateEntityFromDataReader reads the fields
                            ' under exactly these names.
                            .Append("[" & DBColumns(intIndex) & "] as [" & TableAlias & DBColumns(intIndex) & "]")
                        End With
                        ' Adds a separator only between columns, so no trailing comma precedes "
                        ' from".
                        If intIndex < DBColumns.Count - 1 Then
                            sbSQL.Append(", ")
                        End If
                    Next
                    ' The table gets the same alias so that GetByNummer can qualify its filter as
                    ' FirmenFremdK.[Nummer].
                    sbSQL.Append(" from " & _DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                    strSQLSelect = sbSQL.ToString
                End If
                Return strSQLSelect
            End Get
        End Property

        Private ReadOnly Property SQLUpdateString As String
            Get
                Static strSQLUpdate As String = ""
                If String.IsNullOrEmpty(strSQLUpdate) Then
                    Dim sbSQL As StringBuilder = New StringBuilder
                    sbSQL.Append("update " & _DA.GetTableName(DBName, TableName) & " set ")
                    ' Every column, Nummer included, becomes "[col]=@col, "; the text has no where
                    ' clause, which Update appends per call.
                    DBColumns.ForEach(Sub(strColName) sbSQL.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", "))
                    ' TrimEnd first drops the trailing space and then the last comma, leaving "...
                    ' [DefaultFremdgruppe]=@DefaultFremdgruppe".
                    strSQLUpdate = sbSQL.ToString.TrimEnd().TrimEnd(","c)
                End If
                Return strSQLUpdate
            End Get
        End Property

        Public Shared ReadOnly Property TableAlias As String
            Get
                ' Takes up to six characters of each name: "Firmen" plus "FremdK" gives
                ' "FirmenFremdK".
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        Public Shared ReadOnly Property TableName As String
            Get
                Return "FremdKalk"
            End Get
        End Property
#End Region

#Region "Construction and Initialization"
        Public Sub New(pWDDBConnection As WDDBConnection)
            _DA = pWDDBConnection.DataAccess
        End Sub
#End Region

#Region "Shared methods"
        ''' <summary>
        ''' creates an Entity from a DataReader-record which is retreived by ExecuteDataReader
        ''' </summary>
        ''' <param name="pDataReader">DataReader-record</param>
        ''' <returns>Entity</returns>
        ''' <remarks></remarks>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Entities.FremdKalk
            Dim objEntity As Entities.FremdKalk = New Entities.FremdKalk
            With objEntity
                ' Each field is looked up by its aliased name, so a select that did not come from
                ' SQLSelectString will not match these keys.
                .Nummer = DataAccess.CInt(pDataReader(TableAlias & "Nummer"))
                .Bezeichnung = DataAccess.CStr(pDataReader(TableAlias & "Bezeichnung"))
                .Gemeinkosten = DataAccess.CDbl(pDataReader(TableAlias & "Gemeinkosten"))
                .Gewinn = DataAccess.CDbl(pDataReader(TableAlias & "Gewinn"))
                .DefaultFremdgruppe = DataAccess.CBool(pDataReader(TableAlias & "DefaultFremdgruppe"))
            End With
            Return objEntity
        End Function
#End Region

#Region "Private methods"
        ''' <summary>
        ''' creates an Dictionary&lt;string,object&gt; (which can be passed as Parameters to WDDBConnection.DBNonQuery) out of an Entity
        ''' </summary>
        ''' <param name="pEntity"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CreateParamsDictFromEntity(pEntity As Entities.FremdKalk) As Dictionary(Of String, Object)
            ' Keys carry no @ and are the raw column names; they line up with the generated
            ' parameters only while the names hold no space or hyphen.
            Dim dictParams As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
            With dictParams
                .Add("Nummer", pEntity.Nummer)
                .Add("Bezeichnung", pEntity.Bezeichnung)
                .Add("Gemeinkosten", pEntity.Gemeinkosten)
                .Add("Gewinn", pEntity.Gewinn)
                .Add("DefaultFremdgruppe", pEntity.DefaultFremdgruppe)
            End With
            Return dictParams
        End Function
#End Region

#Region "Standard Repository Methods"
        ''' <summary>
        ''' Deletes a Record for FremdKalk by Id
        ''' </summary>
        ''' <param name="pintNummer">Primary-Key</param>
        ''' <param name="prefstrErrMsg">Errortext by refenrence</param>
        ''' <remarks></remarks>
        Public Sub Delete(pintNummer As Integer, ByRef prefstrErrMsg As String) Implements IFremdKalkRepository.Delete
            prefstrErrMsg = ""
            Try
                ' Nummer 0 also matches rows whose key is null: Delete(0) gives "where ([Nummer] =
                ' @Nummer or [Nummer] is null)", Delete(5) gives "where ([Nummer] = @Nummer)".
                Dim strSQL = "delete from " & _DA.GetTableName(DBName, TableName) &
                             " where ([Nummer] = @Nummer" & If(pintNummer = 0, " or [Nummer] is null)", ")")
                Dim dictParams As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
                dictParams.Add("Nummer", pintNummer)
                _DA.DBNonQuery(DBName, strSQL, dictParams)
            Catch ex As Exception
                ' Failures are reported only through this text, so callers must check it rather
                ' than expect an exception.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the matching Entity based on the given identifier
        ''' </summary>
        ''' <param name="pintNummer">Primary Key.</param>
        ''' <param name="prefstrErrMsg">Errortext by refenrence</param>
        ''' <returns>matching FremdKalk</returns>
        ''' <remarks></remarks>
        Public Function GetByNummer(pintNummer As Integer, ByRef prefstrErrMsg As String) As Entities.FremdKalk Implements IFremdKalkRepository.GetByNummer
            Dim objEntity As Entities.FremdKalk = Nothing
            prefstrErrMsg = ""
            Try
                'Datenlesen
                Dim strSQL = SQLSelectString & " where (" & TableAlias & ".[Nummer] = @Nummer" &
                             If(pintNummer = 0, " or " & TableAlias & ".[Nummer] is null)", ")")
                Dim dictParams As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
                dictParams.Add("Nummer", pintNummer)
                ' DBSelect returns the mapper's results as objects; OfType keeps only FremdKalk
                ' entries.
                Dim Erg As List(Of Object) = _DA.DBSelect(DBName, strSQL, dictParams, AddressOf CreateEntityFromDataReader)
                Dim colEntities As List(Of Entities.FremdKalk) = Erg.OfType(Of Entities.FremdKalk).ToList
                ' No matching row yields Nothing with an empty error text; when several rows
                ' match, such as one with 0 and one with a null key, only the first is returned.
                If colEntities.Count > 0 Then
                    objEntity = colEntities.Item(0)
                End If

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return objEntity
        End Function

        ''' <summary>
        ''' Returns a List of all existing Model Entities 
        ''' </summary>
        ''' <returns>List(of FremdKalk)</returns>
        ''' <remarks></remarks>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.FremdKalk) Implements IFremdKalkRepository.GetList
            ' Starts as an empty list, so a failing query returns an empty list together with the
            ' error text.
            Dim colEntities As List(Of Entities.FremdKalk) = New List(Of Entities.FremdKalk)
            prefstrErrMsg = ""
            Try
                'Datenlesen
                Dim strSQL = SQLSelectString
                ' No parameters are passed because the select has no where clause and reads every
                ' row.
                Dim Erg As List(Of Object) = _DA.DBSelect(DBName, strSQL, Nothing, AddressOf CreateEntityFromDataReader)
                colEntities = Erg.OfType(Of Entities.FremdKalk).ToList

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return colEntities
        End Function

        ''' <summary>
        ''' Persists a new FremdKalk 
        ''' </summary>
        ''' <param name="pEntity">Entity which should Insert</param>
        ''' <param name="prefstrErrMsg">Errortext by refenrence</param>
        ''' <remarks></remarks>
        Public Sub Insert(pEntity As Entities.FremdKalk, ByRef prefstrErrMsg As String) Implements IFremdKalkRepository.Insert
            prefstrErrMsg = ""
            Try
                'Daten schreiben
                Dim strSQL As String = SQLInsertString
                ' Nummer is among the inserted values, so the caller must supply the key in the
                ' entity.
                Dim DictParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                _DA.DBNonQuery(DBName, strSQL, DictParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Updates an Existing FremdKalk based on its unique id.
        ''' </summary>
        ''' <param name="pEntity">Entity which should Update.</param>
        ''' <param name="prefstrErrMsg">Errortext by refenrence</param>
        ''' <remarks></remarks>
        Public Sub Update(pEntity As Entities.FremdKalk, ByRef prefstrErrMsg As String) Implements IFremdKalkRepository.Update
            prefstrErrMsg = ""
            Try
                'Daten schreiben
                Dim strSQL As String = SQLUpdateString
                ' The filter is appended to the cached update text on each call; Nummer 0 also
                ' updates rows with a null key, and since [Nummer]=@Nummer is in the set list,
                ' those rows end up with key 0.
                strSQL = strSQL & " where ([Nummer] = @Nummer" &
                                       If(pEntity.Nummer = 0, " or [Nummer] is null)", ")")
                Dim DictParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                _DA.DBNonQuery(DBName, strSQL, DictParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub
#End Region
    End Class

End Namespace
