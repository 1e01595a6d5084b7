' Holds one Vormaske record, read from either the Repara or the Projek database depending on a
' repair flag, and builds document folder paths from it. GetVormaskeListe and ReadFromDB both take
' their query from GetSQLReadString and fill instances through InitByDataRow, so the selected
' column names and the names read from each row must match. The flag picks the database through
' GetDBName and the Rep or Prj prefix of the number, description and search columns. String
' properties normalise every assignment, while Clear and Copy write the backing fields directly.
Option Strict On
Option Explicit On
Option Infer Off

Imports Common.VB.Classes

Namespace Classes.Entities
Public Class Vormaske
    Public Const TABLENAME As String = "Vormaske"
    ''' <summary>
    ''' These maximum lengths are applied by the matching property setters, which cut a longer value
    ''' instead of rejecting it.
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

    Public ReadOnly Property AdressArt As Adresse.EnumAdressArt
        Get
            ' Only the first character of HNr is passed to Adresse.GetAdressArt, and a null HNr is
            ' treated as an empty string.
            AdressArt = Adresse.GetAdressArt(Strings.Left(HNr & "", 1))
        End Get
    End Property

    Public ReadOnly Property KundenNr As String
        Get
            KundenNr = ""
            ' The customer number is the rest of HNr after its first character, so "X1234" gives
            ' "1234". This happens only when that first character maps to a known address kind;
            ' otherwise the customer number stays empty.
            If AdressArt <> Adresse.EnumAdressArt.Unbekannt Then
                KundenNr = Mid(HNr & "", 2)
            End If
        End Get
    End Property

    Private _Bezeichnung As String
    Public Property Bezeichnung As String
        Get
            Return _Bezeichnung
        End Get
        Set(value As String)
            ' Every string setter follows the same order: null becomes empty, then the value is
            ' trimmed, then cut to the maximum length. For example, HPLZ set to " 123456 " is
            ' stored as "12345". Because trimming comes before cutting, blanks never use up any of
            ' the allowed length.
            _Bezeichnung = If(value, "")
            _Bezeichnung = _Bezeichnung.Trim
            _Bezeichnung = Strings.Left(_Bezeichnung, MAX_LENTH_Bezeichnung)
        End Set
    End Property

    Private _HName1 As String
    Public Property HName1() As String
        Get
            Return _HName1
        End Get
        Set(ByVal Value As String)
            _HName1 = If(Value, "")
            _HName1 = _HName1.Trim
            _HName1 = Strings.Left(_HName1, MAX_LENTH_HName1)
        End Set
    End Property

    Private _HName2 As String
    Public Property HName2() As String
        Get
            Return _HName2
        End Get
        Set(ByVal Value As String)
            _HName2 = If(Value, "")
            _HName2 = _HName2.Trim
            _HName2 = Strings.Left(_HName2, MAX_LENTH_HName2)
        End Set
    End Property

    Private _HNr As String
    Public Property HNr() As String
        Get
            Return _HNr
        End Get
        Set(ByVal Value As String)
            _HNr = If(Value, "")
            _HNr = _HNr.Trim
            _HNr = Strings.Left(_HNr, MAX_LENTH_HNr)
        End Set
    End Property


    Private _HOrt As String
    Public Property HOrt() As String
        Get
            Return _HOrt
        End Get
        Set(ByVal Value As String)
            _HOrt = If(Value, "")
            _HOrt = _HOrt.Trim
            _HOrt = Strings.Left(_HOrt, MAX_LENTH_HOrt)
        End Set
    End Property

    Private _HPLZ As String
    Public Property HPLZ() As String
        Get
            Return _HPLZ
        End Get
        Set(ByVal Value As String)
            _HPLZ = If(Value, "")
            _HPLZ = _HPLZ.Trim
            _HPLZ = Strings.Left(_HPLZ, MAX_LENTH_HPLZ)
        End Set
    End Property

    Private _IstReparatur As Boolean
    Public Property IstReparatur() As Boolean
        Get
            Return _IstReparatur
        End Get
        Set(ByVal Value As Boolean)
            _IstReparatur = Value
        End Set
    End Property

    Private _Nr As String
    Public Property Nr() As String
        Get
            Return _Nr
        End Get
        Set(ByVal Value As String)
            _Nr = If(Value, "")
            _Nr = _Nr.Trim
            _Nr = Strings.Left(_Nr, MAX_LENTH_Nr)
        End Set
    End Property

    Private _RecordNr As Integer
    Public Property RecordNr() As Integer
        Get
            Return _RecordNr
        End Get
        Set(ByVal Value As Integer)
            _RecordNr = Value
        End Set
    End Property

    Private _Status As String
    Public Property Status() As String
        Get
            Return _Status
        End Get
        Set(ByVal Value As String)
            _Status = If(Value, "")
            _Status = _Status.Trim
            _Status = Strings.Left(_Status, MAX_LENTH_Status)
        End Set
    End Property

    Private _Suchbegriff As String
    Public Property Suchbegriff() As String
        Get
            Return _Suchbegriff
        End Get
        Set(ByVal Value As String)
            _Suchbegriff = If(Value, "")
            _Suchbegriff = _Suchbegriff.Trim
            _Suchbegriff = Strings.Left(_Suchbegriff, MAX_LENTH_Suchbegriff)
        End Set
    End Property

    ''' <summary>
    ''' Starting from Clear leaves every string field empty rather than Nothing.
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Writes the backing fields directly and bypasses the setters. It must cover every field,
    ''' because ReadFromDB relies on it to reset the object both before a read and after a failed
    ''' read.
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
    ''' Copies the backing fields as they are, so no trimming or cutting is applied again. A new
    ''' field must be added here and in Clear.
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

    Public Shared Function GetVormaskeListe(ByVal pDA As DataAccess, ByVal pbolReparatur As Boolean, ByRef prefErrMsg As String) As List(Of Vormaske)
        Dim _items As New List(Of Vormaske)
        prefErrMsg = ""
        Try

            ' The prefix selects RepNr or PrjNr as the sort column, matching the column names
            ' built in GetSQLReadString.
            Dim strPre As String = If(pbolReparatur, "Rep", "Prj")

            Dim strSQL As String = GetSQLReadString(pDA, pbolReparatur) & " Order By " & strPre & "Nr"
            Dim _ds As DataSet = pDA.DBSelectDS(GetDBName(pbolReparatur), strSQL, Nothing)
            ' Rows are collected in a separate list that replaces the result only after every row
            ' has loaded. If one row fails, the GoTo skips that step and the caller gets an empty
            ' list together with the error text.
            Dim _items2 As New List(Of Vormaske)
            For Each row As DataRow In _ds.Tables(0).Rows
                Dim _item As New Vormaske
                If Not _item.InitByDataRow(row, pbolReparatur, prefErrMsg) Then
                    GoTo lblExit
                End If
                _items2.Add(_item)
            Next
            _items = _items2


        Catch ex As Exception
            ' Query and connection failures also end in an empty list, so callers must check
            ' prefErrMsg to tell a failure apart from a table with no rows.
            prefErrMsg = ex.Message
        End Try
lblExit:
        Return _items
    End Function

    Private Shared Function GetSQLReadString(ByVal pDA As DataAccess, ByVal pbolReparatur As Boolean) As String
        Dim strSQL As String = ""
        Dim strPre As String = If(pbolReparatur, "Rep", "Prj")
        ' Selects ten columns, three of which carry the Rep or Prj prefix; with the flag set, for
        ' example, it reads RepNr, RepBezeichnung and RepSuchbegriff. DataAccess resolves the
        ' table name for the chosen database.
        strSQL = "SELECT HName1, HName2, HNr, HOrt, HPLZ, " & strPre & "Nr, " & strPre & "Bezeichnung, " & strPre & "Suchbegriff, RecordNr, Status" &
                    " FROM " & pDA.GetTableName(GetDBName(pbolReparatur), TABLENAME)
        Return strSQL
    End Function

    ''' <summary>
    ''' Assigns through the public properties, so every value is trimmed and cut like any other
    ''' input. IstReparatur comes from the flag, not from a column. A missing column or a conversion
    ''' error returns False with the exception text and leaves the fields partly filled.
    ''' </summary>
    Private Function InitByDataRow(ByVal row As DataRow, ByVal pbolReparatur As Boolean, ByRef outErrMsg As String) As Boolean
        Dim bolRet As Boolean = False
        outErrMsg = ""
        Try
            Dim strPre As String = If(pbolReparatur, "Rep", "Prj")
            IstReparatur = pbolReparatur
            HName1 = DataAccess.CStr(row("HName1"))
            HName2 = DataAccess.CStr(row("HName2"))
            HNr = DataAccess.CStr(row("HNr"))
            HOrt = DataAccess.CStr(row("HOrt"))
            HPLZ = DataAccess.CStr(row("HPLZ"))
            Bezeichnung = DataAccess.CStr(row(strPre & "Bezeichnung"))
            Nr = DataAccess.CStr(row(strPre & "Nr"))
            Suchbegriff = DataAccess.CStr(row(strPre & "Suchbegriff"))
            RecordNr = DataAccess.CInt(row("RecordNr"))
            Status = DataAccess.CStr(row("Status"))
            bolRet = True
        Catch ex As Exception
            outErrMsg = ex.Message
        End Try
        Return bolRet
    End Function

    Public Shared Function GetDBName(ByVal pbolIstReparatur As Boolean) As String
        Return If(pbolIstReparatur, "Repara", "Projek")
    End Function

    Public Function ReadFromDB(ByVal pDA As DataAccess, ByVal pbolReparatur As Boolean, ByVal pstrPrjNr As String, ByRef prefstrErrMsg As String) As Boolean
        Dim bolRet As Boolean = False
        prefstrErrMsg = ""
        Try
            Clear()
            Dim strPre As String = If(pbolReparatur, "Rep", "Prj")
            Dim strSQL As String = GetSQLReadString(pDA, pbolReparatur)
            ' The number is passed as the @PrjNr parameter instead of being written into the SQL
            ' text.
            strSQL &= " WHERE " & strPre & "Nr=@PrjNr"
            Dim _dicParams As New Dictionary(Of String, Object)
            _dicParams.Add("PrjNr", pstrPrjNr)
            Dim _ds As DataSet = pDA.DBSelectDS(Vormaske.GetDBName(pbolReparatur), strSQL, _dicParams)
            ' Only the first matching row is used. When no row matches, the result is False and
            ' the error text stays empty.
            If _ds.Tables(0).Rows.Count > 0 Then
                ' Jumping out of the Try block still runs the Finally block, which clears the
                ' partly filled object.
                If Not InitByDataRow(_ds.Tables(0).Rows(0), pbolReparatur, prefstrErrMsg) Then GoTo lblExit
                bolRet = True
            End If
        Catch ex As Exception
            prefstrErrMsg = ex.Message
        Finally
            ' After any failed read the object is blank, so it never keeps old or partial data.
            If Not bolRet Then
                Clear()
            End If
        End Try
