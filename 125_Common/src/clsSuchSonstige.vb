''' <summary>
''' Wraps the database access object used by the searches; VelvelorDB must be set before any search
''' method is called.
''' </summary>
Public Class clsSuchDBFunc

    ' Interface to Velvelor
    Private myVelvelor As cdDataBase
    ''' <summary>
    ''' Nothing is initialised here, so VelvelorDB stays Nothing until a caller assigns it; every
    ''' search method dereferences it.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' The same cdDataBase instance is handed out and shared by every caller of this object, so
    ''' assigning a new one redirects all later searches.
    ''' </summary>
    Public Property VelvelorDB As cdDataBase
        Set(value As cdDataBase)
            myVelvelor = value
        End Set
        Get
            Return myVelvelor
        End Get
    End Property

    ''' <summary>
    ''' Felder serves twice: SuchText uses it as the fields to match Suchbegriff against, and
    ''' createDataTable uses it as the column list, so every searched field is also returned; the
    ''' query always targets "Adressen" and always carries a WHERE clause.
    ''' </summary>
    Public Function GetDatenAdressen(DBTable As cdDataBase.eDB, Felder As String, Suchbegriff As String) As DataTable
        ' This empty table is discarded once createDataTable returns its own result.
        Dim DatenTabelle As DataTable = New DataTable
        Dim strWhere As String
        strWhere = "WHERE " & SuchText(Felder, Suchbegriff)
        DatenTabelle = VelvelorDB.createDataTable(DBTable, "Adressen", Felder, strWhere)
        Return DatenTabelle
    End Function

    ''' <summary>
    ''' How the condition is built depends entirely on BuildSearchString; calling this before
    ''' VelvelorDB is set raises a NullReferenceException.
    ''' </summary>
    Public Function SuchText(Felder As String, Suchbegriff As String) As String
        Dim strResult As String
        strResult = VelvelorDB.BuildSearchString(Felder, Suchbegriff)
        Return strResult
    End Function

    ''' <summary>
    ''' Results are always limited to Status = 'Akquise'. For example, SuchFelder "" and ZeigeFelder
    ''' "" query "Vormaske" with "*" and "WHERE Status = 'Akquise'".
    ''' </summary>
    Public Function GetDatenProjekt(DBTable As cdDataBase.eDB, SuchFelder As String, Suchbegriff As String, ZeigeFelder As String) As DataTable
        Dim Result As DataTable = New DataTable
        Dim strWhere As String = ""
        ' SuchFelder and ZeigeFelder must not be Nothing, because .Length is read directly.
        If SuchFelder.Length > 0 Then
            ' The parentheses keep the status filter applied to the whole search condition,
            ' whatever operators BuildSearchString puts inside it.
            strWhere = "WHERE Status = 'Akquise' AND (" & SuchText(SuchFelder, Suchbegriff) & ")"
        Else
            strWhere = "WHERE Status = 'Akquise'"
        End If

        If ZeigeFelder.Length > 0 Then
            Result = VelvelorDB.createDataTable(DBTable, "Vormaske", ZeigeFelder, strWhere)
        Else
            Result = VelvelorDB.createDataTable(DBTable, "Vormaske", "*", strWhere)
        End If
        Return Result
    End Function
End Class

Public Class clsSuchenSonst
    ''' <summary>
    ''' Values 0 to 10 match the Case numbers in SetSearchFieldName_PrjVor; LAST_ITEM (11) equals
    ''' the number of searchable entries.
    ''' </summary>
    Public Enum PrjSucheNach As Integer
        ProjektNr = 0
        Suchbegriff
        PrjBezeichnung
        Stadtteil
        Kundennr
        Kundenname
        KundenPLZ
        KundenOrt
        Bestellzeichen
        RechnNr
        GutschrNr
        LAST_ITEM
    End Enum

    ''' <summary>
    ''' With blnFieldname True this returns the database column, and with False the display label.
    ''' For example, 5 gives "HName1" or "K.Name"; any value outside 0–10, LAST_ITEM included, gives
    ''' "".
    ''' </summary>
    Public Function SetSearchFieldName_PrjVor(ByVal intSucheNach As Integer, blnFieldname As Boolean) As String
        Dim Result As String = ""
        If blnFieldname Then
            Select Case intSucheNach
                Case 0
                    Result = "PrjNr"
                Case 1
                    Result = "PrjSuchbegriff"
                Case 2
                    Result = "PrjBezeichnung"
                Case 3
                    Result = "HStadtteil"
                Case 4
                    Result = "HNr"
                Case 5
                    Result = "HName1"
                Case 6
                    Result = "HPLZ"
                Case 7
                    Result = "HOrt"
                Case 8
                    Result = "Bestellzeichen"
                Case 9
                    Result = "RechnungsNr"
                Case 10
                    Result = "GutschriftNr"
            End Select
        Else
            Select Case intSucheNach
                Case 0
                    Result = "ProjektNr"
                Case 1
                    Result = "Suchbegriff"
                Case 2
                    Result = "PrjBez/Bauvorhaben"
                Case 3
                    Result = "Stadtteil"
                Case 4
                    Result = "Kundennr"
                Case 5
                    Result = "K.Name"
                Case 6
                    Result = "K.PLZ"
                Case 7
                    Result = "K.Ort"
                Case 8
                    Result = "Bestellz."
                Case 9
                    Result = "Rechn.Nr"
                Case 10
                    Result = "Gutschr.Nr"
            End Select
        End If

        Return Result
    End Function

End Class
