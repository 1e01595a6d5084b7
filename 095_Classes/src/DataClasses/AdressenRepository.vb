' Loads, inserts, updates and deletes address records through DataAccess, with the address kind
' given at construction choosing the DBName that is passed with the fixed table name "Adressen" to
' every call. One shared column list drives everything: the cached SELECT, INSERT and UPDATE texts
' are built from it, the reader mapping reads the aliased result columns it names, and the
' parameter dictionary uses the same names as keys. All public methods report failures through a
' ByRef error message instead of throwing, and the lookups go through the private GetList, which
' appends a WHERE fragment to the cached SELECT text.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Threading
Imports Common.VB.Classes
Imports System.Text

Namespace DataClasses
Public Class AdressenRepository
    ''' <summary>
    ''' Both fields are set only in the constructor, so the DBName, TableAlias and cached SQL texts
    ''' of an instance never change after creation.
    ''' </summary>
    Private _AdressArt As EnumAdressArt
    Private _DA As DataAccess


#Region "Properties"
#Region "Private Properties"
    Private ReadOnly Property AdressArt As EnumAdressArt
        Get
            Return _AdressArt
        End Get
    End Property
    Private ReadOnly Property DA As DataAccess
        Get
            Return _DA
        End Get
    End Property
#End Region
#Region "Public and Friend Properties"

    ''' <summary>
    ''' A Static local in a Shared property is shared by the whole class, so the list is built once
    ''' on first access. Its order sets the column order of the generated SELECT, INSERT and UPDATE
    ''' texts, and every entry must exist in the table and in both mapping methods below.
    ''' </summary>
    Public Shared ReadOnly Property DBColumns As List(Of String)
        Get
            Static lstResult As List(Of String) = Nothing
            If IsNothing(lstResult) Then
                lstResult = New List(Of String)
                With lstResult
                    .Add("RecordNr")
                    .Add("KundenNr")
                    .Add("AdressAnrede")
                    .Add("BriefAnsprech")
                    .Add("Name1")
                    .Add("Name2")
                    .Add("Name3")
                    .Add("Name4")
                    .Add("Straße")
                    .Add("Postfach")
                    .Add("NKZ")
                    .Add("PLZ1")
                    .Add("Ort")
                    .Add("PLZ2")
                    .Add("Telefon1")
                    .Add("Telefon2")
                    .Add("Telefax")
                    .Add("Branche")
                    .Add("Notizen")
                    .Add("AnzahlBaustellen")
                    .Add("AngelegtWann")
                    .Add("GeändertWann")
                    .Add("AngelegtWer")
                    .Add("GeändertWer")
                    .Add("EigenKundenNr")
                    .Add("DatanormKZ")
                    .Add("eMail")
                    .Add("Homepage")
                    .Add("SAPKundenNr")
                    .Add("UStID")
                    .Add("Stadtteil")
                    .Add("Mobil1")
                    .Add("Mobil2")
                End With
            End If
            Return lstResult
        End Get
    End Property
    Public ReadOnly Property DBName As String
        Get
            Dim strResult As String
            ' Each of the five known kinds has its own name. Any other value falls through to an
            ' empty string, which then reaches GetTableName and the DataAccess calls unchanged.
            Select Case AdressArt
                Case [EnumAdressArt].Kunde : strResult = "SKunde"
                Case [EnumAdressArt].Interessent : strResult = "SInter"
                Case [EnumAdressArt].Lieferant : strResult = "SLiefe"
                Case [EnumAdressArt].Architekt : strResult = "SArchi"
                Case [EnumAdressArt].Sonstige : strResult = "SAdres"
                Case Else : strResult = ""
            End Select
            Return strResult
        End Get
    End Property
    Private ReadOnly Property SQLInsertString As String
        Get
            ' In an instance property a Static local belongs to that instance, so each repository
            ' builds its INSERT text once, on first use, from its own DBName.
            Static strResult As String = ""
            If String.IsNullOrEmpty(strResult) Then
                Dim stb As New StringBuilder
                Dim lstrDBColumns As New List(Of String)
                lstrDBColumns.AddRange(DBColumns)
                ' RecordNr is left out of both the column list and the value list, so Insert must
                ' also remove it from the parameter dictionary.
                lstrDBColumns.Remove("RecordNr")
                Dim strColsToInsertWithParams As New List(Of String)
                ' Parameter names replace spaces and hyphens with underscores, while the bracketed
                ' column names keep them. The keys from CreateParamsDictFromEntity are raw column
                ' names, so they match only while no column contains either character, as is true
                ' for the current list.
                lstrDBColumns.ForEach(Sub(col) strColsToInsertWithParams.Add(col.Replace(" ", "_").Replace("-", "_")))
                stb.Append("insert into " & DA.GetTableName(DBName, TableName))
                stb.Append(" ([" & (String.Join("], [", lstrDBColumns)) & "])")
                stb.Append(" values (@" & String.Join(", @", strColsToInsertWithParams) & ")")
                strResult = stb.ToString
            End If
            Return strResult
        End Get
    End Property
    Private ReadOnly Property SQLSelectString As String
        Get
            Static strResult As String = ""
            If String.IsNullOrEmpty(strResult) Then
                Dim stbSelect As New System.Text.StringBuilder
                stbSelect.Append("select ")
                ' Each column is aliased as TableAlias plus the column name, for example
                ' SKundeAdress.[Name1] as [SKundeAdressName1] for Kunde.
                ' CreateEntityFromDataReader reads exactly these aliases, so both sides must
                ' change together.
                DBColumns.ForEach(Sub(strCol) stbSelect.Append(TableAlias & ".[" & strCol & "] as [" & TableAlias & strCol & "], "))
                ' Drops the trailing ", " left by the last column. There is no WHERE clause here;
                ' GetList appends any filter after a space.
                stbSelect.Remove(stbSelect.Length - 2, 2)
                stbSelect.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                strResult = stbSelect.ToString
            End If
            Return strResult
        End Get
    End Property
    Private ReadOnly Property SQLUpdateString As String
        Get
            ' Cached per instance like the INSERT text. The result has no WHERE clause, so Update
            ' must append the RecordNr filter each time, or the statement would apply to every row
            ' of the table.
            Static strResult As String = ""
            If String.IsNullOrEmpty(strResult) Then
                Dim stbUpdate As New System.Text.StringBuilder
                Dim lstrDBColumns As New List(Of String)
                lstrDBColumns.AddRange(DBColumns)
                lstrDBColumns.Remove("RecordNr")
                stbUpdate.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                lstrDBColumns.ForEach(Sub(strColName) stbUpdate.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", "))
                stbUpdate.Remove(stbUpdate.Length - 2, 2)
                strResult = stbUpdate.ToString
            End If
            Return strResult
        End Get
    End Property
    Friend ReadOnly Property TableAlias As String
        Get
            ' Takes up to six characters of each part: Kunde gives "SKunde" & "Adress" =
            ' "SKundeAdress". It is used both as the table alias in the FROM clause and as the
            ' prefix of every selected column name.
            Return Left(DBName, 6) & Left(TableName, 6)
        End Get
    End Property
    Public Shared ReadOnly Property TableName As String
        Get
            Return "Adressen"
        End Get
    End Property


#End Region

#End Region
    Public Sub New(pDA As DataAccess, penuAdressArt As EnumAdressArt)
        _DA = pDA
        _AdressArt = penuAdressArt
    End Sub

    ''' <summary>
    ''' Passed to DBSelect as the row callback. AdressArt comes from the repository, not from the
    ''' row, because the column list has no such column. AngelegtWann and GeändertWann are read as
    ''' strings, and all values go through the DataAccess conversion helpers.
    ''' </summary>
    Friend Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As Adresse
        Dim entAdresse As New Adresse
        entAdresse.AdressArt = AdressArt
        entAdresse.RecordNr = DataAccess.CInt(pDataReader.Item(TableAlias & "RecordNr"))
        entAdresse.KundenNr = DataAccess.CStr(pDataReader.Item(TableAlias & "KundenNr"))
        entAdresse.AdressAnrede = DataAccess.CStr(pDataReader.Item(TableAlias & "AdressAnrede"))
        entAdresse.BriefAnsprech = DataAccess.CStr(pDataReader.Item(TableAlias & "BriefAnsprech"))
        entAdresse.Name1 = DataAccess.CStr(pDataReader.Item(TableAlias & "Name1"))
        entAdresse.Name2 = DataAccess.CStr(pDataReader.Item(TableAlias & "Name2"))
        entAdresse.Name3 = DataAccess.CStr(pDataReader.Item(TableAlias & "Name3"))
        entAdresse.Name4 = DataAccess.CStr(pDataReader.Item(TableAlias & "Name4"))
        entAdresse.Straße = DataAccess.CStr(pDataReader.Item(TableAlias & "Straße"))
        entAdresse.Postfach = DataAccess.CStr(pDataReader.Item(TableAlias & "Postfach"))
        entAdresse.NKZ = DataAccess.CStr(pDataReader.Item(TableAlias & "NKZ"))
        entAdresse.PLZ1 = DataAccess.CStr(pDataReader.Item(TableAlias & "PLZ1"))
        entAdresse.Ort = DataAccess.CStr(pDataReader.Item(TableAlias & "Ort"))
        entAdresse.PLZ2 = DataAccess.CStr(pDataReader.Item(TableAlias & "PLZ2"))
        entAdresse.Telefon1 = DataAccess.CStr(pDataReader.Item(TableAlias & "Telefon1"))
        entAdresse.Telefon2 = DataAccess.CStr(pDataReader.Item(TableAlias & "Telefon2"))
        entAdresse.Telefax = DataAccess.CStr(pDataReader.Item(TableAlias & "Telefax"))
        entAdresse.Branche = DataAccess.CStr(pDataReader.Item(TableAlias & "Branche"))
        entAdresse.Notizen = DataAccess.CStr(pDataReader.Item(TableAlias & "Notizen"))
        entAdresse.AnzahlBaustellen = DataAccess.CInt(pDataReader.Item(TableAlias & "AnzahlBaustellen"))
        entAdresse.AngelegtWann = DataAccess.CStr(pDataReader.Item(TableAlias & "AngelegtWann"))
        entAdresse.GeändertWann = DataAccess.CStr(pDataReader.Item(TableAlias & "GeändertWann"))
        entAdresse.AngelegtWer = DataAccess.CStr(pDataReader.Item(TableAlias & "AngelegtWer"))
        entAdresse.GeändertWer = DataAccess.CStr(pDataReader.Item(TableAlias & "GeändertWer"))
        entAdresse.EigenKundenNr = DataAccess.CStr(pDataReader.Item(TableAlias & "EigenKundenNr"))
        entAdresse.DatanormKZ = DataAccess.CStr(pDataReader.Item(TableAlias & "DatanormKZ"))
        entAdresse.eMail = DataAccess.CStr(pDataReader.Item(TableAlias & "eMail"))
        entAdresse.Homepage = DataAccess.CStr(pDataReader.Item(TableAlias & "Homepage"))
        entAdresse.SAPKundenNr = DataAccess.CStr(pDataReader.Item(TableAlias & "SAPKundenNr"))
        entAdresse.UStID = DataAccess.CStr(pDataReader.Item(TableAlias & "UStID"))
        entAdresse.Stadtteil = DataAccess.CStr(pDataReader.Item(TableAlias & "Stadtteil"))
        entAdresse.Mobil1 = DataAccess.CStr(pDataReader.Item(TableAlias & "Mobil1"))
        entAdresse.Mobil2 = DataAccess.CStr(pDataReader.Item(TableAlias & "Mobil2"))
        Return entAdresse
    End Function
    ''' <summary>
    ''' The keys are the bare column names, which must match the @ parameter names in the generated
    ''' INSERT and UPDATE texts. RecordNr is included for callers that need it and is removed again
    ''' by Insert and Update.
    ''' </summary>
    Private Function CreateParamsDictFromEntity(ByVal pEntity As Adresse) As Dictionary(Of String, Object)
        Dim dicResult As New Dictionary(Of String, Object)
        dicResult.Add("RecordNr", pEntity.RecordNr)
        dicResult.Add("KundenNr", pEntity.KundenNr)
        dicResult.Add("AdressAnrede", pEntity.AdressAnrede)
        dicResult.Add("BriefAnsprech", pEntity.BriefAnsprech)
        dicResult.Add("Name1", pEntity.Name1)
        dicResult.Add("Name2", pEntity.Name2)
        dicResult.Add("Name3", pEntity.Name3)
        dicResult.Add("Name4", pEntity.Name4)
        dicResult.Add("Straße", pEntity.Straße)
        dicResult.Add("Postfach", pEntity.Postfach)
        dicResult.Add("NKZ", pEntity.NKZ)
        dicResult.Add("PLZ1", pEntity.PLZ1)
        dicResult.Add("Ort", pEntity.Ort)
        dicResult.Add("PLZ2", pEntity.PLZ2)
        dicResult.Add("Telefon1", pEntity.Telefon1)
        dicResult.Add("Telefon2", pEntity.Telefon2)
        dicResult.Add("Telefax", pEntity.Telefax)
        dicResult.Add("Branche", pEntity.Branche)
        dicResult.Add("Notizen", pEntity.Notizen)
        dicResult.Add("AnzahlBaustellen", pEntity.AnzahlBaustellen)
        dicResult.Add("AngelegtWann", pEntity.AngelegtWann)
        dicResult.Add("GeändertWann", pEntity.GeändertWann)
        dicResult.Add("AngelegtWer", pEntity.AngelegtWer)
        dicResult.Add("GeändertWer", pEntity.GeändertWer)
        dicResult.Add("EigenKundenNr", pEntity.EigenKundenNr)
        dicResult.Add("DatanormKZ", pEntity.DatanormKZ)
        dicResult.Add("eMail", pEntity.eMail)
        dicResult.Add("Homepage", pEntity.Homepage)
        dicResult.Add("SAPKundenNr", pEntity.SAPKundenNr)
        dicResult.Add("UStID", pEntity.UStID)
        dicResult.Add("Stadtteil", pEntity.Stadtteil)
        dicResult.Add("Mobil1", pEntity.Mobil1)
        dicResult.Add("Mobil2", pEntity.Mobil2)
        Return dicResult
    End Function

    Public Sub Delete(ByVal pintRecordNr As Integer, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            ' The statement uses the plain table name without an alias, so the filter column is
            ' written unqualified.
            Dim strSQL = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("RecordNr", pintRecordNr)
            DA.DBNonQuery(DBName, strSQL, dicParams)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub
    Public Function GetByKundenNr(pstrKundenNr As String, ByRef prefstrErrMsg As String) As Adresse
        Dim entResult As Adresse = Nothing
        prefstrErrMsg = ""
        Try
            ' An empty or Nothing number widens the match to rows whose KundenNr is NULL. "" gives
            ' "where (SKundeAdress.[KundenNr] = @KundenNr or SKundeAdress.[KundenNr] is null)",
            ' while "4711" gives "where (SKundeAdress.[KundenNr] = @KundenNr)".
            Dim strAddSQL = "where (" & TableAlias & ".[KundenNr] = @KundenNr" &
                            If(String.IsNullOrEmpty(pstrKundenNr), " or " & TableAlias & ".[KundenNr] is null)", ")")

            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("KundenNr", pstrKundenNr)
            ' GetList catches its own errors and sets prefstrErrMsg, returning an empty list. In
            ' that case the result stays Nothing and the message is set. With several matches, the
            ' first row returned wins; the statement has no ORDER BY.
            Dim lstResult = GetList(strAddSQL, dicParams, prefstrErrMsg)
            If lstResult.Count > 0 Then
                entResult = lstResult(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
        Return entResult
    End Function
    Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Adresse
        Dim entResult As Adresse = Nothing
        prefstrErrMsg = ""
        Try
            Dim strAddSQL = "where " & TableAlias & ".[RecordNr] = @RecordNr"
            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("RecordNr", pintRecordNr)
            ' A missing RecordNr and a failed query both return Nothing; only prefstrErrMsg tells
            ' them apart.
            Dim lstResult = GetList(strAddSQL, dicParams, prefstrErrMsg)
            If lstResult.Count > 0 Then
                entResult = lstResult(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
        Return entResult
    End Function


    Private Function GetList(ByVal pstrAddSQL As String, ByVal pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Adresse)
        Dim lstResult As New List(Of Adresse)
        prefstrErrMsg = ""
        Try
            ' pstrAddSQL must begin with a clause such as "where" that may follow the FROM alias.
            ' An empty string leaves only a trailing space.
            Dim strSQL = SQLSelectString & " " & pstrAddSQL
            ' DBSelect calls CreateEntityFromDataReader for each row with no cancellation. OfType
            ' keeps only the Adresse items from its result before the list is built.
            lstResult = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, CancellationToken.None).OfType(Of Adresse).ToList
        Catch ex As Exception
            ' On any exception the method returns the empty list created above, never Nothing, so
            ' callers can test Count without a null check.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
        Return lstResult
    End Function

    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Adresse)
        ' The empty fragment and Nothing parameters select every row of this kind's table,
        ' unfiltered and unordered.
        Dim lstResult As List(Of Adresse) = GetList("", Nothing, prefstrErrMsg)
        Return lstResult
    End Function
    Public Sub Insert(pEntity As Adresse, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim strSQL As String = SQLInsertString
            Dim dicParams = CreateParamsDictFromEntity(pEntity)
            ' The INSERT text has no @RecordNr, so the key is removed to keep the parameters in
            ' step with the statement.
            dicParams.Remove("RecordNr")
            DA.DBNonQuery(DBName, strSQL, dicParams)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub
    Public Sub Update(pEntity As Adresse, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim strSQL As String = SQLUpdateString
            ' Appended on every call because the cached UPDATE text ends after its SET list.
            strSQL &= " where [RecordNr] = @RecordNr"
            Dim dicParams = CreateParamsDictFromEntity(pEntity)
            dicParams.Remove("RecordNr")
            Dim lstParams As New Dictionary(Of String, Object)
            ' Rebuilds the dictionary so that RecordNr is added last, after the SET values, which
            ' is the order the parameters appear in the final statement.
            dicParams.ToList.ForEach(Sub(kvp) lstParams.Add(kvp.Key, kvp.Value))
            lstParams.Add("RecordNr", pEntity.RecordNr)
            DA.DBNonQuery(DBName, strSQL, lstParams)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub
End Class
End Namespace
