' Holds one record of the Vormaske table, which lives in either a project database or a repair
' database, and moves it between a DataRow, the object and an UPDATE statement. The boolean repair
' flag decides three things: the database name from GetDBName, the column prefix "Rep" or "Prj"
' for number, description and search term, and whether the four group and GAEB columns are read or
' written. ReadFromDB and GetVormaskeListe build their SELECT with GetSQLReadString and fill
' objects through InitByDataRow, which stores the flag in IstReparatur. UpdateInDB relies on that
' stored flag to write back to the same database and column set.
Namespace Classes.DataClasses
Public Class Vormaske
    Public Const TABLENAME As String = "Vormaske"
    ''' <summary>
    ''' The MAX_LENTH constants limit the text that the string setters keep; for example, HPLZ set
    ''' to "123456" is stored as "12345".
    ''' </summary>
    Public Const MAX_LENTH_GAEBIMPOFile As Integer = 50
    Public Const MAX_LENTH_HName1 As Integer = 50
    Public Const MAX_LENTH_HName2 As Integer = 50
    Public Const MAX_LENTH_HNr As Integer = 10
    Public Const MAX_LENTH_HOrt As Integer = 50
    Public Const MAX_LENTH_HPLZ As Integer = 5
    Public Const MAX_LENTH_Bezeichnung As Integer = 255
    Public Const MAX_LENTH_Nr As Integer = 8
    Public Const MAX_LENTH_Suchbegriff As Integer = 50
    Public Const MAX_LENTH_Status As Integer = 50


    Public Const KZLPROJEK As String = "P"
    Public Const KZLREPARA As String = "R"

    Private _AutoNr As Boolean
    Private _Bezeichnung As String
    Private _Fremdgruppe As Integer
    Private _GAEBIMPOFile As String

    Private _HName1 As String
    Private _HName2 As String
    Private _HNr As String
    Private _HOrt As String
    Private _HPLZ As String

    ''' <summary>
    ''' Chooses the database, column prefix and column set in UpdateInDB; InitByDataRow sets it from
    ''' the flag used for reading.
    ''' </summary>
    Private _IstReparatur As Boolean

    Private _Lohngruppe As Integer
    Private _Materialgruppe As Integer

    Private _Nr As String

    ''' <summary>
    ''' Key of the row in the WHERE clause of UpdateInDB; Clear sets it to 0, which UpdateInDB
    ''' rejects.
    ''' </summary>
    Private _RecordNr As Integer

    Private _Status As String
    Private _Suchbegriff As String

    Public Property AutoNr() As Boolean
        Get
            AutoNr = _AutoNr
        End Get
        Set(ByVal Value As Boolean)
            _AutoNr = Value
        End Set
    End Property

    Public Property Bezeichnung() As String
        Get
            Bezeichnung = _Bezeichnung
        End Get
        Set(ByVal Value As String)
            ' Nothing becomes "" first, so Trim cannot throw on a null value; trimming runs before
            ' truncation, so surrounding blanks do not use up the length limit.
            _Bezeichnung = If(value Is Nothing, "", value)
            _Bezeichnung = _Bezeichnung.Trim
            ' Left returns the whole string when it is shorter than the limit; a 300-character
            ' text keeps its first 255 characters.
            _Bezeichnung = Microsoft.VisualBasic.Left(_Bezeichnung, MAX_LENTH_Bezeichnung)
        End Set
    End Property

    Public Property Fremdgruppe() As Integer
        Get
            Fremdgruppe = _Fremdgruppe
        End Get
        Set(ByVal value As Integer)
            _Fremdgruppe = value
        End Set
    End Property

    Public Property GAEBIMPOFile() As String
        Get
            GAEBIMPOFile = _GAEBIMPOFile
        End Get
        Set(ByVal Value As String)
            _GAEBIMPOFile = If(value Is Nothing, "", value)
            _GAEBIMPOFile = _GAEBIMPOFile.Trim
            _GAEBIMPOFile = Microsoft.VisualBasic.Left(_GAEBIMPOFile, MAX_LENTH_GAEBIMPOFile)
        End Set
    End Property

    Public Property HName1() As String
        Get
            HName1 = _HName1
        End Get
        Set(ByVal Value As String)
            _HName1 = If(value Is Nothing, "", value)
            _HName1 = _HName1.Trim
            _HName1 = Microsoft.VisualBasic.Left(_HName1, MAX_LENTH_HName1)
        End Set
    End Property

    Public Property HName2() As String
        Get
            HName2 = _HName2
        End Get
        Set(ByVal Value As String)
            _HName2 = If(Value Is Nothing, "", Value)
            _HName2 = _HName2.Trim
            _HName2 = Microsoft.VisualBasic.Left(_HName2, MAX_LENTH_HName2)
        End Set
    End Property

    Public Property HNr() As String
        Get
            HNr = _HNr
        End Get
        Set(ByVal Value As String)
            _HNr = If(Value Is Nothing, "", Value)
            _HNr = _HNr.Trim
            _HNr = Microsoft.VisualBasic.Left(_HNr, MAX_LENTH_HNr)
        End Set
    End Property

    Public Property HOrt() As String
        Get
            HOrt = _HOrt
        End Get
        Set(ByVal Value As String)
            _HOrt = If(Value Is Nothing, "", Value)
            _HOrt = _HOrt.Trim
            _HOrt = Microsoft.VisualBasic.Left(_HOrt, MAX_LENTH_HOrt)
        End Set
    End Property

    Public Property HPLZ() As String
        Get
            HPLZ = _HPLZ
        End Get
        Set(ByVal Value As String)
            ' Example: " 123456 " is trimmed to "123456" and then cut to "12345"; every string
            ' setter in this class follows the same null, trim and truncate steps.
            _HPLZ = If(Value Is Nothing, "", Value)
            _HPLZ = _HPLZ.Trim
            _HPLZ = Microsoft.VisualBasic.Left(_HPLZ, MAX_LENTH_HPLZ)
        End Set
    End Property

    Public Property IstReparatur() As Boolean
        Get
            IstReparatur = _IstReparatur
        End Get
        Set(ByVal value As Boolean)
            _IstReparatur = value
        End Set
    End Property

    Public Property Lohngruppe() As Integer
        Get
            Lohngruppe = _Lohngruppe
        End Get
        Set(ByVal value As Integer)
            _Lohngruppe = value
        End Set
    End Property

    Public Property Materialgruppe() As Integer
        Get
            Materialgruppe = _Materialgruppe
        End Get
        Set(ByVal value As Integer)
            _Materialgruppe = value
        End Set
    End Property

    Public Property Nr() As String
        Get
            Nr = _Nr
        End Get
        Set(ByVal Value As String)
            ' Nr is the value that ReadFromDB matches against the prefixed Nr column, and it is
            ' cut to 8 characters.
            _Nr = If(value Is Nothing, "", value)
            _Nr = _Nr.Trim
            _Nr = Microsoft.VisualBasic.Left(_Nr, MAX_LENTH_Nr)
        End Set
    End Property

    Public Property RecordNr() As Integer
        Get
            RecordNr = _RecordNr
        End Get
        Set(ByVal Value As Integer)
            _RecordNr = Value
        End Set
    End Property

    Public Property Status() As String
        Get
            Status = _Status
        End Get
        Set(ByVal Value As String)
            _Status = If(value Is Nothing, "", value)
            _Status = _Status.Trim
            _Status = Microsoft.VisualBasic.Left(_Status, MAX_LENTH_Status)
        End Set
    End Property

    Public Property Suchbegriff() As String
        Get
            Suchbegriff = _Suchbegriff
        End Get
        Set(ByVal Value As String)
            _Suchbegriff = If(Value Is Nothing, "", Value)
            _Suchbegriff = _Suchbegriff.Trim
            _Suchbegriff = Microsoft.VisualBasic.Left(_Suchbegriff, MAX_LENTH_Suchbegriff)
        End Set
    End Property

    Public Sub New()
        ' Clear runs here so string fields start as "" rather than Nothing, and the three group
        ' numbers start at 1.
        Clear()
    End Sub

    ''' <summary>
    ''' Alle Eigenschaften auf ihren Vorgabewert setzen
    ''' </summary>
    Public Sub Clear()
        ' Clear writes the backing fields directly, so no setter normalization runs; IstReparatur
        ' is also reset to False.
        _RecordNr = 0
        _AutoNr = False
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
        ' The default of 1 for the three groups matches the values InitByDataRow assigns to repair
        ' rows.
        _Fremdgruppe = 1
        _Materialgruppe = 1
        _Lohngruppe = 1
        _GAEBIMPOFile = ""
    End Sub

    ''' <summary>
    ''' Inhalt aus pSource in mir selbst kopieren
    ''' </summary>
    ''' <param name="pSource">zu kopierendes Objekt</param>
    Public Sub Copy(ByVal pSource As Vormaske)
        ' Copies field by field, including RecordNr and IstReparatur, so a later UpdateInDB on the
        ' copy targets the same row in the same database. Sharing string references does not link
        ' the two objects, because strings are immutable.
        _RecordNr = pSource._RecordNr
        _AutoNr = pSource._AutoNr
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
        'Felder welche nicht für Reparatur generiert werden 
        _Fremdgruppe = pSource._Fremdgruppe
        _Materialgruppe = pSource._Materialgruppe
        _Lohngruppe = pSource._Lohngruppe
        _GAEBIMPOFile = pSource._GAEBIMPOFile
    End Sub

    ''' <summary>
    ''' Name der Datenbank, für Projekte bzw. Reparaturen
    ''' </summary>
    ''' <param name="pbolIstReparatur">Parameterbeschreibung</param>
    Public Shared Function GetDBName(ByVal pbolIstReparatur As Boolean) As String
        ' Returns the database name that is passed to DBSelect, DBNonQuery and GetTableName.
        GetDBName = If(pbolIstReparatur, "Repara", "Projek")
    End Function

    ''' <summary>
    ''' Liste mit allen Vormaske 
    ''' </summary>
    ''' <param name="pDA">Parameterbeschreibung</param>
    ''' <param name="pbolReparatur">Parameterbeschreibung</param>
    Public Shared Function GetVormaskeListe(ByVal pDA As Common.Classes.DataAccess, ByVal pbolReparatur As Boolean) As List(Of Vormaske)
        ' This empty list is replaced by lstVormaske when the function ends.
        GetVormaskeListe = New List(Of Vormaske)
        Dim strProjektNr As String = If(pbolReparatur, "Rep", "Prj")
        ' The sort column follows the prefix; for repairs the query ends with " Order By RepNr".
        Dim strSQL As String = GetSQLReadString(pDA, pbolReparatur) & " Order By " & strProjektNr & "Nr"
        Dim dsUser As DataSet = pDA.DBSelect(GetDBName(pbolReparatur), strSQL, Nothing)
        Dim lstVormaske As New List(Of Vormaske)
        ' One object is built per returned row; an empty result gives an empty list, not Nothing.
        For Each row As DataRow In dsUser.Tables(0).Rows
            Dim objVormaske As New Vormaske
            objVormaske.InitByDataRow(row, pbolReparatur)
            lstVormaske.Add(objVormaske)
        Next
        GetVormaskeListe = lstVormaske
    End Function

    ''' <summary>
    ''' SQL-String für Datenbankabfragen generieren
    ''' </summary>
    ''' <param name="pDA">Parameterbeschreibung</param>
    ''' <param name="pbolReparatur">Parameterbeschreibung</param>
    Private Shared Function GetSQLReadString(ByVal pDA As Common.Classes.DataAccess, ByVal pbolReparatur As Boolean) As String
        Dim strProjektNr As String = If(pbolReparatur, "Rep", "Prj")
        ' For a repair the query becomes "SELECT RecordNr, AutoNr, HName1, HName2, HNr, HOrt,
        ' HPLZ, RepNr, RepBezeichnung, RepSuchbegriff, Status" followed by the FROM part.
        GetSQLReadString = "SELECT RecordNr, AutoNr, HName1, HName2, HNr, HOrt, HPLZ, " & strProjektNr & "Nr, " & strProjektNr & "Bezeichnung, " & strProjektNr & "Suchbegriff, Status"
        ' Only project queries select these four columns, which is why InitByDataRow must not read
        ' them from repair rows.
        If Not pbolReparatur Then GetSQLReadString &= ", Fremdgruppe, Materialgruppe, Lohngruppe, GAEBIMPOFile"
        ' The table name is resolved by DataAccess from the database name and TABLENAME.
        GetSQLReadString &= " FROM " & pDA.GetTableName(GetDBName(pbolReparatur), TABLENAME)
    End Function

    ''' <summary>
    ''' Vormaske initalisieren
    ''' </summary>
    ''' <param name="row">Datarow für die Initalisierung von Vormaske</param>
    ''' <param name="pbolReparatur">Parameterbeschreibung</param>
    Private Sub InitByDataRow(ByVal row As DataRow, ByVal pbolReparatur As Boolean)
        Dim strProjektNr As String = If(pbolReparatur, "Rep", "Prj")
        ' The flag is stored first so that a later UpdateInDB uses the same database and column
        ' set as this read.
        IstReparatur = pbolReparatur
        ' Values are assigned through the public properties, so every string read from the row is
        ' trimmed and truncated like user input.
        RecordNr = Common.Classes.DataAccess.CInt(row("RecordNr"))
        AutoNr = Common.Classes.DataAccess.CBool(row("AutoNr"))
        HName1 = Common.Classes.DataAccess.CStr(row("HName1"))
        HName2 = Common.Classes.DataAccess.CStr(row("HName2"))
        HNr = Common.Classes.DataAccess.CStr(row("HNr"))
        HOrt = Common.Classes.DataAccess.CStr(row("HOrt"))
        HPLZ = Common.Classes.DataAccess.CStr(row("HPLZ"))
        ' The prefixed column names here must match those selected by GetSQLReadString for the
        ' same flag.
        Bezeichnung = Common.Classes.DataAccess.CStr(row(strProjektNr & "Bezeichnung"))
        Nr = Common.Classes.DataAccess.CStr(row(strProjektNr & "Nr"))
        Suchbegriff = Common.Classes.DataAccess.CStr(row(strProjektNr & "Suchbegriff"))
        Status = Common.Classes.DataAccess.CStr(row("Status"))
        'Felder welche nicht für Reparatur generiert werden 
        Fremdgruppe = If(pbolReparatur, 1, Common.Classes.DataAccess.CInt(row("Fremdgruppe")))
        Materialgruppe = If(pbolReparatur, 1, Common.Classes.DataAccess.CInt(row("Materialgruppe")))
        Lohngruppe = If(pbolReparatur, 1, Common.Classes.DataAccess.CInt(row("Lohngruppe")))
        GAEBIMPOFile = If(pbolReparatur, "", Common.Classes.DataAccess.CStr(row("GAEBIMPOFile")))
    End Sub


    ''' <summary>
    ''' Vormaske laden
    ''' </summary>
    ''' <param name="pDA">Parameterbeschreibung</param>
    ''' <param name="pstrPrjNr">Parameterbeschreibung</param>
    ''' <param name="pbolReparatur">Parameterbeschreibung</param>
    Public Function ReadFromDB(ByVal pDA As Common.Classes.DataAccess, ByVal pstrPrjNr As String, ByVal pbolReparatur As Boolean) As Boolean
        ReadFromDB = False
        ' Clearing first means a lookup with no match leaves the object in its default state and
        ' returns False.
        Clear()
        'SQL-String generieren
        Dim strProjektNr As String = If(pbolReparatur, "Rep", "Prj")
        Dim strSQL As String = GetSQLReadString(pDA, pbolReparatur)
        ' The number is passed as the parameter @PrjNr instead of being concatenated; only the
        ' column name varies, for example " WHERE PrjNr=@PrjNr" for projects.
        strSQL &= " WHERE " & strProjektNr & "Nr=@PrjNr"
        'Parameter füllen
        Dim dctParameter As New Dictionary(Of String, Object)
        dctParameter.Add("PrjNr", pstrPrjNr)
        'Daten lesen
        Dim dsVormaske As DataSet = pDA.DBSelect(GetDBName(pbolReparatur), strSQL, dctParameter)
        ' No matching row returns False; if several rows match, only the first one is used.
        If dsVormaske.Tables(0).Rows.Count <= 0 Then Exit Function
        Dim row As DataRow = dsVormaske.Tables(0).Rows(0)
        InitByDataRow(row, pbolReparatur)
        ReadFromDB = True
    End Function

    ''' <summary>
    ''' Aktuelles Objekt updaten
    ''' </summary>
    ''' <param name="pDA">Parameterbeschreibung</param>
    Public Sub UpdateInDB(ByVal pDA As Common.Classes.DataAccess)
        Dim strProjektNr As String = If(IstReparatur, "Rep", "Prj")
        ' A record that was never loaded still has RecordNr 0 from Clear, so the update throws
        ' instead of running; the parameter name reads, for example, "Projek_Vormaske.RecordNr".
        If RecordNr <= 0 Then Throw New ArgumentException("Ungültige RecordNr: 0", GetDBName(IstReparatur) & "_Vormaske.RecordNr")
        'SQL-String generieren
        Dim strSQL As String =
            "update " & pDA.GetTableName(GetDBName(IstReparatur), TABLENAME)
        ' Column names carry the Rep or Prj prefix, but the parameter names do not, so the
        ' dictionary below uses the plain names.
        strSQL &= " set AutoNr=@AutoNr, HName1=@HName1, HName2=@HName2, HNr=@HNr, HOrt=@HOrt, HPLZ=@HPLZ, " &
                  strProjektNr & "Bezeichnung=@Bezeichnung"
        strSQL &= ", " & strProjektNr & "Nr=@Nr, " & strProjektNr & "Suchbegriff=@Suchbegriff, Status=@Status"
        ' Only projects write the four extra columns; this condition must stay in step with the
        ' conditional parameters added below.
        If Not IstReparatur Then strSQL &= ", Fremdgruppe=@Fremdgruppe, Materialgruppe=@Materialgruppe, Lohngruppe=@Lohngruppe, GAEBIMPOFile=@GAEBIMPOFile"
        strSQL &= " where RecordNr=@RecordNr"
        'Parameter auffüllen
        Dim dctParameter As New Dictionary(Of String, Object)
        dctParameter.Add("AutoNr", AutoNr)
        dctParameter.Add("HName1", HName1)
        dctParameter.Add("HName2", HName2)
        dctParameter.Add("HNr", HNr)
        dctParameter.Add("HOrt", HOrt)
        dctParameter.Add("HPLZ", HPLZ)
        dctParameter.Add("Bezeichnung", Bezeichnung)
        dctParameter.Add("Nr", Nr)
        dctParameter.Add("Suchbegriff", Suchbegriff)
        dctParameter.Add("Status", Status)
        ' The same IstReparatur check as in the SET clause, so every placeholder has exactly one
        ' matching parameter.
        If Not IstReparatur Then dctParameter.Add("Fremdgruppe", Fremdgruppe)
        If Not IstReparatur Then dctParameter.Add("Materialgruppe", Materialgruppe)
        If Not IstReparatur Then dctParameter.Add("Lohngruppe", Lohngruppe)
        If Not IstReparatur Then dctParameter.Add("GAEBIMPOFile", GAEBIMPOFile)
        ' RecordNr appears only in the WHERE clause, so an update never changes the key.
        dctParameter.Add("RecordNr", RecordNr)
        pDA.DBNonQuery(GetDBName(IstReparatur), strSQL, dctParameter)
    End Sub

End Class
End Namespace
