' Reads and writes the company address record kept in the Adressen table of the Firmen database,
' through the DataAccess object passed to the constructor. A shared column mapping pairs each
' entity property with its column. The select, insert and update statements are built from that
' mapping on first use, narrowed by PropertiesFilter, and cached until the filter changes. Reads
' alias every column as TableAlias plus the property key, which lets CreateEntityFromDataReader
' find fields by name. Writes send a parameter dictionary whose keys match the @-placeholders, and
' the public operations report any exception through a ByRef message string instead of throwing.
Imports Common.VB.Classes

Namespace Common.VB.Data.Repositories

    Public Class FirmenAdresseRepository

        ''' <summary>
        ''' Empties all three cached SQL strings whenever the filter changes. The next read of each
        ''' SQL property then rebuilds it from the new filter, instead of reusing a column list from
        ''' an earlier filter.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Collections.Specialized.NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

        Public Sub New(pDA As DataAccess)
            _DA = pDA
            ' Removing the handler before adding it keeps it subscribed at most once, so one
            ' filter change clears the caches only once.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

        ''' <summary>
        ''' Set only in the constructor. Every table-name lookup and every database call in this
        ''' class goes through it.
        ''' </summary>
        Private ReadOnly Property DA As DataAccess
        ''' <summary>
        ''' An empty filter means every mapped property takes part in select, insert, update and the
        ''' parameter dictionary. Otherwise only the listed keys do. Entries must equal the mapping
        ''' keys exactly, because Contains uses the default case-sensitive string comparison.
        ''' </summary>
        Private _PropertiesFilter As New ObjectModel.ObservableCollection(Of String)
        Public ReadOnly Property PropertiesFilter As ObjectModel.ObservableCollection(Of String)
            Get
                Return _PropertiesFilter
            End Get
        End Property

        Public Shared ReadOnly Property DBName As String
            Get
                Return "Firmen"
            End Get
        End Property
        Public Shared ReadOnly Property TableName As String
            Get
                Return "Adressen"
            End Get
        End Property
        Friend Shared ReadOnly Property TableAlias As String
            Get
                ' Joins the first six characters of each name: Left("Firmen", 6) gives "Firmen"
                ' and Left("Adressen", 6) gives "Adress", so the alias is "FirmenAdress". A name
                ' shorter than six characters is taken whole.
                Return Microsoft.VisualBasic.Left(DBName, 6) & Microsoft.VisualBasic.Left(TableName, 6)
            End Get
        End Property
        ''' <summary>
        ''' Built once on first access and shared by all instances. Each key is the entity property
        ''' and parameter name, and each value is the database column; here every pair has the same
        ''' text. A new column also needs matching lines in CreateEntityFromDataReader and
        ''' CreateParamsDictFromEntity.
        ''' </summary>
        Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String)
                    With _DBColumnMapping
                        .Add("Anrede", "Anrede")
                        .Add("Name1", "Name1")
                        .Add("Name2", "Name2")
                        .Add("Name3", "Name3")
                        .Add("Name4", "Name4")
                        .Add("Straße", "Straße")
                        .Add("PLZ", "PLZ")
                        .Add("Ort", "Ort")
                        .Add("PPLZ", "PPLZ")
                        .Add("Postfach", "Postfach")
                        .Add("Werbezeilen1", "Werbezeilen1")
                        .Add("Werbezeilen2", "Werbezeilen2")
                        .Add("Briefkopf", "Briefkopf")
                        .Add("Brieffuß", "Brieffuß")
                        .Add("BriefkopfFolgeseite", "BriefkopfFolgeseite")
                        .Add("BrieffußFolgeseite", "BrieffußFolgeseite")
                        .Add("UStG13bText", "UStG13bText")
                        .Add("HinweisAufbewahrung", "HinweisAufbewahrung")
                        .Add("NKZ", "NKZ")
                        .Add("BIC", "BIC")
                        .Add("IBAN", "IBAN")
                        .Add("CreditorID", "CreditorID")
                        .Add("BankName", "BankName")
                        .Add("Bundesland", "Bundesland")
                        .Add("EMail", "EMail")
                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

        Private _SQLSelectString As String = ""
        Private ReadOnly Property SQLSelectString As String
            Get
                ' An empty string marks the cache as stale. The filter-change handler resets it to
                ' that state.
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim StrB As New Text.StringBuilder
                    Dim DBColumnMappingFilter As New Dictionary(Of String, String)
                    For Each kvPair As KeyValuePair(Of String, String) In DBColumnMapping
                        ' Keeps a mapping entry when no filter is set or when its key is listed,
                        ' the same test used by the insert, update and parameter builders.
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvPair.Key) Then
                            DBColumnMappingFilter.Add(kvPair.Key, kvPair.Value)
                        End If
                    Next
                    StrB.Append("select ")
                    For Each kvPair As KeyValuePair(Of String, String) In DBColumnMappingFilter
                        ' Each column is emitted as, for example, FirmenAdress.[PLZ] as
                        ' [FirmenAdressPLZ]. The reader later looks for that aliased name.
                        StrB.Append(TableAlias & ".[" & kvPair.Value & "] as [" & TableAlias &
                        kvPair.Key & "], ")
                    Next
                    ' Drops the ", " that follows the last column before the from clause is
                    ' appended.
                    StrB.Remove(StrB.Length - 2, 2)
                    ' The physical table name comes from DA.GetTableName for this database and
                    ' table pair. The alias here must match the prefix used in the column list.
                    StrB.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                    _SQLSelectString = StrB.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property

        ''' <summary>
        ''' Fills one entity from the current reader row by finding each column under its
        ''' TableAlias-prefixed name. A property whose column is not in the result, for example
        ''' because the filter excluded it, keeps the value the new entity starts with. Shared, so
        ''' it can be handed to DBSelect as a delegate without an instance.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Entities.FirmenAdresse
            ' Collects the result's column names once per row. Each IndexOf lookup below is then
            ' an exact, case-sensitive match against this list.
            Dim lstColumns As List(Of String) = (From columnIndex In Enumerable.Range(0, pDataReader.FieldCount) Select pDataReader.GetName(columnIndex)).ToList
            Dim index As Integer
            Dim mEntity As New Entities.FirmenAdresse()
            With mEntity
                index = lstColumns.IndexOf(TableAlias & "Anrede")
                If index >= 0 Then .Anrede = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "Name1")
                If index >= 0 Then .Name1 = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "Name2")
                If index >= 0 Then .Name2 = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "Name3")
                If index >= 0 Then .Name3 = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "Name4")
                If index >= 0 Then .Name4 = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "Straße")
                If index >= 0 Then .Straße = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "PLZ")
                If index >= 0 Then .PLZ = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "Ort")
                If index >= 0 Then .Ort = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "PPLZ")
                If index >= 0 Then .PPLZ = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "Postfach")
                If index >= 0 Then .Postfach = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "Werbezeilen1")
                If index >= 0 Then .Werbezeilen1 = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "Werbezeilen2")
                If index >= 0 Then .Werbezeilen2 = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "Briefkopf")
                If index >= 0 Then .Briefkopf = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "Brieffuß")
                If index >= 0 Then .Brieffuß = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "BriefkopfFolgeseite")
                If index >= 0 Then .BriefkopfFolgeseite = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "BrieffußFolgeseite")
                If index >= 0 Then .BrieffußFolgeseite = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "UStG13bText")
                If index >= 0 Then .UStG13bText = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "HinweisAufbewahrung")
                If index >= 0 Then .HinweisAufbewahrung = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "NKZ")
                If index >= 0 Then .NKZ = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "BIC")
                If index >= 0 Then .BIC = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "IBAN")
                If index >= 0 Then .IBAN = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "CreditorID")
                If index >= 0 Then .CreditorID = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "BankName")
                If index >= 0 Then .BankName = DataAccess.CStr(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "Bundesland")
                ' Bundesland is the only field read through DataAccess.CInt; all the others go
                ' through DataAccess.CStr.
                If index >= 0 Then .Bundesland = DataAccess.CInt(pDataReader.Item(index))
                index = lstColumns.IndexOf(TableAlias & "EMail")
                If index >= 0 Then .EMail = DataAccess.CStr(pDataReader.Item(index))
            End With
            Return mEntity
        End Function

        Private _SQLInsertString As String = ""
        Private ReadOnly Property SQLInsertString As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim StrB As New Text.StringBuilder
                    Dim DBColumnMappingFilter As New Dictionary(Of String, String)
                    For Each kvPair As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvPair.Key) Then
                            DBColumnMappingFilter.Add(kvPair.Key, kvPair.Value)
                        End If
                    Next
                    ' Values are the column names and keys are the parameter names. A dictionary
                    ' enumerates Keys and Values in the same order, so the i-th column lines up
                    ' with the i-th parameter.
                    Dim lstValueNames As List(Of String) = DBColumnMappingFilter.Values.ToList
                    Dim lstColumnNames As List(Of String) = DBColumnMappingFilter.Keys.ToList
                    StrB.Append("insert into " & DA.GetTableName(DBName, TableName))
                    StrB.Append(" ([" & String.Join("], [", lstValueNames) & "])")
                    ' With a filter of Anrede and PLZ, the result reads: insert into <table>
                    ' ([Anrede], [PLZ]) values (@Anrede, @PLZ).
                    StrB.Append(" values (@" & String.Join(", @", lstColumnNames) & ")")
                    _SQLInsertString = StrB.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property

        Private _SQLUpdateString As String = ""
        Private ReadOnly Property SQLUpdateString As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim StrB As New Text.StringBuilder
                    Dim DBColumnMappingFilter As New Dictionary(Of String, String)
                    For Each kvPair As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvPair.Key) Then
                            DBColumnMappingFilter.Add(kvPair.Key, kvPair.Value)
                        End If
                    Next
                    ' No where clause is ever added, so the statement sets the chosen columns on
                    ' every row of the table. This fits Insert allowing only one row.
                    StrB.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each kvPair As KeyValuePair(Of String, String) In DBColumnMappingFilter
                        ' Each entry becomes, for example, [Ort]=@Ort. The parameter name is the
                        ' mapping key, matching CreateParamsDictFromEntity.
                        StrB.Append("[" & kvPair.Value & "]=@" & kvPair.Key & ", ")
                    Next
                    ' Strips the trailing ", " left after the last assignment.
                    StrB.Remove(StrB.Length - 2, 2)
                    _SQLUpdateString = StrB.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property

        ''' <summary>
        ''' Builds the parameter values for insert and update. Each key is a mapping key, and it is
        ''' added under the same filter test that chose the placeholders, so the dictionary holds
        ''' exactly the parameters the cached SQL names. Values are passed as the entity holds them.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As Entities.FirmenAdresse) As Dictionary(Of String, Object)
            Dim dicRet As New Dictionary(Of String, Object)
            With dicRet
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Anrede") Then .Add("Anrede", pEntity.Anrede)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Name1") Then .Add("Name1", pEntity.Name1)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Name2") Then .Add("Name2", pEntity.Name2)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Name3") Then .Add("Name3", pEntity.Name3)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Name4") Then .Add("Name4", pEntity.Name4)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Straße") Then .Add("Straße", pEntity.Straße)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PLZ") Then .Add("PLZ", pEntity.PLZ)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Ort") Then .Add("Ort", pEntity.Ort)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PPLZ") Then .Add("PPLZ", pEntity.PPLZ)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Postfach") Then .Add("Postfach", pEntity.Postfach)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Werbezeilen1") Then .Add("Werbezeilen1", pEntity.Werbezeilen1)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Werbezeilen2") Then .Add("Werbezeilen2", pEntity.Werbezeilen2)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Briefkopf") Then .Add("Briefkopf", pEntity.Briefkopf)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Brieffuß") Then .Add("Brieffuß", pEntity.Brieffuß)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BriefkopfFolgeseite") Then .Add("BriefkopfFolgeseite", pEntity.BriefkopfFolgeseite)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BrieffußFolgeseite") Then .Add("BrieffußFolgeseite", pEntity.BrieffußFolgeseite)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("UStG13bText") Then .Add("UStG13bText", pEntity.UStG13bText)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HinweisAufbewahrung") Then .Add("HinweisAufbewahrung", pEntity.HinweisAufbewahrung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("NKZ") Then .Add("NKZ", pEntity.NKZ)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BIC") Then .Add("BIC", pEntity.BIC)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("IBAN") Then .Add("IBAN", pEntity.IBAN)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("CreditorID") Then .Add("CreditorID", pEntity.CreditorID)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BankName") Then .Add("BankName", pEntity.BankName)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bundesland") Then .Add("Bundesland", pEntity.Bundesland)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("EMail") Then .Add("EMail", pEntity.EMail)
            End With
            Return dicRet
        End Function

        ''' <param name="prefstrErrMsg">[ByRef-Rückgabeparameter]: Ev. Fehlermitteilung beim Ausführen der Prozedur</param>
        Public Sub Delete(ByRef prefstrErrMsg As String)
            ' Cleared first, so an empty message after the call means the delete ran without an
            ' exception.
            prefstrErrMsg = ""
            Try
                ' Without a where clause every row of the table is removed, which leaves room for
                ' a new Insert.
                Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName)
                DA.DBNonQuery(DBName, strSQL, Nothing)
            Catch ex As Exception
                ' The exception is not rethrown. The caller must check prefstrErrMsg to learn
                ' about the failure.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        ''' <param name="prefstrErrMsg">[ByRef-Rückgabeparameter]: Ev. Fehlermitteilung beim Ausführen der Function</param>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Entities.FirmenAdresse)
            ' Stays an empty list if the select fails, so callers always get a list back and must
            ' check the message to tell failure from an empty table.
            Dim lstEntities As New List(Of Entities.FirmenAdresse)
            prefstrErrMsg = ""
            Try
                ' pstrAddSQL is appended after the from clause. The callers shown pass an empty
                ' string and no parameters, so all rows are read.
                Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
                ' DBSelect calls CreateEntityFromDataReader for each row. OfType keeps only
                ' FirmenAdresse results before they are copied into the list.
                lstEntities = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader).OfType(Of Entities.FirmenAdresse).ToList
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return lstEntities
        End Function

        ''' <summary>
        ''' Returns every row, limited to the filtered columns, with any failure text in
        ''' prefstrErrMsg.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.FirmenAdresse)
            Dim lstEntities = GetList("", Nothing, prefstrErrMsg)
            Return lstEntities
        End Function

        Public Sub Insert(pEntity As Entities.FirmenAdresse, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' Counts the existing rows first. With one row already stored, the count is 1, the
                ' exception is thrown, the catch turns it into prefstrErrMsg, and nothing is
                ' inserted.
                If DataAccess.CInt(DA.DBScalar(DBName, "select count(*) from " & DA.GetTableName(DBName, TableName), Nothing)) > 0 Then
                    Throw New InvalidOperationException("Der Tabelle " & DBName & "_" & TableName & " darf nur ein einziger Datensatz hinzugefügt werden.")
                End If
                ' Reading the property builds or reuses the cached statement. The parameters come
                ' from the same filter, so the placeholders and the dictionary keys agree.
                Dim strSQL As String = SQLInsertString
                Dim DictParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                DA.DBNonQuery(DBName, strSQL, DictParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        Public Sub Update(pEntity As Entities.FirmenAdresse, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' Updates every row, setting only the columns the filter allows. Properties left
                ' out of the filter keep their stored values.
                Dim strSQL As String = SQLUpdateString
                Dim DictParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                DA.DBNonQuery(DBName, strSQL, DictParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the first row as an entity, or Nothing when the table is empty or the read
        ''' failed. In the failed case prefstrErrMsg holds the text.
        ''' </summary>
        Public Function [Get](ByRef prefstrErrMsg As String) As Entities.FirmenAdresse
            Dim mEntity As Entities.FirmenAdresse = Nothing
            prefstrErrMsg = ""
            Try
                ' GetList catches its own exceptions and writes their text into the same
                ' prefstrErrMsg, so a select error passes through here without reaching this
                ' Catch.
                Dim lstEntitites = GetList("", Nothing, prefstrErrMsg)
                ' The row count is not limited, so only the first row the database returns is
                ' used.
                If lstEntitites.Count > 0 Then
                    mEntity = lstEntitites(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return mEntity
        End Function

    End Class

End Namespace
