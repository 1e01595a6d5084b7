' Holds one project or repair record (address fields, number, description, search term, status)
' and loads it from the database through DataAccess. The Boolean repair flag drives everything:
' GetDBName picks the database name, and the "Rep" or "Prj" prefix picks which number, description
' and search-term columns are selected, read and filtered, while the H fields and Status use the
' same column names in both cases. ReadFromDB and GetVormaskeListe both build their query with
' GetSQLReadString and fill instances through InitByDataRow. InitByDataRow writes through the
' property setters, so each string read from a row is stored non-null, trimmed and cut to its
' maximum length. GetDokuPathSubDir turns a record into a relative document folder below the
' customer's address folder.
Namespace Classes.DataClasses
    Public Class Vormaske

        'DB
        Public Const TABLENAME As String = "Vormaske"

        ''' <summary>
        ''' Upper lengths for the H address fields; each setter cuts its value to the matching
        ''' constant after trimming.
        ''' </summary>
        Public Const MAX_LENTH_HName1 As Integer = 50
        Public Const MAX_LENTH_HName2 As Integer = 50
        Public Const MAX_LENTH_HNr As Integer = 10
        Public Const MAX_LENTH_HOrt As Integer = 50
        Public Const MAX_LENTH_HPLZ As Integer = 5

        'STAMM
        Public Const MAX_LENTH_Bezeichnung As Integer = 255
        ''' <summary>
        ''' Nr is cut to 8 characters, so a longer number passed in is stored shortened and compared
        ''' shortened elsewhere.
        ''' </summary>
        Public Const MAX_LENTH_Nr As Integer = 8
        Public Const MAX_LENTH_Suchbegriff As Integer = 50

        'STATUS
        Public Const MAX_LENTH_Status As Integer = 50

        'Kennzeichen
        Public Const KZLPROJEK As String = "P"
        Public Const KZLREPARA As String = "R"

        'Daten
        Private _Bezeichnung As String
        ''' <summary>
        ''' Backing fields hold values already normalized by the setters or by Clear, so after
        ''' construction none of the strings is Nothing.
        ''' </summary>
        Private _HName1 As String
        Private _HName2 As String
        Private _HNr As String
        Private _HOrt As String
        Private _HPLZ As String
        Private _IstReparatur As Boolean
        Private _Nr As String
        Private _Status As String
        Private _Suchbegriff As String

        '---------------------------------------------------------------------------------------------
        ' Properties
        '---------------------------------------------------------------------------------------------
        Public Property Bezeichnung As String
            Get
                Bezeichnung = _Bezeichnung
            End Get
            Set(value As String)
                ' Setter order matters: Nothing becomes "", then Trim, then Left truncates; e.g. "
                ' Neubau Halle  " is stored as "Neubau Halle", and Left returns the whole string
                ' when it is shorter than the limit.
                _Bezeichnung = value
                If _Bezeichnung Is Nothing Then _Bezeichnung = ""
                _Bezeichnung = _Bezeichnung.Trim
                _Bezeichnung = Left(_Bezeichnung, MAX_LENTH_Bezeichnung)
            End Set
        End Property

        Public Property HName1 As String
            Get
                HName1 = _HName1
            End Get
            Set(value As String)
                _HName1 = value
                If _HName1 Is Nothing Then _HName1 = ""
                _HName1 = _HName1.Trim
                _HName1 = Left(_HName1, MAX_LENTH_HName1)
            End Set
        End Property

        Public Property HName2 As String
            Get
                HName2 = _HName2
            End Get
            Set(value As String)
                _HName2 = value
                If _HName2 Is Nothing Then _HName2 = ""
                _HName2 = _HName2.Trim
                _HName2 = Left(_HName2, MAX_LENTH_HName1)
            End Set
        End Property

        Public Property HNr As String
            Get
                HNr = _HNr
            End Get
            Set(value As String)
                _HNr = value
                If _HNr Is Nothing Then _HNr = ""
                _HNr = _HNr.Trim
                _HNr = Left(_HNr, MAX_LENTH_HNr)
            End Set
        End Property

        Public Property HOrt As String
            Get
                HOrt = _HOrt
            End Get
            Set(value As String)
                _HOrt = value
                If _HOrt Is Nothing Then _HOrt = ""
                _HOrt = _HOrt.Trim
                _HOrt = Left(_HOrt, MAX_LENTH_HOrt)
            End Set
        End Property

        Public Property HPLZ As String
            Get
                HPLZ = _HPLZ
            End Get
            Set(value As String)
                _HPLZ = value
                If _HPLZ Is Nothing Then _HPLZ = ""
                _HPLZ = _HPLZ.Trim
                _HPLZ = Left(_HPLZ, MAX_LENTH_HPLZ)
            End Set
        End Property

        Public Property IstReparatur As Boolean
            Get
                IstReparatur = _IstReparatur
            End Get
            Set(value As Boolean)
                _IstReparatur = value
            End Set
        End Property

        Public Property Nr As String
            Get
                Nr = _Nr
            End Get
            Set(value As String)
                _Nr = value
                If _Nr Is Nothing Then _Nr = ""
                _Nr = _Nr.Trim
                _Nr = Left(_Nr, MAX_LENTH_Nr)
            End Set
        End Property

        Public Property Status As String
            Get
                Status = _Status
            End Get
            Set(value As String)
                _Status = value
                If _Status Is Nothing Then _Status = ""
                _Status = _Status.Trim
                _Status = Left(_Status, MAX_LENTH_Status)
            End Set
        End Property

        Public Property Suchbegriff As String
            Get
                Suchbegriff = _Suchbegriff
            End Get
            Set(value As String)
                _Suchbegriff = value
                If _Suchbegriff Is Nothing Then _Suchbegriff = ""
                _Suchbegriff = _Suchbegriff.Trim
                _Suchbegriff = Left(_Suchbegriff, MAX_LENTH_Suchbegriff)
            End Set
        End Property

        '---------------------------------------------------------------------------------------------
        ' Konstruktor
        '---------------------------------------------------------------------------------------------
        Public Sub New()
            ' Clear runs in the constructor so every string field starts as "" rather than
            ' Nothing.
            Clear()
        End Sub
        '---------------------------------------------------------------------------------------------
        ' Subs / Functions
        '---------------------------------------------------------------------------------------------

        Public Sub Clear()

            _IstReparatur = False
            _HName1 = ""
            _HName2 = ""
            _HNr = ""
            _HOrt = ""
            _HPLZ = ""

            _Bezeichnung = ""
            _Nr = ""
            _Suchbegriff = ""
            _Status = ""

        End Sub

        ''' <summary>
        ''' Copies the backing fields directly and skips the setters, which is enough because the
        ''' source values were already normalized; a Nothing source raises an exception on the first
        ''' access.
        ''' </summary>
        Public Sub Copy(pSource As Vormaske)

            _IstReparatur = pSource._IstReparatur
            _HName1 = pSource._HName1
            _HName2 = pSource._HName2
            _HNr = pSource._HNr
            _HOrt = pSource._HOrt
            _HPLZ = pSource._HPLZ

            _Bezeichnung = pSource._Bezeichnung
            _Nr = pSource._Nr
            _Suchbegriff = pSource._Suchbegriff
            _Status = pSource._Status

        End Sub


        ''' <summary>
        ''' Liefert die verwendete DB Datei für die Parameter
        ''' </summary>
        ''' <param name="pbolIstReparatur"></param>
        ''' <returns></returns>
        Public Overloads Shared Function GetDBName(ByVal pbolIstReparatur As Boolean) As String
            Dim retval As String = ""

            ' The result is the first argument to DataAccess.GetTableName, so repairs and projects
            ' are read from different databases holding a table of the same name.
            retval = If(pbolIstReparatur, "Repara", "Projek")

            GetDBName = retval
        End Function

        ''' <summary>
        ''' Liefert ein SQL String für das Lesen von Projekten
        ''' </summary>
        ''' <param name="pDA"></param>
        ''' <param name="pbolReparatur"></param>
        ''' <returns></returns>
        Private Shared Function GetSQLReadString(ByVal pDA As Common.VB.Classes.DataAccess, pbolReparatur As Boolean) As String
            Dim retval As String

            ' The prefix selects the column set; for a repair the query reads RepNr,
            ' RepBezeichnung and RepSuchbegriff, for a project PrjNr, PrjBezeichnung and
            ' PrjSuchbegriff, plus the shared H columns and Status.
            Dim prefix As String = If(pbolReparatur, "Rep", "Prj")
            retval = "SELECT HName1, HName2, HNr, HOrt, HPLZ, " & prefix & "Nr, " & prefix & "Bezeichnung, " & prefix & "Suchbegriff, Status" &
                     " FROM " & pDA.GetTableName(GetDBName(pbolReparatur), TABLENAME)

            GetSQLReadString = retval
        End Function

        ''' <summary>
        ''' Assigns through the properties, so column values get trimmed and truncated; the column
        ''' names must match the select list of GetSQLReadString. On an exception it returns False
        ''' with the message, and fields set before the failure keep their new values.
        ''' </summary>
        Private Function InitByDataRow(ByVal row As DataRow, pbolReparatur As Boolean, ByRef outErrMsg As String) As Boolean
            InitByDataRow = False
            outErrMsg = ""

            Try

                Dim prefix As String = If(pbolReparatur, "Rep", "Prj")
                IstReparatur = pbolReparatur
                HName1 = Common.VB.Classes.DataAccess.CStr(row("HName1"))
                HName2 = Common.VB.Classes.DataAccess.CStr(row("HName2"))
                HNr = Common.VB.Classes.DataAccess.CStr(row("HNr"))
                HOrt = Common.VB.Classes.DataAccess.CStr(row("HOrt"))
                HPLZ = Common.VB.Classes.DataAccess.CStr(row("HPLZ"))

                Bezeichnung = Common.VB.Classes.DataAccess.CStr(row(prefix & "Bezeichnung"))
                Nr = Common.VB.Classes.DataAccess.CStr(row(prefix & "Nr"))
                Suchbegriff = Common.VB.Classes.DataAccess.CStr(row(prefix & "Suchbegriff"))
                Status = Common.VB.Classes.DataAccess.CStr(row("Status"))

                InitByDataRow = True
            Catch ex As Exception
                outErrMsg = ex.Message
            End Try

        End Function


        ''' <summary>
        ''' Liest die Daten des übergebenen Projektdatensatzes aus der DB
        ''' und setzt die Mitgliedsvariaben entsprechend
        ''' </summary>
        ''' <param name="pDA"></param>
        ''' <param name="pstrPrjNr"></param>
        ''' <returns></returns>
        Public Function ReadFromDB(ByVal pDA As Common.VB.Classes.DataAccess, pstrPrjNr As String, pbolReparatur As Boolean, ByRef prefstrErrMsg As String) As Boolean
            ReadFromDB = False
            prefstrErrMsg = ""

            Try
                ' Clearing first means that, after a failed or empty read, no values from an
                ' earlier record remain.
                Clear()
                Dim Prefix As String = If(pbolReparatur, "Rep", "Prj")
                Dim SQLString As String = GetSQLReadString(pDA, pbolReparatur)
                ' The number is passed as the parameter PrjNr rather than concatenated; the
                ' dictionary key must match the @PrjNr placeholder.
                SQLString &= " WHERE " & Prefix & "Nr=@PrjNr"
                Dim params As New Dictionary(Of String, Object)
                params.Add("PrjNr", pstrPrjNr)
                Dim DS As DataSet = pDA.DBSelectDS(pDA.GetTableName(GetDBName(pbolReparatur), TABLENAME), SQLString, params)
                ' No matching row returns False with an empty message, which lets a caller tell
                ' "not found" apart from a failure that sets the message.
                If DS.Tables(0).Rows.Count <= 0 Then Exit Try
                ' Only the first returned row is used if the number matches several rows.
                If Not InitByDataRow(DS.Tables(0).Rows(0), pbolReparatur, prefstrErrMsg) Then Exit Try
                ReadFromDB = True

            Catch ex As Exception
                prefstrErrMsg = ex.Message
            End Try

        End Function

        Public Overloads Shared Function GetDokuPathSubDir(ByVal pstrProjektNr As String,
                                               ByVal pbolIstReparatur As Boolean,
                                               ByVal pstrKundenNr As String, penuAdressArt As Adresse.EnumAdressArt) As String

            Dim retval As String = ""

            ' Example: with the address folder part A and project number 4711 the result is
            ' A\Projekt\4711; a repair gives A\Reparatur\4711.
            retval = Classes.DataClasses.Adresse.GetDokuPathSubDir(pstrKundenNr, penuAdressArt) & "\" & If(pbolIstReparatur, "Reparatur", "Projekt") & "\" & pstrProjektNr
            GetDokuPathSubDir = retval
        End Function

        Public Overloads Function GetDokuPathSubDir() As String

            ' HNr packs the address type and customer number together: its first character goes to
            ' Adresse.GetAdressArt and the rest is the customer number, so "A123" splits into "A"
            ' and "123"; an empty HNr gives "" for both.
            Dim penuAdressArt As Adresse.EnumAdressArt = Adresse.GetAdressArt(Left(Me.HNr, 1))
            Dim pstrKundenNr As String = Mid(Me.HNr, 2)

            Dim retval As String = GetDokuPathSubDir(Me.Nr, Me.IstReparatur, pstrKundenNr, penuAdressArt)
            GetDokuPathSubDir = retval
        End Function

        Public Overloads Shared Function GetVormaskeListe(pDA As Common.VB.Classes.DataAccess, pbolReparatur As Boolean,
                                                     ByRef prefErrMsg As String) As List(Of Vormaske)


            ' Stays Nothing on any failure; a query with no rows returns an empty list instead.
            GetVormaskeListe = Nothing
            prefErrMsg = ""

            Try

                Dim prefix As String = If(pbolReparatur, "Rep", "Prj")

                ' Rows come back sorted by the prefixed number column.
                Dim strSQL As String = GetSQLReadString(pDA, pbolReparatur) & " Order By " & prefix & "Nr"
                Dim DS As DataSet = pDA.DBSelectDS(GetDBName(pbolReparatur), strSQL, Nothing)
                Dim Liste As New List(Of Vormaske)
                For Each row As DataRow In DS.Tables(0).Rows
                    Dim prj As New Vormaske
                    ' One row that fails to load ends the whole call through Exit Try, so the
                    ' assignment below is skipped and the caller gets Nothing with that row's
                    ' message.
                    If Not prj.InitByDataRow(row, pbolReparatur, prefErrMsg) Then Exit Try
                    Liste.Add(prj)
                Next

                GetVormaskeListe = Liste

            Catch ex As Exception
                prefErrMsg = ex.Message
            End Try
        End Function
    End Class
End Namespace
