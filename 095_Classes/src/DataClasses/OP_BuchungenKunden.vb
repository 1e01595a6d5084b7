' Holds one customer booking with address, amount, due-date, discount, dunning and mandate fields
' as a change-notifying object. Every property setter funnels through
' PropertyChangedBase.OnPropertyChanged using the matching constant from the PropertyNames region,
' so bindings and listeners hear of each change. String setters turn Nothing into an empty string
' and cut the value to the length set in the Constants region before comparing it with the stored
' value. Most setters raise the event only when the stored value actually changes; GrundAusgebucht
' always raises it, and the nullable date setters also raise whenever either side is Nothing.
Imports Common.VB.Classes
Namespace DataClasses
    ''' <summary>
    ''' The base class supplies OnPropertyChanged; this class adds only backing fields and setters.
    ''' Nothing here loads or saves data, so callers fill the properties themselves.
    ''' </summary>
    Public Class OP_BuchungenKunden
        Inherits PropertyChangedBase

#Region "PropertyNames"
        ''' <summary>
        ''' Each constant equals its property's name, so renaming a property without updating its
        ''' constant makes notifications name a property that no longer exists.
        ''' </summary>
        Public Const BuchungsNrPropertyName As String = "BuchungsNr"
        Public Const ProjektNrPropertyName As String = "ProjektNr"
        Public Const KundenNrPropertyName As String = "KundenNr"
        Public Const KundenNamePropertyName As String = "KundenName"
        Public Const KundenStraßePropertyName As String = "KundenStraße"
        Public Const KundenNKZPropertyName As String = "KundenNKZ"
        Public Const KundenPLZPropertyName As String = "KundenPLZ"
        Public Const KundenOrtPropertyName As String = "KundenOrt"
        Public Const RechnungsNrPropertyName As String = "RechnungsNr"
        Public Const BetragPropertyName As String = "Betrag"
        Public Const MWSTPropertyName As String = "MWST"
        Public Const DatumPropertyName As String = "Datum"
        Public Const FälligkeitPropertyName As String = "Fälligkeit"
        Public Const SkontoZeitPropertyName As String = "SkontoZeit"
        Public Const SkontoPropertyName As String = "Skonto"
        Public Const MahnstufePropertyName As String = "Mahnstufe"
        Public Const MahndatumPropertyName As String = "Mahndatum"
        Public Const BuchungsartPropertyName As String = "Buchungsart"
        Public Const BankPropertyName As String = "Bank"
        Public Const BuchungsNrBezugPropertyName As String = "BuchungsNrBezug"
        Public Const AusbuchenPropertyName As String = "Ausbuchen"
        Public Const GrundAusgebuchtPropertyName As String = "GrundAusgebucht"
        Public Const RechnungsKZPropertyName As String = "RechnungsKZ"
        Public Const PalettenPropertyName As String = "Paletten"
        Public Const MandatIDPropertyName As String = "MandatID"
        Public Const MandatDatumPropertyName As String = "MandatDatum"
#End Region

#Region "Constants"
        ''' <summary>
        ''' The lengths match the varchar sizes given in the property docs. The setters cut longer
        ''' input to these lengths without warning, so changing a constant changes what is kept.
        ''' </summary>
        Public Const ProjektNrMaxLen As Integer = 9
        Public Const KundenNrMaxLen As Integer = 7
        Public Const KundenNameMaxLen As Integer = 50
        Public Const KundenStraßeMaxLen As Integer = 50
        Public Const KundenNKZMaxLen As Integer = 3
        Public Const KundenPLZMaxLen As Integer = 5
        Public Const KundenOrtMaxLen As Integer = 50
        Public Const RechnungsNrMaxLen As Integer = 8
        Public Const BuchungsartMaxLen As Integer = 50
        Public Const BankMaxLen As Integer = 50
        Public Const MandatIDMaxLen As Integer = 35
#End Region

#Region "Properties"

