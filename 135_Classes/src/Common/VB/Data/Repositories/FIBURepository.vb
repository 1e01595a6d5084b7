' Reads and writes one table of per-address accounting settings (bank data, payment and delivery
' terms, discounts, tax and pallet charges) through a DataAccess object. The concrete table is
' picked by the address group given to the constructor. A shared map links entity property names
' to database column names, and the class uses it to build and cache INSERT, SELECT and UPDATE
' text; the property names also serve as SQL parameter names. PropertiesFilter narrows all three
' statements, the parameter dictionary and the fields the reader fills, and any change to it
' clears the caches. The public query and write methods catch exceptions and report them through a
' ByRef message, which is empty on success.
Imports Common.VB.Data.Entities
Imports Common.VB.Classes
Namespace Common.VB.Data.Repositories
''' <summary>
''' An instance is bound to one DataAccess and one address group, both set only in the constructor,
''' so the cached SQL never has to follow a change of table. A new column has to be added in three
''' places that must stay in step: DBColumnMapping drives the SQL text, while
''' CreateEntityFromDataReader and CreateParamsDictFromEntity read and bind each field by hand.
''' </summary>
Public Class FIBURepository
    ''' <summary>
    ''' Set only by the constructor; it selects the table prefix through DBName and is copied onto
    ''' every entity the reader creates.
    ''' </summary>
    Private _Adressgruppe As EnumAdressgruppe
    Private ReadOnly Property Adressgruppe As EnumAdressgruppe
        Get
            Return _Adressgruppe
        End Get
    End Property

    ''' <summary>
    ''' Runs every statement and resolves the table name through GetTableName.
    ''' </summary>
    Private _DA As Classes.DataAccess
    Private ReadOnly Property DA As DataAccess
        Get
            Return _DA
        End Get
    End Property

    ''' <summary>
    ''' Shared by all instances and filled on the first read of DBColumnMapping.
    ''' </summary>
    Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
    ''' <summary>
    ''' Keys are entity property names and also the SQL parameter names; values are column names.
    ''' Only Bank_Name differs, mapping to the column Bank-Name. The builders wrap every column in
    ''' square brackets, which a hyphenated name like that needs.
    ''' </summary>
    Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
        Get
            ' Lazy build: the field stays Nothing until first access, and after that the filled
            ' dictionary is returned unchanged.
            If IsNothing(_DBColumnMapping) Then
                _DBColumnMapping = New Dictionary(Of String, String)
                With _DBColumnMapping
                    .Add("KundenNr", "KundenNr")
                    .Add("Bankeinzug", "Bankeinzug")
                    .Add("Rabatt", "Rabatt")
                    .Add("Kontonummer", "Kontonummer")
                    .Add("Bankleitzahl", "Bankleitzahl")
                    .Add("Bank_Name", "Bank-Name")
                    .Add("ZBed", "ZBed")
                    .Add("ZBedText", "ZBedText")
                    .Add("ZBedSkontoZeit", "ZBedSkontoZeit")
                    .Add("ZBedSkonto", "ZBedSkonto")
                    .Add("ZBedFrist", "ZBedFrist")
                    .Add("LBed", "LBed")
                    .Add("LBedText", "LBedText")
                    .Add("MWSt", "MWSt")
                    .Add("Mahnkunde", "Mahnkunde")
                    .Add("Auftragssperre", "Auftragssperre")
                    .Add("Limit", "Limit")
                    .Add("Preisgruppe", "Preisgruppe")
                    .Add("ZuAbschlag", "ZuAbschlag")
                    .Add("Umsatz", "Umsatz")
                    .Add("AngelegtWer", "AngelegtWer")
                    .Add("AngelegtWann", "AngelegtWann")
                    .Add("GeändertWer", "GeändertWer")
                    .Add("GeändertWann", "GeändertWann")
                    .Add("Lohngruppe", "Lohngruppe")
                    .Add("SVSatz", "SVSatz")
                    .Add("Gegenkonto", "Gegenkonto")
                    .Add("Privatkunde", "Privatkunde")
                    .Add("IBAN", "IBAN")
                    .Add("BIC", "BIC")
                    .Add("PalettenMiete", "PalettenMiete")
                    .Add("PalettenLadung", "PalettenLadung")
                    .Add("PalettenAbholung", "PalettenAbholung")
                    .Add("ZBedDATEVNr", "ZBedDATEVNr")
                End With
            End If
            Return _DBColumnMapping
        End Get
    End Property


    ''' <summary>
    ''' Prefix passed to DA both as the database argument of DBSelect and DBNonQuery and as the
    ''' first argument of GetTableName; for example, Kunde gives SKunde. An address group not listed
    ''' here yields an empty string, which also shortens TableAlias to just FIBU.
    ''' </summary>
    Public ReadOnly Property DBName As String
        Get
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
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Property names to include. An empty collection means every mapped column. Names that are not
    ''' keys of DBColumnMapping add no column to the SQL and no parameter.
    ''' </summary>
    Private _PropertiesFilter As New ObjectModel.ObservableCollection(Of String)
    Public ReadOnly Property PropertiesFilter As ObjectModel.ObservableCollection(Of String)
        Get
            Return _PropertiesFilter
        End Get
    End Property
    ''' <summary>
    ''' Cached statement text. Empty means it is rebuilt on the next read, and the PropertiesFilter
    ''' change handler resets it to empty.
    ''' </summary>
    Private _SQLInsertString As String = ""
    Private ReadOnly Property SQLInsertString As String
        Get
            ' Built once per filter state. The table name from DA.GetTableName is captured here
            ' and is not looked up again until the cache is cleared.
            If String.IsNullOrEmpty(_SQLInsertString) Then
                Dim strSQL As New Text.StringBuilder
                Dim dicColumns As New Dictionary(Of String, String)
                ' nur Spalten selektieren, welche im PropertiesFilter enthalten sind
                For Each kvpColumn As KeyValuePair(Of String, String) In DBColumnMapping
                    ' Same filter test as in CreateParamsDictFromEntity, so every @name in the
                    ' statement has a matching parameter entry.
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvpColumn.Key) Then
                        dicColumns.Add(kvpColumn.Key, kvpColumn.Value)
                    End If
                Next

                ' Values and Keys of the same dictionary enumerate in matching order, so the nth
                ' column lines up with the nth parameter.
                Dim lisDBColumns As List(Of String) = dicColumns.Values.ToList
                Dim lisPropertyNames As List(Of String) = dicColumns.Keys.ToList

                ' Example: with the filter {"KundenNr", "IBAN"} the text becomes "insert into
                ' <table> ([KundenNr], [IBAN]) values (@KundenNr, @IBAN)".
                strSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
                strSQL.Append(" ([" & String.Join("], [", lisDBColumns) & "])")
                ' Parameters are named after property keys, not column names, so the column
                ' Bank-Name is fed from @Bank_Name.
                strSQL.Append(" values (@" & String.Join(", @", lisPropertyNames) & ")")
                _SQLInsertString = strSQL.ToString
            End If
            Return _SQLInsertString
        End Get
    End Property
    Private _SQLSelectString As String = ""
    Private ReadOnly Property SQLSelectString As String
        Get
            ' Rebuilt only after the cache is cleared; the filter loop below is the same one used
            ' for insert and update.
            If String.IsNullOrEmpty(_SQLSelectString) Then
                Dim strSQL As New Text.StringBuilder
                Dim dicColumns As New Dictionary(Of String, String)
                ' nur Spalten selektieren, welche im PropertiesFilter enthalten sind
                For Each kvpColumn As KeyValuePair(Of String, String) In DBColumnMapping
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvpColumn.Key) Then
                        dicColumns.Add(kvpColumn.Key, kvpColumn.Value)
                    End If
                Next

                strSQL.Append("select ")
                For Each kvpColumn As KeyValuePair(Of String, String) In dicColumns
                    ' Each column is aliased as TableAlias plus the property key, for example
                    ' SKundeFIBU.[Bank-Name] as [SKundeFIBUBank_Name]. That exact name is what
                    ' CreateEntityFromDataReader searches for, so the two must change together.
                    strSQL.Append(TableAlias & ".[" & kvpColumn.Value & "] as [" & TableAlias & kvpColumn.Key & "], ")
                Next
                ' Drops the comma and space left behind by the last column.
                strSQL.Remove(strSQL.Length - 2, 2)

                ' The table gets the same alias used in the column list. The WHERE clauses built
                ' by GetByKundenNr, GetByGegenkonto and GetListByKundenNrList qualify their
                ' columns with TableAlias for this reason.
                strSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)


                ' No WHERE is included; GetList appends the caller's clause after a space.
                _SQLSelectString = strSQL.ToString
            End If
            Return _SQLSelectString
        End Get
    End Property
    Private _SQLUpdateString As String = ""
    Private ReadOnly Property SQLUpdateString As String
        Get
            ' Holds only the SET list with no WHERE. Update appends its condition to a local copy,
            ' so the cached text itself never changes.
            If String.IsNullOrEmpty(_SQLUpdateString) Then
                Dim strSQL As New Text.StringBuilder
                Dim dicColumns As New Dictionary(Of String, String)
                ' nur Spalten selektieren, welche im PropertiesFilter enthalten sind
                For Each kvpColumn As KeyValuePair(Of String, String) In DBColumnMapping
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvpColumn.Key) Then
                        dicColumns.Add(kvpColumn.Key, kvpColumn.Value)
                    End If
                Next

                strSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                For Each kvpColumn As KeyValuePair(Of String, String) In dicColumns
                    ' Each column is assigned from the parameter named by its property key, for
                    ' example [Bank-Name]=@Bank_Name.
                    strSQL.Append("[" & kvpColumn.Value & "]=@" & kvpColumn.Key & ", ")
                Next
                ' Removes the trailing ", " after the last assignment.
                strSQL.Remove(strSQL.Length - 2, 2)
                _SQLUpdateString = strSQL.ToString
            End If
            Return _SQLUpdateString
        End Get
    End Property

    ''' <summary>
    ''' Prefix for the table alias and for every selected column alias: the first six characters of
    ''' DBName, then the first six of TableName. For example, SKunde plus FIBU gives SKundeFIBU.
    ''' Left returns the whole string when it is shorter than six characters.
    ''' </summary>
    Friend ReadOnly Property TableAlias As String
        Get
            Return Left(DBName, 6) & Left(TableName, 6)
        End Get
    End Property
    ''' <summary>
    ''' Base table name, combined with DBName through DA.GetTableName.
    ''' </summary>
    Public Shared ReadOnly Property TableName As String
        Get
            Return "FIBU"
        End Get
    End Property

    ''' <summary>
    ''' Clears all three caches on any change to the filter (add, remove, replace or clear), so the
    ''' next read rebuilds them for the new filter.
    ''' </summary>
    Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        _SQLInsertString = String.Empty
        _SQLSelectString = String.Empty
        _SQLUpdateString = String.Empty
    End Sub


    Public Sub New(pDA As DataAccess, penuAdressgruppe As EnumAdressgruppe)
        _DA = pDA
        _Adressgruppe = penuAdressgruppe
        ' Removing before adding leaves exactly one subscription. On the freshly created
        ' collection the removal does nothing.
        RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
    End Sub

    ''' <summary>
    ''' Builds one entity from the reader's current row and is passed to DA.DBSelect by GetList.
    ''' Fields are found by their alias-prefixed column name. A field missing from the result, for
    ''' example one excluded by PropertiesFilter, keeps the entity's default value instead of
    ''' raising an error.
    ''' </summary>
    Friend Function CreateEntityFromDataReader(pDataReader As IDataReader) As Entities.FIBU
        With pDataReader
            ' Column names are collected once per call, and each field lookup is then an IndexOf
            ' on this list. The match is exact, so the names must equal those produced by
            ' SQLSelectString.
            Dim lisColumns As List(Of String) = (From intColumn As Integer In Enumerable.Range(0, .FieldCount) Select .GetName(intColumn)).ToList
            Dim intIndex As Integer

            Dim objRet As New Entities.FIBU
            With objRet
                ' Not a column; it comes from the repository so the entity records which table it
                ' came from.
                .Adressgruppe = Adressgruppe
                ' Every field below follows the same steps: find the aliased column, convert it
                ' with the matching DataAccess helper (CStr, CBool, CDbl or CInt), and assign it.
                intIndex = lisColumns.IndexOf(TableAlias & "KundenNr")
                If intIndex >= 0 Then
                    .KundenNr = DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "Bankeinzug")
                If intIndex >= 0 Then
                    .Bankeinzug = DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "Rabatt")
                If intIndex >= 0 Then
                    .Rabatt = DataAccess.CDbl(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "Kontonummer")
                If intIndex >= 0 Then
                    .Kontonummer = DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "Bankleitzahl")
                If intIndex >= 0 Then
                    .Bankleitzahl = DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "Bank_Name")
                If intIndex >= 0 Then
                    .Bank_Name = DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "ZBed")
                If intIndex >= 0 Then
                    .ZBed = DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "ZBedText")
                If intIndex >= 0 Then
                    .ZBedText = DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "ZBedSkontoZeit")
                If intIndex >= 0 Then
                    .ZBedSkontoZeit = DataAccess.CInt(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "ZBedSkonto")
                If intIndex >= 0 Then
                    .ZBedSkonto = DataAccess.CDbl(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "ZBedFrist")
                If intIndex >= 0 Then
                    .ZBedFrist = DataAccess.CInt(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "LBed")
                If intIndex >= 0 Then
                    .LBed = DataAccess.CInt(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "LBedText")
                If intIndex >= 0 Then
                    .LBedText = DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "MWSt")
                If intIndex >= 0 Then
                    .MWSt = DataAccess.CDbl(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "Mahnkunde")
                If intIndex >= 0 Then
                    .Mahnkunde = DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "Auftragssperre")
                If intIndex >= 0 Then
                    .Auftragssperre = DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "Limit")
                If intIndex >= 0 Then
                    .Limit = DataAccess.CDbl(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "Preisgruppe")
                If intIndex >= 0 Then
                    .Preisgruppe = DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "ZuAbschlag")
                If intIndex >= 0 Then
                    .ZuAbschlag = DataAccess.CDbl(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "Umsatz")
                If intIndex >= 0 Then
                    .Umsatz = DataAccess.CDbl(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "AngelegtWer")
                If intIndex >= 0 Then
                    .AngelegtWer = DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "AngelegtWann")
                If intIndex >= 0 Then
                    ' AngelegtWann and GeändertWann are read through DataAccess.CStr, so they
                    ' arrive as strings, not dates.
                    .AngelegtWann = DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "GeändertWer")
                If intIndex >= 0 Then
                    .GeändertWer = DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "GeändertWann")
                If intIndex >= 0 Then
                    .GeändertWann = DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "Lohngruppe")
                If intIndex >= 0 Then
                    .Lohngruppe = DataAccess.CInt(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "SVSatz")
                If intIndex >= 0 Then
                    .SVSatz = DataAccess.CDbl(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "Gegenkonto")
                If intIndex >= 0 Then
                    .Gegenkonto = DataAccess.CInt(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "Privatkunde")
                If intIndex >= 0 Then
                    .Privatkunde = DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "IBAN")
                If intIndex >= 0 Then
                    .IBAN = DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "BIC")
                If intIndex >= 0 Then
                    .BIC = DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "PalettenMiete")
                If intIndex >= 0 Then
                    .PalettenMiete = DataAccess.CDbl(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "PalettenLadung")
                If intIndex >= 0 Then
                    .PalettenLadung = DataAccess.CDbl(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "PalettenAbholung")
                If intIndex >= 0 Then
                    .PalettenAbholung = DataAccess.CDbl(pDataReader(intIndex))
                End If
                intIndex = lisColumns.IndexOf(TableAlias & "ZBedDATEVNr")
                If intIndex >= 0 Then
                    .ZBedDATEVNr = DataAccess.CInt(pDataReader(intIndex))
                End If
            End With
            Return objRet
        End With
    End Function

    Private Function CreateParamsDictFromEntity(pEntity As Entities.FIBU) As Dictionary(Of String, Object)
        Dim dicRet As New Dictionary(Of String, Object)
        With dicRet
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KundenNr") Then
                .Add("KundenNr", pEntity.KundenNr)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bankeinzug") Then
                .Add("Bankeinzug", pEntity.Bankeinzug)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Rabatt") Then
                .Add("Rabatt", pEntity.Rabatt)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Kontonummer") Then
                .Add("Kontonummer", pEntity.Kontonummer)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bankleitzahl") Then
                .Add("Bankleitzahl", pEntity.Bankleitzahl)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bank_Name") Then
                .Add("Bank_Name", pEntity.Bank_Name)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZBed") Then
                .Add("ZBed", pEntity.ZBed)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZBedText") Then
                .Add("ZBedText", pEntity.ZBedText)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZBedSkontoZeit") Then
                .Add("ZBedSkontoZeit", pEntity.ZBedSkontoZeit)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZBedSkonto") Then
                .Add("ZBedSkonto", pEntity.ZBedSkonto)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZBedFrist") Then
                .Add("ZBedFrist", pEntity.ZBedFrist)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LBed") Then
                .Add("LBed", pEntity.LBed)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LBedText") Then
                .Add("LBedText", pEntity.LBedText)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MWSt") Then
                .Add("MWSt", pEntity.MWSt)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Mahnkunde") Then
                .Add("Mahnkunde", pEntity.Mahnkunde)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Auftragssperre") Then
                .Add("Auftragssperre", pEntity.Auftragssperre)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Limit") Then
                .Add("Limit", pEntity.Limit)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Preisgruppe") Then
                .Add("Preisgruppe", pEntity.Preisgruppe)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbschlag") Then
                .Add("ZuAbschlag", pEntity.ZuAbschlag)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Umsatz") Then
                .Add("Umsatz", pEntity.Umsatz)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWer") Then
                .Add("AngelegtWer", pEntity.AngelegtWer)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWann") Then
                .Add("AngelegtWann", pEntity.AngelegtWann)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeändertWer") Then
                .Add("GeändertWer", pEntity.GeändertWer)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeändertWann") Then
                .Add("GeändertWann", pEntity.GeändertWann)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lohngruppe") Then
                .Add("Lohngruppe", pEntity.Lohngruppe)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SVSatz") Then
                .Add("SVSatz", pEntity.SVSatz)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Gegenkonto") Then
                .Add("Gegenkonto", pEntity.Gegenkonto)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Privatkunde") Then
                .Add("Privatkunde", pEntity.Privatkunde)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("IBAN") Then
                .Add("IBAN", pEntity.IBAN)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BIC") Then
                .Add("BIC", pEntity.BIC)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PalettenMiete") Then
                .Add("PalettenMiete", pEntity.PalettenMiete)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PalettenLadung") Then
                .Add("PalettenLadung", pEntity.PalettenLadung)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PalettenAbholung") Then
                .Add("PalettenAbholung", pEntity.PalettenAbholung)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZBedDATEVNr") Then
                .Add("ZBedDATEVNr", pEntity.ZBedDATEVNr)
            End If
        End With
        Return dicRet
    End Function

    ''' <summary>
    ''' Deletes the rows whose KundenNr equals the argument. For an empty or Nothing argument the
    ''' condition also matches rows with a null KundenNr.
    ''' </summary>
    Public Sub Delete(pstrKundenNr As String, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            ' Example: for "" the text ends in "where ([KundenNr] = @KundenNr or [KundenNr] is
            ' null)"; for "100" it ends in "where ([KundenNr] = @KundenNr)". No alias is used
            ' because the delete statement declares none.
            Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName) & " where ([KundenNr] = @KundenNr" & If(String.IsNullOrEmpty(pstrKundenNr), " or [KundenNr] is null)", ")")
            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("KundenNr", pstrKundenNr)
            DA.DBNonQuery(DBName, strSQL, dicParams)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first matching entity. It returns Nothing when no row matches or the query
    ''' failed; on failure prefstrErrMsg holds the message passed back from GetList.
    ''' </summary>
    Public Function GetByKundenNr(pstrKundenNr As String, ByRef prefstrErrMsg As String) As Entities.FIBU
        Dim objRet As Entities.FIBU = Nothing
        prefstrErrMsg = ""
        Try
            Dim strAddSQL As String = "where (" & TableAlias & ".[KundenNr] = @KundenNr" & If(String.IsNullOrEmpty(pstrKundenNr), " or " & TableAlias & ".[KundenNr] is null)", ")")

            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("KundenNr", pstrKundenNr)
            ' GetList catches its own errors and returns an empty list, so a failed query arrives
            ' here as Count = 0 with the message already set.
            Dim lisFIBU As List(Of Entities.FIBU) = Me.GetList(strAddSQL, dicParams, prefstrErrMsg)
            If lisFIBU.Count > 0 Then
                objRet = lisFIBU(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
        Return objRet
    End Function

    ''' <summary>
    ''' Works like GetByKundenNr but matches on Gegenkonto. The caller's string is bound as the
    ''' parameter value, while the reader converts that column with DataAccess.CInt.
    ''' </summary>
    Public Function GetByGegenkonto(pstrGegenkonto As String, ByRef prefstrErrMsg As String) As Entities.FIBU
        Dim objRet As Entities.FIBU = Nothing
        prefstrErrMsg = ""
        Try
            Dim strAddSQL As String = "where (" & TableAlias & ".[Gegenkonto] = @Gegenkonto" & If(String.IsNullOrEmpty(pstrGegenkonto), " or " & TableAlias & ".[Gegenkonto] is null)", ")")

            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("Gegenkonto", pstrGegenkonto)
            Dim lisFIBU As List(Of Entities.FIBU) = Me.GetList(strAddSQL, dicParams, prefstrErrMsg)
            If lisFIBU.Count > 0 Then
                objRet = lisFIBU(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
        Return objRet
    End Function

    ''' <summary>
    ''' Common query path: the cached SELECT, a space, then the caller's clause.
    ''' CreateEntityFromDataReader maps the rows, and OfType keeps only FIBU entities from
    ''' DBSelect's result. On any exception it returns the empty list it started with and sets the
    ''' message.
    ''' </summary>
    Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Entities.FIBU)
        Dim lisRet As New List(Of Entities.FIBU)
        prefstrErrMsg = ""
        Try
            Dim strSQL As String = SQLSelectString & " " & pstrAddSQL

            lisRet = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of Entities.FIBU).ToList
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
        Return lisRet
    End Function

    ''' <summary>
    ''' Fetches the entities for several keys in one query, with one numbered parameter per key.
    ''' </summary>
    Public Function GetListByKundenNrList(plisKundenNr As List(Of String), ByRef prefstrErrMsg As String) As List(Of Entities.FIBU)
        prefstrErrMsg = ""
        Try
            Dim strAddSQL As String = "where "
            Dim dicParams As New Dictionary(Of String, Object)
            ' An empty list would produce "IN ()", which SQL rejects. "1 = 0" still runs the query
            ' but returns no rows.
            If plisKundenNr.Count = 0 Then
                strAddSQL &= "1 = 0"
            Else
                strAddSQL &= "(" & TableAlias & ".[KundenNr] IN "
                For n As Integer = 0 To plisKundenNr.Count - 1
                    ' Example for a Kunde repository: keys {"10", "20"} give parameters KundenNr0
                    ' and KundenNr1 and the clause "where (SKundeFIBU.[KundenNr] IN (@KundenNr0,
                    ' @KundenNr1))". Because parameters are numbered by position, duplicate keys
                    ' do not collide.
                    dicParams.Add(String.Format("KundenNr{0}", n), plisKundenNr(n))
                Next
                strAddSQL &= "(@" & String.Join(", @", dicParams.Keys) & ")"
                strAddSQL &= ")"
            End If

            Return Me.GetList(strAddSQL, dicParams, prefstrErrMsg)
        Catch ex As Exception
            ' Also reached when plisKundenNr is Nothing, since reading Count then throws; the
            ' caller gets an empty list and a message.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return New List(Of Entities.FIBU)
        End Try
    End Function
    ''' <summary>
    ''' Returns all rows of the table with the columns the current filter allows; the empty clause
    ''' leaves the SELECT unrestricted.
    ''' </summary>
    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.FIBU)
        Return Me.GetList("", Nothing, prefstrErrMsg)
    End Function

    ''' <summary>
    ''' Inserts one row containing the columns allowed by PropertiesFilter. Excluded columns are not
    ''' named in the statement, so the database supplies their values.
    ''' </summary>
    Public Sub Insert(pEntity As Entities.FIBU, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim strSQL As String = SQLInsertString
            ' The statement and the parameters both read PropertiesFilter here, one right after
            ' the other, so their names agree.
            Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            DA.DBNonQuery(DBName, strSQL, dicParams)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    Public Sub Update(pEntity As Entities.FIBU, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim strSQL As String = SQLUpdateString
            ' @KundenNr fills this WHERE clause and, when PropertiesFilter allows it, the SET list,
            ' so Update only ever writes back the key it matched on. A key cannot be changed
            ' through this method.
            strSQL &= " where ([KundenNr] = @KundenNr" & If(String.IsNullOrEmpty(pEntity.KundenNr), " or [KundenNr] is null)", ")")
            Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            ' When the filter leaves KundenNr out of the SET list, the dictionary has no such
            ' entry, yet the WHERE clause still refers to @KundenNr; this line supplies that
            ' value.
            If Not dicParams.ContainsKey("KundenNr") Then dicParams.Add("KundenNr", pEntity.KundenNr)
            DA.DBNonQuery(DBName, strSQL, dicParams)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

End Class
End Namespace
