' Reads picture records and company records from databases into lists of typed objects, using a
' shared DataAccess object for the database work. Each list method builds a SELECT statement from
' a fixed column list and a table name that DataAccess resolves from a database name, runs it
' through DBSelectDS, and fills one new instance per row through the private InitByDataRow. For
' picture records the database is chosen by address group, and for company records it is built
' from a numeric PID. Errors are reported through a ByRef message string instead of being thrown,
' and the caller then receives an empty list.
Namespace Classes.DataClasses

#Region "AdresseBild"
''' <summary>
''' One stored picture file entry, linked to an address by customer number and construction site
''' number, read from the "Bilder" table of an address group's database.
''' </summary>
Public Class AdresseBild

    Public Const TABLENAME As String = "Bilder"

#Region "PROPERTIES"

    ''' <summary>
    ''' Not read from the database; InitByDataRow takes it from the address group the list was
    ''' requested for.
    ''' </summary>
    Public Property AdressArt() As Common.VB.Data.Entities.EnumAdressgruppe
    Public Property RecordNr() As Integer
    Public Property Kundennr As String
    Public Property Baustellennr As Integer

    Public Property Dateiname As String

    Public Property Notizen As String

#End Region

#Region "INIT"

    ''' <summary>
    ''' Every new instance starts from the same defaults as Clear.
    ''' </summary>
    Public Sub New
        Clear()
    End Sub

    ''' <summary>
    ''' Init
    ''' </summary>
    Public Sub Clear()
        ' Manuell has no database in GetDBName, so a cleared record does not point to any readable
        ' source.
        AdressArt = Common.VB.Data.Entities.EnumAdressgruppe.Manuell
        RecordNr = 0
        Kundennr = ""
        Baustellennr = 0
        Dateiname = ""
        Notizen = ""

    End Sub  'Clear

    ''' <summary>
    ''' Copy
    ''' </summary>
    Public Sub Copy(pSource As AdresseBild)
        ' Copies each property value across one by one; pSource must not be Nothing, or the first
        ' access throws.
        AdressArt = pSource.AdressArt
        RecordNr = pSource.RecordNr
        Kundennr = pSource.Kundennr
        Baustellennr = pSource.Baustellennr
        Dateiname = pSource.Dateiname
        Notizen = pSource.Notizen

    End Sub  'Copy

#End Region

#Region "GETData"

    ''' <summary>
    ''' Bilder Liste übergeben
    ''' </summary>
    ''' <param name="penuAdressArt">Kunde, Interessent, Lieferant, Architekt, Sonstige</param>
    Public Shared Function GetBilderListeByDateiname(ByVal pDA As Common.VB.Classes.DataAccess,
                                     ByVal penuAdressArt As Common.VB.Data.Entities.EnumAdressgruppe,
                                     ByVal pstrDateiname As String,
                                      ByRef prefstrErrMsg As String) As List(Of AdresseBild)

        GetBilderListeByDateiname = New List(Of AdresseBild)
        prefstrErrMsg = ""
        Try
            Dim strSQLWhere As String
            ' Matches any file name that ends with the given name minus its first character. For
            ' example, "X123.jpg" becomes the pattern "%123.jpg", which matches both "A123.jpg"
            ' and "Z_123.jpg".
            strSQLWhere = "WHERE Dateiname LIKE @Dateiname"
            Dim ParamsDict As New Dictionary(Of String, Object)
            ParamsDict.Add("Dateiname", "%" & Mid(pstrDateiname, 2))

            ' GetBilderListe catches its own errors and writes the message into prefstrErrMsg, so
            ' a failure inside it arrives here as an empty list with a filled message and does not
            ' reach the Catch below.
            GetBilderListeByDateiname = GetBilderListe(pDA, penuAdressArt, prefstrErrMsg, strSQLWhere, ParamsDict)

        Catch ex As Exception
            prefstrErrMsg = ex.Message
        End Try
    End Function  'GetBilderListeByDateiname

    ''' <summary>
    ''' Bilder Liste übergeben
    ''' </summary>
    ''' <param name="penuAdressArt">Kunde, Interessent, Lieferant, Architekt, Sonstige</param>
    Public Shared Function GetBilderListeByKundenNr(ByVal pDA As Common.VB.Classes.DataAccess,
                                                    ByVal penuAdressArt As Common.VB.Data.Entities.EnumAdressgruppe,
                                                    ByVal pstrKundenNr As String,
                                                    ByRef prefstrErrMsg As String) As List(Of AdresseBild)

        GetBilderListeByKundenNr = New List(Of AdresseBild)
        prefstrErrMsg = ""
        Try
            Dim strSQLWhere As String
            ' The customer number is passed as a parameter and not joined into the SQL text.
            strSQLWhere = "WHERE KundenNr=@KundenNr"
            Dim ParamsDict As New Dictionary(Of String, Object)
            ParamsDict.Add("KundenNr", pstrKundenNr)

            GetBilderListeByKundenNr = GetBilderListe(pDA, penuAdressArt, prefstrErrMsg, strSQLWhere, ParamsDict)

        Catch ex As Exception
            prefstrErrMsg = ex.Message
        End Try
    End Function  'GetBilderListeByKundenNr

    ''' <summary>
    ''' Liste aller Bilder holen
    ''' </summary>
    ''' <param name="penuAdressArt">Kunde, Interessent, Lieferant, Architekt, Sonstige</param>
    ''' <param name="pstrSQLWhere">Where-Bedingungen; Bsp.: WHERE Kundennr=@KundenNr</param>
    ''' <param name="pParamsDict">Werte für Where-Bedingungen; Bsp.: ParamsDict.Add("@KundenNr", "K123") </param>
    Public Shared Function GetBilderListe(ByVal pDA As Common.VB.Classes.DataAccess,
                                      ByVal penuAdressArt As Common.VB.Data.Entities.EnumAdressgruppe,
                                      ByRef prefstrErrMsg As String,
                                      Optional ByVal pstrSQLWhere As String = "",
                                      Optional ByVal pParamsDict As Dictionary(Of String, Object) = Nothing) As List(Of AdresseBild)
        ' Both the start value and any exit taken before the final assignment leave the caller
        ' with this empty list.
        GetBilderListe = New List(Of AdresseBild)
        prefstrErrMsg = ""

        Try
            Dim strSQL As String
            Dim ds As DataSet

            strSQL = GetSQLReadString(pDA, penuAdressArt)
            If String.IsNullOrEmpty(pstrSQLWhere) = False Then
                ' A condition written without the keyword gets " WHERE " inserted first, matched
                ' case-insensitively after trimming. For example, "Kundennr=@KundenNr" becomes
                ' "... FROM table  WHERE  Kundennr=@KundenNr".
                If pstrSQLWhere.Trim.ToLower.StartsWith("where ") = False Then strSQL = strSQL & " WHERE "
                strSQL = strSQL & " " & pstrSQLWhere
            End If
            ' ORDER BY is always appended after the condition, so pstrSQLWhere must not contain
            ' its own ORDER BY or anything else that has to follow it.
            strSQL = strSQL & " ORDER BY Kundennr"
            ds = pDA.DBSelectDS(GetDBName(penuAdressArt), strSQL, pParamsDict)

            Dim NeueListe As New List(Of AdresseBild)
            ' Only the first table of the returned DataSet is read.
            For Each Row As System.Data.DataRow In ds.Tables(0).Rows
                Dim objRec As New AdresseBild
                ' A single row that cannot be converted ends the whole call. The rows already
                ' converted are dropped, and the empty list from the start is returned along with
                ' the row's error message.
                If objRec.InitByDataRow(Row, penuAdressArt, prefstrErrMsg) = False Then Exit Function
                NeueListe.Add(objRec)
            Next

            GetBilderListe = NeueListe

        Catch ex As Exception
            prefstrErrMsg = ex.Message
        End Try
    End Function  'GetBilderListe


    ''' <summary>
    ''' Datenbankname ermitteln
    ''' </summary>
    Public Shared Function GetDBName(ByVal penuAdressArt As Common.VB.Data.Entities.EnumAdressgruppe) As String
        ' Maps each address group to its own database name. Any other value, including Manuell,
        ' yields an empty name.
        Select Case penuAdressArt
            Case Common.VB.Data.Entities.EnumAdressgruppe.Kunde
                GetDBName = "SKunde"
            Case Common.VB.Data.Entities.EnumAdressgruppe.Interessent
                GetDBName = "SInter"
            Case Common.VB.Data.Entities.EnumAdressgruppe.Lieferant
                GetDBName = "SLiefe"
            Case Common.VB.Data.Entities.EnumAdressgruppe.Architekt
                GetDBName = "SArchi"
            Case Common.VB.Data.Entities.EnumAdressgruppe.Sonstige
                GetDBName = "SAdres"
            Case Else
                GetDBName = ""
        End Select
    End Function  'GetDBName

    ''' <summary>
    ''' SQL-Befehl zum Lesen zurückgeben
    ''' </summary>
    Private Shared Function GetSQLReadString(ByVal pDA As Common.VB.Classes.DataAccess,
                                             ByVal penuAdressArt As Common.VB.Data.Entities.EnumAdressgruppe) As String
        Dim strSql As String

        ' This column list must match the fields that InitByDataRow reads by name, or the item
        ' lookup there throws for the missing column.
        strSql = "SELECT RecordNr, Kundennr, Baustellennr, Dateiname, Notizen" &
                 " FROM " & pDA.GetTableName(GetDBName(penuAdressArt), TABLENAME)

        Return strSql
    End Function  'GetSQLReadString

    ''' <summary>
    ''' Init By DataRow
    ''' </summary>
    Private Function InitByDataRow(ByVal pRow As DataRow,
                                   ByVal penuAdressArt As Common.VB.Data.Entities.EnumAdressgruppe,
                                   ByRef prefstrErrMsg As String) As Boolean
        ' The result starts as False, so any exception below leaves it False, with the exception
        ' text in prefstrErrMsg.
        InitByDataRow = False : prefstrErrMsg = ""
        Try
            AdressArt = penuAdressArt
            ' The conversions go through the DataAccess helpers and not the VB built-ins, because
            ' the fully qualified names select the DataAccess versions.
            RecordNr = Common.VB.Classes.DataAccess.CInt(pRow.Item("RecordNr"))
            Kundennr = Common.VB.Classes.DataAccess.CStr(pRow.Item("Kundennr"))
            Baustellennr = Common.VB.Classes.DataAccess.CInt(pRow.Item("Baustellennr"))
            Dateiname = Common.VB.Classes.DataAccess.CStr(pRow.Item("Dateiname"))
            Notizen = Common.VB.Classes.DataAccess.CStr(pRow.Item("Notizen"))

            Return True
        Catch ex As Exception
            prefstrErrMsg = ex.Message
        End Try
    End Function  'InitByDataRow

