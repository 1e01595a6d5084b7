' Maps contact-person rows (Ansprechpartner) of one address group to entities and back, building
' its select, insert and update SQL from a shared property-to-column map. The address group given
' to the constructor picks the database name through DBName, which together with TableName also
' yields the table alias that prefixes every selected column. An optional PropertiesFilter narrows
' which columns the generated SQL and the parameter dictionaries contain. The three SQL strings
' are cached per instance and cleared whenever that filter changes. Reads pass through the private
' GetList into DataAccess.DBSelect with CreateEntityFromDataReader as the row callback, writes go
' through DBNonQuery, and each public data method reports failure through a ByRef message string
' instead of throwing.
Option Explicit On
Option Strict On

Imports System.Text
Imports Common.Classes
Imports Common.Data.Entities

Namespace Common.Data.Repositories
Public Class AnsprechpartnerRepository
    ''' <summary>
    ''' Shared map built on first use; the key is the entity property and parameter name, the value
    ''' is the database column. The pairs are identical here, but the SQL builders take parameter
    ''' names and result aliases from the key and column names from the value, so a column rename
    ''' only needs the value changed.
    ''' </summary>
    Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
    ''' <summary>
    ''' Set once in the constructor; it decides DBName, and through it TableAlias, and is copied
    ''' onto every entity read.
    ''' </summary>
    Private _Adressgruppe As EnumAdressgruppe
    Private _DA As DataAccess
    ''' <summary>
    ''' Empty means every mapped column takes part; otherwise only the listed keys do, in the SQL
    ''' builders and in CreateParamsDictFromEntity alike.
    ''' </summary>
    Private _PropertiesFilter As New ObjectModel.ObservableCollection(Of String)
    ''' <summary>
    ''' The three cached statements; an empty value means the getter rebuilds the statement on its
    ''' next access.
    ''' </summary>
    Private _SQLInsertString As String = ""
    Private _SQLSelectString As String = ""
    Private _SQLUpdateString As String = ""

    Private ReadOnly Property Adressgruppe As EnumAdressgruppe
        Get
            Return _Adressgruppe
        End Get
    End Property

    Private ReadOnly Property DA As DataAccess
        Get
            Return _DA
        End Get
    End Property

    Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
        Get
            ' Filled once and then reused by every instance, because the field is Shared.
            If IsNothing(_DBColumnMapping) Then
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

    Public ReadOnly Property DBName As String
        Get
            ' Each known address group maps to its own database name; any other enum value falls
            ' through to the empty string below.
            Select Case Adressgruppe
                Case EnumAdressgruppe.Kunde
                    Return "SKunde"
                Case EnumAdressgruppe.Interessent
                    Return "SInter"
                Case EnumAdressgruppe.Lieferant
                    Return "SLiefe"
                Case EnumAdressgruppe.Architekt
                    Return "SArchi"
                Case EnumAdressgruppe.Sonstige
                    Return "SAdres"
            End Select
            Return ""
        End Get
    End Property

    Public ReadOnly Property PropertiesFilter As ObjectModel.ObservableCollection(Of String)
        Get
            Return _PropertiesFilter
        End Get
    End Property

    Private ReadOnly Property SQLInsertString As String
        Get
            ' Built once from the filtered column map and reused until a PropertiesFilter change
            ' clears the cache.
            If String.IsNullOrEmpty(_SQLInsertString) Then
                Dim objStringBuilder As New StringBuilder
                Dim objDBColumnMapping As New Dictionary(Of String, String)
                For Each kvpColumnMapping As KeyValuePair(Of String, String) In DBColumnMapping
                    ' Same filter test as in the other builders and in CreateParamsDictFromEntity,
                    ' so every placeholder in the statement has a matching parameter key.
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvpColumnMapping.Key) Then
                        objDBColumnMapping.Add(kvpColumnMapping.Key, kvpColumnMapping.Value)
                    End If
                Next
                '   RecordNr: ist IDENTITY-Spalte
                objDBColumnMapping.Remove("RecordNr")
                ' Keys and Values of the same Dictionary enumerate in matching order, so the i-th
                ' column pairs with the i-th parameter; with filter {"Name", "Ort"} the result is
                ' "insert into <table> ([Name], [Ort]) values (@Name, @Ort)".
                Dim lstDBColumnNames As List(Of String) = Enumerable.ToList(objDBColumnMapping.Values)
                Dim lstParamNames As List(Of String) = Enumerable.ToList(objDBColumnMapping.Keys)
                ' DA.GetTableName turns the database name and the base table name into the table
                ' reference used in the statement.
                objStringBuilder.Append("insert into " & DA.GetTableName(DBName, TableName))
                objStringBuilder.Append(" (" & "[" & String.Join("], [", lstDBColumnNames) & "]" & ")")
                objStringBuilder.Append(" values (" & "@" & String.Join(", @", lstParamNames) & ")")
                _SQLInsertString = objStringBuilder.ToString
            End If
            Return _SQLInsertString
        End Get
    End Property

    Private ReadOnly Property SQLSelectString As String
        Get
            ' Unlike insert and update, the select keeps RecordNr when the filter allows it, so
            ' entities read back carry their key.
            If String.IsNullOrEmpty(_SQLSelectString) Then
                Dim objStringBuilder As New StringBuilder
                Dim objDBColumnMapping As New Dictionary(Of String, String)
                For Each kvpColumnMapping As KeyValuePair(Of String, String) In DBColumnMapping
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvpColumnMapping.Key) Then
                        objDBColumnMapping.Add(kvpColumnMapping.Key, kvpColumnMapping.Value)
                    End If
                Next
                objStringBuilder.Append("select ")
                For Each kvpColumnMapping As KeyValuePair(Of String, String) In objDBColumnMapping
                    ' Each column is selected under an alias prefixed with TableAlias; for group
                    ' Kunde the Name entry yields "SKundeAnspre.[Name] as [SKundeAnspreName], ".
                    objStringBuilder.Append(TableAlias & "." & "[" & kvpColumnMapping.Value & "]" & " as " & "[" & TableAlias & kvpColumnMapping.Key & "]" & ", ")
                Next
                ' Strips the trailing ", " left by the last column appended.
                objStringBuilder.Remove(objStringBuilder.Length - 2, 2)
                ' The table gets TableAlias as its alias, so filter text passed into GetList must
                ' qualify columns with that alias.
                objStringBuilder.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                _SQLSelectString = objStringBuilder.ToString
            End If
            Return _SQLSelectString
        End Get
    End Property

    Private ReadOnly Property SQLUpdateString As String
        Get
            ' The update statement is cached without a WHERE clause; Update appends the RecordNr
            ' condition to a local copy each time.
            If String.IsNullOrEmpty(_SQLUpdateString) Then
                Dim objStringBuilder As New StringBuilder
                Dim objDBColumnMapping As New Dictionary(Of String, String)
                For Each kvpColumnMapping As KeyValuePair(Of String, String) In DBColumnMapping
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvpColumnMapping.Key) Then
                        objDBColumnMapping.Add(kvpColumnMapping.Key, kvpColumnMapping.Value)
                    End If
                Next
                '   RecordNr: ist IDENTITY-Spalte
                objDBColumnMapping.Remove("RecordNr")
                objStringBuilder.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                For Each kvpColumnMapping As KeyValuePair(Of String, String) In objDBColumnMapping
                    objStringBuilder.Append("[" & kvpColumnMapping.Value & "]" & "=@" & kvpColumnMapping.Key & ", ")
                Next
                ' Removes the trailing ", " after the last assignment.
                objStringBuilder.Remove(objStringBuilder.Length - 2, 2)
                _SQLUpdateString = objStringBuilder.ToString
            End If
            Return _SQLUpdateString
        End Get
    End Property

    Friend ReadOnly Property TableAlias As String
        Get
            ' Left returns the whole string when it is shorter than six characters; for
            ' Interessent this gives "SInter" & "Anspre" = "SInterAnspre", used both as the table
            ' alias and as the prefix of every result column.
            Return Left(DBName, 6) & Left(TableName, 6)
        End Get
    End Property

    '   [QUERY] Klassenvariable
    '       Basis-DB-Tabellenname für alle AdressAnsprechpartner-Definierungen
    Public Shared ReadOnly Property TableName As String
        Get
            Return "Ansprechpartner"
        End Get
    End Property

    Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        ' Any change to the filter (add, remove, replace, move, clear) empties all three caches,
        ' so the next access rebuilds the statements with the new column set.
        _SQLInsertString = String.Empty
        _SQLSelectString = String.Empty
        _SQLUpdateString = String.Empty
    End Sub

    Public Sub New(ByVal pDA As DataAccess, ByVal penuAdressgruppe As EnumAdressgruppe)
        _DA = pDA
        _Adressgruppe = penuAdressgruppe
        ' Removing before adding leaves the handler attached exactly once.
        RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
    End Sub

    Friend Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As Entities.Ansprechpartner
        ' Collects the result column names by ordinal; the dummy array only supplies FieldCount
        ' indexes for the indexed Select overload.
        Dim lstColNames As List(Of String) = Enumerable.ToList(Enumerable.Select(New Integer(pDataReader.FieldCount - 1) {}, Function(zero, index) pDataReader.GetName(index)))
        Dim objEntity As New Entities.Ansprechpartner
        With objEntity
            .Adressgruppe = Adressgruppe
            Dim intIndex As Integer
            ' Lookup uses the exact aliased name built by SQLSelectString; when a column is
            ' absent, for example excluded by PropertiesFilter, IndexOf returns -1 and the
            ' property keeps its default value.
            intIndex = lstColNames.IndexOf(TableAlias & "RecordNr")
            If intIndex >= 0 Then .RecordNr = DataAccess.CInt(pDataReader(intIndex))
            intIndex = lstColNames.IndexOf(TableAlias & "KundenNr")
            If intIndex >= 0 Then .KundenNr = DataAccess.CStr(pDataReader(intIndex))
            intIndex = lstColNames.IndexOf(TableAlias & "Name")
            If intIndex >= 0 Then .Name = DataAccess.CStr(pDataReader(intIndex))
            intIndex = lstColNames.IndexOf(TableAlias & "Anrede")
            If intIndex >= 0 Then .Anrede = DataAccess.CStr(pDataReader(intIndex))
            intIndex = lstColNames.IndexOf(TableAlias & "Titel")
            If intIndex >= 0 Then .Titel = DataAccess.CStr(pDataReader(intIndex))
            intIndex = lstColNames.IndexOf(TableAlias & "Abteilung")
            If intIndex >= 0 Then .Abteilung = DataAccess.CStr(pDataReader(intIndex))
            intIndex = lstColNames.IndexOf(TableAlias & "Telefon")
            If intIndex >= 0 Then .Telefon = DataAccess.CStr(pDataReader(intIndex))
            intIndex = lstColNames.IndexOf(TableAlias & "Autotelefon")
            If intIndex >= 0 Then .Autotelefon = DataAccess.CStr(pDataReader(intIndex))
            intIndex = lstColNames.IndexOf(TableAlias & "Telefax")
            If intIndex >= 0 Then .Telefax = DataAccess.CStr(pDataReader(intIndex))
            intIndex = lstColNames.IndexOf(TableAlias & "Erreichbar")
            If intIndex >= 0 Then .Erreichbar = DataAccess.CStr(pDataReader(intIndex))
            intIndex = lstColNames.IndexOf(TableAlias & "Notizen")
            If intIndex >= 0 Then .Notizen = DataAccess.CStr(pDataReader(intIndex))
            intIndex = lstColNames.IndexOf(TableAlias & "eMail")
            If intIndex >= 0 Then .eMail = DataAccess.CStr(pDataReader(intIndex))
            intIndex = lstColNames.IndexOf(TableAlias & "Geburtstag")
            ' Geburtstag is the one date column and goes through DataAccess.CDate; RecordNr uses
            ' CInt and all the others use CStr.
            If intIndex >= 0 Then .Geburtstag = DataAccess.CDate(pDataReader(intIndex))
            intIndex = lstColNames.IndexOf(TableAlias & "SAPAnsprechNr")
            If intIndex >= 0 Then .SAPAnsprechNr = DataAccess.CStr(pDataReader(intIndex))
            intIndex = lstColNames.IndexOf(TableAlias & "Name2")
            If intIndex >= 0 Then .Name2 = DataAccess.CStr(pDataReader(intIndex))
            intIndex = lstColNames.IndexOf(TableAlias & "Name3")
            If intIndex >= 0 Then .Name3 = DataAccess.CStr(pDataReader(intIndex))
            intIndex = lstColNames.IndexOf(TableAlias & "Name4")
            If intIndex >= 0 Then .Name4 = DataAccess.CStr(pDataReader(intIndex))
            intIndex = lstColNames.IndexOf(TableAlias & "Straße")
            If intIndex >= 0 Then .Straße = DataAccess.CStr(pDataReader(intIndex))
            intIndex = lstColNames.IndexOf(TableAlias & "PLZ")
            If intIndex >= 0 Then .PLZ = DataAccess.CStr(pDataReader(intIndex))
            intIndex = lstColNames.IndexOf(TableAlias & "Ort")
            If intIndex >= 0 Then .Ort = DataAccess.CStr(pDataReader(intIndex))
            intIndex = lstColNames.IndexOf(TableAlias & "NKZ")
            If intIndex >= 0 Then .NKZ = DataAccess.CStr(pDataReader(intIndex))
        End With
        Return objEntity
    End Function

    Private Function CreateParamsDictFromEntity(pEntity As Entities.Ansprechpartner) As Dictionary(Of String, Object)
        Dim objParams As New Dictionary(Of String, Object)
        With objParams
            ' RecordNr is added like any other property when the filter allows it; Insert and
            ' Update remove it afterwards, each for its own reason.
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
        Return objParams
    End Function

    Public Sub Delete(ByVal pintRecordNr As Integer, ByRef prefstrErrMsg As String)
        ' The message is reset at entry and replaced by the ErrorHelper text only when an
        ' exception is caught.
        prefstrErrMsg = ""
        Try
            Dim strSQL As String
            ' Delete ignores PropertiesFilter and TableAlias; the plain column name works because
            ' this statement gives the table no alias.
            strSQL = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
            Dim objParams As New Dictionary(Of String, Object)
            objParams.Add("RecordNr", pintRecordNr)
            DA.DBNonQuery(DBName, strSQL, objParams)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    Public Function GetByKeyCols(pstrKundenNr As String, pstrName As String, pstrAnrede As String, pstrTitel As String, pstrAbteilung As String, pstrTelefon As String, pstrAutotelefon As String, pstrTelefax As String, pstrErreichbar As String, pstrNotizen As String, pstrEMail As String, pdatGeburtstag As Date?, pstrSAPAnsprechNr As String, pstrName2 As String, pstrName3 As String, pstrName4 As String, pstrStraße As String, pstrPLZ As String, pstrOrt As String, pstrNKZ As String, ByRef prefstrErrMsg As String) As Entities.Ansprechpartner
        Dim objEntity As Entities.Ansprechpartner = Nothing
        prefstrErrMsg = ""
        Try
            Dim strFilterSQL As String
            '   KundenNr, Name, Anrede, Titel, Abteilung, Telefon, Autotelefon, Telefax, Erreichbar, Notizen, eMail, Geburtstag, SAPAnsprechNr, Name2, Name3, Name4, Straße, PLZ, Ort, NKZ
            strFilterSQL = "where (" & TableAlias & ".[KundenNr] = @KundenNr" & If(String.IsNullOrEmpty(pstrKundenNr), " or " & TableAlias & ".[KundenNr] is null)", ")")
            strFilterSQL &= " and (" & TableAlias & ".[Name] = @Name" & If(String.IsNullOrEmpty(pstrName), " or " & TableAlias & ".[Name] is null)", ")")
            strFilterSQL &= " and (" & TableAlias & ".[Anrede] = @Anrede" & If(String.IsNullOrEmpty(pstrAnrede), " or " & TableAlias & ".[Anrede] is null)", ")")
            strFilterSQL &= " and (" & TableAlias & ".[Titel] = @Titel" & If(String.IsNullOrEmpty(pstrTitel), " or " & TableAlias & ".[Titel] is null)", ")")
            strFilterSQL &= " and (" & TableAlias & ".[Abteilung] = @Abteilung" & If(String.IsNullOrEmpty(pstrAbteilung), " or " & TableAlias & ".[Abteilung] is null)", ")")
            strFilterSQL &= " and (" & TableAlias & ".[Telefon] = @Telefon" & If(String.IsNullOrEmpty(pstrTelefon), " or " & TableAlias & ".[Telefon] is null)", ")")
            strFilterSQL &= " and (" & TableAlias & ".[Autotelefon] = @Autotelefon" & If(String.IsNullOrEmpty(pstrAutotelefon), " or " & TableAlias & ".[Autotelefon] is null)", ")")
            strFilterSQL &= " and (" & TableAlias & ".[Telefax] = @Telefax" & If(String.IsNullOrEmpty(pstrTelefax), " or " & TableAlias & ".[Telefax] is null)", ")")
            strFilterSQL &= " and (" & TableAlias & ".[Erreichbar] = @Erreichbar" & If(String.IsNullOrEmpty(pstrErreichbar), " or " & TableAlias & ".[Erreichbar] is null)", ")")
            strFilterSQL &= " and (" & TableAlias & ".[Notizen] = @Notizen" & If(String.IsNullOrEmpty(pstrNotizen), " or " & TableAlias & ".[Notizen] is null)", ")")
            strFilterSQL &= " and (" & TableAlias & ".[eMail] = @eMail" & If(String.IsNullOrEmpty(pstrEMail), " or " & TableAlias & ".[eMail] is null)", ")")
            ' pdatGeburtstag is a Nullable Date, so IsNothing is true exactly when it has no
            ' value.
            strFilterSQL &= " and (" & TableAlias & ".[Geburtstag] = @Geburtstag" & If(IsNothing(pdatGeburtstag), " or " & TableAlias & ".[Geburtstag] is null)", ")")
            strFilterSQL &= " and (" & TableAlias & ".[SAPAnsprechNr] = @SAPAnsprechNr" & If(String.IsNullOrEmpty(pstrSAPAnsprechNr), " or " & TableAlias & ".[SAPAnsprechNr] is null)", ")")
            strFilterSQL &= " and (" & TableAlias & ".[Name2] = @Name2" & If(String.IsNullOrEmpty(pstrName2), " or " & TableAlias & ".[Name2] is null)", ")")
            strFilterSQL &= " and (" & TableAlias & ".[Name3] = @Name3" & If(String.IsNullOrEmpty(pstrName3), " or " & TableAlias & ".[Name3] is null)", ")")
            strFilterSQL &= " and (" & TableAlias & ".[Name4] = @Name4" & If(String.IsNullOrEmpty(pstrName4), " or " & TableAlias & ".[Name4] is null)", ")")
            strFilterSQL &= " and (" & TableAlias & ".[Straße] = @Straße" & If(String.IsNullOrEmpty(pstrStraße), " or " & TableAlias & ".[Straße] is null)", ")")
            strFilterSQL &= " and (" & TableAlias & ".[PLZ] = @PLZ" & If(String.IsNullOrEmpty(pstrPLZ), " or " & TableAlias & ".[PLZ] is null)", ")")
            strFilterSQL &= " and (" & TableAlias & ".[Ort] = @Ort" & If(String.IsNullOrEmpty(pstrOrt), " or " & TableAlias & ".[Ort] is null)", ")")
            strFilterSQL &= " and (" & TableAlias & ".[NKZ] = @NKZ" & If(String.IsNullOrEmpty(pstrNKZ), " or " & TableAlias & ".[NKZ] is null)", ")")

            ' All twenty parameters are always supplied because the WHERE clause references every
            ' one of them, whatever PropertiesFilter says; only the selected columns follow the
            ' filter.
            Dim objParams As New Dictionary(Of String, Object)
            objParams.Add("KundenNr", pstrKundenNr)
            objParams.Add("Name", pstrName)
            objParams.Add("Anrede", pstrAnrede)
            objParams.Add("Titel", pstrTitel)
            objParams.Add("Abteilung", pstrAbteilung)
            objParams.Add("Telefon", pstrTelefon)
            objParams.Add("Autotelefon", pstrAutotelefon)
            objParams.Add("Telefax", pstrTelefax)
            objParams.Add("Erreichbar", pstrErreichbar)
            objParams.Add("Notizen", pstrNotizen)
            objParams.Add("eMail", pstrEMail)
            objParams.Add("Geburtstag", pdatGeburtstag)
            objParams.Add("SAPAnsprechNr", pstrSAPAnsprechNr)
            objParams.Add("Name2", pstrName2)
            objParams.Add("Name3", pstrName3)
            objParams.Add("Name4", pstrName4)
            objParams.Add("Straße", pstrStraße)
            objParams.Add("PLZ", pstrPLZ)
            objParams.Add("Ort", pstrOrt)
            objParams.Add("NKZ", pstrNKZ)
            ' GetList catches its own errors, writes them into prefstrErrMsg and returns an empty
            ' list, so a failure ends with Nothing plus a message. When several rows match, only
            ' the first is returned, and the query has no ORDER BY.
            Dim lstEntities As List(Of Entities.Ansprechpartner) = GetList(strFilterSQL, objParams, prefstrErrMsg)
            If lstEntities.Count > 0 Then objEntity = lstEntities(0)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
        Return objEntity
    End Function

    Public Function GetByRecordNr(ByVal pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Entities.Ansprechpartner
        Dim objEntity As Entities.Ansprechpartner = Nothing
        prefstrErrMsg = ""
        Try
            Dim strFilterSQL As String
            ' The column is qualified with TableAlias because the select names the table by that
            ' alias.
            strFilterSQL = "where " & TableAlias & ".[RecordNr] = @RecordNr"
            Dim objParams As New Dictionary(Of String, Object)
            objParams.Add("RecordNr", pintRecordNr)
            Dim lstEntities As List(Of Entities.Ansprechpartner) = GetList(strFilterSQL, objParams, prefstrErrMsg)
            If lstEntities.Count > 0 Then objEntity = lstEntities(0)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
        Return objEntity
    End Function

    Private Function GetList(ByVal pstrAddSQL As String, ByVal pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Entities.Ansprechpartner)
        Dim lstEntities As New List(Of Entities.Ansprechpartner)
        Dim strSQL As String
        prefstrErrMsg = ""
        Try
            ' pstrAddSQL is appended after the FROM clause, so it must be a complete clause such
            ' as "where ..." that uses TableAlias-qualified columns; an empty string selects every
            ' row.
            strSQL = SQLSelectString & " " & pstrAddSQL
            ' DBSelect calls CreateEntityFromDataReader for each row; OfType keeps only the
            ' Ansprechpartner items and drops any null results.
            lstEntities = Enumerable.ToList(Enumerable.OfType(Of Entities.Ansprechpartner)(DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader)))
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
        Return lstEntities
    End Function

    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.Ansprechpartner)
        ' No filter text and no parameters, so every row of this group's table is returned,
        ' limited to the columns allowed by PropertiesFilter.
        Dim lstEntities As List(Of Entities.Ansprechpartner) = GetList("", Nothing, prefstrErrMsg)
        Return lstEntities
    End Function

    Public Sub Insert(pEntity As Entities.Ansprechpartner, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim strSQL As String
            ' The cached insert has no RecordNr placeholder, so the matching parameter is removed
            ' from the dictionary below.
            strSQL = SQLInsertString
            Dim objParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            '   RecordNr: ist IDENTITY-Spalte
            objParams.Remove("RecordNr")
            DA.DBNonQuery(DBName, strSQL, objParams)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    Public Sub Update(pEntity As Entities.Ansprechpartner, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim strSQL As String
            strSQL = SQLUpdateString
            ' The WHERE clause is appended to a local string only, so the cached SQLUpdateString
            ' stays without a condition.
            strSQL &= " where [RecordNr] = @RecordNr"
            Dim objParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            '   RecordNr: wird für die WHERE-condition gebraucht
            objParams.Remove("RecordNr")
            Dim objParamsInklWhere As New Dictionary(Of String, Object)
            ' Copies the remaining SET parameters into a new dictionary before the WHERE parameter
            ' is added at the end.
            Enumerable.ToList(Of KeyValuePair(Of String, Object))(objParams).ForEach(Sub(kvp) objParamsInklWhere.Add(kvp.Key, kvp.Value))
            objParamsInklWhere.Add("RecordNr", pEntity.RecordNr)
            DA.DBNonQuery(DBName, strSQL, objParamsInklWhere)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub
End Class
End Namespace
