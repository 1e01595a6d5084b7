' Maps rows of the Position2 table to objects and back, and cascades deletes over a project's
' positions, measurement entries and price data. GetPositionenByPrjNr reads a variant's rows,
' sorted by LfdNr, into objects through InitByDataRow, and can also load each position's
' measurement entries. InsertToDB and UpdateInDB write one object back. DeletePositionenByPrjNr
' reads the same list, removes dependent rows first and its own rows after that, then clears what
' is left behind. Every database method picks the same target database: the temp database for JET
' when one is given, otherwise DBNAME.
Imports System.Collections.Generic
Imports Vb = Microsoft.VisualBasic
Imports Classes.DataClasses
Imports Common.Classes


Namespace Classes.DataClasses
Public Class Projek_Position2
    Public Const TABLENAME As String = "Position2"
    ''' <summary>
    ''' Default database name, used whenever the connection is not JET or no temp database name is
    ''' passed in.
    ''' </summary>
    Public Const DBNAME As String = "Projek"

    ''' <summary>
    ''' Each member's value is the character code of the single letter held in PosArt, so PosArtEnum
    ''' can convert between the two with Asc and Chr.
    ''' </summary>
    Public Enum EnumPositionArt
        POSITION_LEER = 0
        POSITION_ARTIKEL = 65          ' A
        POSITION_BAUSTEIN = 66         ' B
        POSITION_DATUM = 68            ' D
        POSITION_GEWERK = 71           ' G
        POSITION_HAUPTPOSITION = 72    ' H
        POSITION_INFO = 73             ' I
        POSITION_KURZTEXT = 75         ' K
        POSITION_LEISTUNG = 76         ' L
        POSITION_MANUELL = 77          ' M
        POSITION_NACHTRAG = 78         ' N
        POSITION_LOS = 79              ' O
        POSITION_PLATZ = 80            ' P
        POSITION_SUMME = 83            ' S
        POSITION_TITEL = 84            ' T
        POSITION_UMBRUCH = 85          ' U
        POSITION_ZUSCHLAG = 90         ' Z
        ''' <summary>
        ''' This member and POSITION_KALKULATION share the value 76 with POSITION_LEISTUNG, so a
        ''' position with PosArt "L" compares equal to all three and code cannot tell them apart.
        ''' </summary>
        POSITION_STANDARD = 76         ' L (the ÖNORM import's positions: Standardposition)
        POSITION_KALKULATION = 76      ' L
    End Enum

    ''' <summary>
    ''' Only an enum definition; the UnterArt property below stores a plain Integer and does no
    ''' conversion here.
    ''' </summary>
    Public Enum EnumPositionUnterart
        POSITION_NORMAL = 0
        POSITION_ALTERNATIV = 1
        POSITION_AUF_WUNSCH = 3
        POSITION_FALLS_ERFORDERLICH = 4
        POSITION_OHNE_BERECHNUNG = 5
        POSITION_EVENTUAL = 6
        POSITION_BEDARF = 7
        POSITION_BAUSEITS = 8
        POSITION_PERIODISCH = 9
        POSITION_ENTFAELLT = 10
        POSITION_BEDARFMGP = 11
    End Enum

    ''' <summary>
    ''' As with the sub-type, Herkunft is stored as a raw Integer and is not converted to this enum
    ''' in this class.
    ''' </summary>
    Public Enum EnumPositionHerkunft
        HERKUNFT_NORMAL = 0
        HERKUNFT_GAEB = 1
        HERKUNFT_BLITZKALK = 2
        HERKUNFT_MAREON_FPA_MATERIAL = 3
        HERKUNFT_MAREON_FPA_DIENSTLEIST = 4
        HERKUNFT_MAREON_FPA_FREI = 5
        HERKUNFT_OENORM = 6
    End Enum

    ''' <summary>
    ''' Starts as an empty list, so code that reads positions without loading measurements sees zero
    ''' entries, not Nothing.
    ''' </summary>
    Public Property AufmassPositionen As List(Of Projek_AufmassPosition) = New List(Of Projek_AufmassPosition)
    Public Property Bezeichnung() As String
        Get
            Return _Bezeichnung
        End Get
        Set(ByVal value As String)
            ' Setters that call Vb.Left cut values to the column width (here 80 characters), so a
            ' longer string is shortened without any error.
            _Bezeichnung = Vb.Left(value, 80)
        End Set
    End Property
    Private _Bezeichnung As String
    Public Property EHPreis() As Double
        Get
            Return _EHPreis
        End Get
        Set(ByVal value As Double)
            _EHPreis = value
        End Set
    End Property
    Private _EHPreis As Double
    Public Property Festpreis() As Double
        Get
            Return _Festpreis
        End Get
        Set(ByVal value As Double)
            _Festpreis = value
        End Set
    End Property
    Private _Festpreis As Double
    Public Property Fremdgruppe() As Integer
        Get
            Return _Fremdgruppe
        End Get
        Set(ByVal value As Integer)
            _Fremdgruppe = value
        End Set
    End Property
    Private _Fremdgruppe As Integer
    Public Property Herkunft() As Integer
        Get
            Return _Herkunft
        End Get
        Set(ByVal value As Integer)
            _Herkunft = value
        End Set
    End Property
    Private _Herkunft As Integer
    Public Property IstMenge() As Double
        Get
            Return _IstMenge
        End Get
        Set(ByVal value As Double)
            _IstMenge = value
        End Set
    End Property
    Private _IstMenge As Double
    Public Property LfdNr() As Integer
        Get
            Return _LfdNr
        End Get
        Set(ByVal value As Integer)
            _LfdNr = value
        End Set
    End Property
    Private _LfdNr As Integer
    Public Property Lohngruppe() As Integer
        Get
            Return _Lohngruppe
        End Get
        Set(ByVal value As Integer)
            _Lohngruppe = value
        End Set
    End Property
    Private _Lohngruppe As Integer
    Public Property Materialgruppe() As Integer
        Get
            Return _Materialgruppe
        End Get
        Set(ByVal value As Integer)
            _Materialgruppe = value
        End Set
    End Property
    Private _Materialgruppe As Integer
    Public Property Mengeneinheit() As String
        Get
            Return _Mengeneinheit
        End Get
        Set(ByVal value As String)
            _Mengeneinheit = Vb.Left(value, 10)
        End Set
    End Property
    Private _Mengeneinheit As String
    Public Property Nr() As String
        Get
            Return _Nr
        End Get
        Set(ByVal value As String)
            _Nr = Vb.Left(value, 20)
        End Set
    End Property
    Private _Nr As String
    Public Property PosArt() As String
        Get
            Return _PosArt
        End Get
        Set(ByVal value As String)
            ' Keeps only the first character, so assigning "Titel" stores "T", which PosArtEnum
            ' then reads as POSITION_TITEL (84).
            _PosArt = Vb.Left(value, 1)
        End Set
    End Property
    Private _PosArt As String
    Public Property PosArtEnum() As EnumPositionArt
        Get
            ' An empty or missing PosArt gives 0 (POSITION_LEER); otherwise the character code of
            ' the stored letter is returned, even when no enum member has that value.
            Return CType(If(String.IsNullOrEmpty(_PosArt), 0, Asc(_PosArt)), EnumPositionArt)
        End Get
        Set(ByVal value As EnumPositionArt)
            ' Zero or negative values clear PosArt to an empty string; any positive value is
            ' stored as the matching character, e.g. POSITION_SUMME (83) becomes "S".
            _PosArt = If(value > 0, CStr(Vb.Chr(value)), "")
        End Set
    End Property
    Public Property PosNr() As String
        Get
            Return _PosNr
        End Get
        Set(ByVal value As String)
            _PosNr = value
        End Set
    End Property
    Private _PosNr As String
    Public Property PrjNr() As String
        Get
            Return _PrjNr
        End Get
        Set(ByVal value As String)
            _PrjNr = Vb.Left(value, 50)
        End Set
    End Property
    Private _PrjNr As String
    Public Property RecordNr() As Integer
        Get
            Return _RecordNr
        End Get
        Set(ByVal value As Integer)
            _RecordNr = value
        End Set
    End Property
    Private _RecordNr As Integer
    Public Property Schluessel() As String
        Get
            Return _Schluessel
        End Get
        Set(ByVal value As String)
            _Schluessel = Vb.Left(value, 32)
        End Set
    End Property
    Private _Schluessel As String
    Public Property SollMenge() As Double
        Get
            Return _SollMenge
        End Get
        Set(ByVal value As Double)
            _SollMenge = value
        End Set
    End Property
    Private _SollMenge As Double
    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = value
        End Set
    End Property
    Private _Text As String
    Public Property UnterArt() As Integer
        Get
            Return _UnterArt
        End Get
        Set(ByVal value As Integer)
            _UnterArt = value
        End Set
    End Property
    Private _UnterArt As Integer
    Public Property Variante() As Integer
        Get
            Return _Variante
        End Get
        Set(ByVal value As Integer)
            _Variante = value
        End Set
    End Property
    Private _Variante As Integer

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Turns this instance into a copy of pSource, with each measurement entry copied into a new
    ''' object so the two lists share no items.
    ''' </summary>
    Public Sub Copy(ByVal pSource As Projek_Position2)
        Dim ltmpAufmassPos As Projek_AufmassPosition

        ' Existing entries are cleared first; without this, copying onto a reused object would add
        ' the source's entries to the old ones.
        Me.AufmassPositionen.Clear()
        For Each lSource As Projek_AufmassPosition In pSource.AufmassPositionen
            ltmpAufmassPos = New Projek_AufmassPosition
            ltmpAufmassPos.Copy(lSource)
            Me.AufmassPositionen.Add(ltmpAufmassPos)
        Next

        ' Assigns the backing fields directly and skips the truncating setters; the source values
        ' were already cut when they were set through those properties.
        Me._Bezeichnung = pSource._Bezeichnung
        Me._EHPreis = pSource._EHPreis
        Me._Festpreis = pSource._Festpreis
        Me._Fremdgruppe = pSource._Fremdgruppe
        Me._Herkunft = pSource._Herkunft
        Me._IstMenge = pSource._IstMenge
        Me._LfdNr = pSource._LfdNr
        Me._Lohngruppe = pSource._Lohngruppe
        Me._Materialgruppe = pSource._Materialgruppe
        Me._Mengeneinheit = pSource._Mengeneinheit
        Me._Nr = pSource._Nr
        Me._PosArt = pSource._PosArt
        Me._PrjNr = pSource._PrjNr
        Me._PosNr = pSource._PosNr
        Me._RecordNr = pSource._RecordNr
        Me._Schluessel = pSource._Schluessel
        Me._SollMenge = pSource._SollMenge
        Me._Text = pSource._Text
        Me._UnterArt = pSource._UnterArt
        Me._Variante = pSource._Variante

    End Sub

    ''' <summary>
    ''' Deletes every position of one project variant, together with its measurement entries, then
    ''' removes empty trailing measurements and, once the project has no positions in any variant,
    ''' the project's price rows in PLeist.
    ''' </summary>
    Public Shared Sub DeletePositionenByPrjNr(ByVal pDA As Common.Classes.DataAccess, _
                                              ByVal pstrPrjNr As String, _
                                              ByVal pintVariante As Integer, _
                                              ByVal pstrTempDB As String)

        Dim lint As Integer
        Dim lstrsql As String = ""
        Dim ladditionalParams As New Dictionary(Of String, Object)
        Dim tmpStmt As String
        Dim ltmpItems As List(Of Projek_Position2)
        Dim lstrSchluessel As List(Of String)
        Dim ltmpAufmAll As List(Of Projek_Aufmass)
        Dim lintDeleted As List(Of Integer)
        Dim ltmpDBName As String

        ltmpDBName = If(pDA.DBType = DataAccess.DBTyp.JET And Not String.IsNullOrEmpty(pstrTempDB), pstrTempDB, DBNAME)

        ' The positions must be read before they are deleted, because their Schluessel values are
        ' the only link to the measurement entries removed next.
        ltmpItems = GetPositionenByPrjNr(pDA, pstrPrjNr, False, pintVariante, pstrTempDB)

        ' Distinct List of Schluessel
        lstrSchluessel = (From cntP In ltmpItems Select cntP.Schluessel).Distinct.ToList
        tmpStmt = ""
        ladditionalParams.Clear()
        ladditionalParams.Add("PrjNr", pstrPrjNr)

        ' Builds one delete per batch of at most 100 keys, each key bound as its own parameter.
        ' With 250 keys, batches run for i 0–99 and 100–199 (tmpNr 1–100) and for i 200–249 (tmpNr
        ' 1–50). When no keys exist the loop does nothing.
        For i As Integer = 0 To lstrSchluessel.Count - 1
            ' Maps i to a parameter suffix from 1 to 100 that starts again with each batch, so
            ' parameter names repeat only after the dictionary has been cleared.
            Dim tmpNr As Integer = If((i + 1) Mod 100 = 0, 100, (i + 1) Mod 100)
            If tmpNr > 1 Then tmpStmt &= " or "
            tmpStmt &= "Schluessel=@Schluessel" & tmpNr.ToString
            ladditionalParams.Add("Schluessel" & tmpNr.ToString, lstrSchluessel(i))

            ' A batch is sent when it reaches 100 keys or hits the last key. Afterwards the
            ' dictionary is reset to PrjNr alone, ready for the next batch.
            If tmpNr = 100 Or i = lstrSchluessel.Count - 1 Then
                lstrsql = "delete from " & pDA.GetFullTableName(ltmpDBName, "AufmassPositionen")
                lstrsql &= " where PrjNr=@PrjNr and (" & tmpStmt & ")"
                pDA.DBNonQuery(ltmpDBName, lstrsql, ladditionalParams)
                tmpStmt = ""
                ladditionalParams.Clear()
                ladditionalParams.Add("PrjNr", pstrPrjNr)
            End If
        Next

        ' Removes positions of this variant only; positions of other variants of the same project
        ' stay.
        lstrsql = "delete from " & pDA.GetFullTableName(ltmpDBName, TABLENAME)
        lstrsql &= " where PrjNr=@PrjNr And Variante=@Variante"
        ladditionalParams.Clear()
        ladditionalParams.Add("PrjNr", pstrPrjNr)
        ladditionalParams.Add("Variante", pintVariante)
        pDA.DBNonQuery(ltmpDBName, lstrsql, ladditionalParams)

        'Bereinigung Aufmass ohne Positionen
        ltmpAufmAll = Projek_Aufmass.GetAufmasseByPrjNr(pDA, pstrPrjNr, pstrTempDB)
        ' Sorted by descending AufmassNr so the cleanup below starts from the highest number.
        lintDeleted = (From cntA In ltmpAufmAll Select cntA.AufmassNr Distinct Order By AufmassNr Descending).ToList

        ' Only empty measurements at the top end are removed. Given AufmassNr 1, 2 and 3 where
        ' only 2 still has entries, 3 is deleted, the loop stops at 2, and 1 is kept though it is
        ' empty.
        For Each lint In lintDeleted
            Dim ltmpAufmPos As List(Of Projek_AufmassPosition)

            ltmpAufmPos = Projek_AufmassPosition.GetAufmassPositionenByPrjNrAndAufmassNr(pDA, pstrPrjNr, lint, pstrTempDB)
            If ltmpAufmPos.Count = 0 Then
                lstrsql = "delete from " & pDA.GetFullTableName(ltmpDBName, "Aufmass")
                lstrsql &= " where PrjNr=@PrjNr And AufmassNr=@AufmassNr"
                ladditionalParams.Clear()
                ladditionalParams.Add("PrjNr", pstrPrjNr)
                ladditionalParams.Add("AufmassNr", lint)
                pDA.DBNonQuery(ltmpDBName, lstrsql, ladditionalParams)
            Else
                Exit For
            End If
        Next

        ' Prüfung ob noch eine Position vorhanden ist im Projekt.
        ' Wenn nein, auch Preiserln löschen
        lstrsql = "select count(*) from " & pDA.GetFullTableName(ltmpDBName, TABLENAME)
        lstrsql &= " where PrjNr=@PrjNr"
        ladditionalParams.Clear()
        ladditionalParams.Add("PrjNr", pstrPrjNr)
        ' Counts over all variants, because this statement filters by PrjNr alone.
        lint = DataAccess.[CInt](pDA.DBScalar(ltmpDBName, lstrsql, ladditionalParams))

        ' Price data is removed only after the project's last position in any variant has gone;
        ' deleting one variant while others remain leaves it alone.
        If lint = 0 Then
            Dim lstrDBName As String
            Dim lstrTable As String
            lstrDBName = "PLeist"
            lstrTable = "Stammdaten"
            lstrsql = "DELETE FROM " & pDA.GetFullTableName(lstrDBName, lstrTable)
            ' Matches rows whose LeistNr begins with the project number plus the separator. With
            ' PrjNr "P1", only LeistNr values starting with "P1" followed by the separator match,
            ' so a project such as "P10" is not affected.
            lstrsql &= " WHERE LEFT(LeistNr, Len(@PrjNr + @Sep)) = @PrjNr + @Sep"
            ladditionalParams.Clear()
            ladditionalParams.Add("PrjNr", pstrPrjNr)
            ' These three deletes always target the PLeist database, even when a temp database was
            ' used for the project tables.
            ladditionalParams.Add("Sep", "¥")
            pDA.DBNonQuery(lstrDBName, lstrsql, ladditionalParams)

            lstrTable = "Materialauflistung"
            lstrsql = "DELETE FROM " & pDA.GetFullTableName(lstrDBName, lstrTable)
            lstrsql &= " WHERE LEFT(LeistNr, Len(@PrjNr + @Sep)) = @PrjNr + @Sep"
            ladditionalParams.Clear()
            ladditionalParams.Add("PrjNr", pstrPrjNr)
            ladditionalParams.Add("Sep", "¥")
            pDA.DBNonQuery(lstrDBName, lstrsql, ladditionalParams)

            lstrTable = "Bilder2"
            lstrsql = "DELETE FROM " & pDA.GetFullTableName(lstrDBName, lstrTable)
            lstrsql &= " WHERE LEFT(LeistNr, Len(@PrjNr + @Sep)) = @PrjNr + @Sep"
            ladditionalParams.Clear()
            ladditionalParams.Add("PrjNr", pstrPrjNr)
            ladditionalParams.Add("Sep", "¥")
            pDA.DBNonQuery(lstrDBName, lstrsql, ladditionalParams)

        End If

    End Sub

    ''' <summary>
    ''' Returns the positions of one project variant sorted by LfdNr. When pbolMitAufmassPos is
    ''' True, each position's measurement entries are also loaded, which costs one extra query per
    ''' position.
    ''' </summary>
    Public Shared Function GetPositionenByPrjNr(ByVal pDA As Common.Classes.DataAccess, _
                                                ByVal pstrPrjNr As String, _
                                                ByVal pbolMitAufmassPos As Boolean, _
                                                ByVal pintVariante As Integer, _
                                                ByVal pstrTempDB As String) As List(Of Projek_Position2)
        Dim lstrSQL As String
        Dim larrParams As Dictionary(Of String, Object)
        Dim lds As DataSet
        Dim lcnt As Projek_Position2
        Dim llstPositionen As New List(Of Projek_Position2)

        Dim ltmpDBName As String
        ltmpDBName = If(pDA.DBType = DataAccess.DBTyp.JET And Not String.IsNullOrEmpty(pstrTempDB), pstrTempDB, DBNAME)

        lstrSQL = "select Bezeichnung, EHPreis, Festpreis, Herkunft, IstMenge, LfdNr, Mengeneinheit, Nr, PosArt, PrjNr, PosNr, RecordNr,"
        lstrSQL &= " Schluessel, SollMenge, Text, UnterArt, Variante, Fremdgruppe, Lohngruppe, Materialgruppe"

        lstrSQL &= " from " & pDA.GetTableName(ltmpDBName, TABLENAME)
        ' Filters on both PrjNr and Variante, so each call reads a single variant.
        lstrSQL &= " where PrjNr=@PrjNr and Variante=@Variante order by LfdNr"
        larrParams = New Dictionary(Of String, Object)
        larrParams.Add("PrjNr", pstrPrjNr)
        larrParams.Add("Variante", pintVariante)

        lds = pDA.DBSelect(ltmpDBName, lstrSQL, larrParams)
        For Each lrowAufmassPos As Data.DataRow In lds.Tables(0).Rows
            lcnt = New Projek_Position2
            lcnt.InitByDataRow(lrowAufmassPos)

            If pbolMitAufmassPos Then
                ' Entries are found by the position's Schluessel and project number, the same key
                ' DeletePositionenByPrjNr uses to delete them.
                lcnt.AufmassPositionen = Projek_AufmassPosition.GetAufmassPositionenBySchluessel(pDA, lcnt.Schluessel, lcnt.PrjNr, pstrTempDB)
            End If

            llstPositionen.Add(lcnt)
        Next

        Return llstPositionen

    End Function

    ''' <summary>
    ''' Fills the object through its property setters, so string values are truncated as on any
    ''' assignment. DBNull turns into "" for text and 0 for numbers. Each column read here has to be
    ''' in the select list of GetPositionenByPrjNr.
    ''' </summary>
    Private Sub InitByDataRow(ByVal pRow As Data.DataRow)
        Bezeichnung = If(IsDBNull(pRow("Bezeichnung")), "", CStr(pRow("Bezeichnung")))
        EHPreis = If(IsDBNull(pRow("EHPreis")), 0, CDbl(pRow("EHPreis")))
        Festpreis = If(IsDBNull(pRow("Festpreis")), 0, CDbl(pRow("Festpreis")))
        Fremdgruppe = If(IsDBNull(pRow("Fremdgruppe")), 0, CInt(pRow("Fremdgruppe")))
        Herkunft = If(IsDBNull(pRow("Herkunft")), 0, CInt(pRow("Herkunft")))
        IstMenge = If(IsDBNull(pRow("IstMenge")), 0, CDbl(pRow("IstMenge")))
        LfdNr = If(IsDBNull(pRow("LfdNr")), 0, CInt(pRow("LfdNr")))
        Lohngruppe = If(IsDBNull(pRow("Lohngruppe")), 0, CInt(pRow("Lohngruppe")))
        Materialgruppe = If(IsDBNull(pRow("Materialgruppe")), 0, CInt(pRow("Materialgruppe")))
        Mengeneinheit = If(IsDBNull(pRow("Mengeneinheit")), "", CStr(pRow("Mengeneinheit")))
        Nr = If(IsDBNull(pRow("Nr")), "", CStr(pRow("Nr")))
        PosArt = If(IsDBNull(pRow("PosArt")), "", CStr(pRow("PosArt")))
        PrjNr = If(IsDBNull(pRow("PrjNr")), "", CStr(pRow("PrjNr")))
        PosNr = If(IsDBNull(pRow("PosNr")), "", CStr(pRow("PosNr")))
        RecordNr = If(IsDBNull(pRow("RecordNr")), 0, CInt(pRow("RecordNr")))
        Schluessel = If(IsDBNull(pRow("Schluessel")), "", CStr(pRow("Schluessel")))
        SollMenge = If(IsDBNull(pRow("SollMenge")), 0, CDbl(pRow("SollMenge")))
        Text = If(IsDBNull(pRow("Text")), "", CStr(pRow("Text")))
        UnterArt = If(IsDBNull(pRow("UnterArt")), 0, CInt(pRow("UnterArt")))
        Variante = If(IsDBNull(pRow("Variante")), 0, CInt(pRow("Variante")))
    End Sub

    ''' <summary>
    ''' Inserts this object as a new row. Nothing strings are sent as empty strings.
    ''' </summary>
    Public Sub InsertToDB(ByVal pDA As Common.Classes.DataAccess, ByVal pstrTempDB As String)
        Dim lstrSQL As String
        Dim larrParams As Dictionary(Of String, Object)
        Dim ltmpDBName As String
        ltmpDBName = If(pDA.DBType = DataAccess.DBTyp.JET And Not String.IsNullOrEmpty(pstrTempDB), pstrTempDB, DBNAME)

        lstrSQL = "insert into " & pDA.GetTableName(ltmpDBName, TABLENAME)
        ' RecordNr is not in the column list, and after the insert this object's RecordNr keeps
        ' its old value.
        lstrSQL &= " (Bezeichnung, EHPreis, Festpreis, Fremdgruppe, Herkunft, IstMenge, LfdNr, Lohngruppe, Materialgruppe, Mengeneinheit, Nr, PosArt, PrjNr, PosNr, Schluessel, SollMenge, [Text], UnterArt, Variante)"
        lstrSQL &= " values (@Bezeichnung, @EHPreis, @Festpreis, @Fremdgruppe, @Herkunft, @IstMenge, @LfdNr, @Lohngruppe, @Materialgruppe, @Mengeneinheit, @Nr, @PosArt, @PrjNr, @PosNr, @Schluessel, @SollMenge, @Text, @UnterArt, @Variante)"

        larrParams = New Dictionary(Of String, Object)
        larrParams.Add("Bezeichnung", If(Bezeichnung, ""))
        larrParams.Add("EHPreis", EHPreis)
        larrParams.Add("Festpreis", Festpreis)
        larrParams.Add("Fremdgruppe", Fremdgruppe)
        larrParams.Add("Herkunft", Herkunft)
        larrParams.Add("IstMenge", IstMenge)
        larrParams.Add("LfdNr", LfdNr)
        larrParams.Add("Lohngruppe", Lohngruppe)
        larrParams.Add("Materialgruppe", Materialgruppe)
        larrParams.Add("Mengeneinheit", If(Mengeneinheit, ""))
        larrParams.Add("Nr", If(Nr, ""))
        larrParams.Add("PosArt", If(PosArt, ""))
        larrParams.Add("PrjNr", If(PrjNr, ""))
        larrParams.Add("PosNr", If(PosNr, ""))
        ' Each insert stores a freshly generated 32-character upper-case hex key and ignores the
        ' object's Schluessel, which this method does not update; read the row back to get the key
        ' that is used to link measurement entries.
        larrParams.Add("Schluessel", System.Guid.NewGuid.ToString.Replace("-", "").ToUpper)
        larrParams.Add("SollMenge", SollMenge)
        larrParams.Add("Text", If(Text, ""))
        larrParams.Add("UnterArt", UnterArt)
        larrParams.Add("Variante", Variante)
        pDA.DBNonQuery(ltmpDBName, lstrSQL, larrParams)

    End Sub

    ''' <summary>
    ''' Overwrites every column of the row found by RecordNr with this object's values, Schluessel
    ''' included.
    ''' </summary>
    Public Sub UpdateInDB(ByVal pDA As Common.Classes.DataAccess, ByVal pstrTempDB As String)
        Dim lstrSQL As String
        Dim larrParams As Dictionary(Of String, Object)

        ' Needs a RecordNr from a row that was read; a new object that has not been reloaded after
        ' InsertToDB still has 0 and is rejected here.
        If Me.RecordNr <= 0 Then
            Throw New ArgumentException("Ungültige RecordNr: 0", "Projek_Position2.RecordNr")
        End If
        Dim ltmpDBName As String
        ltmpDBName = If(pDA.DBType = DataAccess.DBTyp.JET And Not String.IsNullOrEmpty(pstrTempDB), pstrTempDB, DBNAME)
        Dim lstrTableName As String = pDA.GetTableName(ltmpDBName, TABLENAME)
        lstrSQL = "update " & lstrTableName
        lstrSQL &= " set Bezeichnung=@Bezeichnung, EHPreis=@EHPreis, Festpreis=@Festpreis, Fremdgruppe=@Fremdgruppe, Herkunft=@Herkunft, IstMenge=@IstMenge"
        lstrSQL &= ", LfdNr=@LfdNr, Lohngruppe=@Lohngruppe, Materialgruppe=@Materialgruppe, Mengeneinheit=@Mengeneinheit, Nr=@Nr, PosArt=@PosArt, PrjNr=@PrjNr, PosNr=@PosNr"
        lstrSQL &= ", Schluessel=@Schluessel, SollMenge=@SollMenge, [Text]=@Text, UnterArt=@UnterArt, Variante=@Variante"
        ' Matches on RecordNr alone, so the update can change PrjNr and Variante and move the row
        ' to another project or variant.
        lstrSQL &= " where RecordNr=@RecordNr"

        larrParams = New Dictionary(Of String, Object)
        larrParams.Add("Bezeichnung", Bezeichnung)
        larrParams.Add("EHPreis", EHPreis)
        larrParams.Add("Festpreis", Festpreis)
        larrParams.Add("Fremdgruppe", Fremdgruppe)
        larrParams.Add("Herkunft", Herkunft)
        larrParams.Add("IstMenge", IstMenge)
        larrParams.Add("LfdNr", LfdNr)
        larrParams.Add("Lohngruppe", Lohngruppe)
        larrParams.Add("Materialgruppe", Materialgruppe)
        larrParams.Add("Mengeneinheit", Mengeneinheit)
        larrParams.Add("Nr", Nr)
        larrParams.Add("PosArt", PosArt)
        larrParams.Add("PrjNr", PrjNr)
        larrParams.Add("PosNr", PosNr)
        larrParams.Add("Schluessel", Schluessel)
        larrParams.Add("SollMenge", SollMenge)
        larrParams.Add("Text", Text)
        larrParams.Add("UnterArt", UnterArt)
        larrParams.Add("Variante", Variante)
        larrParams.Add("RecordNr", RecordNr)
        pDA.DBNonQuery(ltmpDBName, lstrSQL, larrParams)

    End Sub
End Class
End Namespace
