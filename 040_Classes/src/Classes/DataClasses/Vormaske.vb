' Holds one project or repair header, including its address block, and loads it from either a
' project or a repair database. One Boolean chooses between the two everywhere. It selects the
' database name ("Projek"/"Repara"), the column prefix ("Prj"/"Rep") for number, description and
' search term, and the document folder name. String setters trim and truncate each value, so
' loaded or assigned data always fits the declared maximum lengths. HNr carries the address kind
' in its first character and the customer number in the rest; AdressArt, KundenNr and
' GetDokuPathSubDir split it that way.
Imports Common.Classes

Namespace Classes.DataClasses
Public Class Vormaske

    Public Const TABLENAME As String = "Vormaske"

    Public Property Bezeichnung As String
        Get
            Return _Bezeichnung
        End Get
        Set(value As String)
            ' A Nothing value becomes "" before trimming, so the getter never returns Nothing.
            ' Truncation happens after trimming, so leading spaces do not use up the 255
            ' characters.
            _Bezeichnung = (If(value, "")).Trim
            _Bezeichnung = Left(_Bezeichnung, MAX_LENTH_Bezeichnung)
        End Set
    End Property
    Private _Bezeichnung As String
    Public Property HName1 As String
        Get
            Return _HName1
        End Get
        Set(value As String)
            _HName1 = (If(value, "")).Trim
            _HName1 = Left(_HName1, MAX_LENTH_HName1)
        End Set
    End Property
    Private _HName1 As String
    Public Property HName2 As String
        Get
            Return _HName2
        End Get
        Set(value As String)
            _HName2 = (If(value, "")).Trim
            _HName2 = Left(_HName2, MAX_LENTH_HName2)
        End Set
    End Property
    Private _HName2 As String
    Public Property HNr As String
        Get
            Return _HNr
        End Get
        Set(value As String)
            _HNr = (If(value, "")).Trim
            _HNr = Left(_HNr, MAX_LENTH_HNr)
        End Set
    End Property
    Private _HNr As String
    Public Property HOrt As String
        Get
            Return _HOrt
        End Get
        Set(value As String)
            _HOrt = (If(value, "")).Trim
            _HOrt = Left(_HOrt, MAX_LENTH_HOrt)
        End Set
    End Property
    Private _HOrt As String
    ''' <summary>
    ''' Example: " 123456 " is stored as "12345", because HPLZ keeps at most MAX_LENTH_HPLZ = 5
    ''' characters.
    ''' </summary>
    Public Property HPLZ As String
        Get
            Return _HPLZ
        End Get
        Set(value As String)
            _HPLZ = (If(value, "")).Trim
            _HPLZ = Left(_HPLZ, MAX_LENTH_HPLZ)
        End Set
    End Property
    Private _HPLZ As String
    Public Property IstReparatur As Boolean
        Get
            Return _IstReparatur
        End Get
        Set(value As Boolean)
            _IstReparatur = value
        End Set
    End Property
    Private _IstReparatur As Boolean
    ''' <summary>
    ''' Derived on every read from the first character of HNr; an empty HNr passes "" to
    ''' Adresse.GetAdressArt.
    ''' </summary>
    Public ReadOnly Property AdressArt As Adresse.EnumAdressArt
        Get
            Return Adresse.GetAdressArt(Left(If(Me.HNr, ""), 1))
        End Get
    End Property


    ''' <summary>
    ''' Returns HNr without its first character, e.g. "X1234" gives "1234", except when AdressArt is
    ''' Manuell, which gives "".
    ''' </summary>
    Public ReadOnly Property KundenNr As String
        Get
            Dim strRet As String = ""
            If Not Me.AdressArt = Adresse.EnumAdressArt.Manuell Then
                strRet = Mid(If(Me.HNr, ""), 2)
            End If
            Return strRet
        End Get
    End Property

    Public Property Nr As String
        Get
            Return _Nr
        End Get
        Set(value As String)
            _Nr = (If(value, "")).Trim
            _Nr = Left(_Nr, MAX_LENTH_Nr)
        End Set
    End Property
    Private _Nr As String
    Public Property RecordNr() As Integer
    Public Property Status() As String
        Get
            Return _Status
        End Get
        Set(value As String)
            _Status = (If(value, "")).Trim
            _Status = Left(_Status, MAX_LENTH_Status)
        End Set
    End Property
    Private _Status As String
    Public Property Suchbegriff As String
        Get
            Return _Suchbegriff
        End Get
        Set(value As String)
            _Suchbegriff = (If(value, "")).Trim
            _Suchbegriff = Left(_Suchbegriff, MAX_LENTH_Suchbegriff)
        End Set
    End Property
    Private _Suchbegriff As String

    ''' <summary>
    ''' These limits are applied in the setters; Clear and Copy write the backing fields directly
    ''' and bypass them.
    ''' </summary>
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

    Public Sub New()

        Clear()

    End Sub

    ''' <summary>
    ''' Writes backing fields directly, including the auto-property field _RecordNr, so no trimming
    ''' or truncation runs.
    ''' </summary>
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
        _RecordNr = 0
        _Status = ""
    End Sub

    ''' <summary>
    ''' Copies backing fields directly; the source values were already normalised by its setters, so
    ''' no re-truncation is needed.
    ''' </summary>
    Public Sub Copy(ByVal pSource As Vormaske)
        _IstReparatur = pSource._IstReparatur
        _HName1 = pSource._HName1
        _HName2 = pSource._HName2
        _HNr = pSource._HNr
        _HOrt = pSource._HOrt
        _HPLZ = pSource._HPLZ

        _Bezeichnung = pSource._Bezeichnung
        _Nr = pSource._Nr
        _Suchbegriff = pSource._Suchbegriff
        _RecordNr = pSource._RecordNr
        _Status = pSource._Status

    End Sub

