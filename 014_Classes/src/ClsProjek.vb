' Maps two database tables to in-memory records: measurement positions (AufmassPositionen) and
' project positions (Position2), each class holding one row's columns as properties and building
' parameterised SQL against a DataAccess object. Every database method picks the database from an
' optional temporary name, falling back to the class's DBNAME constant, and asks DataAccess for
' the full table name before composing SQL. Rows come back as DataSets and become objects through
' the private InitByDataRow, which turns DBNull into empty strings, zero or the current time.
' Loading project positions together with their measurement positions runs one extra query per
' position through GetAufmassPositionenBySchluessel. Each method that touches the database catches
' exceptions, shows a message box and then returns False, an empty list or an empty string.
Imports System.Windows
Imports Common.Classes

#Region "Aufmass"

''' <summary>
''' One row of the AufmassPositionen table, plus the description of its parent measurement taken
''' from the joined Aufmass table when read. Delete finds a row by RecordNr; lookup finds it by
''' Schluessel, AufmassNr, Zeile and PrjNr together.
''' </summary>
Public Class Projek_AufmassPosition

    ''' <summary>
    ''' Default database name, used by every method here whenever the temporary database name
    ''' argument is Nothing or empty.
    ''' </summary>
    Public Const DBNAME = "Projek"
    Public Const TABLENAME = "AufmassPositionen"

#Region "Property declarations"

    ''' <summary>
    ''' Holds the Bezeichnung of the parent Aufmass row. The setter is private, so outside code
    ''' cannot change it; only InitByDataRow (from the joined column), Clear and Copy set it.
    ''' </summary>
    Private _AufmassBezeichnung As String
    Public Property AufmassBezeichnung() As String
        Get
            Return _AufmassBezeichnung
        End Get
        Private Set(ByVal Value As String)
            _AufmassBezeichnung = Value
        End Set
    End Property

    Private _AufmassNr As Integer
    Public Property AufmassNr() As Integer
        Get
            Return _AufmassNr
        End Get
        Set(ByVal Value As Integer)
            _AufmassNr = Value
        End Set
    End Property

    Private _Benutzer As String
    Public Property Benutzer() As String
        Get
            Return _Benutzer
        End Get
        Set(ByVal Value As String)
            _Benutzer = Value
        End Set
    End Property

    Private _Berechnung As String
    Public Property Berechnung() As String
        Get
            Return _Berechnung
        End Get
        Set(ByVal Value As String)
            _Berechnung = Value
        End Set
    End Property

    Private _Bezeichnung As String
    Public Property Bezeichnung() As String
        Get
            Return _Bezeichnung
        End Get
        Set(ByVal Value As String)
            _Bezeichnung = Value
        End Set
    End Property

    Private _PrjNr As String
    Public Property PrjNr() As String
        Get
            Return _PrjNr
        End Get
        Set(ByVal Value As String)
            _PrjNr = Value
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

    Private _DatumAenderung As DateTime
    Public Property DatumAenderung() As DateTime
        Get
            Return _DatumAenderung
        End Get
        Set(ByVal Value As DateTime)
            _DatumAenderung = Value
        End Set
    End Property

    Private _Schluessel As String
    Public Property Schluessel() As String
        Get
            Return _Schluessel
        End Get
        Set(ByVal Value As String)
            _Schluessel = Value
        End Set
    End Property

    Private _Zeile As Integer
    Public Property Zeile() As Integer
        Get
            Return _Zeile
        End Get
        Set(ByVal Value As Integer)
            _Zeile = Value
        End Set
    End Property

#End Region ' Property declarations

#Region "Methods"

    ''' <summary>
    ''' Resets every property to an empty or zero default, except DatumAenderung, which becomes the
    ''' current time rather than a zero date.
    ''' </summary>
    Sub Clear()
        AufmassBezeichnung = ""
        AufmassNr = 0
        Benutzer = ""
        Berechnung = ""
        Bezeichnung = ""
        PrjNr = ""
        RecordNr = 0
        DatumAenderung = Date.Now()
        Schluessel = ""
        Zeile = 0
    End Sub

    ''' <summary>
    ''' Copies all ten properties, RecordNr included, so the target afterwards refers to the same
    ''' database row as the source; DeleteFromDB on either one removes that row.
    ''' </summary>
    Sub Copy(pSource As Projek_AufmassPosition)
        AufmassBezeichnung = pSource.AufmassBezeichnung
        AufmassNr = pSource.AufmassNr
        Benutzer = pSource.Benutzer
        Berechnung = pSource.Berechnung
        Bezeichnung = pSource.Bezeichnung
        PrjNr = pSource.PrjNr
        RecordNr = pSource.RecordNr
        DatumAenderung = pSource.DatumAenderung
        Schluessel = pSource.Schluessel
        Zeile = pSource.Zeile
    End Sub

    ''' <summary>
    ''' Deletes the row identified by RecordNr. Returns True once the statement runs without an
    ''' exception, whether or not a row matched, and False after showing an error message.
    ''' </summary>
    Function DeleteFromDB(pDA As DataAccess, pstrTempDBName As String) As Boolean

        Dim bolReturn = False

        Try

            Dim strDBName = If(String.IsNullOrEmpty(pstrTempDBName), DBNAME, pstrTempDBName)

            Dim strTableName As String
            Dim strFullTableName As String

            strTableName = TABLENAME
            ' GetTableName turns database and table name into the qualified name placed directly
            ' in the SQL text; only the values go through parameters.
            strFullTableName = pDA.GetTableName(strDBName, strTableName)
            Dim strSQL As String

            strSQL = "delete from " & strFullTableName
            strSQL &= " where RecordNr=@RecordNr"

            Dim dctParams As New Dictionary(Of String, Object)

            dctParams.Add("RecordNr", RecordNr)

            pDA.DBNonQuery(strDBName, strSQL, dctParams)

            bolReturn = True

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Projek_AufmassPosition.DeleteFromDB()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return bolReturn

    End Function

    ''' <summary>
    ''' Fills the properties from a row built by the GetSQLReadString select. A missing column or
    ''' failed conversion stops the assignments at that point: earlier properties hold new values,
    ''' later ones keep their old ones, and only a message box reports it.
    ''' </summary>
    Private Sub InitByDataRow(pRow As DataRow)

        Try

            AufmassBezeichnung = If(IsDBNull(pRow("AufmassBezeichnung")), "", CStr(pRow("AufmassBezeichnung")))
            AufmassNr = If(IsDBNull(pRow("AufmassNr")), 0, CInt(pRow("AufmassNr")))
            Benutzer = If(IsDBNull(pRow("Benutzer")), "", CStr(pRow("Benutzer")))
            Berechnung = If(IsDBNull(pRow("Berechnung")), "", CStr(pRow("Berechnung")))
            Bezeichnung = If(IsDBNull(pRow("Bezeichnung")), "", CStr(pRow("Bezeichnung")))
            PrjNr = If(IsDBNull(pRow("PrjNr")), "", CStr(pRow("PrjNr")))
            RecordNr = If(IsDBNull(pRow("RecordNr")), 0, CInt(pRow("RecordNr")))
            DatumAenderung = If(IsDBNull(pRow("DatumAenderung")), DateTime.Now, CDate(pRow("DatumAenderung")))
            Schluessel = If(IsDBNull(pRow("Schluessel")), "", CStr(pRow("Schluessel")))
            Zeile = If(IsDBNull(pRow("Zeile")), 0, CInt(pRow("Zeile")))

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Projek_AufmassPosition.InitByDataRow()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts this position as a new row and then reloads it, so that afterwards RecordNr,
    ''' AufmassBezeichnung and DatumAenderung reflect what the database stored. Returns True only if
    ''' the insert and the reload both succeed.
    ''' </summary>
    Function InsertToDB(pDA As DataAccess, pstrTempDBName As String) As Boolean

        Dim bolReturn = False

        Try

            Dim strDBName = If(String.IsNullOrEmpty(pstrTempDBName), DBNAME, pstrTempDBName)

            Dim strTableName As String
            Dim strFullTableName As String
            Dim strSQL As String

            'Überprüfen ob der Datensatz mit der Aufmaß-Nr existiert:
            Dim objAufmass As New Projek_Aufmass

            ' The parent Aufmass row must exist, because the reload below reads through an inner
            ' join on PrjNr and AufmassNr; without it the new position could not be read back and
            ' the method would return False.
            If objAufmass.ReadFromDB(pDA, PrjNr, AufmassNr, strDBName) = False Then
                objAufmass.Clear()

                objAufmass.AufmassNr = AufmassNr
                ' The parent's name falls back to the measurement number when this position has no
                ' Bezeichnung, e.g. AufmassNr 3 with an empty Bezeichnung gives "Aufmaß 3";
                ' otherwise the position's own Bezeichnung is reused for the parent.
                objAufmass.Bezeichnung = If(String.IsNullOrEmpty(Bezeichnung), "Aufmaß " & AufmassNr.ToString(), Bezeichnung)
                objAufmass.PrjNr = PrjNr
                ' If no parent row results from this insert, the reload further down finds nothing
                ' and InsertToDB returns False.
                objAufmass.InsertToDB(pDA, strDBName)
            End If

            strTableName = TABLENAME
            strFullTableName = pDA.GetTableName(strDBName, strTableName)

            ' RecordNr is left out of the column list, so its value comes from the database;
            ' DatumAenderung is written as the current time, not taken from the property.
            strSQL = "insert into " & strFullTableName
            strSQL &= " (AufmassNr, Benutzer, Berechnung, Bezeichnung, PrjNr, DatumAenderung, Schluessel, Zeile)"
            strSQL &= " values (@AufmassNr, @Benutzer, @Berechnung, @Bezeichnung, @PrjNr, @DatumAenderung, @Schluessel, @Zeile)"

            Dim dctParams As New Dictionary(Of String, Object)

            dctParams.Add("AufmassNr", AufmassNr)
            dctParams.Add("Benutzer", Benutzer)
            dctParams.Add("Berechnung", Berechnung)
            dctParams.Add("Bezeichnung", Bezeichnung)
            dctParams.Add("PrjNr", PrjNr)
            dctParams.Add("DatumAenderung", DateTime.Now)
            dctParams.Add("Schluessel", Schluessel)
            dctParams.Add("Zeile", Zeile)

            pDA.DBNonQuery(strDBName, strSQL, dctParams)

            ' Reloads by the four lookup values to pick up the database-assigned RecordNr and the
            ' joined AufmassBezeichnung; Exit Try leaves bolReturn False when nothing is found.
            If ReadFromDB(pDA, Schluessel, AufmassNr, Zeile, PrjNr, strDBName) = False Then Exit Try

            bolReturn = True

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Projek_AufmassPosition.InsertToDB()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return bolReturn

    End Function

    ''' <summary>
    ''' Returns all positions with the given Schluessel and PrjNr, sorted by AufmassNr and then
    ''' Zeile, each carrying its parent's AufmassBezeichnung. Positions without a matching Aufmass
    ''' row are dropped by the inner join. On an error the result is an empty list, never a partly
    ''' filled one, because lstReturn is replaced only after the loop completes.
    ''' </summary>
    Shared Function GetAufmassPositionenBySchluessel(pDA As DataAccess, pstrSchluessel As String, pstrPrjNr As String, pstrTempDBName As String) As List(Of Projek_AufmassPosition)

        Dim lstReturn As New List(Of Projek_AufmassPosition)

        Try

            Dim lstAufmassPosition = New List(Of Projek_AufmassPosition)

            Dim strDBName = If(String.IsNullOrEmpty(pstrTempDBName), DBNAME, pstrTempDBName)

            Dim strFullTableName As String = pDA.GetTableName(strDBName, TABLENAME)

            Dim strSQL As String

            strSQL = GetSQLReadString(pDA, strDBName)
            strSQL &= " where " & strFullTableName & ".Schluessel = @Schluessel"
            strSQL &= " and " & strFullTableName & ".PrjNr = @PrjNr"
            strSQL &= " order by " & strFullTableName & ".AufmassNr, " & strFullTableName & ".Zeile"

            Dim dctParams As New Dictionary(Of String, Object)

            dctParams.Add("Schluessel", pstrSchluessel)
            dctParams.Add("PrjNr", pstrPrjNr)

            Dim result As DataSet = pDA.DBSelectDS(strDBName, strSQL, dctParams)

            For Each row As DataRow In result.Tables(0).Rows
                Dim objAufmassPosition = New Projek_AufmassPosition()
                objAufmassPosition.InitByDataRow(row)
                lstAufmassPosition.Add(objAufmassPosition)
            Next

            lstReturn = lstAufmassPosition

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Projek_AufmassPosition.GetAufmassPositionenBySchluessel()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return lstReturn

    End Function

    ''' <summary>
    ''' Builds the shared select and join for both read methods; callers append their own where and
    ''' order by clauses. Both tables have a Bezeichnung column, so the parent's is aliased to
    ''' AufmassBezeichnung, the name InitByDataRow reads. Returns an empty string on error.
    ''' </summary>
    Private Shared Function GetSQLReadString(pDA As DataAccess, pstrTempDBName As String) As String

        Dim strReturn As String = ""

        Try

            Dim strDBName = If(String.IsNullOrEmpty(pstrTempDBName), DBNAME, pstrTempDBName)

            Dim strSQL As String
            Dim strFullTableName As String

            strFullTableName = pDA.GetTableName(strDBName, TABLENAME)

            Dim strTableName As String = pDA.GetTableName(strDBName, "Aufmass")

            strSQL = "select " & strTableName & ".Bezeichnung as [AufmassBezeichnung], "
            strSQL &= strFullTableName & ".AufmassNr, "
            strSQL &= strFullTableName & ".Benutzer, "
            strSQL &= strFullTableName & ".Berechnung, "
            strSQL &= strFullTableName & ".Bezeichnung, "
            strSQL &= strFullTableName & ".PrjNr, "
            strSQL &= strFullTableName & ".RecordNr, "
            strSQL &= strFullTableName & ".DatumAenderung, "
            strSQL &= strFullTableName & ".Schluessel, "
            strSQL &= strFullTableName & ".Zeile"
            ' Matching on PrjNr as well as AufmassNr keeps a position from being joined to a
            ' measurement with the same number in another project.
            strSQL &= " from " & strFullTableName & " inner join " & strTableName
            strSQL &= " on " & strFullTableName & ".PrjNr = " & strTableName & ".PrjNr"
            strSQL &= " and " & strFullTableName & ".AufmassNr = " & strTableName & ".AufmassNr"

            strReturn = strSQL

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Projek_AufmassPosition.GetSQLStringForRead()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return strReturn

    End Function

    ''' <summary>
    ''' Loads this object from a row matching all four given values and returns True; if none
    ''' matches, returns False and leaves every property unchanged.
    ''' </summary>
    Function ReadFromDB(pDA As DataAccess, pstrSchluessel As String, pintAufmassNr As Integer, pintZeile As Integer, pstrPrjNr As String, pstrTempDBName As String) As Boolean

        Dim bolReturn = False

        Try

            Dim strDBName = If(String.IsNullOrEmpty(pstrTempDBName), DBNAME, pstrTempDBName)

            Dim strFullTableName As String = pDA.GetTableName(strDBName, TABLENAME)

            Dim strSQL As String

            strSQL = GetSQLReadString(pDA, strDBName)
            strSQL &= " where " & strFullTableName & ".Schluessel=@Schluessel and " & strFullTableName & ".AufmassNr=@AufmassNr"
            strSQL &= " and " & strFullTableName & ".Zeile=@Zeile"
            strSQL &= " and " & strFullTableName & ".PrjNr=@PrjNr"
            strSQL &= " order by " & strFullTableName & ".RecordNr desc"

            Dim dctParams As New Dictionary(Of String, Object)
            dctParams.Add("Schluessel", pstrSchluessel)
            dctParams.Add("AufmassNr", pintAufmassNr)
            dctParams.Add("Zeile", pintZeile)
            dctParams.Add("PrjNr", pstrPrjNr)

            Dim result As DataSet = pDA.DBSelectDS(strDBName, strSQL, dctParams)

            ' An empty result leaves bolReturn False, so Rows(0) below is only reached when at
            ' least one row exists.
            If result.Tables(0).Rows.Count <= 0 Then Exit Try

            ' When several rows match the four key values, the one with the highest RecordNr,
            ' the newest row, is used.
            InitByDataRow(result.Tables(0).Rows(0))

            bolReturn = True

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Projek_AufmassPosition.ReadFromDB()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return bolReturn

    End Function

