' Looks up helper values from the database through the DataAccess passed in from outside: the next
' booking number, the next record number for the post-calculation tables, and a supplier address
' read into an SLiefe_Adressen object. Every query gets its table name from GetTableName, and the
' same schema key ("OP", "Nachka" or "SLiefe") goes to GetTableName and to the DBScalar or
' DBSelectDS call that runs the query.
Imports Common.VB.Classes

Public Class Helfer

    Private ReadOnly _DataAccess As DataAccess
    Friend Sub New(_DataAccess As DataAccess)
        Me._DataAccess = _DataAccess
    End Sub

    ''' <summary>
    ''' Adds one to the highest BuchungsNr already in the supplier bookings table, so a highest
    ''' value of 41 gives 42.
    ''' </summary>
    Public Function getNextBuchungsNr() As Integer
        Dim strSQL As String
        strSQL = "SELECT MAX(BuchungsNr) As BuchungsNr FROM "
        strSQL += Me._DataAccess.GetTableName("OP", "BuchungenLieferanten")
        Return DataAccess.CInt(Me._DataAccess.DBScalar("OP", strSQL, Nothing)) + 1
    End Function
    ''' <summary>
    ''' The flags pick the table whose highest RecordNr is read, plus one. The Fremdleistung check
    ''' runs second, so when both flags are True the Fremdleistung table is used.
    ''' </summary>
    Public Function getNextRecordNr(pbolMaterialwerte As Boolean, pbolFremdleistung As Boolean) As Integer
        Dim pstrEntity As String = Nothing
        Dim strSQL As String = ""
        If pbolMaterialwerte = True Then
            pstrEntity = "Materialwerte"
        End If
        If pbolFremdleistung = True Then
            pstrEntity = "Fremdleistung"
        End If
        strSQL = "SELECT MAX(RecordNr) As RecordNr FROM "
        strSQL += Me._DataAccess.GetTableName("Nachka", pstrEntity)
        Return DataAccess.CInt(Me._DataAccess.DBScalar("Nachka", strSQL, Nothing)) + 1
    End Function

    ''' <summary>
    ''' Turns Nothing and DBNull into an empty string, so the SLiefe_Adressen constructor only ever
    ''' gets real strings. Any other value is cast to String.
    ''' </summary>
    Private Function nullSafeStringCast(pstrStringValue As Object) As String
        If pstrStringValue Is Nothing Or IsDBNull(pstrStringValue) Then
            Return ""
        End If
        Return CType(pstrStringValue, String)
    End Function

    ''' <summary>
    ''' Finds the supplier by matching the given number against the KundenNr column, passed as a
    ''' parameter. It returns Nothing when no row matches and uses the first row when several match.
    ''' </summary>
    Public Function getLieferantByLieferantNr(pstrLieferantNr As String) As SLiefe_Adressen
        Dim strSQL As String
        Dim lieferant As SLiefe_Adressen = Nothing

        strSQL = "SELECT * FROM "
        strSQL += Me._DataAccess.GetTableName("SLiefe", "Adressen")
        strSQL += " WHERE KundenNr = @KundenNr"

        Dim dict As New Generic.Dictionary(Of String, Object)
        dict.Add("KundenNr", pstrLieferantNr)

        Dim ds As DataSet
        ds = Me._DataAccess.DBSelectDS("SLiefe", strSQL, dict)
        If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
            Dim dr As DataRow
            dr = ds.Tables(0).Rows(0)
            ' Column mapping: Name1 becomes the name, Straße the street, PLZ1 the postcode, and
            ' Ort and NKZ map to the fields of the same name.
            lieferant = New SLiefe_Adressen(nullSafeStringCast(dr.Item("KundenNr")), nullSafeStringCast(dr.Item("Name1")), nullSafeStringCast(dr.Item("Straße")), nullSafeStringCast(dr.Item("PLZ1")), nullSafeStringCast(dr.Item("Ort")), nullSafeStringCast(dr.Item("NKZ")))
        End If

        Return lieferant
    End Function

End Class

#Region "Helper classes"

''' <summary>
''' Holds six supplier address strings. The constructor sets them through the public properties,
''' which store each value without checking it.
''' </summary>
Public Class SLiefe_Adressen
    Private _lieferantNr As String
    Private _lieferantName As String
    Private _lieferantStraße As String
    Private _lieferantPLZ As String
    Private _lieferantOrt As String
    Private _lieferantNKZ As String

    Public Sub New(pstrNr As String, pstrName As String, pstrStraße As String, pstrPLZ As String, pstrOrt As String, pstrNKZ As String)
        Me.LieferantNr = pstrNr
        Me.LieferantName = pstrName
        Me.LieferantStraße = pstrStraße
        Me.LieferantPLZ = pstrPLZ
        Me.LieferantOrt = pstrOrt
        Me.LieferantNKZ = pstrNKZ
    End Sub
    Property LieferantNr() As String
        Set
            _lieferantNr = value
        End Set
        Get
            Return _lieferantNr
        End Get
    End Property

    Property LieferantName() As String
        Set
            _lieferantName = value
        End Set
        Get
            Return _lieferantName
        End Get
    End Property
    Property LieferantStraße() As String
        Set
            _lieferantStraße = value
        End Set
        Get
            Return _lieferantStraße
        End Get
    End Property
    Property LieferantPLZ() As String
        Set
            _lieferantPLZ = value
        End Set
        Get
            Return _lieferantPLZ
        End Get
    End Property
    Property LieferantOrt() As String
        Set
            _lieferantOrt = value
        End Set
        Get
            Return _lieferantOrt
        End Get
    End Property
    Property LieferantNKZ() As String
        Set
            _lieferantNKZ = value
        End Set
        Get
            Return _lieferantNKZ
        End Get
    End Property
End Class

#End Region