#Region "Functions: DB"


    Public Shared Function GetDBName(ByVal pbolIstReparatur As Boolean) As String
        Return If(pbolIstReparatur, "Repara", "Projek")

    End Function

    Public Shared Function GetDokuFolderName(ByVal pbolIstReparatur As Boolean) As String
        Return If(pbolIstReparatur, "Reparatur", "Projekt")
    End Function


    ''' <summary>
    ''' Joins the address's document subdirectory, the "Reparatur" or "Projekt" folder and the
    ''' project number with backslashes, e.g. base &amp; "\Projekt\" &amp; number.
    ''' </summary>
    Public Shared Function GetDokuPathSubDir(ByVal pstrProjektNr As String,
                                             ByVal pbolIstReparatur As Boolean,
                                             ByVal pstrKundenNr As String,
                                             ByVal penuAdressArt As Adresse.EnumAdressArt) As String
        Return Adresse.GetDokuPathSubDir(pstrKundenNr, penuAdressArt) & "\" &
                GetDokuFolderName(pbolIstReparatur) & "\" & pstrProjektNr

    End Function

    ''' <summary>
    ''' Splits HNr the same way as AdressArt and KundenNr, but passes the remainder even when the
    ''' kind is Manuell, unlike the KundenNr property.
    ''' </summary>
    Public Function GetDokuPathSubDir() As String
        Return GetDokuPathSubDir(Me.Nr, Me.IstReparatur,
                                 Mid(Me.HNr, 2),
                                 Adresse.GetAdressArt(Left(Me.HNr, 1)))
    End Function


    ''' <summary>
    ''' Reads every row without a filter, ordered by PrjNr or RepNr. On any failure it returns an
    ''' empty list with the message in prefErrMsg.
    ''' </summary>
    Public Shared Function GetVormaskeListe(ByVal pDA As Common.Classes.DataAccess, ByVal pbolReparatur As Boolean,
                                            ByRef prefErrMsg As String) As List(Of Vormaske)
        Dim retList As List(Of Vormaske) = New List(Of Vormaske)
        Dim ds As DataSet
        prefErrMsg = ""
        Try
            Dim strSuffix As String = If(pbolReparatur, "Rep", "Prj")
            'sql command
            Dim sqlSelect As String = GetSQLReadString(pDA, pbolReparatur)
            sqlSelect &= " Order By " & strSuffix & "Nr"


            'do it
            ds = pDA.DBSelectDS(GetDBName(pbolReparatur), sqlSelect, Nothing)
            Dim tmpList As List(Of Vormaske) = New List(Of Vormaske)
            For Each row As DataRow In ds.Tables(0).Rows
                Dim objVormaske As New Vormaske
                ' A row that cannot be read aborts the whole load; tmpList is discarded, so no
                ' partially filled list is returned.
                If Not objVormaske.InitByDataRow(row, pbolReparatur, prefErrMsg) Then Exit Try
                tmpList.Add(objVormaske)
            Next
            retList = tmpList

        Catch ex As Exception
            prefErrMsg = ex.Message

        End Try
        Return retList

    End Function

    ''' <summary>
    ''' Columns HName1 to HPLZ, RecordNr and Status share one name in both databases; only Nr,
    ''' Bezeichnung and Suchbegriff carry the Rep/Prj prefix.
    ''' </summary>
    Private Shared Function GetSQLReadString(ByVal pDA As Common.Classes.DataAccess,
                                             ByVal pbolReparatur As Boolean) As String

        Dim strRet As String
        Dim strSuffix As String = If(pbolReparatur, "Rep", "Prj")
        ' Example: for repairs this selects RepNr, RepBezeichnung and RepSuchbegriff, and
        ' InitByDataRow reads the same prefixed names.
        strRet = "SELECT HName1, HName2, HNr, HOrt, HPLZ, " & strSuffix & "Nr, " & strSuffix & "Bezeichnung, " & strSuffix & "Suchbegriff, RecordNr, Status"
        strRet &= " FROM " & pDA.GetTableName(GetDBName(pbolReparatur), TABLENAME)

        Return strRet
    End Function

    Private Function InitByDataRow(ByVal row As DataRow,
                                   ByVal pbolReparatur As Boolean, ByRef outErrMsg As String) As Boolean

        InitByDataRow = False
        outErrMsg = ""
        Try
            Dim strSuffix As String = If(pbolReparatur, "Rep", "Prj")
            ' Set first so the instance records which database it came from; later calls to
            ' GetDokuPathSubDir and GetDBName rely on it.
            Me.IstReparatur = pbolReparatur
            Me.HName1 = DataAccess.CStr(row("HName1"))

            Me.HName2 = DataAccess.CStr(row("HName2"))

            Me.HNr = DataAccess.CStr(row("HNr"))

            Me.HOrt = DataAccess.CStr(row("HOrt"))

            Me.HPLZ = DataAccess.CStr(row("HPLZ"))


            ' Values go through the property setters, so database text longer than the constants
            ' is cut to fit here.
            Me.Bezeichnung = DataAccess.CStr(row(strSuffix & "Bezeichnung"))

            Me.Nr = DataAccess.CStr(row(strSuffix & "Nr"))

            Me.Suchbegriff = DataAccess.CStr(row(strSuffix & "Suchbegriff"))

            Me.RecordNr = DataAccess.CInt(row("RecordNr"))

            Me.Status = DataAccess.CStr(row("Status"))

            InitByDataRow = True
        Catch ex As Exception
            outErrMsg = ex.Message
        End Try


    End Function


    ''' <summary>
    ''' read instance from Database by project or repair number
    ''' </summary>
    Public Overloads Function ReadFromDB(ByVal pDA As Common.Classes.DataAccess, ByVal pbolReparatur As Boolean,
                               ByVal pstrPrjNr As String,
                               ByRef prefstrErrMsg As String) As Boolean
        ReadFromDB = False
        prefstrErrMsg = ""
        Try
            Me.Clear()

            'sql command
            Dim strSuffix As String = If(pbolReparatur, "Rep", "Prj")
            Dim sqlSelect As String = GetSQLReadString(pDA, pbolReparatur)
            ' The number is bound as parameter @PrjNr in both modes; only the column name changes
            ' between PrjNr and RepNr.
            sqlSelect &= " WHERE " & strSuffix & "Nr=@PrjNr"

            Dim dctParams As New Dictionary(Of String, Object)
            dctParams.Add("PrjNr", pstrPrjNr)

            'do it
            Dim ds As DataSet = pDA.DBSelectDS(GetDBName(pbolReparatur), sqlSelect, dctParams)
            ' With no matching row the function returns False with an empty message, which lets
            ' callers tell "not found" apart from an error.
            If ds.Tables(0).Rows.Count > 0 Then

                ' Only the first row is used if the number matches more than one.
                If Me.InitByDataRow(ds.Tables(0).Rows(0), pbolReparatur, prefstrErrMsg) = False Then
                    Exit Function
                End If

                ReadFromDB = True

            End If

        Catch ex As Exception
            prefstrErrMsg = ex.Message

        Finally
            ' The Finally block also runs after Exit Function and after exceptions, so every False
            ' result leaves the instance cleared.
            If ReadFromDB = False Then
                Me.Clear()
            End If
        End Try

    End Function
#End Region

End Class
End Namespace
