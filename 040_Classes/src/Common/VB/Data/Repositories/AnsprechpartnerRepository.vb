' Reads and writes contact-person rows for one address group through the DataAccess object handed
' to the constructor. Entity properties become SQL parameters, and result columns are mapped back
' into entities. The shared DBColumnMapping is the one list of property-to-column pairs. The
' cached insert, select and update texts are all built from it, each narrowed by PropertiesFilter
' when that collection has entries. Any edit to the filter empties the three caches, so the next
' access rebuilds them. Reads go through the private GetList, which puts the cached select in
' front of a where clause; writes pair a cached statement with CreateParamsDictFromEntity, and all
' data methods catch exceptions and hand back the message through a ByRef string.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Text
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Repositories
    Public Class AnsprechpartnerRepository
        ''' <summary>
        ''' Set once in the constructor and never changed afterwards. It decides DBName, which in
        ''' turn selects the database for every statement, the resolved table name and the prefix of
        ''' TableAlias.
        ''' </summary>
        Private _Adressgruppe As EnumAdressgruppe
        ''' <summary>
        ''' Data access object used for resolving the table name and for running every select and
        ''' non-query statement of this repository.
        ''' </summary>
        Private _DA As Classes.DataAccess
        ''' <summary>
        ''' Shared by all instances of the repository. Nothing marks "not yet built", so the mapping
        ''' is filled on the first read of DBColumnMapping and reused from then on.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
        ''' <summary>
        ''' Holds property keys of DBColumnMapping that restrict which columns the SQL texts and
        ''' parameter dictionaries include; an empty collection means all mapped properties. The
        ''' constructor subscribes to its changes.
        ''' </summary>
        Private _PropertiesFilter As New ObservableCollection(Of String)
        ''' <summary>
        ''' The three cached statement texts use an empty string to mean "build on next access".
        ''' That happens on first use and again after every change to PropertiesFilter.
        ''' </summary>
        Private _SQLInsertString As String = ""
        Private _SQLSelectString As String = ""
        Private _SQLUpdateString As String = ""

        Private ReadOnly Property Adressgruppe As EnumAdressgruppe
            Get
                Return _Adressgruppe
            End Get
        End Property

        Private ReadOnly Property DA As Classes.DataAccess
            Get
                Return _DA
            End Get
        End Property

        Public Shared ReadOnly Property DBColumnMapping() As Dictionary(Of String, String)
            Get
                ' Die Dictionary-Eigenschaft ordnet die Entity-Eigenschaften den Datenbankfeldern zu.
                If IsNothing(_DBColumnMapping) Then
                    ' Keys are entity property names; they serve as parameter names and as
                    ' suffixes of the result-column aliases. Values are the real column names.
                    ' Both sides are identical here, so changing a value would rename only the
                    ' column in SQL, while parameters and reader lookups keep using the key.
                    _DBColumnMapping = New Dictionary(Of String, String)
                    With _DBColumnMapping
                        .Add("RecordNr", "RecordNr")
                        .Add("KundenNr", "KundenNr")
                        .Add("Name", "Name")
                        .Add("Anrede", "Anrede")
                        .Add("Titel", "Titel")
                        .Add("Abteilung", "Abteilung")
                        .Add("Telefon", "Telefon")
                        .Add("Autotelefon", "Autotelefon")
                        .Add("Telefax", "Telefax")
                        .Add("Erreichbar", "Erreichbar")
                        .Add("Notizen", "Notizen")
                        .Add("eMail", "eMail")
                        .Add("Geburtstag", "Geburtstag")
                        .Add("SAPAnsprechNr", "SAPAnsprechNr")
                        .Add("Name2", "Name2")
                        .Add("Name3", "Name3")
                        .Add("Name4", "Name4")
                        .Add("Straße", "Straße")
                        .Add("PLZ", "PLZ")
                        .Add("Ort", "Ort")
                        .Add("NKZ", "NKZ")
                    End With
                End If
                Return _DBColumnMapping

            End Get
        End Property

        ''' <summary>
        ''' Any address group not listed falls to Case Else and yields an empty name. In that case
        ''' TableAlias shrinks to the first six letters of TableName, "Anspre".
        ''' </summary>
        Public ReadOnly Property DBName() As String
            Get
                ' Dieser Datenbankname ist abhängig von der ausgewählten Adressgruppe (die Property ist dieses Repositories)
                Select Case Adressgruppe
                    Case Entities.EnumAdressgruppe.Kunde
                        Return "SKunde"
                    Case Entities.EnumAdressgruppe.Interessent
                        Return "SInter"
                    Case Entities.EnumAdressgruppe.Lieferant
                        Return "SLiefe"
                    Case Entities.EnumAdressgruppe.Architekt
                        Return "SArchi"
                    Case Entities.EnumAdressgruppe.Sonstige
                        Return "SAdres"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property

        Public ReadOnly Property PropertiesFilter() As ObservableCollection(Of String)
            Get
                Return _PropertiesFilter
            End Get
        End Property

        ''' <summary>
        ''' Built lazily from DBColumnMapping, filtered by PropertiesFilter, and cached until the
        ''' filter changes. Insert pairs this text with a parameter dictionary built by the same
        ''' filter test, so the placeholders and parameters line up.
        ''' </summary>
        Private ReadOnly Property SQLInsertString() As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim strSQL As New StringBuilder
                    Dim dicFields As New Dictionary(Of String, String)
                    Dim lstFields As List(Of String)
                    Dim lstParams As List(Of String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        ' Die Property RecordNr dürfen wir nicht mit einbeziehen.
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicFields.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    ' Removal comes after filtering, so RecordNr is dropped whether or not the
                    ' filter names it. Dictionary.Remove on a missing key just returns False.
                    dicFields.Remove("RecordNr")
                    ' Keys and Values of one Dictionary enumerate in the same order, so column i
                    ' in the column list lines up with parameter i in the values list.
                    lstFields = dicFields.Values.ToList
                    lstParams = dicFields.Keys.ToList
                    ' With an empty filter this gives "insert into <table> ([KundenNr], [Name], …,
                    ' [NKZ]) values (@KundenNr, @Name, …, @NKZ)", with twenty columns: the 21
                    ' mapped entries minus RecordNr.
                    strSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
                    strSQL.Append(" ([" & String.Join("], [", lstFields) & "])")
                    strSQL.Append(" values (@" & String.Join(", @", lstParams) & ")")
                    _SQLInsertString = strSQL.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property

        ''' <summary>
        ''' Every column is read through the alias, and each result column is renamed to TableAlias
        ''' plus the property key. For the customer group: "select SKundeAnspre.[Name] as
        ''' [SKundeAnspreName], … from &lt;table&gt; as SKundeAnspre". RecordNr stays in here when
        ''' the filter allows it, unlike in the insert and update texts.
        ''' </summary>
        Private ReadOnly Property SQLSelectString() As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim strSQL As New StringBuilder
                    Dim dicFields As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicFields.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    strSQL.Append("select ")
                    For Each kvp As KeyValuePair(Of String, String) In dicFields
                        strSQL.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
                    Next
                    ' Drops the final ", " that the loop leaves after the last column.
                    strSQL.Remove(strSQL.Length - 2, 2)
                    strSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                    _SQLSelectString = strSQL.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property

        Private ReadOnly Property SQLUpdateString() As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim strSQL As New StringBuilder
                    Dim dicFields As New Dictionary(Of String, String)

                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        ' Die Property RecordNr dürfen wir zum Updaten nicht berücksichtigen.
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicFields.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    dicFields.Remove("RecordNr")
                    strSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each kvp As KeyValuePair(Of String, String) In dicFields
                        strSQL.Append("[" & kvp.Value & "]" & "=@" & kvp.Key & ", ")
                    Next
                    ' Same trimming as in the select: removes the trailing ", " after the last
                    ' assignment.
                    strSQL.Remove(strSQL.Length - 2, 2)
                    _SQLUpdateString = strSQL.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property

        ''' <summary>
        ''' Left returns at most six characters of each part, so the customer group gives "SKunde"
        ''' &amp; "Anspre" = "SKundeAnspre". The alias appears in the select text, in the where
        ''' clauses of GetByKeyCols and GetByRecordNr, and as the prefix CreateEntityFromDataReader
        ''' searches for, so all of these must agree.
        ''' </summary>
        Friend ReadOnly Property TableAlias() As String
            Get
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        ''' <summary>
        ''' Passed together with DBName to DA.GetTableName to get the table reference used by every
        ''' statement.
        ''' </summary>
        Public Shared ReadOnly Property TableName() As String
            Get
                Return "Ansprechpartner"
            End Get
        End Property

        ''' <summary>
        ''' Any add, remove, replace or clear on PropertiesFilter discards all three SQL texts. The
        ''' texts are rebuilt lazily against the new filter the next time each property is read.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

        Public Sub New(pDA As Classes.DataAccess, penuAdressgruppe As EnumAdressgruppe)
            _DA = pDA
            _Adressgruppe = penuAdressgruppe
            ' Removing before adding leaves exactly one subscription, so the handler runs only
            ' once per filter change.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

        ''' <summary>
        ''' Handed to DA.DBSelect in GetList as the row-mapping callback. The result-column names
        ''' are collected once per call. Each property is set only if its aliased column is present,
        ''' so a select narrowed by PropertiesFilter leaves the other properties at the entity's
        ''' defaults. The lookup uses List.IndexOf and so needs the exact name, TableAlias plus the
        ''' property key.
        ''' </summary>
        Friend Function CreateEntityFromDataReader(pDataReader As IDataReader) As Ansprechpartner
            Dim lstFieldNames As List(Of String) = Enumerable.Range(0, pDataReader.FieldCount).Select(Function(index) pDataReader.GetName(index)).ToList
            Dim intPos As Integer
            Dim objEntity As New Ansprechpartner
            With objEntity
                ' The address group comes from the repository, not from the row, since the group
                ' selects the database and is not a column.
                .Adressgruppe = Adressgruppe
                intPos = lstFieldNames.IndexOf(TableAlias & "RecordNr")
                If intPos >= 0 Then
                    ' RecordNr is converted with DataAccess.CInt and Geburtstag with
                    ' DataAccess.CDate; every other field goes through DataAccess.CStr.
                    .RecordNr = DataAccess.CInt(pDataReader(intPos))
                End If
                intPos = lstFieldNames.IndexOf(TableAlias & "KundenNr")
                If intPos >= 0 Then
                    .KundenNr = DataAccess.CStr(pDataReader(intPos))
                End If
                intPos = lstFieldNames.IndexOf(TableAlias & "Name")
                If intPos >= 0 Then
                    .Name = DataAccess.CStr(pDataReader(intPos))
                End If
                intPos = lstFieldNames.IndexOf(TableAlias & "Anrede")
                If intPos >= 0 Then
                    .Anrede = DataAccess.CStr(pDataReader(intPos))
                End If
                intPos = lstFieldNames.IndexOf(TableAlias & "Titel")
                If intPos >= 0 Then
                    .Titel = DataAccess.CStr(pDataReader(intPos))
                End If
                intPos = lstFieldNames.IndexOf(TableAlias & "Abteilung")
                If intPos >= 0 Then
                    .Abteilung = DataAccess.CStr(pDataReader(intPos))
                End If
                intPos = lstFieldNames.IndexOf(TableAlias & "Telefon")
                If intPos >= 0 Then
                    .Telefon = DataAccess.CStr(pDataReader(intPos))
                End If
                intPos = lstFieldNames.IndexOf(TableAlias & "Autotelefon")
                If intPos >= 0 Then
                    .Autotelefon = DataAccess.CStr(pDataReader(intPos))
                End If
                intPos = lstFieldNames.IndexOf(TableAlias & "Telefax")
                If intPos >= 0 Then
                    .Telefax = DataAccess.CStr(pDataReader(intPos))
                End If
                intPos = lstFieldNames.IndexOf(TableAlias & "Erreichbar")
                If intPos >= 0 Then
                    .Erreichbar = DataAccess.CStr(pDataReader(intPos))
                End If
                intPos = lstFieldNames.IndexOf(TableAlias & "Notizen")
                If intPos >= 0 Then
                    .Notizen = DataAccess.CStr(pDataReader(intPos))
                End If
                intPos = lstFieldNames.IndexOf(TableAlias & "eMail")
                If intPos >= 0 Then
                    .eMail = DataAccess.CStr(pDataReader(intPos))
                End If
                intPos = lstFieldNames.IndexOf(TableAlias & "Geburtstag")
                If intPos >= 0 Then
                    .Geburtstag = DataAccess.CDate(pDataReader(intPos))
                End If
                intPos = lstFieldNames.IndexOf(TableAlias & "SAPAnsprechNr")
                If intPos >= 0 Then
                    .SAPAnsprechNr = DataAccess.CStr(pDataReader(intPos))
                End If
                intPos = lstFieldNames.IndexOf(TableAlias & "Name2")
                If intPos >= 0 Then
                    .Name2 = DataAccess.CStr(pDataReader(intPos))
                End If
                intPos = lstFieldNames.IndexOf(TableAlias & "Name3")
                If intPos >= 0 Then
                    .Name3 = DataAccess.CStr(pDataReader(intPos))
                End If
                intPos = lstFieldNames.IndexOf(TableAlias & "Name4")
                If intPos >= 0 Then
                    .Name4 = DataAccess.CStr(pDataReader(intPos))
                End If
                intPos = lstFieldNames.IndexOf(TableAlias & "Straße")
                If intPos >= 0 Then
                    .Straße = DataAccess.CStr(pDataReader(intPos))
                End If
                intPos = lstFieldNames.IndexOf(TableAlias & "PLZ")
                If intPos >= 0 Then
                    .PLZ = DataAccess.CStr(pDataReader(intPos))
                End If
                intPos = lstFieldNames.IndexOf(TableAlias & "Ort")
                If intPos >= 0 Then
                    .Ort = DataAccess.CStr(pDataReader(intPos))
                End If
                intPos = lstFieldNames.IndexOf(TableAlias & "NKZ")
                If intPos >= 0 Then
                    .NKZ = DataAccess.CStr(pDataReader(intPos))
                End If
            End With
            Return objEntity
        End Function

        ''' <summary>
        ''' The dictionary keys must equal the DBColumnMapping keys, because the cached SQL texts
        ''' use those keys as @-placeholders. The filter test here is the same one used to build
        ''' those texts, so the parameter set matches the placeholder set. RecordNr is included when
        ''' allowed, and Insert and Update remove it themselves.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As Ansprechpartner) As Dictionary(Of String, Object)
            Dim lstParams As New Dictionary(Of String, Object)
            With lstParams
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then
                    .Add("RecordNr", pEntity.RecordNr)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KundenNr") Then
                    .Add("KundenNr", pEntity.KundenNr)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Name") Then
                    .Add("Name", pEntity.Name)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Anrede") Then
                    .Add("Anrede", pEntity.Anrede)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Titel") Then
                    .Add("Titel", pEntity.Titel)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Abteilung") Then
                    .Add("Abteilung", pEntity.Abteilung)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Telefon") Then
                    .Add("Telefon", pEntity.Telefon)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Autotelefon") Then
                    .Add("Autotelefon", pEntity.Autotelefon)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Telefax") Then
                    .Add("Telefax", pEntity.Telefax)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Erreichbar") Then
                    .Add("Erreichbar", pEntity.Erreichbar)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Notizen") Then
                    .Add("Notizen", pEntity.Notizen)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("eMail") Then
                    .Add("eMail", pEntity.eMail)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Geburtstag") Then
                    .Add("Geburtstag", pEntity.Geburtstag)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SAPAnsprechNr") Then
                    .Add("SAPAnsprechNr", pEntity.SAPAnsprechNr)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Name2") Then
                    .Add("Name2", pEntity.Name2)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Name3") Then
                    .Add("Name3", pEntity.Name3)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Name4") Then
                    .Add("Name4", pEntity.Name4)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Straße") Then
                    .Add("Straße", pEntity.Straße)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PLZ") Then
                    .Add("PLZ", pEntity.PLZ)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Ort") Then
                    .Add("Ort", pEntity.Ort)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("NKZ") Then
                    .Add("NKZ", pEntity.NKZ)
                End If
            End With
            Return lstParams
        End Function

        ''' <summary>
        ''' The condition names the column without an alias because the delete statement defines
        ''' none. The message is reset to empty first, so an empty message after the call signals
        ''' success; any exception is turned into the message instead of being thrown.
        ''' </summary>
        Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String
                Dim lstParams As Dictionary(Of String, Object)

                strSQL = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
                lstParams = New Dictionary(Of String, Object)
                lstParams.Add("RecordNr", pintRecordNr)
                DA.DBNonQuery(DBName, strSQL, lstParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Looks for a row whose twenty non-key columns all match the arguments and returns the
        ''' first match, or Nothing when there is none or the query fails.
        ''' </summary>
        Public Function GetByKeyCols(pstrKundenNr As String, pstrName As String, pstrAnrede As String, pstrTitel As String,
                                     pstrAbteilung As String, pstrTelefon As String, pstrAutotelefon As String, pstrTelefax As String,
                                     pstrErreichbar As String, pstrNotizen As String, pstrEMail As String, pdatGeburtstag As Date?, pstrSAPAnsprechNr As String,
                                     pstrName2 As String, pstrName3 As String, pstrName4 As String, pstrStraße As String, pstrPLZ As String, pstrOrt As String,
                                     pstrNKZ As String, ByRef prefstrErrMsg As String) As Ansprechpartner
            Dim objEntity As Ansprechpartner = Nothing
            prefstrErrMsg = ""
            Try
                Dim strKeyParams As String
                Dim lstKeyParams As Dictionary(Of String, Object)
                Dim lstEntities As List(Of Ansprechpartner)

                ' Where-Statement zum Suchen nach diesem Datensatz.
                strKeyParams = "where (" & TableAlias & ".[KundenNr] = @KundenNr" &
                             If(String.IsNullOrEmpty(pstrKundenNr), " or " & TableAlias & ".[KundenNr] is null)", ")")
                ' Each column becomes one parenthesized test, and all tests are joined with "and".
                ' A null or empty argument widens its test to also accept NULL. For example,
                ' pstrTitel = "" gives "(SKundeAnspre.[Titel] = @Titel or SKundeAnspre.[Titel] is
                ' null)", while "Dr." gives only "(SKundeAnspre.[Titel] = @Titel)".
                strKeyParams = strKeyParams & " and (" & TableAlias & ".[Name] = @Name" &
                         If(String.IsNullOrEmpty(pstrName), " or " & TableAlias & ".[Name] is null)", ")")
                strKeyParams = strKeyParams & " and (" & TableAlias & ".[Anrede] = @Anrede" &
                         If(String.IsNullOrEmpty(pstrAnrede), " or " & TableAlias & ".[Anrede] is null)", ")")
                strKeyParams = strKeyParams & " and (" & TableAlias & ".[Titel] = @Titel" &
                         If(String.IsNullOrEmpty(pstrTitel), " or " & TableAlias & ".[Titel] is null)", ")")
                strKeyParams = strKeyParams & " and (" & TableAlias & ".[Abteilung] = @Abteilung" &
                       If(String.IsNullOrEmpty(pstrAbteilung), " or " & TableAlias & ".[Abteilung] is null)", ")")
                strKeyParams = strKeyParams & " and (" & TableAlias & ".[Telefon] = @Telefon" &
                     If(String.IsNullOrEmpty(pstrTelefon), " or " & TableAlias & ".[Telefon] is null)", ")")
                strKeyParams = strKeyParams & " and (" & TableAlias & ".[Autotelefon] = @Autotelefon" &
                       If(String.IsNullOrEmpty(pstrAutotelefon), " or " & TableAlias & ".[Autotelefon] is null)", ")")
                strKeyParams = strKeyParams & " and (" & TableAlias & ".[Telefax] = @Telefax" &
                     If(String.IsNullOrEmpty(pstrTelefax), " or " & TableAlias & ".[Telefax] is null)", ")")
                strKeyParams = strKeyParams & " and (" & TableAlias & ".[Erreichbar] = @Erreichbar" &
                     If(String.IsNullOrEmpty(pstrErreichbar), " or " & TableAlias & ".[Erreichbar] is null)", ")")
                strKeyParams = strKeyParams & " and (" & TableAlias & ".[Notizen] = @Notizen" &
                       If(String.IsNullOrEmpty(pstrNotizen), " or " & TableAlias & ".[Notizen] is null)", ")")
                strKeyParams = strKeyParams & " and (" & TableAlias & ".[eMail] = @eMail" &
                   If(String.IsNullOrEmpty(pstrEMail), " or " & TableAlias & ".[eMail] is null)", ")")
                ' The nullable date is checked with IsNothing, so only a missing date widens the
                ' test; there is no empty-string case for this column.
                strKeyParams = strKeyParams & " and (" & TableAlias & ".[Geburtstag] = @Geburtstag" &
                       If(IsNothing(pdatGeburtstag), " or " & TableAlias & ".[Geburtstag] is null)", ")")
                strKeyParams = strKeyParams & " and (" & TableAlias & ".[SAPAnsprechNr] = @SAPAnsprechNr" &
                       If(String.IsNullOrEmpty(pstrSAPAnsprechNr), " or " & TableAlias & ".[SAPAnsprechNr] is null)", ")")
                strKeyParams = strKeyParams & " and (" & TableAlias & ".[Name2] = @Name2" &
                      If(String.IsNullOrEmpty(pstrName2), " or " & TableAlias & ".[Name2] is null)", ")")
                strKeyParams = strKeyParams & " and (" & TableAlias & ".[Name3] = @Name3" &
                      If(String.IsNullOrEmpty(pstrName3), " or " & TableAlias & ".[Name3] is null)", ")")
                strKeyParams = strKeyParams & " and (" & TableAlias & ".[Name4] = @Name4" &
                      If(String.IsNullOrEmpty(pstrName4), " or " & TableAlias & ".[Name4] is null)", ")")
                strKeyParams = strKeyParams & " and (" & TableAlias & ".[Straße] = @Straße" &
                      If(String.IsNullOrEmpty(pstrStraße), " or " & TableAlias & ".[Straße] is null)", ")")
                strKeyParams = strKeyParams & " and (" & TableAlias & ".[PLZ] = @PLZ" &
                      If(String.IsNullOrEmpty(pstrPLZ), " or " & TableAlias & ".[PLZ] is null)", ")")
                strKeyParams = strKeyParams & " and (" & TableAlias & ".[Ort] = @Ort" &
                      If(String.IsNullOrEmpty(pstrOrt), " or " & TableAlias & ".[Ort] is null)", ")")
                strKeyParams = strKeyParams & " and (" & TableAlias & ".[NKZ] = @NKZ" &
                      If(String.IsNullOrEmpty(pstrNKZ), " or " & TableAlias & ".[NKZ] is null)", ")")
                ' Every argument is added, null ones included, because each clause refers to its
                ' placeholder whether or not the "is null" branch was added.
                lstKeyParams = New Dictionary(Of String, Object)
                lstKeyParams.Add("KundenNr", pstrKundenNr)
                lstKeyParams.Add("Name", pstrName)
                lstKeyParams.Add("Anrede", pstrAnrede)
                lstKeyParams.Add("Titel", pstrTitel)
                lstKeyParams.Add("Abteilung", pstrAbteilung)
                lstKeyParams.Add("Telefon", pstrTelefon)
                lstKeyParams.Add("Autotelefon", pstrAutotelefon)
                lstKeyParams.Add("Telefax", pstrTelefax)
                lstKeyParams.Add("Erreichbar", pstrErreichbar)
                lstKeyParams.Add("Notizen", pstrNotizen)
                lstKeyParams.Add("eMail", pstrEMail)
                lstKeyParams.Add("Geburtstag", pdatGeburtstag)
                lstKeyParams.Add("SAPAnsprechNr", pstrSAPAnsprechNr)
                lstKeyParams.Add("Name2", pstrName2)
                lstKeyParams.Add("Name3", pstrName3)
                lstKeyParams.Add("Name4", pstrName4)
                lstKeyParams.Add("Straße", pstrStraße)
                lstKeyParams.Add("PLZ", pstrPLZ)
                lstKeyParams.Add("Ort", pstrOrt)
                lstKeyParams.Add("NKZ", pstrNKZ)

                ' GetList catches its own exceptions and returns an empty list with the message
                ' set. A failed query therefore leaves objEntity as Nothing, and the error reaches
                ' the caller through the same ByRef string.
                lstEntities = GetList(strKeyParams, lstKeyParams, prefstrErrMsg)
                ' When several rows match, only the first is kept, in whatever order the database
                ' returns them, since no ordering is requested.
                If lstEntities.Count > 0 Then
                    objEntity = lstEntities(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return objEntity
        End Function

        ''' <summary>
        ''' Wraps GetList with an alias-qualified RecordNr condition and returns the first row
        ''' found, or Nothing when none matches or an error message was set.
        ''' </summary>
        Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Ansprechpartner
            Dim objEntity As Ansprechpartner = Nothing
            prefstrErrMsg = ""
            Try
                Dim strKeyParams As String
                Dim lstKeyParams As Dictionary(Of String, Object)
                Dim lstEntities As List(Of Ansprechpartner)

                ' Where-Statement zum Suchen nach diesem Datensatz.
                strKeyParams = "where " & TableAlias & ".[RecordNr] = @RecordNr"
                lstKeyParams = New Dictionary(Of String, Object)
                lstKeyParams.Add("RecordNr", pintRecordNr)

                lstEntities = GetList(strKeyParams, lstKeyParams, prefstrErrMsg)
                If lstEntities.Count > 0 Then
                    objEntity = lstEntities(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return objEntity
        End Function

        ''' <summary>
        ''' pstrAddSQL is appended after the cached select and one space. Callers must therefore
        ''' write their conditions against TableAlias, which only the select defines. If anything
        ''' throws, lstEntities is still the empty list created at the start, so callers always get
        ''' a list back.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Ansprechpartner)
            Dim lstEntities As New List(Of Ansprechpartner)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String
                strSQL = SQLSelectString & " " & pstrAddSQL
                ' OfType keeps only the Ansprechpartner items from whatever DBSelect returns,
                ' giving a typed list.
                lstEntities = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of Ansprechpartner)().ToList()
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return lstEntities
        End Function

        ''' <summary>
        ''' Passes no condition and no parameters, so this returns all rows of the table in this
        ''' address group's database.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Ansprechpartner)
            Return GetList("", Nothing, prefstrErrMsg)
        End Function

        Public Sub Insert(pEntity As Ansprechpartner, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String
                Dim dicParams As Dictionary(Of String, Object)
                strSQL = SQLInsertString
                dicParams = CreateParamsDictFromEntity(pEntity)
                dicParams.Remove("RecordNr")
                DA.DBNonQuery(DBName, strSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        Public Sub Update(pEntity As Ansprechpartner, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String
                Dim lstParams As Dictionary(Of String, Object)
                Dim lstKeyParams As Dictionary(Of String, Object)

                strSQL = SQLUpdateString
                strSQL = strSQL & " where [RecordNr] = @RecordNr"
                lstParams = CreateParamsDictFromEntity(pEntity)
                ' RecordNr is removed here and added back below, so it ends up exactly once,
                ' whether or not the filter included it.
                lstParams.Remove("RecordNr")
                lstKeyParams = New Dictionary(Of String, Object)
                ' Copies the filtered field parameters into a fresh dictionary, so that RecordNr
                ' can be added afterwards as the last key.
                lstParams.ToList.ForEach(Sub(kvp) lstKeyParams.Add(kvp.Key, kvp.Value))
                lstKeyParams.Add("RecordNr", pEntity.RecordNr)
                DA.DBNonQuery(DBName, strSQL, lstKeyParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

    End Class
End Namespace
