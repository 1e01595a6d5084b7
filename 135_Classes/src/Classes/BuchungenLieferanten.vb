Namespace Classes
''' <summary>
''' Plain property holder for one supplier booking record. It has no methods of its own and does no
''' validation beyond capping length. Each string property clips its input in the setter, so the
''' stored text never exceeds the matching MaxLen constant declared below.
''' </summary>
Public Class BuchungenLieferanten
    ''' <summary>
    ''' Public length limits, one per string property. Each setter passes its constant to Left, so
    ''' editing a value here changes how much text that property keeps. All constants are positive,
    ''' which matters because Left throws for a negative length.
    ''' </summary>
    Public Const ArchivDMSGUIDMaxLen = 40
    Public Const BankMaxLen = 50
    Public Const BemerkungMaxLen = 80
    Public Const BuchungsartMaxLen = 50
    Public Const Datevkonto2MaxLen = 10
    Public Const DatevSkontoKonto2MaxLen = 10
    Public Const DokumentMaxLen = 255
    Public Const LieferantNameMaxLen = 50
    Public Const LieferantNKZMaxLen = 3
    Public Const LieferantNrMaxLen = 7
    Public Const LieferantOrtMaxLen = 50
    Public Const LieferantPLZMaxLen = 5
    Public Const LieferantStraßeMaxLen = 50
    Public Const MandatIDMaxLen = 35
    Public Const ProjektNrMaxLen = 8
    Public Const RechnungsNrMaxLen = 50
    Public Const StatusRechnungMaxLen = 50
    Public Const ZahlungsArtMaxLen = 80

    ''' <summary>
    ''' Nullable dates start as Nothing, so a record that was created but never filled reports no
    ''' date rather than a default Date value. Callers must check HasValue before reading Value.
    ''' </summary>
    Private _AngelegtWann As Nullable(Of Date) = Nothing
    Public Property AngelegtWann As Nullable(Of Date)
        Get
            Return _AngelegtWann
        End Get
        Set(value As Nullable(Of Date))
            _AngelegtWann = value
        End Set
    End Property
    ''' <summary>
    ''' Integer fields default to 0, and the class cannot tell that default apart from a 0 that was
    ''' assigned on purpose.
    ''' </summary>
    Private _AngelegtWer As Integer = 0
    Public Property AngelegtWer As Integer
        Get
            Return _AngelegtWer
        End Get
        Set(value As Integer)
            _AngelegtWer = value
        End Set
    End Property
    Private _ArchivDMSGUID As String = ""
    Public Property ArchivDMSGUID As String
        Get
            Return _ArchivDMSGUID
        End Get
        Set(value As String)
            ' Left from Microsoft.VisualBasic returns the first N characters, or the whole string
            ' when it is shorter. A Nothing argument yields an empty string, so these setters
            ' never store Nothing.
            _ArchivDMSGUID = Left(value, ArchivDMSGUIDMaxLen)
        End Set
    End Property
    Private _Bank As String = ""
    Public Property Bank As String
        Get
            Return _Bank
        End Get
        Set(value As String)
            ' A 60-character bank name keeps only its first 50 characters. The cut is silent, so
            ' the caller gets no signal that text was dropped.
            _Bank = Left(value, BankMaxLen)
        End Set
    End Property
    Private _BearbeitetWann As Nullable(Of Date) = Nothing
    Public Property BearbeitetWann As Nullable(Of Date)
        Get
            Return _BearbeitetWann
        End Get
        Set(value As Nullable(Of Date))
            _BearbeitetWann = value
        End Set
    End Property
    Private _BearbeitetWer As Integer = 0
    Public Property BearbeitetWer As Integer
        Get
            Return _BearbeitetWer
        End Get
        Set(value As Integer)
            _BearbeitetWer = value
        End Set
    End Property
    Private _Bemerkung As String = ""
    Public Property Bemerkung As String
        Get
            Return _Bemerkung
        End Get
        Set(value As String)
            ' Remarks longer than 80 characters are trimmed from the end, so only the first 80
            ' characters are kept.
            _Bemerkung = Left(value, BemerkungMaxLen)
        End Set
    End Property
    Private _BenutzerNummer As Integer = 0
    Public Property BenutzerNummer As Integer
        Get
            Return _BenutzerNummer
        End Get
        Set(value As Integer)
            _BenutzerNummer = value
        End Set
    End Property
    ''' <summary>
    ''' The amount is stored as a Double without rounding or range checks. Negative values and
    ''' fractions beyond two decimals are kept exactly as assigned.
    ''' </summary>
    Private _Betrag As Double = 0
    Public Property Betrag As Double
        Get
            Return _Betrag
        End Get
        Set(value As Double)
            _Betrag = value
        End Set
    End Property
    Private _Buchungsart As String = ""
    Public Property Buchungsart As String
        Get
            Return _Buchungsart
        End Get
        Set(value As String)
            ' Booking type text is capped at 50 characters, with no check against any list of
            ' allowed values.
            _Buchungsart = Left(value, BuchungsartMaxLen)
        End Set
    End Property
    Private _BuchungsNr As Integer = 0
    Public Property BuchungsNr As Integer
        Get
            Return _BuchungsNr
        End Get
        Set(value As Integer)
            _BuchungsNr = value
        End Set
    End Property
    ''' <summary>
    ''' Another booking number held alongside BuchungsNr. The class does not check that it refers to
    ''' an existing booking, and 0 is its unset default.
    ''' </summary>
    Private _BuchungsNrBezug As Integer = 0
    Public Property BuchungsNrBezug As Integer
        Get
            Return _BuchungsNrBezug
        End Get
        Set(value As Integer)
            _BuchungsNrBezug = value
        End Set
    End Property
    ''' <summary>
    ''' Datevkonto is held as an Integer, while Datevkonto2 below is a String capped at 10
    ''' characters. The two are not kept in sync, so setting one leaves the other unchanged.
    ''' </summary>
    Private _Datevkonto As Integer = 0
    Public Property Datevkonto As Integer
        Get
            Return _Datevkonto
        End Get
        Set(value As Integer)
            _Datevkonto = value
        End Set
    End Property
    Private _Datevkonto2 As String = ""
    Public Property Datevkonto2 As String
        Get
            Return _Datevkonto2
        End Get
        Set(value As String)
            _Datevkonto2 = Left(value, Datevkonto2MaxLen)
        End Set
    End Property
    ''' <summary>
    ''' Same split as the Datev account pair above: an Integer here and a separate 10-character
    ''' string in DatevSkontoKonto2.
    ''' </summary>
    Private _DatevSkontoKonto As Integer = 0
    Public Property DatevSkontoKonto As Integer
        Get
            Return _DatevSkontoKonto
        End Get
        Set(value As Integer)
            _DatevSkontoKonto = value
        End Set
    End Property
    Private _DatevSkontoKonto2 As String = ""
    Public Property DatevSkontoKonto2 As String
        Get
            Return _DatevSkontoKonto2
        End Get
        Set(value As String)
            _DatevSkontoKonto2 = Left(value, DatevSkontoKonto2MaxLen)
        End Set
    End Property
    ''' <summary>
    ''' Datum stays Nothing until assigned, like the other nullable dates.
    ''' </summary>
    Private _Datum As Nullable(Of Date) = Nothing
    Public Property Datum As Nullable(Of Date)
        Get
            Return _Datum
        End Get
        Set(value As Nullable(Of Date))
            _Datum = value
        End Set
    End Property
    Private _Dokument As String = ""
    Public Property Dokument As String
        Get
            Return _Dokument
        End Get
        Set(value As String)
            ' Document text may hold up to 255 characters. A longer value is cut at 255 with no
            ' error.
            _Dokument = Left(value, DokumentMaxLen)
        End Set
    End Property
    ''' <summary>
    ''' Fälligkeit is a plain Integer with no range check, so negative values are accepted.
    ''' </summary>
    Private _Fälligkeit As Integer = 0
    Public Property Fälligkeit As Integer
        Get
            Return _Fälligkeit
        End Get
        Set(value As Integer)
            _Fälligkeit = value
        End Set
    End Property
    Private _LieferantName As String = ""
    Public Property LieferantName As String
        Get
            Return _LieferantName
        End Get
        Set(value As String)
            ' Supplier name, street and town each share the 50-character cap.
            _LieferantName = Left(value, LieferantNameMaxLen)
        End Set
    End Property
    Private _LieferantNKZ As String = ""
    Public Property LieferantNKZ As String
        Get
            Return _LieferantNKZ
        End Get
        Set(value As String)
            ' Only three characters are kept, so assigning "ABCDE" stores "ABC".
            _LieferantNKZ = Left(value, LieferantNKZMaxLen)
        End Set
    End Property
    Private _LieferantNr As String = ""
    Public Property LieferantNr As String
        Get
            Return _LieferantNr
        End Get
        Set(value As String)
            ' Kept as a String rather than a number, so leading zeros survive. For example,
            ' "0001234" fits the 7-character limit unchanged, while "00012345" becomes "0001234".
            _LieferantNr = Left(value, LieferantNrMaxLen)
        End Set
    End Property
    Private _LieferantOrt As String = ""
    Public Property LieferantOrt As String
        Get
            Return _LieferantOrt
        End Get
        Set(value As String)
            _LieferantOrt = Left(value, LieferantOrtMaxLen)
        End Set
    End Property
    Private _LieferantPLZ As String = ""
    Public Property LieferantPLZ As String
        Get
            Return _LieferantPLZ
        End Get
        Set(value As String)
            ' Capped at five characters with no digit check: "123456" becomes "12345", and letters
            ' are accepted as given.
            _LieferantPLZ = Left(value, LieferantPLZMaxLen)
        End Set
    End Property
    Private _LieferantStraße As String = ""
    Public Property LieferantStraße As String
        Get
            Return _LieferantStraße
        End Get
        Set(value As String)
            _LieferantStraße = Left(value, LieferantStraßeMaxLen)
        End Set
    End Property
    Private _MandatDatum As Nullable(Of Date) = Nothing
    Public Property MandatDatum As Nullable(Of Date)
        Get
            Return _MandatDatum
        End Get
        Set(value As Nullable(Of Date))
            ' MandatDatum is independent of MandatID. Either may be set without the other.
            _MandatDatum = value
        End Set
    End Property
    Private _MandatID As String = ""
    Public Property MandatID As String
        Get
            Return _MandatID
        End Get
        Set(value As String)
            ' MandatID keeps at most 35 characters, and longer input is cut from the end.
            _MandatID = Left(value, MandatIDMaxLen)
        End Set
    End Property
    ''' <summary>
    ''' 0D is a Decimal literal that widens to Double here. The field still starts at zero.
    ''' </summary>
    Private _MWST As Double = 0D
    Public Property MWST As Double
        Get
            Return _MWST
        End Get
        Set(value As Double)
            _MWST = value
        End Set
    End Property
    Private _ProjektNr As String = ""
    Public Property ProjektNr As String
        Get
            Return _ProjektNr
        End Get
        Set(value As String)
            ' ProjektNr is limited to 8 characters, so longer project numbers are shortened
            ' silently.
            _ProjektNr = Left(value, ProjektNrMaxLen)
        End Set
    End Property
    Private _RechnungsNr As String = ""
    Public Property RechnungsNr As String
        Get
            Return _RechnungsNr
        End Get
        Set(value As String)
            _RechnungsNr = Left(value, RechnungsNrMaxLen)
        End Set
    End Property
    ''' <summary>
    ''' Skonto is stored as given, with no check that it lies within any percentage or amount range.
    ''' </summary>
    Private _Skonto As Double = 0D
    Public Property Skonto As Double
        Get
            Return _Skonto
        End Get
        Set(value As Double)
            _Skonto = value
        End Set
    End Property
    ''' <summary>
    ''' SkontoZeit is an unchecked Integer, defaulting to 0.
    ''' </summary>
    Private _SkontoZeit As Integer = 0
    Public Property SkontoZeit As Integer
        Get
            Return _SkontoZeit
        End Get
        Set(value As Integer)
            _SkontoZeit = value
        End Set
    End Property
    ''' <summary>
    ''' StatusExportRechnung is numeric, while StatusRechnung below is free text capped at 50
    ''' characters. The class does not tie the two together.
    ''' </summary>
    Private _StatusExportRechnung As Integer = 0
    Public Property StatusExportRechnung As Integer
        Get
            Return _StatusExportRechnung
        End Get
        Set(value As Integer)
            _StatusExportRechnung = value
        End Set
    End Property
    Private _StatusRechnung As String = ""
    Public Property StatusRechnung As String
        Get
            Return _StatusRechnung
        End Get
        Set(value As String)
            _StatusRechnung = Left(value, StatusRechnungMaxLen)
        End Set
    End Property
    Private _ZahlungsArt As String = ""
    Public Property ZahlungsArt As String
        Get
            Return _ZahlungsArt
        End Get
        Set(value As String)
            ' Payment type text keeps at most 80 characters, the same cap as Bemerkung.
            _ZahlungsArt = Left(value, ZahlungsArtMaxLen)
        End Set
    End Property
End Class
End Namespace
