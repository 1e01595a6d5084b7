' Holds one supplier booking record: amounts, account numbers, dates, supplier address fields, and
' mandate and document references, each behind its own property. Every string setter cuts incoming
' text with Left, so a stored value never exceeds the length in the matching MaxLen constant.
' Numeric and date setters store their values unchanged. The public constants let callers check or
' size input against the same limits without an instance. No property reads or changes another, so
' properties may be set in any order.
Namespace Classes
    Public Class BuchungenLieferanten
        ''' <summary>
        ''' Each constant equals the cut used by the setter whose name it starts with. Only the
        ''' ArchivDMSGUID, Dokument and MandatID setters read their constant; the rest repeat the
        ''' number as a literal, so changing a limit means changing both the constant and that
        ''' setter's literal.
        ''' </summary>
        Public Const ArchivDMSGUIDMaxLen As Integer = 40
        Public Const BankMaxLen As Integer = 50
        Public Const BemerkungMaxLen As Integer = 80
        Public Const BuchungsartMaxLen As Integer = 50
        Public Const Datevkonto2MaxLen As Integer = 10
        Public Const DatevSkontoKonto2MaxLen As Integer = 10
        Public Const DokumentMaxLen As Integer = 255
        Public Const LieferantNameMaxLen As Integer = 50
        Public Const LieferantNKZMaxLen As Integer = 3
        Public Const LieferantNrMaxLen As Integer = 7
        Public Const LieferantOrtMaxLen As Integer = 50
        Public Const LieferantPLZMaxLen As Integer = 5
        Public Const LieferantStraßeMaxLen As Integer = 50
        Public Const MandatIDMaxLen As Integer = 35
        Public Const ProjektNrMaxLen As Integer = 8
        Public Const RechnungsNrMaxLen As Integer = 50
        Public Const ZahlungsArtMaxLen As Integer = 80

        ''' <summary>
        ''' String fields start as empty strings and numeric fields as 0, so a new instance never
        ''' reports Nothing for them; only the two nullable date fields start as Nothing.
        ''' </summary>
        Private _ArchivDMSGUID As String = ""
        Private _Bank As String = ""
        Private _Bemerkung As String = ""
        Private _Betrag As Double = 0
        Private _Buchungsart As String = ""
        Private _BuchungsNr As Integer = 0
        Private _BuchungsNrBezug As Integer = 0
        Private _Datevkonto As Integer = 0
        Private _Datevkonto2 As String = ""
        Private _DatevSkontoKonto As Integer = 0
        Private _DatevSkontoKonto2 As String = ""
        ''' <summary>
        ''' Datum and MandatDatum are Date?, so an unset date stays Nothing rather than a default
        ''' date value.
        ''' </summary>
        Private _Datum As Date? = Nothing
        Private _Dokument As String = ""
        Private _Fälligkeit As Integer = 0
        Private _LieferantName As String = ""
        Private _LieferantNKZ As String = ""
        Private _LieferantNr As String = ""
        Private _LieferantOrt As String = ""
        Private _LieferantPLZ As String = ""
        Private _LieferantStraße As String = ""
        Private _MandatDatum As Date? = Nothing
        Private _MandatID As String = ""
        Private _MWST As Double = 0
        Private _ProjektNr As String = ""
        Private _RechnungsNr As String = ""
        Private _Skonto As Double = 0
        Private _SkontoZeit As Integer = 0
        Private _ZahlungsArt As String = ""

        Public Property ArchivDMSGUID As String
            Get
                Return _ArchivDMSGUID
            End Get
            Set(value As String)
                ' Left keeps at most the first 40 characters and returns shorter text unchanged,
                ' so a 45-character value is stored as its first 40. Left also turns Nothing into
                ' an empty string, which is why no string property here ever reads back Nothing.
                _ArchivDMSGUID = Left(value, BuchungenLieferanten.ArchivDMSGUIDMaxLen)
            End Set
        End Property

        Public Property Bank As String
            Get
                Return _Bank
            End Get
            Set(value As String)
                ' Cut to 50 characters, the same value as BankMaxLen but written as a literal.
                _Bank = Left(value, 50)
            End Set
        End Property

        Public Property Bemerkung As String
            Get
                Return _Bemerkung
            End Get
            Set(value As String)
                _Bemerkung = Left(value, 80)
            End Set
        End Property

        Public Property Betrag As Double
            Get
                Return _Betrag
            End Get
            Set(value As Double)
                ' Betrag, MWST and Skonto are stored exactly as given, with no rounding, sign or
                ' range check.
                _Betrag = value
            End Set
        End Property

        Public Property Buchungsart As String
            Get
                Return _Buchungsart
            End Get
            Set(value As String)
                _Buchungsart = Left(value, 50)
            End Set
        End Property

        Public Property BuchungsNr As Integer
            Get
                Return _BuchungsNr
            End Get
            Set(value As Integer)
                ' BuchungsNr and BuchungsNrBezug take any integer, and 0 is what a new instance
                ' reports for both.
                _BuchungsNr = value
            End Set
        End Property

        Public Property BuchungsNrBezug As Integer
            Get
                Return _BuchungsNrBezug
            End Get
            Set(value As Integer)
                _BuchungsNrBezug = value
            End Set
        End Property

        Public Property Datevkonto As Integer
            Get
                Return _Datevkonto
            End Get
            Set(value As Integer)
                _Datevkonto = value
            End Set
        End Property

        Public Property Datevkonto2 As String
            Get
                Return _Datevkonto2
            End Get
            Set(value As String)
                ' This text account is limited to 10 characters and is stored separately from the
                ' integer Datevkonto; neither setter updates the other.
                _Datevkonto2 = Left(value, 10)
            End Set
        End Property

        Public Property DatevSkontoKonto As Integer
            Get
                Return _DatevSkontoKonto
            End Get
            Set(value As Integer)
                _DatevSkontoKonto = value
            End Set
        End Property

        Public Property DatevSkontoKonto2 As String
            Get
                Return _DatevSkontoKonto2
            End Get
            Set(value As String)
                _DatevSkontoKonto2 = Left(value, 10)
            End Set
        End Property

        Public Property Datum As Date?
            Get
                Return _Datum
            End Get
            Set(value As Date?)
                _Datum = value
            End Set
        End Property

        Public Property Dokument As String
            Get
                Return _Dokument
            End Get
            Set(value As String)
                ' Dokument allows up to 255 characters, the longest limit here; a longer value is
                ' silently cut, not rejected.
                _Dokument = Left(value, BuchungenLieferanten.DokumentMaxLen)
            End Set
        End Property

        Public Property Fälligkeit As Integer
            Get
                Return _Fälligkeit
            End Get
            Set(value As Integer)
                ' Fälligkeit and SkontoZeit accept any integer, including negatives.
                _Fälligkeit = value
            End Set
        End Property

        Public Property LieferantName As String
            Get
                Return _LieferantName
            End Get
            Set(value As String)
                _LieferantName = Left(value, 50)
            End Set
        End Property

        Public Property LieferantNKZ As String
            Get
                Return _LieferantNKZ
            End Get
            Set(value As String)
                ' At most 3 characters are kept, so setting ABCD stores ABC.
                _LieferantNKZ = Left(value, 3)
            End Set
        End Property

        Public Property LieferantNr As String
            Get
                Return _LieferantNr
            End Get
            Set(value As String)
                ' LieferantNr is text, not a number, so leading zeros survive; anything past 7
                ' characters is dropped.
                _LieferantNr = Left(value, 7)
            End Set
        End Property

        Public Property LieferantOrt As String
            Get
                Return _LieferantOrt
            End Get
            Set(value As String)
                _LieferantOrt = Left(value, 50)
            End Set
        End Property

        Public Property LieferantPLZ As String
            Get
                Return _LieferantPLZ
            End Get
            Set(value As String)
                ' A six-character postcode such as 123456 is stored as 12345; values of 5
                ' characters or fewer are kept as they are.
                _LieferantPLZ = Left(value, 5)
            End Set
        End Property

        Public Property LieferantStraße As String
            Get
                Return _LieferantStraße
            End Get
            Set(value As String)
                _LieferantStraße = Left(value, 50)
            End Set
        End Property

        Public Property MandatDatum As Date?
            Get
                Return _MandatDatum
            End Get
            Set(value As Date?)
                ' Setting Nothing clears the mandate date, and no check ties it to MandatID.
                _MandatDatum = value
            End Set
        End Property

        Public Property MandatID As String
            Get
                Return _MandatID
            End Get
            Set(value As String)
                ' Cut to MandatIDMaxLen, which is 35 characters.
                _MandatID = Left(value, BuchungenLieferanten.MandatIDMaxLen)
            End Set
        End Property

        Public Property MWST As Double
            Get
                Return _MWST
            End Get
            Set(value As Double)
                _MWST = value
            End Set
        End Property

        Public Property ProjektNr As String
            Get
                Return _ProjektNr
            End Get
            Set(value As String)
                ' Keeps the first 8 characters, matching ProjektNrMaxLen.
                _ProjektNr = Left(value, 8)
            End Set
        End Property

        Public Property RechnungsNr As String
            Get
                Return _RechnungsNr
            End Get
            Set(value As String)
                _RechnungsNr = Left(value, 50)
            End Set
        End Property

        Public Property Skonto As Double
            Get
                Return _Skonto
            End Get
            Set(value As Double)
                _Skonto = value
            End Set
        End Property

        Public Property SkontoZeit As Integer
            Get
                Return _SkontoZeit
            End Get
            Set(value As Integer)
                _SkontoZeit = value
            End Set
        End Property

        Public Property ZahlungsArt As String
            Get
                Return _ZahlungsArt
            End Get
            Set(value As String)
                ' Cut to 80 characters, the same limit as Bemerkung.
                _ZahlungsArt = Left(value, 80)
            End Set
        End Property
    End Class
End Namespace