#End Region ' Methods

End Class

#End Region 'Aufmass

#Region "Position2"

''' <summary>
''' One row of the Position2 table, optionally carrying the measurement positions that share its
''' Schluessel and PrjNr.
''' </summary>
Public Class Projek_Position2

    Public Const DBNAME = "Projek"
    Public Const TABLENAME = "Position2"

#Region "Property declarations"

    ''' <summary>
    ''' Starts as the empty list created in the constructor; it is filled only when
    ''' GetPositionenByPrjNr is asked to, and UpdateInDB does not write it back.
    ''' </summary>
    Private _AufmassPositionen As List(Of Projek_AufmassPosition)
    Public Property AufmassPositionen() As List(Of Projek_AufmassPosition)
        Get
            Return _AufmassPositionen
        End Get
        Set(ByVal Value As List(Of Projek_AufmassPosition))
            _AufmassPositionen = Value
        End Set
    End Property

    Private _Bezeichnung As String
    Public Property Bezeichnung() As String
        Get
            Return _Bezeichnung
        End Get
        Set(ByVal Value As String)
            _Bezeichnung = Value
        End Set
    End Property

    Private _IstMenge As Double
    Public Property IstMenge() As Double
        Get
            Return _IstMenge
        End Get
        Set(ByVal Value As Double)
            _IstMenge = Value
        End Set
    End Property

    Private _LfdNr As Integer
    Public Property LfdNr() As Integer
        Get
            Return _LfdNr
        End Get
        Set(ByVal Value As Integer)
            _LfdNr = Value
        End Set
    End Property

    'Nummer der Position
    Private _Nr As String
    Public Property Nr() As String
        Get
            Return _Nr
        End Get
        Set(ByVal Value As String)
            _Nr = Value
        End Set
    End Property

    Private _PosArt As String
    Public Property PosArt() As String
        Get
            Return _PosArt
        End Get
        Set(ByVal Value As String)
            _PosArt = Value
        End Set
    End Property

    'Positionsnummer innerhalb der Hierarchie (Gliederung)
    Private _PosNr As String
    Public Property PosNr() As String
        Get
            Return _PosNr
        End Get
        Set(ByVal Value As String)
            _PosNr = Value
        End Set
    End Property

    Private _PrjNr As String
    Public Property PrjNr() As String
        Get
            Return _PrjNr
        End Get
        Set(ByVal Value As String)
            _PrjNr = Value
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

    Private _Schluessel As String
    Public Property Schluessel() As String
        Get
            Return _Schluessel
        End Get
        Set(value As String)
            _Schluessel = value
        End Set
    End Property

    Private _SollMenge As Double
    Public Property SollMenge() As Double
        Get
            Return _SollMenge
        End Get
        Set(ByVal Value As Double)
            _SollMenge = Value
        End Set
    End Property

    Private _Variante As Integer
    Public Property Variante() As Integer
        Set(Value As Integer)
            _Variante = Value
        End Set
        Get
            Return _Variante
        End Get
    End Property