#Region "Max-Lenght"

        ''' <summary>
        ''' Every backing field starts at a set default (0, "", False or Nothing), so a new instance
        ''' never returns Nothing from a string property.
        ''' </summary>
        Private _BuchungsNr As Integer = 0
        ''' <summary>
        ''' Buchungs_Nr Bestimmung der Buchung
        ''' </summary>
        ''' <returns>Integer</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property BuchungsNr() As Integer
            Get
                Return _BuchungsNr
            End Get
            Set(ByVal value As Integer)
                ' The event fires only on a real change: assigning 0 to a new instance raises
                ' nothing.
                If value <> _BuchungsNr Then
                    _BuchungsNr = value
                    OnPropertyChanged(BuchungsNrPropertyName)
                End If
            End Set
        End Property

        Private _ProjektNr As String = ""
        ''' <summary>
        ''' Projekt_Nr Bestimmung der Projektleiter
        ''' </summary>
        ''' <returns>varchar(9)</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property ProjektNr() As String
            Get
                Return _ProjektNr
            End Get
            Set(ByVal value As String)
                ' Left keeps at most ProjektNrMaxLen characters, and If maps Nothing to "". For
                ' example, assigning "1234567890" stores "123456789", and assigning Nothing stores
                ' "".
                Dim val = Left(If(value, ""), ProjektNrMaxLen)
                ' The comparison uses the already cut value, so assigning a longer string whose
                ' first nine characters match the stored value raises no event. String.Equals
                ' compares by exact characters and letter case, so "ab" and "AB" count as
                ' different.
                If Not String.Equals(val, _ProjektNr) Then
                    _ProjektNr = val
                    OnPropertyChanged(ProjektNrPropertyName)
                End If
            End Set
        End Property

        Private _KundenNr As String = ""
        ''' <summary>
        ''' Kdf_Nr Bestimmung des Kunden
        ''' </summary>
        ''' <returns>varchar(7)</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property KundenNr() As String
            Get
                Return _KundenNr
            End Get
            Set(ByVal value As String)
                ' Same pattern with a limit of 7: "12345678" is stored as "1234567".
                Dim val = Left(If(value, ""), KundenNrMaxLen)
                If Not String.Equals(val, _KundenNr) Then
                    _KundenNr = val
                    OnPropertyChanged(KundenNrPropertyName)
                End If
            End Set
        End Property

        Private _KundenName As String = ""
        ''' <summary>
        ''' Addition1 Zusatz
        ''' </summary>
        ''' <returns>varchar(50)</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property KundenName() As String
            Get
                Return _KundenName
            End Get
            Set(ByVal value As String)
                ' Cut to 50 characters; a 60-character name keeps only its first 50.
                Dim val = Left(If(value, ""), KundenNameMaxLen)
                If Not String.Equals(val, _KundenName) Then
                    _KundenName = val
                    OnPropertyChanged(KundenNamePropertyName)
                End If
            End Set
        End Property

        Private _KundenStraße As String = ""
        ''' <summary>
        ''' Straße1 Strasse
        ''' </summary>
        ''' <returns>varchar(50)</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property KundenStraße() As String
            Get
                Return _KundenStraße
            End Get
            Set(ByVal value As String)
                Dim val = Left(If(value, ""), KundenStraßeMaxLen)
                If Not String.Equals(val, _KundenStraße) Then
                    _KundenStraße = val
                    OnPropertyChanged(KundenStraßePropertyName)
                End If
            End Set
        End Property

        Private _KundenNKZ As String = ""
        ''' <summary>
        ''' Nationalität Nationalitätskennzeichen
        ''' </summary>
        ''' <returns>varchar(3)</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property KundenNKZ() As String
            Get
                Return _KundenNKZ
            End Get
            Set(ByVal value As String)
                ' With a limit of 3, an input such as "ABCD" is stored as "ABC".
                Dim val = Left(If(value, ""), KundenNKZMaxLen)
                If Not String.Equals(val, _KundenNKZ) Then
                    _KundenNKZ = val
                    OnPropertyChanged(KundenNKZPropertyName)
                End If
            End Set
        End Property

        Private _KundenPLZ As String = ""
        ''' <summary>
        ''' Postleitzahl Postleitzahl
        ''' </summary>
        ''' <returns>varchar(5)</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property KundenPLZ() As String
            Get
                Return _KundenPLZ
            End Get
            Set(ByVal value As String)
                ' Limit 5: a six-character value keeps its first five characters, and Nothing
                ' becomes "".
                Dim val = Left(If(value, ""), KundenPLZMaxLen)
                If Not String.Equals(val, _KundenPLZ) Then
                    _KundenPLZ = val
                    OnPropertyChanged(KundenPLZPropertyName)
                End If
            End Set
        End Property

        Private _KundenOrt As String = ""
        ''' <summary>
        ''' Ort Ort
        ''' </summary>
        ''' <returns>varchar(50)</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property KundenOrt() As String
            Get
                Return _KundenOrt
            End Get
            Set(ByVal value As String)
                Dim val = Left(If(value, ""), KundenOrtMaxLen)
                If Not String.Equals(val, _KundenOrt) Then
                    _KundenOrt = val
                    OnPropertyChanged(KundenOrtPropertyName)
                End If
            End Set
        End Property

        Private _RechnungsNr As String = ""
        ''' <summary>
        ''' Rechnungs_bez Referenznummer
        ''' </summary>
        ''' <returns>varchar(8)</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property RechnungsNr() As String
            Get
                Return _RechnungsNr
            End Get
            Set(ByVal value As String)
                ' Cut to RechnungsNrMaxLen (8) before comparing, so only the first eight
                ' characters ever reach the event or the field.
                Dim val = Left(If(value, ""), RechnungsNrMaxLen)
                If Not String.Equals(val, _RechnungsNr) Then
                    _RechnungsNr = val
                    OnPropertyChanged(RechnungsNrPropertyName)
                End If
            End Set
        End Property

        Private _Betrag As Double = 0
        ''' <summary>
        ''' Betrag Betrag
        ''' </summary>
        ''' <returns>Number(18,4)</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property Betrag() As Double
            Get
                Return _Betrag
            End Get
            Set(ByVal value As Double)
                ' Doubles are compared exactly, so a value differing only by rounding noise, such
                ' as 0.1 + 0.2 against 0.3, counts as a change and raises the event.
                If value <> _Betrag Then
                    _Betrag = value
                    OnPropertyChanged(BetragPropertyName)
                End If
            End Set
        End Property

        Private _MWST As Double = 0
        ''' <summary>
        ''' MWSt-Betrag MWSt-Betrag
        ''' </summary>
        ''' <returns>Number(9,2)</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property MWST() As Double
            Get
                Return _MWST
            End Get
            Set(ByVal value As Double)
                If value <> _MWST Then
                    _MWST = value
                    OnPropertyChanged(MWSTPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Nothing means the date is unset; the setter below treats Nothing specially.
        ''' </summary>
        Private _Datum As Nullable(Of DateTime) = Nothing
        ''' <summary>
        ''' Datum Datum
        ''' </summary>
        ''' <returns>date</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property Datum() As Nullable(Of DateTime)
            Get
                Return _Datum
            End Get
            Set(ByVal value As Nullable(Of DateTime))
                ' The comparison between two nullable values gives Nothing when either side is
                ' Nothing, and GetValueOrDefault turns that into False. So the branch runs for
                ' differing dates and also whenever old or new is Nothing, including Nothing over
                ' Nothing, which still raises the event. Equal non-null dates skip it.
                If Not (value = _Datum).GetValueOrDefault() Then
                    _Datum = value
                    OnPropertyChanged(DatumPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Plain integer with an exact-change check, like SkontoZeit and Mahnstufe below; the
        ''' setters do not check ranges, so negative values are stored as given.
        ''' </summary>
        Private _Fälligkeit As Integer = 0
        ''' <summary>
        ''' Fälligkeitstage Fälligkeit
        ''' </summary>
        ''' <returns>Integer</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property Fälligkeit() As Integer
            Get
                Return _Fälligkeit
            End Get
            Set(ByVal value As Integer)
                If value <> _Fälligkeit Then
                    _Fälligkeit = value
                    OnPropertyChanged(FälligkeitPropertyName)
                End If
            End Set
        End Property

        Private _SkontoZeit As Integer = 0
        ''' <summary>
        ''' Skonto-Tage Skontotage
        ''' </summary>
        ''' <returns>Integer</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property SkontoZeit() As Integer
            Get
                Return _SkontoZeit
            End Get
            Set(ByVal value As Integer)
                If value <> _SkontoZeit Then
                    _SkontoZeit = value
                    OnPropertyChanged(SkontoZeitPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Stored as given; the setter neither limits nor rounds the value to the precision in its
        ''' doc.
        ''' </summary>
        Private _Skonto As Double = 0
        ''' <summary>
        ''' Skonto-Prozent Skonto-Prozent
        ''' </summary>
        ''' <returns>Number(4,1)</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property Skonto() As Double
            Get
                Return _Skonto
            End Get
            Set(ByVal value As Double)
                If value <> _Skonto Then
                    _Skonto = value
                    OnPropertyChanged(SkontoPropertyName)
                End If
            End Set
        End Property

        Private _Mahnstufe As Integer = 0
        ''' <summary>
        ''' Mahnstufe Mahnstufe
        ''' </summary>
        ''' <returns>Integer</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property Mahnstufe() As Integer
            Get
                Return _Mahnstufe
            End Get
            Set(ByVal value As Integer)
                If value <> _Mahnstufe Then
                    _Mahnstufe = value
                    OnPropertyChanged(MahnstufePropertyName)
                End If
            End Set
        End Property

        Private _Mahndatum As Nullable(Of DateTime) = Nothing
        ''' <summary>
        ''' Mahndatum Mahndatum
        ''' </summary>
        ''' <returns>date</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property Mahndatum() As Nullable(Of DateTime)
            Get
                Return _Mahndatum
            End Get
            Set(ByVal value As Nullable(Of DateTime))
                ' Same nullable rule as Datum: a setter call where either side is Nothing always
                ' assigns and notifies.
                If Not (value = _Mahndatum).GetValueOrDefault() Then
                    _Mahndatum = value
                    OnPropertyChanged(MahndatumPropertyName)
                End If
            End Set
        End Property

        Private _Buchungsart As String = ""
        ''' <summary>
        ''' Zahlungsart Zahlungsart
        ''' </summary>
        ''' <returns>varchar(50)</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property Buchungsart() As String
            Get
                Return _Buchungsart
            End Get
            Set(ByVal value As String)
                ' Cut to 50 characters and compared after cutting, like the other string
                ' properties.
                Dim val = Left(If(value, ""), BuchungsartMaxLen)
                If Not String.Equals(val, _Buchungsart) Then
                    _Buchungsart = val
                    OnPropertyChanged(BuchungsartPropertyName)
                End If
            End Set
        End Property

        Private _Bank As String = ""
        ''' <summary>
        ''' Bank Bank
        ''' </summary>
        ''' <returns>varchar(50)</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property Bank() As String
            Get
                Return _Bank
            End Get
            Set(ByVal value As String)
                Dim val = Left(If(value, ""), BankMaxLen)
                If Not String.Equals(val, _Bank) Then
                    _Bank = val
                    OnPropertyChanged(BankPropertyName)
                End If
            End Set
        End Property

        Private _BuchungsNrBezug As Integer = 0
        ''' <summary>
        ''' Kontobezug Kontobezug
        ''' </summary>
        ''' <returns>Integer</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property BuchungsNrBezug() As Integer
            Get
                Return _BuchungsNrBezug
            End Get
            Set(ByVal value As Integer)
                If value <> _BuchungsNrBezug Then
                    _BuchungsNrBezug = value
                    OnPropertyChanged(BuchungsNrBezugPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Exact Double comparison, so only a bitwise-different value triggers notification.
        ''' </summary>
        Private _Ausbuchen As Double = 0
        ''' <summary>
        ''' Aufbuchen-offener-betrag Gutschrift-Betrag-bis-Soll-Betrag-ausbuchen
        ''' </summary>
        ''' <returns>Number(10,2)</returns>
        ''' <remarks>Quelle ZD_B, wird im Moment nicht in der Buha gepflegt
        ''' </remarks>
        Public Property Ausbuchen() As Double
            Get
                Return _Ausbuchen
            End Get
            Set(ByVal value As Double)
                If value <> _Ausbuchen Then
                    _Ausbuchen = value
                    OnPropertyChanged(AusbuchenPropertyName)
                End If
            End Set
        End Property

        Private _GrundAusgebucht As String = ""
        ''' <summary>
        ''' Grund Ausgebucht weil
        ''' </summary>
        ''' <returns>string</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property GrundAusgebucht() As String
            Get
                Return _GrundAusgebucht
            End Get
            Set(ByVal value As String)
                ' Unlike the other string properties, this setter neither cuts the length nor maps
                ' Nothing to "", and it raises the event on every assignment, even of the same
                ' value. A caller can therefore set the field to Nothing here.
                _GrundAusgebucht = value
                OnPropertyChanged(GrundAusgebuchtPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' The setter accepts any integer; it does not limit values to the codes listed in the doc.
        ''' </summary>
        Private _RechnungsKZ As Integer = 0
        ''' <summary>
        ''' Rechn_KZ (MDE oder Projektauswertung 1=DL, 2=KL, 3=R, 4=LV)
        ''' </summary>
        ''' <returns>Integer</returns>
        ''' <remarks>Quelle ZD_B
        ''' </remarks>
        Public Property RechnungsKZ() As Integer
            Get
                Return _RechnungsKZ
            End Get
            Set(ByVal value As Integer)
                If value <> _RechnungsKZ Then
                    _RechnungsKZ = value
                    OnPropertyChanged(RechnungsKZPropertyName)
                End If
            End Set
        End Property

        Private _Paletten As Boolean = False
        ''' <summary>
        ''' Paletten Paletten (ZD_B)
        ''' </summary>
        ''' <returns>bool</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property Paletten() As Boolean
            Get
                Return _Paletten
            End Get
            Set(ByVal value As Boolean)
                ' Notifies only when the flag actually flips.
                If value <> _Paletten Then
                    _Paletten = value
                    OnPropertyChanged(PalettenPropertyName)
                End If
            End Set
        End Property

        Private _MandatID As String = ""
        ''' <summary>
        ''' MandatID Mandat-ID
        ''' </summary>
        ''' <returns>varchar(35/größeMandatID)</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property MandatID() As String
            Get
                Return _MandatID
            End Get
            Set(ByVal value As String)
                ' Limit 35: a 40-character ID is stored as its first 35 characters.
                Dim val = Left(If(value, ""), MandatIDMaxLen)
                If Not String.Equals(val, _MandatID) Then
                    _MandatID = val
                    OnPropertyChanged(MandatIDPropertyName)
                End If
            End Set
        End Property

        Private _MandatDatum As Nullable(Of DateTime) = Nothing
        ''' <summary>
        ''' Mandatum Mandatum
        ''' </summary>
        ''' <returns>datetime</returns>
        ''' <remarks>Quelle ZD_B</remarks>
        Public Property MandatDatum() As Nullable(Of DateTime)
            Get
                Return _MandatDatum
            End Get
            Set(ByVal value As Nullable(Of DateTime))
                ' Nullable rule as for Datum and Mahndatum: unequal dates, or Nothing on either
                ' side, lead to assignment and notification.
                If Not (value = _MandatDatum).GetValueOrDefault() Then
                    _MandatDatum = value
                    OnPropertyChanged(MandatDatumPropertyName)
                End If
            End Set
        End Property

#End Region ' Max-Lenght

#End Region

    End Class
End Namespace 'Classes.DataClasses
