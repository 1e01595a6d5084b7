' Reads and writes address records of one address group through DataAccess, mapping the Adresse
' entity to the columns of the Adressen table inside the database that DBName picks for that
' group. The insert, select and update SQL texts are built from the shared column mapping,
' narrowed by PropertiesFilter, and cached until the filter changes. Every read goes through the
' private GetList, which adds a where clause to the select text and lets DA.DBSelect build each
' entity with CreateEntityFromDataReader. Public methods do not throw; they catch exceptions and
' report them in the ByRef message string. When an address is inserted without a KundenNr, one is
' derived from Name1 by NaechsteKundenNrFuerBuchstabe, which finds the last matching address and
' counts upward to the first unused seven-digit number.
Imports Common.VB.Data.Entities
Imports Common.VB.Classes
Imports Common.VB.Data.Configurations

Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Text

Namespace Common.VB.Data.Repositories
  Public Class AdresseRepository
    Private _AdresseConfig As New AdresseConfig
    Private _Adressgruppe As EnumAdressgruppe
    Private _DA As DataAccess
    ''' <summary>
    ''' Names of mapping keys to include in generated SQL and parameters; an empty collection means
    ''' all columns. Changing it clears the three cached SQL strings.
    ''' </summary>
    Private _PropertiesFilter As New ObservableCollection(Of String)
    ''' <summary>
    ''' Cached SQL texts, built on first use from the mapping and the filter as they were then; an
    ''' empty string means the text must be rebuilt.
    ''' </summary>
    Private _SQLInsertString As String = ""
    Private _SQLSelectString As String = ""
    Private _SQLUpdateString As String = ""
    ''' <summary>
    ''' Shared by all instances and built lazily in DBColumnMapping.
    ''' </summary>
    Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

#Region "Properties"

    Public ReadOnly Property AdresseConfig As AdresseConfig
      Get
        Return _AdresseConfig
      End Get
    End Property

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

    ''' <summary>
    ''' Keys are entity property names, which also serve as SQL parameter names and column alias
    ''' suffixes; values are the table's column names. All pairs are currently identical, but the
    ''' builders keep the two roles apart.
    ''' </summary>
    Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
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
    ''' Returns an empty string for a group not listed here; that name then goes to GetTableName and
    ''' into TableAlias.
    ''' </summary>
    Public ReadOnly Property DBName As String
      Get
        Select Case Adressgruppe
          Case EnumAdressgruppe.Kunde : Return "SKunde"
          Case EnumAdressgruppe.Interessent : Return "SInter"
          Case EnumAdressgruppe.Lieferant : Return "SLiefe"
          Case EnumAdressgruppe.Architekt : Return "SArchi"
          Case EnumAdressgruppe.Sonstige : Return "SAdres"
          Case Else : Return ""
        End Select
      End Get
    End Property

    Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String)
      Get
        Return _PropertiesFilter
      End Get
    End Property

    Private ReadOnly Property SQLInsertString As String
      Get
        If String.IsNullOrEmpty(_SQLInsertString) Then
          Dim bldStr As New StringBuilder
          Dim hstDBColumnMapping As New Dictionary(Of String, String)

          For Each DBItem As KeyValuePair(Of String, String) In DBColumnMapping
            ' A filter entry only takes effect if it matches a mapping key exactly.
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(DBItem.Key) Then hstDBColumnMapping.Add(DBItem.Key, DBItem.Value)
          Next
          ' RecordNr is never written on insert; Insert reads it back afterwards with a second
          ' query.
          hstDBColumnMapping.Remove("RecordNr")
          Dim lstDBColumns As List(Of String) = hstDBColumnMapping.Values.ToList
          Dim lstEntityProperty As List(Of String) = hstDBColumnMapping.Keys.ToList

          bldStr.Append("insert into " & DA.GetTableName(DBName, TableName))
          bldStr.Append(" ([" & String.Join("], [", lstDBColumns) & "])")
          ' Parameter names are the mapping keys, matching the keys that
          ' CreateParamsDictFromEntity produces under the same filter.
          bldStr.Append(" values (@" & String.Join(", @", lstEntityProperty) & ")")

          _SQLInsertString = bldStr.ToString
        End If

        Return _SQLInsertString
      End Get
    End Property

    ''' <summary>
    ''' Each column is aliased as TableAlias plus the mapping key, and CreateEntityFromDataReader
    ''' looks the columns up by those names. The text without top() is cached until the filter changes.
    ''' </summary>
    Private ReadOnly Property SQLSelectString(Optional pintMaxCount As Integer = 0) As String
      Get
        ' A positive pintMaxCount always forces a fresh build, because the top() clause must not
        ' end up in the cache.
        If String.IsNullOrEmpty(_SQLSelectString) OrElse pintMaxCount > 0 Then
          Dim bldStr As New StringBuilder
          Dim hstDBColumnMapping As New Dictionary(Of String, String)

          For Each DBItem In DBColumnMapping
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(DBItem.Key) Then hstDBColumnMapping.Add(DBItem.Key, DBItem.Value)
          Next

          bldStr.Append("select ")
          If pintMaxCount > 0 Then bldStr.Append("top(" & pintMaxCount.ToString & ") ")
          For Each DBItem In hstDBColumnMapping
            ' For the Kunde group the alias is "SKundeAdress", so Name1 comes out as column
            ' [SKundeAdressName1], the name CreateEntityFromDataReader searches for.
            bldStr.Append(TableAlias & ".[" & DBItem.Value & "] as [" & TableAlias & DBItem.Key & "], ")
          Next
          ' Drops the trailing ", " left by the last column.
          bldStr.Remove(bldStr.Length - 2, 2)
          bldStr.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
          ' The limited variant is returned without replacing the cached unlimited text.
          If pintMaxCount > 0 Then Return bldStr.ToString

          _SQLSelectString = bldStr.ToString
        End If

        Return _SQLSelectString
      End Get
    End Property

    Private ReadOnly Property SQLUpdateString As String
      Get
        If String.IsNullOrEmpty(_SQLUpdateString) Then
          Dim bldStr As New StringBuilder
          Dim hstDBColumnMapping As New Dictionary(Of String, String)

          For Each DBItem In DBColumnMapping
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(DBItem.Key) Then hstDBColumnMapping.Add(DBItem.Key, DBItem.Value)
          Next
          ' RecordNr is removed so that the key column is never assigned; it is only used in the
          ' where clause.
          hstDBColumnMapping.Remove("RecordNr")

          bldStr.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
          For Each DBItem In hstDBColumnMapping
            bldStr.Append("[" & DBItem.Value & "]=@" & DBItem.Key & ", ")
          Next
          bldStr.Remove(bldStr.Length - 2, 2)

          _SQLUpdateString = bldStr.ToString
        End If

        Return _SQLUpdateString
      End Get
    End Property

    ''' <summary>
    ''' Joins the first six characters of DBName and of TableName, e.g. "SLiefe" and "Adress" give
    ''' "SLiefeAdress". Select texts, where clauses and reader column lookups all depend on this
    ''' value.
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

    ''' <summary>
    ''' Any add, remove or replace in PropertiesFilter invalidates all three cached SQL strings,
    ''' because each one was built from the old filter.
    ''' </summary>
    Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
      ' Alle SQL-Strings zurücksetzen.
      _SQLInsertString = String.Empty
      _SQLSelectString = String.Empty
      _SQLUpdateString = String.Empty
    End Sub

    Public Sub New(pDA As DataAccess, penuAdressgruppe As EnumAdressgruppe)
      _DA = pDA
      _Adressgruppe = penuAdressgruppe
      ' Removing the handler before adding it keeps exactly one subscription on the filter
      ' collection.
      RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
      AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
    End Sub

    ''' <summary>
    ''' Used as the row callback for DA.DBSelect and reads columns by their aliased names. A
    ''' property is set only if its column is in the result, so with a narrowed filter the other
    ''' properties keep whatever default Adresse gives them.
    ''' </summary>
    Friend Function CreateEntityFromDataReader(pDataReader As IDataReader) As Adresse
      ' Collects the result's column names once, so each property below only needs an IndexOf
      ' lookup.
      Dim ColumnNames As List(Of String) = Enumerable.Range(0, pDataReader.FieldCount()).Select(Function(index) pDataReader.GetName(index)).ToList
      Dim ColIndex As Integer
      Dim entity As New Adresse

      With entity
        ' The group is taken from this repository, not from the row.
        .Adressgruppe = Adressgruppe

        ColIndex = ColumnNames.IndexOf(TableAlias & "RecordNr")
        If ColIndex >= 0 Then
          ' RecordNr and AnzahlBaustellen are read through DataAccess.CInt; all other columns,
          ' including the date columns, go through DataAccess.CStr.
          .RecordNr = DataAccess.CInt(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "KundenNr")
        If ColIndex >= 0 Then
          .KundenNr = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "AdressAnrede")
        If ColIndex >= 0 Then
          .AdressAnrede = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "BriefAnsprech")
        If ColIndex >= 0 Then
          .BriefAnsprech = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "Name1")
        If ColIndex >= 0 Then
          .Name1 = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "Name2")
        If ColIndex >= 0 Then
          .Name2 = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "Name3")
        If ColIndex >= 0 Then
          .Name3 = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "Name4")
        If ColIndex >= 0 Then
          .Name4 = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "Straße")
        If ColIndex >= 0 Then
          .Straße = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "Postfach")
        If ColIndex >= 0 Then
          .Postfach = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "NKZ")
        If ColIndex >= 0 Then
          .NKZ = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "PLZ1")
        If ColIndex >= 0 Then
          .PLZ1 = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "Ort")
        If ColIndex >= 0 Then
          .Ort = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "PLZ2")
        If ColIndex >= 0 Then
          .PLZ2 = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "Telefon1")
        If ColIndex >= 0 Then
          .Telefon1 = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "Telefon2")
        If ColIndex >= 0 Then
          .Telefon2 = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "Telefax")
        If ColIndex >= 0 Then
          .Telefax = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "Branche")
        If ColIndex >= 0 Then
          .Branche = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "Notizen")
        If ColIndex >= 0 Then
          .Notizen = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "AnzahlBaustellen")
        If ColIndex >= 0 Then
          .AnzahlBaustellen = DataAccess.CInt(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "AngelegtWann")
        If ColIndex >= 0 Then
          .AngelegtWann = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "GeändertWann")
        If ColIndex >= 0 Then
          .GeändertWann = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "AngelegtWer")
        If ColIndex >= 0 Then
          .AngelegtWer = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "GeändertWer")
        If ColIndex >= 0 Then
          .GeändertWer = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "EigenKundenNr")
        If ColIndex >= 0 Then
          .EigenKundenNr = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "DatanormKZ")
        If ColIndex >= 0 Then
          .DatanormKZ = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "eMail")
        If ColIndex >= 0 Then
          .eMail = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "Homepage")
        If ColIndex >= 0 Then
          .Homepage = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "SAPKundenNr")
        If ColIndex >= 0 Then
          .SAPKundenNr = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "UStID")
        If ColIndex >= 0 Then
          .UStID = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "Stadtteil")
        If ColIndex >= 0 Then
          .Stadtteil = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "Mobil1")
        If ColIndex >= 0 Then
          .Mobil1 = DataAccess.CStr(pDataReader(ColIndex))
        End If

        ColIndex = ColumnNames.IndexOf(TableAlias & "Mobil2")
        If ColIndex >= 0 Then
          .Mobil2 = DataAccess.CStr(pDataReader(ColIndex))
        End If
      End With

      Return entity
    End Function

    Private Function CreateParamsDictFromEntity(pEntity As Adresse) As Dictionary(Of String, Object)
      Dim Params As New Dictionary(Of String, Object)

      With Params
        ' RecordNr is included here but removed again by Insert and Update before use.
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

      Return Params
    End Function

    ''' <summary>
    ''' Decides whether names starting with S are split into the prefixes SCH, ST and S. It returns
    ''' False and sets the message if any lookup fails.
    ''' </summary>
    Private Function DBVorbesetzungErweitert(ByRef prefstrErrMsg As String) As Boolean
      prefstrErrMsg = ""

      ' With a fixed number range, splitting applies when an address whose Name1 is exactly "SCH"
      ' exists, or otherwise one whose Name1 is exactly "ST".
      If AdresseConfig.FesterNummernkreis Then
        ' Ist die erweiterte Vorbesetzung festgelegt?
        Dim objAdresse As Adresse

        objAdresse = GetByName1("SCH", prefstrErrMsg)
        If Not String.IsNullOrEmpty(prefstrErrMsg) Then
          Return False
        End If
        If IsNothing(objAdresse) Then
          objAdresse = GetByName1("ST", prefstrErrMsg)
        End If
        DBVorbesetzungErweitert = Not IsNothing(objAdresse)

      Else
        ' Without a fixed range, the next numbers for the prefixes S, SCH and ST are computed with
        ' splitting forced on. Passing True here stops NaechsteKundenNrFuerBuchstabeIntern from
        ' calling this method again.
        Dim strFirst As String = NaechsteKundenNrFuerBuchstabeIntern("S", True, prefstrErrMsg)

        If Not String.IsNullOrEmpty(prefstrErrMsg) Then
          Return False
        End If

        Dim strFirstItalicS As String = NaechsteKundenNrFuerBuchstabeIntern("SCH", True, prefstrErrMsg)

        If Not String.IsNullOrEmpty(prefstrErrMsg) Then
          Return False
        End If

        Dim strFirstItalicT As String = NaechsteKundenNrFuerBuchstabeIntern("ST", True, prefstrErrMsg)

        If Not String.IsNullOrEmpty(prefstrErrMsg) Then
          Return False
        End If

        ' Splitting is needed if SCH or ST yields a different next number than plain S.
        DBVorbesetzungErweitert = strFirst <> strFirstItalicS Or strFirst <> strFirstItalicT
      End If

    End Function

    Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
      Dim sqlString As String
      Dim dicParams As Dictionary(Of String, Object)

      prefstrErrMsg = ""

      Try
        ' Deletes by key alone, with no table alias, because the statement does not use the
        ' aliased select.
        sqlString = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
        dicParams = New Dictionary(Of String, Object)
        dicParams.Add("RecordNr", pintRecordNr)

        DA.DBNonQuery(DBName, sqlString, dicParams)

      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try
    End Sub

    ''' <summary>
    ''' Returns the first matching address or Nothing; errors come back only through prefstrErrMsg.
    ''' </summary>
    Public Function GetByKundenNr(pstrKundenNr As String, ByRef prefstrErrMsg As String) As Adresse
      Dim Adresse As Adresse = Nothing
      Dim AddSQL As String
      Dim Params As Dictionary(Of String, Object)

      prefstrErrMsg = ""

      Try
        ' For an empty or null number the clause also matches rows whose KundenNr is null, e.g.
        ' "where (SKundeAdress.[KundenNr] = @KundenNr or SKundeAdress.[KundenNr] is null)".
        AddSQL = "where (" & TableAlias & ".[KundenNr] = @KundenNr" & If(String.IsNullOrEmpty(pstrKundenNr), " or " & TableAlias & ".[KundenNr] is null)", ")")
        Params = New Dictionary(Of String, Object)
        Params.Add("KundenNr", pstrKundenNr)
        ' A limit of 1 produces "select top(1) ..." and bypasses the cached select text.
        Dim AdresseList As List(Of Adresse) = GetList(AddSQL, Params, prefstrErrMsg, 1)
        If AdresseList.Count > 0 Then
          Adresse = AdresseList(0)
        End If

      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try

      Return Adresse
    End Function

    Public Function GetByName1(pstrName1 As String, ByRef prefstrErrMsg As String) As Adresse
      Dim Adresse As Adresse = Nothing
      Dim AddSQL As String
      Dim Params As Dictionary(Of String, Object)

      prefstrErrMsg = ""

      Try
        ' Same empty-or-null handling as GetByKundenNr, applied to Name1.
        AddSQL = "where (" & TableAlias & ".[Name1] = @Name1" & If(String.IsNullOrEmpty(pstrName1), " or " & TableAlias & ".[Name1] is null)", ")")
        Params = New Dictionary(Of String, Object)
        Params.Add("Name1", pstrName1)
        Dim AdresseList As List(Of Adresse) = GetList(AddSQL, Params, prefstrErrMsg, 1)
        If AdresseList.Count > 0 Then
          Adresse = AdresseList(0)
        End If

      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try

      Return Adresse
    End Function

    Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Adresse
      Dim Adresse As Adresse = Nothing
      Dim AddSQL As String
      Dim Params As Dictionary(Of String, Object)

      prefstrErrMsg = ""

      Try
        ' No null branch is needed here because the key is an Integer.
        AddSQL = "where " & TableAlias & ".[RecordNr] = @RecordNr"
        Params = New Dictionary(Of String, Object)
        Params.Add("RecordNr", pintRecordNr)
        Dim AdresseList As List(Of Adresse) = GetList(AddSQL, Params, prefstrErrMsg, 1)
        If AdresseList.Count > 0 Then
          Adresse = AdresseList(0)
        End If

      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try

      Return Adresse
    End Function

    ''' <summary>
    ''' Core of every read. The where text is appended after the select text and therefore must use
    ''' TableAlias to qualify columns; pintMaxCount 0 means no limit.
    ''' </summary>
    Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String, pintMaxCount As Integer) As List(Of Adresse)
      Dim Adressen As New List(Of Adresse)
      Dim sqlString As String

      prefstrErrMsg = ""

      Try
        sqlString = SQLSelectString(pintMaxCount) & " " & pstrAddSQL
        ' OfType keeps only the Adresse objects returned by the callback. On an exception the
        ' empty list created above is returned.
        Adressen = DA.DBSelect(DBName, sqlString, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of Adresse).ToList()

      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try

      Return Adressen
    End Function

    ''' <summary>
    ''' Reads all rows of the group's table; a positive pintMaxCount limits the count through top().
    ''' </summary>
    Public Function GetList(ByRef prefstrErrMsg As String, Optional pintMaxCount As Integer = 0) As List(Of Adresse)
      Dim Result As List(Of Adresse)

      Result = GetList("", Nothing, prefstrErrMsg, pintMaxCount)

      Return Result
    End Function

    Public Function GetListByKundenNrRange(pstrKundenNrVon As String, pstrKundenNrbis As String, ByRef prefstrErrMsg As String) As List(Of Adresse)
      Dim Adressen As List(Of Adresse)
      Dim AddSQL As String
      Dim Params As Dictionary(Of String, Object)

      prefstrErrMsg = ""

      Try
        ' Both bounds are inclusive and are passed as strings.
        AddSQL = "where (" & TableAlias & ".[KundenNr]>=@KundenNrVon AND " & TableAlias & ".[KundenNr]<=@KundenNrBis)"
        Params = New Dictionary(Of String, Object)
        Params.Add("KundenNrVon", pstrKundenNrVon)
        Params.Add("KundenNrBis", pstrKundenNrbis)
        Adressen = GetList(AddSQL, Params, prefstrErrMsg, 0)

      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        Adressen = New List(Of Adresse)
      End Try

      Return Adressen
    End Function

    Public Function GetListByKundenNrRangeAndGeaendertZeitraum(pstrKundenNrVon As String, pstrKundenNrbis As String, pdtGeaendertVon As Date, pdtGeaendertBis As Date, ByRef prefstrErrMsg As String) As List(Of Adresse)
      Dim Adressen As List(Of Adresse)
      Dim AddSQL As String
      Dim Params As Dictionary(Of String, Object)

      prefstrErrMsg = ""

      Try
        ' GeändertWann is read into the entity as a string, while the bounds are sent as date
        ' values.
        AddSQL = "where (" & TableAlias & ".[KundenNr]>=@KundenNrVon AND " & TableAlias & ".[KundenNr]<=@KundenNrBis)"
        ' Both date bounds are inclusive.
        AddSQL = AddSQL & " AND (" & TableAlias & ".[GeändertWann]>=@GeaendertVon AND " & TableAlias & ".[GeändertWann]<=@GeaendertBis)"
        Params = New Dictionary(Of String, Object)
        Params.Add("KundenNrVon", pstrKundenNrVon)
        Params.Add("KundenNrBis", pstrKundenNrbis)
        Params.Add("GeaendertVon", pdtGeaendertVon)
        Params.Add("GeaendertBis", pdtGeaendertBis)
        Adressen = GetList(AddSQL, Params, prefstrErrMsg, 0)

      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        Adressen = New List(Of Adresse)
      End Try

      Return Adressen
    End Function

    Public Function GetListByKundenNrList(plisKundenNr As List(Of String), ByRef prefstrErrMsg As String) As List(Of Adresse)
      Dim Adressen As List(Of Adresse)
      Dim AddSQL As String
      Dim Params As Dictionary(Of String, Object)

      prefstrErrMsg = ""

      Try
        AddSQL = "where "
        Params = New Dictionary(Of String, Object)
        ' With an empty list the clause becomes "where 1 = 0", which returns no rows instead of
        ' producing an empty IN ().
        If plisKundenNr.Count = 0 Then
          AddSQL &= "1 = 0"
        Else
          AddSQL &= "(" & TableAlias & ".[KundenNr] IN "
          ' One parameter per number: three numbers give "(@KundenNr0, @KundenNr1, @KundenNr2)".
          For i = 0 To plisKundenNr.Count - 1
            Params.Add(String.Format("KundenNr{0}", i), plisKundenNr(i))
          Next
          AddSQL &= "(@" & String.Join(", @", Params.Keys) & ")"
          AddSQL &= ")"
        End If

        Adressen = GetList(AddSQL, Params, prefstrErrMsg, 0)

      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        Adressen = New List(Of Adresse)
      End Try

      Return Adressen
    End Function

    Public Function GetListByPhoneNumber(pstrPhoneNumber As String, ByRef prefstrErrMsg As String) As List(Of Adresse)
      Dim Adressen As List(Of Adresse)
      Dim AddSQL As String
      Dim Params As Dictionary(Of String, Object)

      prefstrErrMsg = ""

      Try
        Dim strPhoneNumber As String = ""
        ' Removes spaces, parentheses, hyphens and slashes, so "012 / 34-5" becomes "012345".
        strPhoneNumber = Replace(Replace(Replace(Replace(Replace(pstrPhoneNumber, " ", ""), "(", ""), ")", ""), "-", ""), "/", "") ' Alle Leerzeichen und ähnliche Zeichen entfernen

        ' The same five characters are stripped from each stored number in SQL, so formatted and
        ' plain numbers compare equal. Any of Telefon1, Telefon2, Mobil1 or Mobil2 can match.
        AddSQL = "WHERE REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Telefon1, ' ', ''), '(', ''), ')', ''), '-', ''), '/', '') = @Telefon1 " &
                     "OR REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Telefon2, ' ', ''), '(', ''), ')', ''), '-', ''), '/', '') = @Telefon2 " &
                     "OR REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Mobil1, ' ', ''), '(', ''), ')', ''), '-', ''), '/', '') = @Mobil1 " &
                     "OR REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Mobil2, ' ', ''), '(', ''), ')', ''), '-', ''), '/', '') = @Mobil2"


        Params = New Dictionary(Of String, Object)
        Params.Add("Telefon1", strPhoneNumber)
        Params.Add("Telefon2", strPhoneNumber)
        Params.Add("Mobil1", strPhoneNumber)
        Params.Add("Mobil2", strPhoneNumber)
        Adressen = GetList(AddSQL, Params, prefstrErrMsg, 0)

      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        Adressen = New List(Of Adresse)
      End Try

      Return Adressen
    End Function

    ''' <summary>
    ''' Inserts the entity, generates a KundenNr first if it is empty, and writes the new RecordNr
    ''' back into the entity. The generation, the insert and the read-back run inside one
    ''' transaction scope.
    ''' </summary>
    Public Sub Insert(pEntity As Adresse, ByRef prefstrErrMsg As String)
      Dim bolKundenNrLeer As Boolean
      Dim sqlString As String
      Dim dicParams As Dictionary(Of String, Object)

      prefstrErrMsg = ""
      bolKundenNrLeer = False
      Try
        ' Complete is reached only when no step has failed. Every early Exit Sub and every
        ' exception leaves the scope without calling it.
        Using txnScope As Classes.Transactions.ITransactionScope = Classes.Transactions.TransactionScopeFactory.CreateScope
          bolKundenNrLeer = String.IsNullOrEmpty(pEntity.KundenNr)
          If bolKundenNrLeer Then
            ' Returns an empty string if Name1 is empty or no matching address is found; the
            ' insert then proceeds with an empty KundenNr.
            pEntity.KundenNr = NaechsteKundenNrFuerBuchstabe(pEntity.Name1, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
          End If

          sqlString = SQLInsertString()
          dicParams = CreateParamsDictFromEntity(pEntity)
          ' The key column is excluded from the insert, matching SQLInsertString.
          dicParams.Remove("RecordNr")

          DA.DBNonQuery(DBName, sqlString, dicParams)

          '' Den RecordNr ermitteln und in die Entity übernehmen.
          Dim adrxRepo As New AdresseRepository(DA, Adressgruppe)

          ' A separate repository is used so that this narrow filter does not clear or change this
          ' instance's cached SQL. Its select reads only RecordNr and KundenNr.
          adrxRepo.PropertiesFilter.Add("RecordNr")
          adrxRepo.PropertiesFilter.Add("KundenNr")

          Dim adressTmp As Adresse = adrxRepo.GetByKundenNr(pEntity.KundenNr, prefstrErrMsg)

          If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
          ' If the number is still empty, RecordNr is left unset, because a lookup by an empty
          ' number also matches other empty or null rows.
          If Not IsNothing(adressTmp) AndAlso Not String.IsNullOrEmpty(pEntity.KundenNr) Then
            pEntity.RecordNr = adressTmp.RecordNr
          End If

          txnScope.Complete()
        End Using

      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      Finally
        ' Runs on every exit path, including Exit Sub. If a number was generated here and the
        ' insert failed, it is removed from the entity again.
        If Not String.IsNullOrEmpty(prefstrErrMsg) And bolKundenNrLeer Then
          '' Fehler beim Insert und KundenNr war leer
          '' Also die KundenNr aus der Entity wieder entfernen.
          pEntity.KundenNr = String.Empty
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Starts from pstrKundenNr and counts upward to the first number that no address of this group
    ''' uses, formatted as seven digits. For "0000041", with 41 taken and 42 free, it returns
    ''' "0000042".
    ''' </summary>
    Public Function NaechsteKundenNr(pstrKundenNr As String, ByRef prefstrErrMsg As String) As String
      Dim lngKundenNr As Integer

      prefstrErrMsg = ""
      Try
        ' A non-numeric or empty input leaves the value at 0, which selects the fallbacks below.
        Integer.TryParse(pstrKundenNr, lngKundenNr)

        If lngKundenNr <= 0 Then
          ' Falls back to the value AdresseConfig yields for this group and DA.FirmenNr, and then
          ' to 1.
          Integer.TryParse(AdresseConfig(Adressgruppe, DA.FirmenNr), lngKundenNr)
        End If

        If lngKundenNr <= 0 Then lngKundenNr = 1

        ' Makes one GetByKundenNr query per candidate, so a long run of used numbers costs one
        ' query each.
        Do
          Dim objAdresse As Adresse

          objAdresse = GetByKundenNr(lngKundenNr.ToString("0000000"), prefstrErrMsg)
          If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return String.Empty
          If IsNothing(objAdresse) Then Exit Do

          lngKundenNr = lngKundenNr + 1
        Loop

        Return lngKundenNr.ToString("0000000")

      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        Return String.Empty
      End Try

    End Function

    Public Function NaechsteKundenNrFuerBuchstabe(pstrName As String, ByRef prefstrErrMsg As String) As String

      prefstrErrMsg = ""
      Try
        ' Nothing leaves the S-prefix splitting to be decided from the database.
        Return NaechsteKundenNrFuerBuchstabeIntern(pstrName, Nothing, prefstrErrMsg)

      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        Return String.Empty
      End Try
    End Function

    ''' <summary>
    ''' Derives a number prefix from pstrName, finds one existing address under that prefix, and
    ''' returns the next free number after that address's KundenNr. It returns an empty string if
    ''' the name is empty or no suitable address exists.
    ''' </summary>
    Private Function NaechsteKundenNrFuerBuchstabeIntern(pstrName As String, pbolErweiterteVorbesetzung As Boolean?, ByRef prefstrErrMsg As String) As String
      Dim strKundenNrVorbesetzung As String
      Dim StartKundenNr As String
      Dim objAdresse As Adresse

      prefstrErrMsg = ""

      ' An empty name gives no number and runs no query.
      If String.IsNullOrEmpty(pstrName) Then Return String.Empty

      strKundenNrVorbesetzung = pstrName.ToUpper

      ' Only names starting with S can get a prefix longer than one letter.
      If Left(strKundenNrVorbesetzung, 1) = "S" Then
        If Not pbolErweiterteVorbesetzung.HasValue Then
          ' Vielleicht ist die erweiterte Vorbesetzung notwendig
          ' Dafür den Begriff in der Adresstabelle suchen.
          pbolErweiterteVorbesetzung = DBVorbesetzungErweitert(prefstrErrMsg)
          If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return String.Empty
        End If
        ' With splitting on, "SCHMIDT" gives "SCH", "STEIN" gives "ST" and "SAND" gives "S"; with
        ' it off, all three give "S".
        If pbolErweiterteVorbesetzung.GetValueOrDefault Then
          If Left(strKundenNrVorbesetzung, 3) = "SCH" Then
            strKundenNrVorbesetzung = "SCH"
          ElseIf Left(strKundenNrVorbesetzung, 2) = "ST" Then
            strKundenNrVorbesetzung = "ST"
          Else
            strKundenNrVorbesetzung = "S"
          End If
        Else
          strKundenNrVorbesetzung = Left(strKundenNrVorbesetzung, 1)
        End If

      Else
        strKundenNrVorbesetzung = Left(strKundenNrVorbesetzung, 1)

      End If

      Dim strWHERE As String = "where "
      Dim dicParams As New Dictionary(Of String, Object)

      ' With a fixed number range, the reference row is the one whose Name1 equals the prefix
      ' itself, e.g. Name1 = 'M'.
      If AdresseConfig.FesterNummernkreis Then
        strWHERE = strWHERE & "Name1 = @Vorbesetzung"
        dicParams.Add("Vorbesetzung", strKundenNrVorbesetzung)
      Else
        ' The parameter is fixed before the umlaut cases below change strKundenNrVorbesetzung, so
        ' for "Ärger" the query still uses 'Ä%' together with 'A%'.
        dicParams.Add("Vorbesetzung", strKundenNrVorbesetzung & "%")

        Select Case strKundenNrVorbesetzung
          ' A and its umlaut Ä share one number range, and so do O with Ö and U with Ü, in either
          ' direction.
          Case "A"
            strWHERE = strWHERE & "Name1 LIKE @Vorbesetzung OR Name1 LIKE 'Ä%'"
          Case "O"
            strWHERE = strWHERE & "Name1 LIKE @Vorbesetzung OR Name1 LIKE 'Ö%'"
          Case "U"
            strWHERE = strWHERE & "Name1 LIKE @Vorbesetzung OR Name1 LIKE 'Ü%'"
          Case "Ä"
            strWHERE = strWHERE & "Name1 LIKE @Vorbesetzung OR Name1 LIKE 'A%'"
            strKundenNrVorbesetzung = "A"
          Case "Ö"
            strWHERE = strWHERE & "Name1 LIKE @Vorbesetzung OR Name1 LIKE 'O%'"
            strKundenNrVorbesetzung = "O"
          Case "Ü"
            strWHERE = strWHERE & "Name1 LIKE @Vorbesetzung OR Name1 LIKE 'U%'"
            strKundenNrVorbesetzung = "U"
          Case "S"
            ' With splitting on, S names that belong to the SCH or ST ranges are excluded.
            strWHERE = strWHERE & "Name1 LIKE @Vorbesetzung" & If(pbolErweiterteVorbesetzung.GetValueOrDefault, " AND Name1 NOT LIKE 'SCH%' AND Name1 NOT LIKE 'ST%'", "")
          Case Else
            strWHERE = strWHERE & "Name1 LIKE @Vorbesetzung"
        End Select
      End If

      ' Only the first returned row is used; the query has no order clause.
      Dim AdresseList As List(Of Adresse) = GetList(strWHERE, dicParams, prefstrErrMsg, 1)
      If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return String.Empty
      ' No address under this prefix yet, so no number is derived.
      If AdresseList.Count = 0 Then Return String.Empty

      objAdresse = AdresseList(0)

      ' Vorbesetzung aus der KundenNr ermitteln
      Dim strKundenNrBuchstabe As String

      ' With a fixed range the expression is "", so Case Else applies and compares Name1's leading
      ' characters directly. Otherwise, a leading umlaut is mapped to its base letter so that it
      ' equals the normalised prefix.
      Select Case If(AdresseConfig.FesterNummernkreis, "", Left(objAdresse.Name1.ToUpper, 1))
        Case "Ä"
          strKundenNrBuchstabe = "A"
        Case "Ö"
          strKundenNrBuchstabe = "O"
        Case "Ü"
          strKundenNrBuchstabe = "U"
        Case Else
          ' Takes as many characters as the prefix has, e.g. 3 for "SCH", so "SCHULZ" gives "SCH".
          strKundenNrBuchstabe = Left(objAdresse.Name1.ToUpper, Len(strKundenNrVorbesetzung))
      End Select

      'und wenn vorhandene Vorbesetzung = Vorbesetzung, NKZ ermitteln
      StartKundenNr = ""
      ' A mismatch, e.g. a row whose Name1 is in lower case on a case-sensitive comparison, leaves
      ' the result empty.
      If String.Equals(strKundenNrBuchstabe, strKundenNrVorbesetzung) Then
        StartKundenNr = NaechsteKundenNr(objAdresse.KundenNr, prefstrErrMsg)
        If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return String.Empty
      End If

      Return StartKundenNr

    End Function

    ''' <summary>
    ''' Writes the filtered columns of the entity to the row with the entity's RecordNr.
    ''' </summary>
    Public Sub Update(pEntity As Adresse, ByRef prefstrErrMsg As String)
      Dim sqlString As String
      Dim dicParams As Dictionary(Of String, Object)

      prefstrErrMsg = ""

      Try
        sqlString = SQLUpdateString()
        ' The where clause is added on every call because the cached text holds only the set part.
        sqlString &= " where [RecordNr] = @RecordNr"

        dicParams = CreateParamsDictFromEntity(pEntity)
        dicParams.Remove("RecordNr")

        ' RecordNr is added to a copy after the removal, so @RecordNr is always present for the
        ' where clause, whether or not the filter includes it.
        Dim dicParamsTmp As New Dictionary(Of String, Object)
        dicParams.ToList.ForEach(Sub(kvp) dicParamsTmp.Add(kvp.Key, kvp.Value))
        dicParamsTmp.Add("RecordNr", pEntity.RecordNr)

        DA.DBNonQuery(DBName, sqlString, dicParamsTmp)

      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try
    End Sub

  End Class
End Namespace