#End Region ' Property declarations

#Region "Methods"

    ''' <summary>
    ''' Creating the list here lets Copy and callers use AufmassPositionen without first checking it
    ''' for Nothing.
    ''' </summary>
    Sub New()
        _AufmassPositionen = New List(Of Projek_AufmassPosition)
    End Sub

    ''' <summary>
    ''' Deep-copies the measurement positions: each is a new Projek_AufmassPosition filled by its
    ''' own Copy, so changes to the copy's list or items leave the source untouched. Scalar fields,
    ''' RecordNr included, are copied straight from the source's private fields.
    ''' </summary>
    Sub Copy(pSource As Projek_Position2)

        Try

            'AufmassPositionen

            _AufmassPositionen.Clear()

            ' The list was cleared above, so after the loop it holds the source's positions in the
            ' source's order instead of adding to earlier ones.
            Dim objNewAufmassPosition As Projek_AufmassPosition

            For Each objOldAufmassPos In pSource.AufmassPositionen

                objNewAufmassPosition = New Projek_AufmassPosition
                objNewAufmassPosition.Copy(objOldAufmassPos)

                _AufmassPositionen.Add(objNewAufmassPosition)

            Next

            _Bezeichnung = pSource._Bezeichnung

            _IstMenge = pSource._IstMenge

            _LfdNr = pSource._LfdNr
            _Nr = pSource._Nr
            _PosArt = pSource._PosArt
            _PrjNr = pSource._PrjNr
            _PosNr = pSource._PosNr
            _RecordNr = pSource._RecordNr
            _Schluessel = pSource._Schluessel

            _SollMenge = pSource._SollMenge
            _Variante = pSource._Variante

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Projek_Position2.Copy()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the positions of one project and variant ordered by LfdNr. With pbolMitAufmassPos
    ''' set, each position gets its measurement positions through one further query, e.g. 40
    ''' positions cost 41 queries; otherwise their lists stay empty. On an error an empty list comes
    ''' back.
    ''' </summary>
    Shared Function GetPositionenByPrjNr(pDA As DataAccess, pstrPrjNr As String, pbolMitAufmassPos As Boolean, pintVariante As Integer, pstrTempDBName As String) As List(Of Projek_Position2)

        Dim lstReturn As New List(Of Projek_Position2)

        Try

            Dim lstPosition2 = New List(Of Projek_Position2)

            Dim strDBName = If(String.IsNullOrEmpty(pstrTempDBName), DBNAME, pstrTempDBName)

            Dim strSQL As String

            strSQL = "select "
            strSQL &= "Bezeichnung, "
            strSQL &= "IstMenge, "
            strSQL &= "LfdNr, "
            strSQL &= "Nr, "
            strSQL &= "PosArt, "
            strSQL &= "PrjNr, "
            strSQL &= "PosNr, "
            strSQL &= "RecordNr, "
            strSQL &= "Schluessel, "
            strSQL &= "SollMenge, "
            strSQL &= "Variante"
            strSQL &= " from " & pDA.GetTableName(strDBName, TABLENAME)
            ' Column names are unqualified because only this one table is read, unlike the joined
            ' select used for measurement positions.
            strSQL &= " where PrjNr=@PrjNr and Variante=@Variante order by LfdNr"

            Dim dctParams As New Dictionary(Of String, Object)

            dctParams.Add("PrjNr", pstrPrjNr)
            dctParams.Add("Variante", pintVariante)

            Dim result As DataSet = pDA.DBSelectDS(strDBName, strSQL, dctParams)

            For Each row As DataRow In result.Tables(0).Rows
                Dim objPos2 = New Projek_Position2()
                ' InitByDataRow must run before the measurement lookup below, which takes
                ' Schluessel and PrjNr from the filled object. That lookup ignores Variante, so
                ' positions of different variants with the same Schluessel receive the same
                ' measurement positions.
                objPos2.InitByDataRow(row)

                'AufmassPosition
                If pbolMitAufmassPos = True Then objPos2.AufmassPositionen = Projek_AufmassPosition.GetAufmassPositionenBySchluessel(pDA, objPos2.Schluessel, objPos2.PrjNr, strDBName)

                lstPosition2.Add(objPos2)
            Next

            lstReturn = lstPosition2

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Projek_Position2.GetPositionenByPrjNr()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return lstReturn

    End Function

    ''' <summary>
    ''' Turns DBNull into "" or 0. AufmassPositionen is not touched, so it keeps the constructor's
    ''' empty list until the caller loads it.
    ''' </summary>
    Private Sub InitByDataRow(pRow As DataRow)

        Try

            Bezeichnung = If(IsDBNull(pRow("Bezeichnung")), "", CStr(pRow("Bezeichnung")))
            IstMenge = If(IsDBNull(pRow("IstMenge")), 0.0, CDbl(pRow("IstMenge")))
            LfdNr = If(IsDBNull(pRow("LfdNr")), 0, CInt(pRow("LfdNr")))
            Nr = If(IsDBNull(pRow("Nr")), "", CStr(pRow("Nr")))
            PosArt = If(IsDBNull(pRow("PosArt")), "", CStr(pRow("PosArt")))
            PrjNr = If(IsDBNull(pRow("PrjNr")), "", CStr(pRow("PrjNr")))
            PosNr = If(IsDBNull(pRow("PosNr")), "", CStr(pRow("PosNr")))
            RecordNr = If(IsDBNull(pRow("RecordNr")), 0, CInt(pRow("RecordNr")))
            Schluessel = If(IsDBNull(pRow("Schluessel")), "", CStr(pRow("Schluessel")))
            SollMenge = If(IsDBNull(pRow("SollMenge")), 0.0, CDbl(pRow("SollMenge")))
            Variante = If(IsDBNull(pRow("Variante")), 0, CInt(pRow("Variante")))

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Projek_Position2.InitByDataRow()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every column except the key RecordNr back to the row with that RecordNr. Returns True
    ''' once the statement runs without an exception, even if no row matched, and does not save
    ''' AufmassPositionen.
    ''' </summary>
    Function UpdateInDB(pDA As DataAccess, pstrTempDBName As String) As Boolean

        Dim bolReturn = False

        Try

            ' A newly constructed object has RecordNr 0, so it is rejected here with a message and
            ' a False result, since there is no stored row to update.
            If RecordNr <= 0 Then
                MessageBox.Show("Fehler: in Modul:Projek_Position2.UpdateInDB(): Der Datensatz exisitiert nicht.", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Try
            End If

            Dim strDBName = If(String.IsNullOrEmpty(pstrTempDBName), DBNAME, pstrTempDBName)

            Dim strTableName As String
            Dim strFullTableName As String
            Dim strSQL As String

            strTableName = TABLENAME
            strFullTableName = pDA.GetTableName(strDBName, strTableName)

            strSQL = "update " & strFullTableName
            strSQL &= " set Bezeichnung=@Bezeichnung, IstMenge=@IstMenge, LfdNr=@LfdNr, Nr=@Nr"
            strSQL &= ", PosArt=@PosArt, PrjNr=@PrjNr, PosNr=@PosNr"
            strSQL &= ", Schluessel=@Schluessel, SollMenge=@SollMenge, Variante=@Variante"
            strSQL &= " where RecordNr=@RecordNr"

            Dim dctParams As New Dictionary(Of String, Object)

            dctParams.Add("Bezeichnung", Bezeichnung)
            dctParams.Add("IstMenge", IstMenge)
            dctParams.Add("LfdNr", LfdNr)
            dctParams.Add("Nr", Nr)
            dctParams.Add("PosArt", PosArt)
            dctParams.Add("PrjNr", PrjNr)
            dctParams.Add("PosNr", PosNr)
            dctParams.Add("Schluessel", Schluessel)
            dctParams.Add("SollMenge", SollMenge)
            dctParams.Add("Variante", Variante)
            dctParams.Add("RecordNr", RecordNr)

            pDA.DBNonQuery(strDBName, strSQL, dctParams)

            bolReturn = True

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Projek_Position2.UpdateInDB()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return bolReturn

    End Function

#End Region ' Methods


End Class

#End Region 'Position2
