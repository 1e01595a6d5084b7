' Loads and saves rows of one table through a shared DataAccess object and maps each row to and
' from a MitarbStammdaten entity. The DBColumns list drives everything: the cached insert, select
' and update SQL texts are built from it, and the row reader and the parameter dictionary use the
' same names. Reads build a filter, append it to the select text and let DataAccess call
' CreateEntityFromDataReader for each row. Every public method reports failure by filling its
' ByRef error message rather than throwing, and resets that message to an empty string first.
Imports Common.VB.Classes
Imports System.Data.SqlClient
Imports System.Text
Imports Classes.DataClasses

Namespace DataClasses

Public Class MitarbStammdatenRepository

    ''' <summary>
    ''' Set once by the constructor; every SQL builder and every database call goes through it, so
    ''' it must not be Nothing.
    ''' </summary>
    Private _DA As DataAccess

    Private ReadOnly Property DA As DataAccess
        Get
            Return _DA
        End Get
    End Property

    ''' <summary>
    ''' Ordered list of the table's columns, built on first access and then kept in the Static local
    ''' for all later calls. Adding a column here adds it to the insert, select and update texts, so
    ''' the reader and the parameter dictionary below must get the same name as well.
    ''' </summary>
    Public Shared ReadOnly Property DBColumns As List(Of String)
        Get
            Static sDBCol As List(Of String)
            If IsNothing(sDBCol) Then
                sDBCol = New System.Collections.Generic.List(Of String)
                With sDBCol
                    .Add("RecordNr")
                    .Add("Nummer")
                    .Add("Personalnummer")
                    .Add("Name1")
                    .Add("Name2")
                    .Add("Name3")
                    .Add("Name4")
                    .Add("AdressAnrede")
                    .Add("BriefAnsprech")
                    .Add("Strasse")
                    .Add("Postfach")
                    .Add("NKZ")
                    .Add("PLZ1")
                    .Add("Ort")
                    .Add("PLZ2")
                    .Add("Telefon1")
                    .Add("Telefon2")
                    .Add("Telefax")
                    .Add("NotizenAdresse")
                    .Add("eMail1")
                    .Add("eMail2")
                    .Add("Mobil1")
                    .Add("Mobil2")
                    .Add("Geburtstag")
                    .Add("DatumEintritt")
                    .Add("DatumAustritt")
                    .Add("Status")
                    .Add("ExportLohn")
                    .Add("CardID")
                    .Add("ScanndyID")
                    .Add("LeistNr")
                    .Add("TomTomID")
                    .Add("AngelegtWer")
                    .Add("AngelegtWann")
                    .Add("GeaendertWer")
                    .Add("GeaendertWann")
                    .Add("Aktiv")
                    .Add("Fuehrerschein")
                    .Add("SteuerIdentNr")
                    .Add("BildPfad")
                    .Add("NotizenPerson")
                    .Add("Kontonummer")
                    .Add("Bankleitzahl")
                    .Add("BankName")
                    .Add("IBAN")
                    .Add("BIC")
                    .Add("Steuerklasse")
                    .Add("Kirchensteuer")
                    .Add("AnzahlKinder")
                    .Add("Familienstand")
                    .Add("BerufErlernt")
                    .Add("Geburtsort")
                    .Add("Krankenkasse")
                    .Add("UrlaubGesamt")
                    .Add("UrlaubGenommen")
                    .Add("UrlaubRestVorjahr")
                    .Add("KrankTage")
                    .Add("VWL")
                    .Add("Nationalitaet")
                    .Add("RentenVersNr")
                    .Add("ArbeitszeitWoche")

                End With
            End If
            Return sDBCol
        End Get
    End Property

    ''' <summary>
    ''' Passed to DataAccess both to pick the database for each call and, with TableName, to resolve
    ''' the table name.
    ''' </summary>
    Public ReadOnly Shared Property DBName As String
        Get
            Return "SMitarb"
        End Get
    End Property

    ''' <summary>
    ''' Cached insert text, built once per repository instance on first use.
    ''' </summary>
    Private _SQLInsertString As String
    Private ReadOnly Property SQLInsertString As String
        Get
            ' An empty field means not built yet; the text is never built as empty, so the check
            ' runs the builder only once.
            If String.IsNullOrEmpty(_SQLInsertString) Then
                Dim Builder As New StringBuilder
                Dim Cols As New List(Of String)
                Dim Params As List(Of String)
                With Cols
                    .AddRange(DBColumns)
                    ' RecordNr is left out of the insert, so Insert must remove the same key from
                    ' its parameters to keep names and columns matched.
                    .Remove("RecordNr")
                End With
                Params = New List(Of String)
                ' Parameter names are the column names with spaces and hyphens turned into
                ' underscores; none of the current columns contain either, so here each parameter
                ' name equals its column name.
                Cols.ForEach(Sub(col) Params.Add(col.Replace(" ", "_").Replace("-", "_")))
                Builder.Append("insert into " & DA.GetTableName(DBName, TableName))
                ' Gives, for example, " ([Nummer], [Personalnummer], ...)" followed by " values
                ' (@Nummer, @Personalnummer, ...)", with columns and parameters in the same order.
                Builder.Append(" ([" & String.Join("], [", Cols) & "])")
                Builder.Append(" values (@" & String.Join(", @", Params) & ")")
                _SQLInsertString = Builder.ToString
            End If
            Return _SQLInsertString
        End Get

    End Property

    ''' <summary>
    ''' Cached select text without any filter; GetList appends its where clause after it.
    ''' </summary>
    Private _SQLSelectString As String
    Private ReadOnly Property SQLSelectString As String
        Get
            If String.IsNullOrEmpty(_SQLSelectString) Then
                Dim Builder As New StringBuilder
                Builder.Append("select ")
                ' Each column gets the alias TableAlias plus column name, e.g. RecordNr becomes
                ' SMitarStammd.[RecordNr] as [SMitarStammdRecordNr]; CreateEntityFromDataReader
                ' looks the values up by exactly these aliases.
                DBColumns.ForEach(Sub(strCol) Builder.Append(TableAlias & ".[" & strCol & "] as [" & TableAlias & strCol & "], "))
                ' Drops the ", " left after the last column.
                Builder.Remove(Builder.Length - 2, 2)
                Builder.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                _SQLSelectString = Builder.ToString
            End If
            Return _SQLSelectString
        End Get

    End Property

    ''' <summary>
    ''' Cached update text with a set clause for every column except RecordNr and no where clause;
    ''' Update appends the where clause on each call.
    ''' </summary>
    Private _SQLUpdateString As String
    Private ReadOnly Property SQLUpdateString As String
        Get
            If String.IsNullOrEmpty(_SQLUpdateString) Then
                Dim Builder As New StringBuilder
                Dim Cols As New List(Of String)
                With Cols
                    .AddRange(DBColumns)
                    .Remove("RecordNr")
                End With
                Builder.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                ' Each column is set from a parameter named like its column, with the same
                ' underscore replacement as in the insert text.
                Cols.ForEach(Sub(strColName) Builder.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", "))
                ' Drops the trailing ", " so the where clause can follow directly.
                Builder.Remove(Builder.Length - 2, 2)
                _SQLUpdateString = Builder.ToString
            End If
            Return _SQLUpdateString
        End Get
    End Property

    ''' <summary>
    ''' Table prefix for the select text and reader keys: Left takes at most 6 characters, so
    ''' "SMitarb" gives "SMitar" and "Stammdaten" gives "Stammd", making "SMitarStammd".
    ''' </summary>
    Friend Shared ReadOnly Property TableAlias As String
        Get
            Return Left(DBName, 6) & Left(TableName, 6)
        End Get
    End Property

    Public Shared ReadOnly Property TableName As String
        Get
            Return "Stammdaten"
        End Get
    End Property

    ''' <summary>
    ''' The given DataAccess is kept for the lifetime of the repository; nothing here replaces it
    ''' later.
    ''' </summary>
    Public Sub New(pDA As DataAccess)
        _DA = pDA
    End Sub

    ''' <summary>
    ''' Builds one entity from the current reader row, reading each value by TableAlias plus column
    ''' name, so it only works on a reader produced from SQLSelectString or from a query using the
    ''' same aliases. Being Shared, it needs no repository instance and can serve as the callback
    ''' DataAccess invokes per row. Each value goes through the matching DataAccess conversion
    ''' helper for the property's type.
    ''' </summary>
    Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As MitarbStammdaten
        Dim Entity As New MitarbStammdaten
        Entity.RecordNr = DataAccess.CInt(pDataReader.Item(TableAlias & "RecordNr"))
        Entity.Nummer = DataAccess.CStr(pDataReader.Item(TableAlias & "Nummer"))
        Entity.Personalnummer = DataAccess.CStr(pDataReader.Item(TableAlias & "Personalnummer"))
        Entity.Name1 = DataAccess.CStr(pDataReader.Item(TableAlias & "Name1"))
        Entity.Name2 = DataAccess.CStr(pDataReader.Item(TableAlias & "Name2"))
        Entity.Name3 = DataAccess.CStr(pDataReader.Item(TableAlias & "Name3"))
        Entity.Name4 = DataAccess.CStr(pDataReader.Item(TableAlias & "Name4"))
        Entity.AdressAnrede = DataAccess.CStr(pDataReader.Item(TableAlias & "AdressAnrede"))
        Entity.BriefAnsprech = DataAccess.CStr(pDataReader.Item(TableAlias & "BriefAnsprech"))
        Entity.Strasse = DataAccess.CStr(pDataReader.Item(TableAlias & "Strasse"))
        Entity.Postfach = DataAccess.CStr(pDataReader.Item(TableAlias & "Postfach"))
        Entity.NKZ = DataAccess.CStr(pDataReader.Item(TableAlias & "NKZ"))
        Entity.PLZ1 = DataAccess.CStr(pDataReader.Item(TableAlias & "PLZ1"))
        Entity.Ort = DataAccess.CStr(pDataReader.Item(TableAlias & "Ort"))
        Entity.PLZ2 = DataAccess.CStr(pDataReader.Item(TableAlias & "PLZ2"))
        Entity.Telefon1 = DataAccess.CStr(pDataReader.Item(TableAlias & "Telefon1"))
        Entity.Telefon2 = DataAccess.CStr(pDataReader.Item(TableAlias & "Telefon2"))
        Entity.Telefax = DataAccess.CStr(pDataReader.Item(TableAlias & "Telefax"))
        Entity.NotizenAdresse = DataAccess.CStr(pDataReader.Item(TableAlias & "NotizenAdresse"))
        Entity.eMail1 = DataAccess.CStr(pDataReader.Item(TableAlias & "eMail1"))
        Entity.eMail2 = DataAccess.CStr(pDataReader.Item(TableAlias & "eMail2"))
        Entity.Mobil1 = DataAccess.CStr(pDataReader.Item(TableAlias & "Mobil1"))
        Entity.Mobil2 = DataAccess.CStr(pDataReader.Item(TableAlias & "Mobil2"))
        Entity.Geburtstag = DataAccess.CDate(pDataReader.Item(TableAlias & "Geburtstag"))
        Entity.DatumEintritt = DataAccess.CDate(pDataReader.Item(TableAlias & "DatumEintritt"))
        Entity.DatumAustritt = DataAccess.CDate(pDataReader.Item(TableAlias & "DatumAustritt"))
        ' Status is converted to a byte and the leave and working-time figures further down to
        ' Double, so these columns must hold values those conversions accept.
        Entity.Status = DataAccess.CByte(pDataReader.Item(TableAlias & "Status"))
        Entity.ExportLohn = DataAccess.CBool(pDataReader.Item(TableAlias & "ExportLohn"))
        Entity.CardID = DataAccess.CStr(pDataReader.Item(TableAlias & "CardID"))
        Entity.ScanndyID = DataAccess.CStr(pDataReader.Item(TableAlias & "ScanndyID"))
        Entity.LeistNr = DataAccess.CStr(pDataReader.Item(TableAlias & "LeistNr"))
        Entity.TomTomID = DataAccess.CStr(pDataReader.Item(TableAlias & "TomTomID"))
        Entity.AngelegtWer = DataAccess.CStr(pDataReader.Item(TableAlias & "AngelegtWer"))
        Entity.AngelegtWann = DataAccess.CDate(pDataReader.Item(TableAlias & "AngelegtWann"))
        Entity.GeaendertWer = DataAccess.CStr(pDataReader.Item(TableAlias & "GeaendertWer"))
        Entity.GeaendertWann = DataAccess.CDate(pDataReader.Item(TableAlias & "GeaendertWann"))
        Entity.Aktiv = DataAccess.CBool(pDataReader.Item(TableAlias & "Aktiv"))
        Entity.Fuehrerschein = DataAccess.CStr(pDataReader.Item(TableAlias & "Fuehrerschein"))
        Entity.SteuerIdentNr = DataAccess.CStr(pDataReader.Item(TableAlias & "SteuerIdentNr"))
        Entity.BildPfad = DataAccess.CStr(pDataReader.Item(TableAlias & "BildPfad"))
        Entity.NotizenPerson = DataAccess.CStr(pDataReader.Item(TableAlias & "NotizenPerson"))
        Entity.Kontonummer = DataAccess.CStr(pDataReader.Item(TableAlias & "Kontonummer"))
        Entity.Bankleitzahl = DataAccess.CStr(pDataReader.Item(TableAlias & "Bankleitzahl"))
        Entity.BankName = DataAccess.CStr(pDataReader.Item(TableAlias & "BankName"))
        Entity.IBAN = DataAccess.CStr(pDataReader.Item(TableAlias & "IBAN"))
        Entity.BIC = DataAccess.CStr(pDataReader.Item(TableAlias & "BIC"))
        Entity.Steuerklasse = DataAccess.CStr(pDataReader.Item(TableAlias & "Steuerklasse"))
        Entity.Kirchensteuer = DataAccess.CBool(pDataReader.Item(TableAlias & "Kirchensteuer"))
        Entity.AnzahlKinder = DataAccess.CInt(pDataReader.Item(TableAlias & "AnzahlKinder"))
        Entity.Familienstand = DataAccess.CStr(pDataReader.Item(TableAlias & "Familienstand"))
        Entity.BerufErlernt = DataAccess.CStr(pDataReader.Item(TableAlias & "BerufErlernt"))
        Entity.Geburtsort = DataAccess.CStr(pDataReader.Item(TableAlias & "Geburtsort"))
        Entity.Krankenkasse = DataAccess.CStr(pDataReader.Item(TableAlias & "Krankenkasse"))
        Entity.UrlaubGesamt = DataAccess.CDbl(pDataReader.Item(TableAlias & "UrlaubGesamt"))
        Entity.UrlaubGenommen = DataAccess.CDbl(pDataReader.Item(TableAlias & "UrlaubGenommen"))
        Entity.UrlaubRestVorjahr = DataAccess.CDbl(pDataReader.Item(TableAlias & "UrlaubRestVorjahr"))
        Entity.KrankTage = DataAccess.CDbl(pDataReader.Item(TableAlias & "KrankTage"))
        Entity.VWL = DataAccess.CStr(pDataReader.Item(TableAlias & "VWL"))
        Entity.Nationalitaet = DataAccess.CStr(pDataReader.Item(TableAlias & "Nationalitaet"))
        Entity.RentenVersNr = DataAccess.CStr(pDataReader.Item(TableAlias & "RentenVersNr"))
        Entity.ArbeitszeitWoche = DataAccess.CDbl(pDataReader.Item(TableAlias & "ArbeitszeitWoche"))
        Return Entity
    End Function

    ''' <summary>
    ''' Maps every entity property to a parameter keyed by its column name, RecordNr included;
    ''' Insert and Update remove RecordNr because neither the insert text nor the update's set
    ''' clause uses it. Keys must match the parameter names made from DBColumns, and each key may
    ''' appear only once because Dictionary.Add throws on duplicates.
    ''' </summary>
    Private Function CreateParamsDictFromEntity(pEntity As MitarbStammdaten) As Dictionary(Of String, Object)
        Dim arrReturn As New Dictionary(Of String, Object)
        arrReturn.Add("RecordNr", pEntity.RecordNr)
        arrReturn.Add("Nummer", pEntity.Nummer)
        arrReturn.Add("Personalnummer", pEntity.Personalnummer)
        arrReturn.Add("Name1", pEntity.Name1)
        arrReturn.Add("Name2", pEntity.Name2)
        arrReturn.Add("Name3", pEntity.Name3)
        arrReturn.Add("Name4", pEntity.Name4)
        arrReturn.Add("AdressAnrede", pEntity.AdressAnrede)
        arrReturn.Add("BriefAnsprech", pEntity.BriefAnsprech)
        arrReturn.Add("Strasse", pEntity.Strasse)
        arrReturn.Add("Postfach", pEntity.Postfach)
        arrReturn.Add("NKZ", pEntity.NKZ)
        arrReturn.Add("PLZ1", pEntity.PLZ1)
        arrReturn.Add("Ort", pEntity.Ort)
        arrReturn.Add("PLZ2", pEntity.PLZ2)
        arrReturn.Add("Telefon1", pEntity.Telefon1)
        arrReturn.Add("Telefon2", pEntity.Telefon2)
        arrReturn.Add("Telefax", pEntity.Telefax)
        arrReturn.Add("NotizenAdresse", pEntity.NotizenAdresse)
        arrReturn.Add("eMail1", pEntity.eMail1)
        arrReturn.Add("eMail2", pEntity.eMail2)
        arrReturn.Add("Mobil1", pEntity.Mobil1)
        arrReturn.Add("Mobil2", pEntity.Mobil2)
        arrReturn.Add("Geburtstag", pEntity.Geburtstag)
        arrReturn.Add("DatumEintritt", pEntity.DatumEintritt)
        arrReturn.Add("DatumAustritt", pEntity.DatumAustritt)
        arrReturn.Add("Status", pEntity.Status)
        arrReturn.Add("ExportLohn", pEntity.ExportLohn)
        arrReturn.Add("CardID", pEntity.CardID)
        arrReturn.Add("ScanndyID", pEntity.ScanndyID)
        arrReturn.Add("LeistNr", pEntity.LeistNr)
        arrReturn.Add("TomTomID", pEntity.TomTomID)
        arrReturn.Add("AngelegtWer", pEntity.AngelegtWer)
        arrReturn.Add("AngelegtWann", pEntity.AngelegtWann)
        arrReturn.Add("GeaendertWer", pEntity.GeaendertWer)
        arrReturn.Add("GeaendertWann", pEntity.GeaendertWann)
        arrReturn.Add("Aktiv", pEntity.Aktiv)
        arrReturn.Add("Fuehrerschein", pEntity.Fuehrerschein)
        arrReturn.Add("SteuerIdentNr", pEntity.SteuerIdentNr)
        arrReturn.Add("BildPfad", pEntity.BildPfad)
        arrReturn.Add("NotizenPerson", pEntity.NotizenPerson)
        arrReturn.Add("Kontonummer", pEntity.Kontonummer)
        arrReturn.Add("Bankleitzahl", pEntity.Bankleitzahl)
        arrReturn.Add("BankName", pEntity.BankName)
        arrReturn.Add("IBAN", pEntity.IBAN)
        arrReturn.Add("BIC", pEntity.BIC)
        arrReturn.Add("Steuerklasse", pEntity.Steuerklasse)
        arrReturn.Add("Kirchensteuer", pEntity.Kirchensteuer)
        arrReturn.Add("AnzahlKinder", pEntity.AnzahlKinder)
        arrReturn.Add("Familienstand", pEntity.Familienstand)
        arrReturn.Add("BerufErlernt", pEntity.BerufErlernt)
        arrReturn.Add("Geburtsort", pEntity.Geburtsort)
        arrReturn.Add("Krankenkasse", pEntity.Krankenkasse)
        arrReturn.Add("UrlaubGesamt", pEntity.UrlaubGesamt)
        arrReturn.Add("UrlaubGenommen", pEntity.UrlaubGenommen)
        arrReturn.Add("UrlaubRestVorjahr", pEntity.UrlaubRestVorjahr)
        arrReturn.Add("KrankTage", pEntity.KrankTage)
        arrReturn.Add("VWL", pEntity.VWL)
        arrReturn.Add("Nationalitaet", pEntity.Nationalitaet)
        arrReturn.Add("RentenVersNr", pEntity.RentenVersNr)
        arrReturn.Add("ArbeitszeitWoche", pEntity.ArbeitszeitWoche)

        Return arrReturn
    End Function

    ''' <summary>
    ''' Deletes the single row with the given RecordNr; a RecordNr that matches no row runs without
    ''' error and changes nothing.
    ''' </summary>
    Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
        ' Cleared first so an empty message after the call means success.
        prefstrErrMsg = ""
        Try
            Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName) _
                                        & " where [RecordNr] = @RecordNr"
            Dim Params As New Dictionary(Of String, Object)
            Params.Add("RecordNr", pintRecordNr)
            DA.DBNonQuery(DBName, strSQL, Params)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first row whose Nummer equals the given value, or Nothing when none matches or
    ''' an error occurs; the error text then sits in prefstrErrMsg.
    ''' </summary>
    Public Function GetByNummer(pstrNummer As String, ByRef prefstrErrMsg As String) As MitarbStammdaten
        Dim ret As MitarbStammdaten = Nothing
        prefstrErrMsg = ""
        Try
            ' For a Nothing or empty value the filter also accepts NULL, e.g. "" gives "where
            ' (SMitarStammd.[Nummer] = @Nummer or SMitarStammd.[Nummer] is null)"; otherwise it is
            ' "where (SMitarStammd.[Nummer] = @Nummer)".
            Dim Alias4sql As String = "where (" & TableAlias & ".[Nummer] = @Nummer" &
                                        If(String.IsNullOrEmpty(pstrNummer), " or " & TableAlias & ".[Nummer] is null)", ")")

            Dim Params As New Dictionary(Of String, Object)
            Params.Add("Nummer", pstrNummer)

            ' GetList catches its own errors and returns an empty list, so Count is always safe
            ' here; its message comes back through the same ByRef argument.
            Dim Liste As List(Of MitarbStammdaten) = GetList(Alias4sql, Params, prefstrErrMsg)
            ' With several matches only the first row the database returns is used; no order by is
            ' added.
            If Liste.Count > 0 Then ret = Liste(0)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Same pattern as GetByNummer but filtered by RecordNr; Nothing means no such row or an error,
    ''' told apart by prefstrErrMsg.
    ''' </summary>
    Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As MitarbStammdaten
        Dim ret As MitarbStammdaten = Nothing
        prefstrErrMsg = ""
        Try
            Dim Alias4sql As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
            Dim Params As New Dictionary(Of String, Object)
            Params.Add("RecordNr", pintRecordNr)

            Dim Liste As List(Of MitarbStammdaten) = GetList(Alias4sql, Params, prefstrErrMsg)
            If Liste.Count > 0 Then ret = Liste(0)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Shared read path: appends the given SQL, usually a where clause, to the cached select text
    ''' and lets DataAccess map each row through CreateEntityFromDataReader.
    ''' </summary>
    Private Function GetList(pstrAddSQL As String,
                           pdicParams As Dictionary(Of String, Object),
                           ByRef prefstrErrMsg As String
                           ) As List(Of MitarbStammdaten)
        ' Starts as an empty list so callers get an empty list, not Nothing, when the query fails.
        Dim arrReturn As New List(Of MitarbStammdaten)
        prefstrErrMsg = ""
        Try
            ' pstrAddSQL is inserted as raw SQL text; values must arrive through pdicParams, with
            ' names matching the @ placeholders in it.
            Dim strSQL As String = SQLSelectString & " " & pstrAddSQL

            ' OfType keeps only the items that are MitarbStammdaten, turning the untyped result
            ' from DBSelect into a typed list.
            arrReturn = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of MitarbStammdaten).ToList

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
        Return arrReturn
    End Function

    ''' <summary>
    ''' Reads every row of the table: no filter text and no parameters.
    ''' </summary>
    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of MitarbStammdaten)
        Dim arrReturn = GetList("", Nothing, prefstrErrMsg)
        Return arrReturn
    End Function

    ''' <summary>
    ''' Writes a new row from every entity field except RecordNr; the entity's RecordNr is ignored
    ''' and is not updated after the insert.
    ''' </summary>
    Public Sub Insert(pEntity As MitarbStammdaten, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim strSQL As String = SQLInsertString
            Dim Params As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            ' Must match the insert text, which has no RecordNr column or parameter.
            Params.Remove("RecordNr")
            DA.DBNonQuery(DBName,
                                strSQL,
                                Params)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites every column except RecordNr of the row whose RecordNr equals the entity's; if no
    ''' row matches, nothing changes and no error is reported.
    ''' </summary>
    Public Sub Update(pEntity As MitarbStammdaten, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim strSQL As String = SQLUpdateString
            ' Appended on every call; the cached text itself stays without a where clause.
            strSQL = strSQL & " where [RecordNr] = @RecordNr"
            Dim Params As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            ' Taken out so RecordNr does not appear among the set parameters; it is added back
            ' below only as the where parameter.
            Params.Remove("RecordNr")
            Dim ParamsWhere As New Dictionary(Of String, Object)
            ' Copies the set parameters into a new dictionary, to which the where parameter is
            ' added last.
            Params.ToList.ForEach(Sub(kvp) ParamsWhere.Add(kvp.Key, kvp.Value))

            ' Binds @RecordNr in the where clause to the entity's key, so the entity must carry
            ' the RecordNr it was read with.
            ParamsWhere.Add("RecordNr", pEntity.RecordNr)
            DA.DBNonQuery(DBName, strSQL, ParamsWhere)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub

End Class
End Namespace
