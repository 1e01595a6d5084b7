' Reads and writes address records for one address group through a DataAccess object; the group
' picks the database, and the table is always Adressen. The select, insert and update SQL texts
' are built from the shared property-to-column map, narrowed by PropertiesFilter, and cached until
' that filter changes. Select columns carry TableAlias-prefixed names so that
' CreateEntityFromDataReader can find them again. The query and write methods catch exceptions and
' report them through a ByRef error text, which callers check after each step. Insert can create a
' customer number from the leading letter(s) of Name1 and then reads the new RecordNr back by that
' number.
Imports Common.Classes
Imports Common.Data.Configurations
Imports Common.Data.Entities

Namespace Common.Data.Repositories

    Public Class AdresseRepository

#Region " Member"

        ''' <summary>
        ''' Holds the configuration read by NaechsteKundenNr for its start value and by the
        ''' numbering methods for FesterNummernkreis; it is created with the repository and never
        ''' replaced.
        ''' </summary>
        Private _AdresseConfig As New AdresseConfig
        ''' <summary>
        ''' Fixed at construction; it selects the database returned by DBName and is copied into
        ''' every entity that is read.
        ''' </summary>
        Private _Adressgruppe As Entities.EnumAdressgruppe
        Private _DA As DataAccess
        ''' <summary>
        ''' An empty collection means all mapped columns are used; any entries restrict the
        ''' generated SQL and the parameter set to those property names. Each change clears the
        ''' cached SQL texts through Evt_PropertiesFilter_CollectionChanged.
        ''' </summary>
        Private _PropertiesFilter As New ObjectModel.ObservableCollection(Of String)

        ''' <summary>
        ''' Cached SQL texts; an empty string means the text must be built again on the next read.
        ''' </summary>
        Private _SQLInsertString As String = ""
        Private _SQLSelectString As String = ""
        Private _SQLUpdateString As String = ""
        ''' <summary>
        ''' Shared by all instances and filled lazily on the first read of DBColumnMapping.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

#End Region ' Member

#Region " Properties"

        Public ReadOnly Property AdresseConfig As AdresseConfig
            Get
                Return _AdresseConfig
            End Get
        End Property

        Private ReadOnly Property Adressgruppe As Entities.EnumAdressgruppe
            Get
                Return _Adressgruppe
            End Get
        End Property

        Private ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

        ''' <summary>
        ''' Maps entity property names (keys) to database column names (values). Every pair here is
        ''' identical, so parameter names and column names match. The SQL builders enumerate this
        ''' dictionary, so its entries set the column order in the generated statements.
        ''' </summary>
        Public Shared Overloads ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String)
                    With _DBColumnMapping
                        .Add("RecordNr", "RecordNr")
                        .Add("KundenNr", "KundenNr")
                        .Add("AdressAnrede", "AdressAnrede")
                        .Add("BriefAnsprech", "BriefAnsprech")
                        .Add("Name1", "Name1")
                        .Add("Name2", "Name2")
                        .Add("Name3", "Name3")
                        .Add("Name4", "Name4")
                        .Add("Straße", "Straße")
                        .Add("Postfach", "Postfach")
                        .Add("NKZ", "NKZ")
                        .Add("PLZ1", "PLZ1")
                        .Add("Ort", "Ort")
                        .Add("PLZ2", "PLZ2")
                        .Add("Telefon1", "Telefon1")
                        .Add("Telefon2", "Telefon2")
                        .Add("Telefax", "Telefax")
                        .Add("Branche", "Branche")
                        .Add("Notizen", "Notizen")
                        .Add("AnzahlBaustellen", "AnzahlBaustellen")
                        .Add("AngelegtWann", "AngelegtWann")
                        .Add("GeändertWann", "GeändertWann")
                        .Add("AngelegtWer", "AngelegtWer")
                        .Add("GeändertWer", "GeändertWer")
                        .Add("EigenKundenNr", "EigenKundenNr")
                        .Add("DatanormKZ", "DatanormKZ")
                        .Add("eMail", "eMail")
                        .Add("Homepage", "Homepage")
                        .Add("SAPKundenNr", "SAPKundenNr")
                        .Add("UStID", "UStID")
                        .Add("Stadtteil", "Stadtteil")
                        .Add("Mobil1", "Mobil1")
                        .Add("Mobil2", "Mobil2")
                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property

        ''' <summary>
        ''' Maps the address group to the database name passed to DA. A group not listed here yields
        ''' an empty string, which also shortens TableAlias to "Adress".
        ''' </summary>
        Public ReadOnly Property DBName() As String
            Get
                Select Case Adressgruppe
                    Case Common.Data.Entities.EnumAdressgruppe.Kunde
                        Return "SKunde"
                    Case Common.Data.Entities.EnumAdressgruppe.Interessent
                        Return "SInter"
                    Case Common.Data.Entities.EnumAdressgruppe.Lieferant
                        Return "SLiefe"
                    Case Common.Data.Entities.EnumAdressgruppe.Architekt
                        Return "SArchi"
                    Case Common.Data.Entities.EnumAdressgruppe.Sonstige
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
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim sb As New System.Text.StringBuilder()
                    Dim dicPropMapping As New Dictionary(Of String, String), Columns As List(Of String), Params As List(Of String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        ' A property goes into the statement when the filter is empty or lists it;
                        ' the same test appears in the select and update builders and in
                        ' CreateParamsDictFromEntity, which keeps columns and parameters matched.
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicPropMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    dicPropMapping.Remove("RecordNr")
                    Columns = dicPropMapping.Values.ToList
                    Params = dicPropMapping.Keys.ToList
                    ' DA.GetTableName combines database and table name; its format is defined by
                    ' DataAccess.
                    sb.Append("insert into " & DA.GetTableName(DBName, TableName))
                    sb.Append(" ([" & String.Join("], [", Columns) & "])")
                    sb.Append(" values (@" & String.Join(", @", Params) & ")")
                    _SQLInsertString = sb.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property

        ''' <summary>
        ''' Each filtered column is aliased as TableAlias plus property name. Example for group
        ''' Kunde and pintMaxCount 1: "select top(1) SKundeAdress.[RecordNr] as
        ''' [SKundeAdressRecordNr], ... from &lt;table&gt; as SKundeAdress". Callers append their
        ''' where clause after the returned text.
        ''' </summary>
        Private ReadOnly Property SQLSelectString(Optional ByVal pintMaxCount As Integer = 0) As String
            Get
                ' Built once and cached until PropertiesFilter changes. A text with a top()
                ' clause is built on each call and never cached.
                If String.IsNullOrEmpty(_SQLSelectString) OrElse pintMaxCount > 0 Then
                    Dim sb As New System.Text.StringBuilder()
                    Dim dicPropMapping As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicPropMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    sb.Append("select ")
                    If pintMaxCount > 0 Then
                        sb.Append("top(" & pintMaxCount.ToString & ") ")
                    End If
                    ' The table alias prefixes both the column reference and the result name;
                    ' WHERE fragments written by the callers must use the same alias.
                    For Each kvp As KeyValuePair(Of String, String) In dicPropMapping
                        sb.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
                    Next
                    ' Strips the ", " left after the last column.
                    sb.Remove(sb.Length - 2, 2)
                    sb.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                    If pintMaxCount > 0 Then Return sb.ToString
                    _SQLSelectString = sb.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property

        Private ReadOnly Property SQLUpdateString As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim sb As New System.Text.StringBuilder()
                    Dim dicPropMapping As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicPropMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    dicPropMapping.Remove("RecordNr")
                    sb.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each kvp As KeyValuePair(Of String, String) In dicPropMapping
                        sb.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                    Next
                    ' Strips the trailing ", " after the last assignment.
                    sb.Remove(sb.Length - 2, 2)
                    _SQLUpdateString = sb.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property

        ''' <summary>
        ''' Joins the first six characters of DBName and of TableName; for Kunde that gives "SKunde"
        ''' &amp; "Adress" = "SKundeAdress". It serves as the table alias in the SQL and as the
        ''' column-name prefix in the reader.
        ''' </summary>
        Friend ReadOnly Property TableAlias As String
            Get
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        Public Shared ReadOnly Property TableName As String
            Get
                Return "Adressen"
            End Get
        End Property

#End Region ' Properties

#Region " Sub-/Function-Procedures"

        ''' <summary>
        ''' Runs on every add, remove or reset of PropertiesFilter. It empties all three caches so
        ''' that the next statement reflects the new column set.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(ByVal sender As Object, ByVal e As Specialized.NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

#End Region ' Sub-/Function-Procedures

#Region " Constructors"

        ''' <summary>
        ''' Removing the handler before adding it keeps it attached only once to this instance's
        ''' filter collection.
        ''' </summary>
        Public Sub New(ByVal pDA As DataAccess, ByVal penuAdressgruppe As Common.Data.Entities.EnumAdressgruppe)
            _DA = pDA
            _Adressgruppe = penuAdressgruppe
            RemoveHandler Me.PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler Me.PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

#End Region ' Constructors

#Region " Methods"

        ''' <summary>
        ''' Maps one reader row to an Adresse. Only columns whose names equal TableAlias plus a
        ''' property name are read, so a select narrowed by PropertiesFilter leaves the other
        ''' properties at their defaults. The row has to come from SQLSelectString of a repository
        ''' with the same DBName, or no names will match.
        ''' </summary>
        Friend Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As Entities.Adresse
            ' Builds the list of result column names by using each index of a throwaway array of
            ' FieldCount length to call GetName.
            Dim colColumns As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(zero, index) pDataReader.GetName(index)).ToList
            Dim entityAddress As New Entities.Adresse
            With entityAddress
                ' The group is not a column; it comes from this repository, so entities read
                ' through it always carry its group.
                .Adressgruppe = Me.Adressgruppe
                Dim intColIndex As Integer
                intColIndex = colColumns.IndexOf(TableAlias & "RecordNr")
                ' DataAccess.CInt and DataAccess.CStr handle the conversion of raw reader values;
                ' their handling of database nulls is defined there.
                If intColIndex >= 0 Then .RecordNr = DataAccess.CInt(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "KundenNr")
                If intColIndex >= 0 Then .KundenNr = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "AdressAnrede")
                If intColIndex >= 0 Then .AdressAnrede = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "BriefAnsprech")
                If intColIndex >= 0 Then .BriefAnsprech = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "Name1")
                If intColIndex >= 0 Then .Name1 = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "Name2")
                If intColIndex >= 0 Then .Name2 = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "Name3")
                If intColIndex >= 0 Then .Name3 = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "Name4")
                If intColIndex >= 0 Then .Name4 = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "Straße")
                If intColIndex >= 0 Then .Straße = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "Postfach")
                If intColIndex >= 0 Then .Postfach = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "NKZ")
                If intColIndex >= 0 Then .NKZ = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "PLZ1")
                If intColIndex >= 0 Then .PLZ1 = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "Ort")
                If intColIndex >= 0 Then .Ort = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "PLZ2")
                If intColIndex >= 0 Then .PLZ2 = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "Telefon1")
                If intColIndex >= 0 Then .Telefon1 = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "Telefon2")
                If intColIndex >= 0 Then .Telefon2 = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "Telefax")
                If intColIndex >= 0 Then .Telefax = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "Branche")
                If intColIndex >= 0 Then .Branche = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "Notizen")
                If intColIndex >= 0 Then .Notizen = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "AnzahlBaustellen")
                ' AnzahlBaustellen is the only field besides RecordNr that is read as an integer.
                If intColIndex >= 0 Then .AnzahlBaustellen = DataAccess.CInt(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "AngelegtWann")
                ' The date columns AngelegtWann and GeändertWann are read as text through
                ' DataAccess.CStr.
                If intColIndex >= 0 Then .AngelegtWann = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "GeändertWann")
                If intColIndex >= 0 Then .GeändertWann = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "AngelegtWer")
                If intColIndex >= 0 Then .AngelegtWer = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "GeändertWer")
                If intColIndex >= 0 Then .GeändertWer = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "EigenKundenNr")
                If intColIndex >= 0 Then .EigenKundenNr = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "DatanormKZ")
                If intColIndex >= 0 Then .DatanormKZ = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "eMail")
                If intColIndex >= 0 Then .eMail = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "Homepage")
                If intColIndex >= 0 Then .Homepage = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "SAPKundenNr")
                If intColIndex >= 0 Then .SAPKundenNr = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "UStID")
                If intColIndex >= 0 Then .UStID = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "Stadtteil")
                If intColIndex >= 0 Then .Stadtteil = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "Mobil1")
                If intColIndex >= 0 Then .Mobil1 = DataAccess.CStr(pDataReader(intColIndex))
                intColIndex = colColumns.IndexOf(TableAlias & "Mobil2")
                If intColIndex >= 0 Then .Mobil2 = DataAccess.CStr(pDataReader(intColIndex))
            End With
            Return entityAddress
        End Function

        Private Function CreateParamsDictFromEntity(ByVal pEntity As Entities.Adresse) As Dictionary(Of String, Object)
            Dim dictParams As New Dictionary(Of String, Object)
            With dictParams
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KundenNr") Then .Add("KundenNr", pEntity.KundenNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AdressAnrede") Then .Add("AdressAnrede", pEntity.AdressAnrede)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BriefAnsprech") Then .Add("BriefAnsprech", pEntity.BriefAnsprech)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Name1") Then .Add("Name1", pEntity.Name1)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Name2") Then .Add("Name2", pEntity.Name2)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Name3") Then .Add("Name3", pEntity.Name3)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Name4") Then .Add("Name4", pEntity.Name4)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Straße") Then .Add("Straße", pEntity.Straße)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Postfach") Then .Add("Postfach", pEntity.Postfach)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("NKZ") Then .Add("NKZ", pEntity.NKZ)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PLZ1") Then .Add("PLZ1", pEntity.PLZ1)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Ort") Then .Add("Ort", pEntity.Ort)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PLZ2") Then .Add("PLZ2", pEntity.PLZ2)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Telefon1") Then .Add("Telefon1", pEntity.Telefon1)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Telefon2") Then .Add("Telefon2", pEntity.Telefon2)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Telefax") Then .Add("Telefax", pEntity.Telefax)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Branche") Then .Add("Branche", pEntity.Branche)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Notizen") Then .Add("Notizen", pEntity.Notizen)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnzahlBaustellen") Then .Add("AnzahlBaustellen", pEntity.AnzahlBaustellen)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWann") Then .Add("AngelegtWann", pEntity.AngelegtWann)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeändertWann") Then .Add("GeändertWann", pEntity.GeändertWann)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWer") Then .Add("AngelegtWer", pEntity.AngelegtWer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeändertWer") Then .Add("GeändertWer", pEntity.GeändertWer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("EigenKundenNr") Then .Add("EigenKundenNr", pEntity.EigenKundenNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DatanormKZ") Then .Add("DatanormKZ", pEntity.DatanormKZ)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("eMail") Then .Add("eMail", pEntity.eMail)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Homepage") Then .Add("Homepage", pEntity.Homepage)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SAPKundenNr") Then .Add("SAPKundenNr", pEntity.SAPKundenNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("UStID") Then .Add("UStID", pEntity.UStID)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Stadtteil") Then .Add("Stadtteil", pEntity.Stadtteil)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Mobil1") Then .Add("Mobil1", pEntity.Mobil1)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Mobil2") Then .Add("Mobil2", pEntity.Mobil2)
            End With
            Return dictParams
        End Function

        ''' <summary>
        ''' Die Nummernkreise SCH und ST ermöglichen und 
        ''' überprüfen ob sämtliche Nummernkreise ausgenutzt sind. 
        ''' </summary>
        ''' <param name="prefstrErrMsg"></param>
        ''' <returns></returns>
        Private Function DBVorbesetzungErweitert(ByRef prefstrErrMsg As String) As Boolean
            ' Decides whether names beginning with S are numbered in three separate ranges (S, SCH
            ' and ST) or in one S range. The result is passed to
            ' NaechsteKundenNrFuerBuchstabeIntern as its pbolErweiterteVorbesetzung argument.
            prefstrErrMsg = ""
            Dim entAdresseSch As Entities.Adresse, strNextNumberO As String, strNextNumberSch As String, strNextNumberSt As String
            ' With a fixed number range, the split counts as active when a record whose Name1 is
            ' exactly "SCH" exists, or else one whose Name1 is exactly "ST".
            If Me.AdresseConfig.FesterNummernkreis Then
                entAdresseSch = Me.GetByName1("SCH", prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return False
                If IsNothing(entAdresseSch) Then entAdresseSch = Me.GetByName1("ST", prefstrErrMsg)
                Return Not IsNothing(entAdresseSch)
            Else
                ' Passing True keeps these calls from asking this method again, which would
                ' recurse. Each call returns the next number that follows an existing record of
                ' that letter group.
                strNextNumberO = NaechsteKundenNrFuerBuchstabeIntern("S", True, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return False
                strNextNumberSch = NaechsteKundenNrFuerBuchstabeIntern("SCH", True, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return False
                strNextNumberSt = NaechsteKundenNrFuerBuchstabeIntern("ST", True, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return False
                ' True when the S result differs from the SCH result or from the ST result. If all
                ' three return the same value, for example three empty strings because no matching
                ' names exist, the split is off.
                Return Not strNextNumberO = strNextNumberSch Or Not strNextNumberO = strNextNumberSt
            End If
        End Function

        ''' <summary>
        ''' Löscht einen Datensatz nach seiner Datenbank-Schlüssel-Nummer (= Recordnummer)
        ''' </summary>
        ''' <param name="pintRecordNr"></param>
        ''' <param name="prefstrErrMsg"></param>
        Public Sub Delete(ByVal pintRecordNr As Integer, ByRef prefstrErrMsg As String)
            ' Deletes by key only; whether a row existed is not checked, and errors end up in
            ' prefstrErrMsg.
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = "delete from" & " " &
                                       DA.GetTableName(DBName, TableName) & " " &
                                       "where [RecordNr] = @RecordNr"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)
                DA.DBNonQuery(DBName, strSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Ermittelt eine Adresse anhand der Kundennummer
        ''' </summary>
        ''' <param name="pstrKundenNr"></param>
        ''' <param name="prefstrErrMsg"></param>
        ''' <returns></returns>
        Public Function GetByKundenNr(ByVal pstrKundenNr As String, ByRef prefstrErrMsg As String) As Entities.Adresse
            ' Returns the first match, or Nothing when none exists or an error occurred; callers
            ' tell these apart by prefstrErrMsg.
            Dim entAdresse As Entities.Adresse = Nothing
            prefstrErrMsg = ""
            Try
                ' For an empty or Nothing number the clause also matches rows whose KundenNr is
                ' null, so an address without a number can be found. Insert guards its own use of
                ' this against an empty KundenNr.
                Dim strAddSQL As String = "" &
                        "where (" &
                        TableAlias & ".[KundenNr] = @KundenNr" &
                        If(String.IsNullOrEmpty(pstrKundenNr), " or " & TableAlias & ".[KundenNr] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object) : dicParams.Add("KundenNr", pstrKundenNr)
                ' A limit of 1 asks for a single row through top(1); the statement has no order
                ' by, so with several matches the database decides which row is returned.
                Dim lst As List(Of Entities.Adresse) = Me.GetList(strAddSQL, dicParams, prefstrErrMsg, 1)
                If lst.Count > 0 Then entAdresse = lst(0)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return entAdresse
        End Function

        ''' <summary>
        ''' Ermittelt eine Adresse anhand der Firmenbezeichnung (Name1)
        ''' </summary>
        ''' <param name="pstrName1"></param>
        ''' <param name="prefstrErrMsg"></param>
        ''' <returns></returns>
        Public Function GetByName1(ByVal pstrName1 As String, ByRef prefstrErrMsg As String) As Entities.Adresse
            ' Works like GetByKundenNr, but matches Name1 exactly; DBVorbesetzungErweitert uses it
            ' to look for the "SCH" and "ST" records.
            Dim entAdresse As Entities.Adresse = Nothing
            prefstrErrMsg = ""
            Try
                Dim strAddSQL As String = "" &
                        "where (" &
                        TableAlias & ".[Name1] = @Name1" &
                        If(String.IsNullOrEmpty(pstrName1), " or " & TableAlias & ".[Name1] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object) : dicParams.Add("Name1", pstrName1)
                Dim lst As List(Of Entities.Adresse) = Me.GetList(strAddSQL, dicParams, prefstrErrMsg, 1)
                If lst.Count > 0 Then entAdresse = lst(0)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return entAdresse
        End Function

        ''' <summary>
        ''' Ermittelt eine Adresse anhand ihres PK-/Recordnummer
        ''' </summary>
        ''' <param name="pintRecordNr"></param>
        ''' <param name="prefstrErrMsg"></param>
        ''' <returns></returns>
        Public Function GetByRecordNr(ByVal pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Entities.Adresse
            ' Looks up by primary key with top(1); Nothing means no such record or an error.
            Dim entAdresse As Entities.Adresse = Nothing
            prefstrErrMsg = ""
            Try
                Dim strAddSQL As String = "" &
                        "where " &
                        TableAlias & ".[RecordNr] = @RecordNr"
                Dim dicParams As New Dictionary(Of String, Object) : dicParams.Add("RecordNr", pintRecordNr)
                Dim lst As List(Of Entities.Adresse) = Me.GetList(strAddSQL, dicParams, prefstrErrMsg, 1)
                If lst.Count > 0 Then entAdresse = lst(0)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return entAdresse
        End Function

        ''' <summary>
        ''' Lädt alle Einträge der Adresstabelle mit einen Sonderfilter.
        ''' Dieser kann über 'pstrAddSQL' mitgegeben werden.
        ''' </summary>
        ''' <returns>Liste von Entities.Adresse-Objekten </returns>
        Private Function GetList(ByVal pstrAddSQL As String, ByVal pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String, ByVal pintMaxCount As Integer) As List(Of Entities.Adresse)
            ' The common query path: it puts the cached or top()-limited select text in front of
            ' the caller's where fragment and lets DA.DBSelect turn each row into an entity
            ' through CreateEntityFromDataReader. pdicParams must hold every @name used in
            ' pstrAddSQL. pintMaxCount 0 means no limit. On an error the list is empty and the
            ' message is set.
            Dim lstAdressen As New List(Of Entities.Adresse)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = SQLSelectString(pintMaxCount) & " " & pstrAddSQL
                ' OfType keeps only the Adresse objects from the untyped result of DBSelect.
                Dim lstTemp As List(Of Entities.Adresse) = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader).OfType(Of Entities.Adresse).ToList
                lstAdressen = lstTemp
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return lstAdressen
        End Function

        Public Function GetList(ByRef prefstrErrMsg As String, Optional ByVal pintMaxCount As Integer = 0) As List(Of Entities.Adresse)
            ' No where fragment and no parameters, so all rows of the table are returned, up to
            ' pintMaxCount when it is greater than zero.
            Dim lstAdressen As List(Of Entities.Adresse) = Me.GetList("", Nothing, prefstrErrMsg, pintMaxCount)
            Return lstAdressen
        End Function

        ''' <summary>
        ''' Compares KundenNr as text, with both bounds included. Numbers made by NaechsteKundenNr
        ''' are zero-padded to seven digits, so their text order equals their numeric order, for
        ''' example "0000099" &lt; "0000100".
        ''' </summary>
        Public Function GetListByKundenNrRange(ByVal pstrKundenNrVon As String, ByVal pstrKundenNrbis As String, ByRef prefstrErrMsg As String) As List(Of Entities.Adresse)
            prefstrErrMsg = ""
            Try
                Dim strAddSQL As String = "" &
                    "where (" &
                    TableAlias & ".[KundenNr]>=@KundenNrVon AND " &
                    TableAlias & ".[KundenNr]<=@KundenNrBis)"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("KundenNrVon", pstrKundenNrVon)
                dicParams.Add("KundenNrBis", pstrKundenNrbis)
                Return Me.GetList(strAddSQL, dicParams, prefstrErrMsg, 0)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of Entities.Adresse)
            End Try
        End Function

        ''' <summary>
        ''' Combines the inclusive KundenNr text range with an inclusive GeändertWann range. Both
        ''' conditions must hold.
        ''' </summary>
        Public Function GetListByKundenNrRangeAndGeaendertZeitraum(ByVal pstrKundenNrVon As String, ByVal pstrKundenNrbis As String, ByVal pdtGeaendertVon As Date, ByVal pdtGeaendertBis As Date, ByRef prefstrErrMsg As String) As List(Of Entities.Adresse)
            prefstrErrMsg = ""
            Try
                ' The dates are sent as text made by Date.ToString under the current culture, and
                ' the database compares that text with GeändertWann.
                Dim strGeaendertVon = pdtGeaendertVon.ToString
                Dim strGeaendertBis = pdtGeaendertBis.ToString
                Dim strAddSQL As String = "" &
                    "where (" &
                    TableAlias & ".[KundenNr]>=@KundenNrVon AND " &
                    TableAlias & ".[KundenNr]<=@KundenNrBis)"
                strAddSQL = strAddSQL & " " & "AND" & " " &
                    "(" &
                    TableAlias & ".[GeändertWann]>=@GeaendertVon AND " &
                    TableAlias & ".[GeändertWann]<=@GeaendertBis)"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("KundenNrVon", pstrKundenNrVon)
                dicParams.Add("KundenNrBis", pstrKundenNrbis)
                dicParams.Add("GeaendertVon", strGeaendertVon)
                dicParams.Add("GeaendertBis", strGeaendertBis)
                Return Me.GetList(strAddSQL, dicParams, prefstrErrMsg, 0)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of Entities.Adresse)
            End Try
        End Function

        ''' <summary>
        ''' Finds addresses where any of Telefon1, Telefon2, Mobil1 or Mobil2 equals the given
        ''' number once spaces, parentheses, hyphens and slashes are removed from both sides.
        ''' Example: "(089) 123-45/6" and a stored "089 12345-6" both become "089123456" and match.
        ''' </summary>
        Public Function GetListByPhoneNumber(ByVal pstrPhoneNumber As String, ByRef prefstrErrMsg As String) As List(Of Entities.Adresse)
            prefstrErrMsg = ""
            Try
                Dim strPhoneNumber As String = ""
                strPhoneNumber = Replace(Replace(Replace(Replace(Replace(pstrPhoneNumber, " ", ""), "(", ""), ")", ""), "-", ""), "/", "")
                ' The column names are not prefixed with TableAlias here; they are resolved
                ' against the single aliased table in the select.
                Dim strAddSQL As String = "" &
                    "WHERE REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Telefon1, ' ', ''), '(', ''), ')', ''), '-', ''), '/', '') = @Telefon1 OR " &
                    "REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Telefon2, ' ', ''), '(', ''), ')', ''), '-', ''), '/', '') = @Telefon2 OR " &
                    "REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Mobil1, ' ', ''), '(', ''), ')', ''), '-', ''), '/', '') = @Mobil1 OR " &
                    "REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Mobil2, ' ', ''), '(', ''), ')', ''), '-', ''), '/', '') = @Mobil2"
                Dim dicParams As New Dictionary(Of String, Object)
                ' The same normalized value is bound to four parameters, one for each compared
                ' column.
                dicParams.Add("Telefon1", strPhoneNumber)
                dicParams.Add("Telefon2", strPhoneNumber)
                dicParams.Add("Mobil1", strPhoneNumber)
                dicParams.Add("Mobil2", strPhoneNumber)
                Return Me.GetList(strAddSQL, dicParams, prefstrErrMsg, 0)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of Entities.Adresse)
            End Try
        End Function

        ''' <summary>
        ''' Fügt den dem Parameter übergebenen Entity-Wert als neuen Datensatz 
        ''' in die Datenbanktabelle ein und übergibt den neu generierten PK-/Datensatznummer-Wert
        ''' an die Eigenschaft RecordNr dieses Entityobjekts. 
        ''' </summary>
        ''' <param name="pEntity"></param>
        ''' <param name="prefstrErrMsg"></param>
        Public Sub Insert(ByVal pEntity As Entities.Adresse, ByRef prefstrErrMsg As String)
            ' Runs inside one transaction scope: generate a KundenNr if needed, insert, then read
            ' the new RecordNr back by KundenNr. An early Exit Sub leaves the Using block without
            ' Complete, so the scope is not completed.
            prefstrErrMsg = ""
            Dim bolKundenNrWasEmpty As Boolean = False
            Try
                Using ts = Common.Classes.Transactions.TransactionScopeFactory.CreateScope
                    ' Remembered so that Finally can undo a number this method generated when a
                    ' later step fails.
                    bolKundenNrWasEmpty = String.IsNullOrEmpty(pEntity.KundenNr)
                    If bolKundenNrWasEmpty Then
                        ' The number comes from the leading letter(s) of Name1. If no existing
                        ' record has a matching leading letter, the result is empty and the insert
                        ' continues with an empty KundenNr.
                        pEntity.KundenNr = Me.NaechsteKundenNrFuerBuchstabe(pEntity.Name1, prefstrErrMsg)
                        If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                    End If
                    Dim strSQL As String = SQLInsertString
                    Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                    ' Insert kümmert sich nicht um den PK (Autoincrement), also diesen aus den Parametern entfernen.
                    dicParams.Remove("RecordNr")
                    DA.DBNonQuery(DBName, strSQL, dicParams)
                    ' A second repository limited to RecordNr and KundenNr reads the key back with
                    ' a narrow select, and leaves this instance's cached SQL and filter untouched.
                    Dim repTemp As New AdresseRepository(Me.DA, Me.Adressgruppe)
                    repTemp.PropertiesFilter.Add("RecordNr")
                    repTemp.PropertiesFilter.Add("KundenNr")
                    Dim entTemp As Entities.Adresse = repTemp.GetByKundenNr(pEntity.KundenNr, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                    ' An empty KundenNr would also match rows with a null number, so RecordNr is
                    ' taken only when a nonempty number was used and a row was found.
                    If Not IsNothing(entTemp) AndAlso Not String.IsNullOrEmpty(pEntity.KundenNr) Then pEntity.RecordNr = entTemp.RecordNr
                    ts.Complete()
                End Using
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Finally
                ' On any error the generated number is cleared again, so the caller's entity does
                ' not keep a number that was never stored.
                If Not String.IsNullOrEmpty(prefstrErrMsg) And bolKundenNrWasEmpty Then
                    pEntity.KundenNr = String.Empty
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Finds the next free seven-digit number: it starts at the parsed input, or at the
        ''' configured value for this group and DA.FirmenNr when the input does not parse to a
        ''' positive number, or at 1 as the last fallback. It then counts up until GetByKundenNr
        ''' finds no record. Example: input "0000042" with 42 and 43 taken returns "0000044".
        ''' </summary>
        Public Function NaechsteKundenNr(ByVal pstrKundenNr As String, ByRef prefstrErrMsg As String) As String
            prefstrErrMsg = ""
            Try
                Dim intKundenNr As Integer
                ' A failed parse leaves intKundenNr at 0, which triggers the configured fallback.
                Integer.TryParse(pstrKundenNr, intKundenNr)
                If intKundenNr <= 0 Then
                    Dim strKundenNr As String = Me.AdresseConfig(Me.Adressgruppe, Me.DA.FirmenNr)
                    Integer.TryParse(strKundenNr, intKundenNr)
                End If
                If intKundenNr <= 0 Then intKundenNr = 1
                Do
                    ' One query per number tried, so a long run of used numbers means one round
                    ' trip per number.
                    Dim entAdresse As Entities.Adresse = Me.GetByKundenNr(intKundenNr.ToString("0000000"), prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return String.Empty
                    If IsNothing(entAdresse) Then Exit Do
                    intKundenNr = intKundenNr + 1
                Loop
                Return intKundenNr.ToString("0000000")
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Public entry that leaves the S/SCH/ST decision to DBVorbesetzungErweitert by passing
        ''' Nothing.
        ''' </summary>
        Public Function NaechsteKundenNrFuerBuchstabe(ByVal pstrName As String, ByRef prefstrErrMsg As String) As String
            prefstrErrMsg = ""
            Try
                Return NaechsteKundenNrFuerBuchstabeIntern(pstrName, Nothing, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Ermittelt die nächste freie Kundennummer zum übergebenen Buchstaben/Zeichen
        ''' </summary>
        ''' <param name="pstrName">Buchstabe der Adresse (Firma)</param>
        ''' <param name="prefstrErrMsg">Rückgabewert für Fehlermeldung</param>
        ''' <returns></returns>
        Private Function NaechsteKundenNrFuerBuchstabeIntern(ByVal pstrName As String, ByVal pbolErweiterteVorbesetzung As Boolean?, ByRef prefstrErrMsg As String) As String
            ' Picks the letter group for the name, reads one existing record of that group, and
            ' continues numbering from its KundenNr. An empty or Nothing name returns an empty
            ' string and no error.
            prefstrErrMsg = ""
            If String.IsNullOrEmpty(pstrName) Then Return String.Empty
            Dim strRepLetter, strLastKundenNr, strNewKundenNr As String
            Dim lst As List(Of Entities.Adresse), entAdresse As Entities.Adresse

            strRepLetter = pstrName.ToUpper
            ' Only names beginning with S can be split. A Nothing argument makes this call ask
            ' DBVorbesetzungErweitert once; True or False from that method is used as given.
            If Left(strRepLetter.ToString, 1) = "S" Then
                If Not pbolErweiterteVorbesetzung.HasValue Then
                    pbolErweiterteVorbesetzung = Me.DBVorbesetzungErweitert(prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return String.Empty
                End If
                ' With the split on, "SCHMIDT" maps to "SCH", "STEIN" to "ST" and "SAUER" to "S";
                ' with it off, all three map to "S".
                If pbolErweiterteVorbesetzung Then
                    If Left(strRepLetter, 3) = "SCH" Then
                        strRepLetter = "SCH"
                    ElseIf Left(strRepLetter, 2) = "ST" Then
                        strRepLetter = "ST"
                    Else
                        strRepLetter = "S"
                    End If
                Else
                    strRepLetter = Left(strRepLetter, 1)
                End If
            Else
                strRepLetter = Left(strRepLetter, 1)
            End If

            ' Sql fur die SingleSelect
            Dim strAddSQL As String = "where "
            Dim dicParams As New Dictionary(Of String, Object)
            ' Without a fixed number range the search is a LIKE prefix match. With a fixed range,
            ' the record whose Name1 is exactly the letter group is looked up instead.
            If Not Me.AdresseConfig.FesterNummernkreis Then
                dicParams.Add("Buchstabe", strRepLetter & "%")
                ' Filter für SingleSelect
                Select Case strRepLetter
                    ' A and Ä are numbered together, and likewise O/Ö and U/Ü. For an umlaut input
                    ' the parameter keeps the umlaut pattern, while strRepLetter becomes the plain
                    ' letter for the comparison further down.
                    Case "A"
                        strAddSQL = strAddSQL & "Name1 LIKE @Buchstabe OR Name1 LIKE 'Ä%'"
                    Case "O"
                        strAddSQL = strAddSQL & "Name1 LIKE @Buchstabe OR Name1 LIKE 'Ö%'"
                    Case "U"
                        strAddSQL = strAddSQL & "Name1 LIKE @Buchstabe OR Name1 LIKE 'Ü%'"
                    Case "Ä"
                        strAddSQL = strAddSQL & "Name1 LIKE @Buchstabe OR Name1 LIKE 'A%'"
                        strRepLetter = "A"
                    Case "Ö"
                        strAddSQL = strAddSQL & "Name1 LIKE @Buchstabe OR Name1 LIKE 'O%'"
                        strRepLetter = "O"
                    Case "Ü"
                        strAddSQL = strAddSQL & "Name1 LIKE @Buchstabe OR Name1 LIKE 'U%'"
                        strRepLetter = "U"
                    Case "S"
                        ' In split mode the plain S group excludes the SCH and ST names, so each
                        ' group keeps its own range.
                        strAddSQL = strAddSQL & "Name1 LIKE @Buchstabe" & If(pbolErweiterteVorbesetzung.GetValueOrDefault, " AND Name1 NOT LIKE 'SCH%' AND Name1 NOT LIKE 'ST%'", "")
                    Case Else
                        strAddSQL = strAddSQL & "Name1 LIKE @Buchstabe"
                End Select
            Else
                dicParams.Add("Buchstabe", strRepLetter)
                strAddSQL = strAddSQL & "Name1 = @Buchstabe"
            End If

            ' Daten suchen
            lst = Me.GetList(strAddSQL, dicParams, prefstrErrMsg, 1)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return String.Empty

            ' No matching record leaves the group without a starting point, so an empty string is
            ' returned.
            If lst.Count > 0 Then
                entAdresse = lst(0)

                ' Sonderzeichen ausfindig machen und konvertieren
                Dim parsePar3 As String = Left(entAdresse.Name1.ToUpper, 1)
                Select Case parsePar3
                    Case "Ä"
                        strLastKundenNr = "A"
                    Case "Ö"
                        strLastKundenNr = "O"
                    Case "Ü"
                        strLastKundenNr = "U"
                    Case Else
                        strLastKundenNr = Left(entAdresse.Name1.ToUpper, Len(strRepLetter))
                End Select
                strNewKundenNr = ""
                ' A number is produced only when the found record's letter group equals the
                ' requested one; in the fixed-range case the record's Name1 is the group itself.
                ' Otherwise the empty string is returned.
                If String.Equals(strLastKundenNr, strRepLetter) Then
                    strNewKundenNr = Me.NaechsteKundenNr(entAdresse.KundenNr, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return String.Empty
                End If

                Return strNewKundenNr
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' Überträgt alle Eigenschaftswerte des Parameter-Objekts in den bestehenden Datensatz der DB.
        ''' Auszunehmen ist der PK-/Datensatznummer-wert dieses Objekts, nachdem er zur Identifizierung im Where-Teil 
        ''' des Sql-Statements dient.
        ''' </summary>
        ''' <param name="pEntity"></param>
        ''' <param name="prefstrErrMsg"></param>
        Public Sub Update(ByVal pEntity As Entities.Adresse, ByRef prefstrErrMsg As String)
            ' Writes all filtered columns of the entity into the row with the entity's RecordNr;
            ' properties outside PropertiesFilter keep their stored values.
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = SQLUpdateString
                strSQL &= " where [RecordNr] = @RecordNr" ' PK/Recordnummer wird als Kriterium benötigt.
                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' Updatestatement kennt die AutoNummer (PK) nicht, also diese aus den Parametern entfernen.
                dicParams.Remove("RecordNr")
                ' RecordNr is removed above and then added here, so it is present exactly once
                ' whether or not the filter included it; it only feeds the where clause.
                Dim dicTemp = New Dictionary(Of String, Object)()
                dicParams.ToList.ForEach(Sub(kvp) dicTemp.Add(kvp.Key, kvp.Value))
                ' RecordNr als Bedingung für Update-Befehl anfügen.
                dicTemp.Add("RecordNr", pEntity.RecordNr)
                DA.DBNonQuery(DBName, strSQL, dicTemp)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

#End Region ' Methods

    End Class
End Namespace