lblExit:
        ReadFromDB = bolRet
    End Function

    Public Shared Function GetDokuFolderName(ByVal pbolIstReparatur As Boolean) As String
        Return If(pbolIstReparatur, "Reparatur", "Projekt")
    End Function

    Public Shared Function GetDokuPathSubDir(ByVal pstrProjektNr As String, ByVal pbolIstReparatur As Boolean, ByVal pstrKundenNr As String, ByVal penuAdressArt As Adresse.EnumAdressArt) As String
        Dim strRet As String = ""
        ' Joins the address part, the folder name and the number. For example, a repair with
        ' number 12345678 gives "<address part>\Reparatur\12345678".
        strRet = Adresse.GetDokuPathSubDir(pstrKundenNr, penuAdressArt) & "\" & GetDokuFolderName(pbolIstReparatur) & "\" & pstrProjektNr
        Return strRet
    End Function

    Public Function GetDokuPathSubDir() As String
        Dim strRet As String = ""
        ' Splits HNr the same way as AdressArt and KundenNr: the first character gives the address
        ' kind and the rest is the customer number.
        Dim _adrArt As Adresse.EnumAdressArt = Adresse.GetAdressArt(Left(HNr, 1))
        Dim strKNr As String = Mid(HNr, 2)
        strRet = GetDokuPathSubDir(Nr, IstReparatur, strKNr, _adrArt)
        Return strRet
    End Function

End Class
End Namespace