#End Region

End Class  'AdresseBild
#End Region

#Region "cdPID Firma"
''' <summary>
''' One company row from the "Firma" table of a database whose name is derived from a numeric PID.
''' </summary>
Public Class cdPID_Firma
    Public Const TABLENAME As String = "Firma"

#Region "PROPERTIES"
    ''' <summary>
    ''' PID der Datenbank
    ''' </summary>
    Public Property PID() As Integer
    ''' <summary>
    ''' Unlike PID, this comes from the row itself.
    ''' </summary>
    Public Property RecordNr() As Integer
    Public Property Firmenname() As String
    Public Property Brief() As String

    Public Property AngelegtWer() As String
    ''' <summary>
    ''' The creation and change stamps are kept as strings exactly as DataAccess.CStr returns them;
    ''' no date parsing happens here.
    ''' </summary>
    Public Property AngelegtWann() As String

    Public Property GeändertWer() As String
    Public Property GeändertWann() As String

#End Region

#Region "INIT"
    Public Sub New()
        Call Clear()
    End Sub

    ''' <summary>
    ''' Init
    ''' </summary>
    Public Sub Clear()
        ' PID 0 would select the database "cd0" in GetDBName.
        PID = 0
        RecordNr = 0
        Firmenname = ""
        Brief = ""
        AngelegtWer = ""
        AngelegtWann = ""

        GeändertWer = ""
        GeändertWann = ""
    End Sub  'Clear

    ''' <summary>
    ''' Copy
    ''' </summary>
    Public Sub Copy(pSource As cdPID_Firma)
        ' Takes over every property including PID, so the copy refers to the same database as the
        ' source.
        PID = pSource.PID
        RecordNr = pSource.RecordNr
        Firmenname = pSource.Firmenname
        Brief = pSource.Brief

        AngelegtWer = pSource.AngelegtWer
        AngelegtWann = pSource.AngelegtWann

        GeändertWer = pSource.GeändertWer
        GeändertWann = pSource.GeändertWann
    End Sub  'Copy

#End Region

#Region "Methoden"

    Public Shared Function GetDBName(pintPID As Integer) As String
        ' Builds the database name from the PID. For example, PID 7 gives "cd7"; the decimal text
        ' is used with no padding.
        Return "cd" & pintPID.ToString
    End Function

    ''' <summary>
    ''' Liste CD-Firmenliste übergeben
    ''' </summary>
    Public Shared Function GetFirmenListe(ByVal pDA As Common.VB.Classes.DataAccess,
                                          ByVal pintPID As Integer,
                                          ByRef prefstrErrMsg As String) As List(Of cdPID_Firma)
        GetFirmenListe = New List(Of cdPID_Firma)
        prefstrErrMsg = ""

        Try
            Dim strSQL As String
            Dim ds As DataSet

            ' Reads every company row without a filter, sorted by RecordNr.
            strSQL = GetSQLReadString(pDA, pintPID)
            strSQL = strSQL & " ORDER BY RecordNr"

            ds = pDA.DBSelectDS(GetDBName(pintPID), strSQL, Nothing)

            Dim NeueListe As New List(Of cdPID_Firma)
            For Each Row As System.Data.DataRow In ds.Tables(0).Rows
                Dim objRec As New cdPID_Firma
                ' As with the picture list, one failing row discards the whole result and returns
                ' the empty list created at the start.
                If objRec.InitByDataRow(Row, pintPID, prefstrErrMsg) = False Then Exit Function
                NeueListe.Add(objRec)
            Next

            GetFirmenListe = NeueListe

        Catch ex As Exception
            prefstrErrMsg = ex.Message
        End Try
    End Function  'GetFirmenListe

    Private Shared Function GetSQLReadString(ByVal pDA As Common.VB.Classes.DataAccess,
                                             ByVal pintPID As Integer) As String
        Dim strSql As String
        ' The column names, including the umlaut in GeändertWer and GeändertWann, must match the
        ' names that InitByDataRow reads.
        strSql = "SELECT RecordNr, Firmenname, Brief, AngelegtWer, AngelegtWann, GeändertWer, GeändertWann" &
                 " FROM " & pDA.GetTableName(GetDBName(pintPID), TABLENAME)

        Return strSql
    End Function  'GetSQLReadString

    ''' <summary>
    ''' Init By DataRow
    ''' </summary>
    Private Function InitByDataRow(ByVal pRow As DataRow,
                                   ByVal pintPID As Integer,
                                   ByRef prefstrErrMsg As String) As Boolean
        InitByDataRow = False : prefstrErrMsg = ""
        Try
            ' The PID is not a column; it is taken from the argument so that each record knows
            ' which "cd" database it came from.
            PID = pintPID
            RecordNr = Common.VB.Classes.DataAccess.CInt(pRow.Item("RecordNr"))
            Firmenname = Common.VB.Classes.DataAccess.CStr(pRow.Item("Firmenname"))
            Brief = Common.VB.Classes.DataAccess.CStr(pRow.Item("Brief"))

            AngelegtWer = Common.VB.Classes.DataAccess.CStr(pRow.Item("AngelegtWer"))
            AngelegtWann = Common.VB.Classes.DataAccess.CStr(pRow.Item("AngelegtWann"))
            GeändertWer = Common.VB.Classes.DataAccess.CStr(pRow.Item("GeändertWer"))
            GeändertWann = Common.VB.Classes.DataAccess.CStr(pRow.Item("GeändertWann"))

            Return True
        Catch ex As Exception
            ' The result stays False here because of the initial assignment, and the caller stops
            ' on that value.
            prefstrErrMsg = ex.Message
        End Try

    End Function 'InitByDataRow

#End Region

End Class  'cdPID_Firma
#End Region

End Namespace
