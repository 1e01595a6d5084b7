' Four plain data classes each hold one record: a customer booking, a supplier booking, an invoice
' and an archive category. None of them calls another or shares state, and each instance keeps its
' values in private fields behind public properties. String setters run their input through value
' & "" so that Nothing becomes "", and most then apply Left with a per-property MaxLen constant,
' which cuts over-long text instead of rejecting it. Matching PropertyName constants hold property
' names as string literals. Only the archive category class compares a new value with the stored
' one before writing; the booking and invoice setters always assign.
Namespace Classes.Data.Entities

    ''' <summary>
    ''' Plain data holder for one customer booking. String setters never store Nothing and never
    ''' keep more characters than the matching MaxLen constant. Number, date and flag setters store
    ''' the value as given, with no range check.
    ''' </summary>
    Public Class BuchungenKunden
        ''' <summary>
        ''' Each MaxLen is the most characters a setter keeps. Left counts String characters, not
        ''' bytes, and throws on a negative length, so every limit here must stay zero or above.
        ''' </summary>
        Public Const ArchivDMSGUIDMaxLen As Integer = 40
        ''' <summary>
        ''' Used by the Bank setter below. A 60-character bank name keeps its first 50 characters.
        ''' Changing this number affects later assignments only, because values already stored are
        ''' not cut again.
        ''' </summary>
        Public Const BankMaxLen As Integer = 50
        ''' <summary>
        ''' RechausRechnungen.KundenNameMaxLen has the same value, so a name copied between those
        ''' two classes is never shortened on the way.
        ''' </summary>
        Public Const KundenNameMaxLen As Integer = 50
        ''' <summary>
        ''' Equal to BuchungenLieferanten.LieferantNKZMaxLen, so this code field has the same width
        ''' in both booking classes.
        ''' </summary>
        Public Const KundenNKZMaxLen As Integer = 3
        Public Const KundenNrMaxLen As Integer = 7
        Public Const KundenOrtMaxLen As Integer = 50
        ''' <summary>
        ''' Five characters, the same as LieferantPLZMaxLen in the supplier class.
        ''' </summary>
        Public Const KundenPLZMaxLen As Integer = 5
        Public Const KundenStraßeMaxLen As Integer = 50
        ''' <summary>
        ''' BuchungenLieferanten uses the same 35, so a MandatID moves between the two booking
        ''' classes without loss.
        ''' </summary>
        Public Const MandatIDMaxLen As Integer = 35
        Public Const BuchungsartMaxLen As Integer = 50
        Public Const ProjektNrMaxLen As Integer = 9
        ''' <summary>
        ''' Equal to RechausRechnungen.RechnungsNrMaxLen, so an invoice number copied between these
        ''' two classes keeps every character.
        ''' </summary>
        Public Const RechnungsNrMaxLen As Integer = 8
        ''' <summary>
        ''' Used by the SkontoBezugAuf setter. A 25-character value keeps its first 20 characters.
        ''' </summary>
        Public Const SkontoBezugAufMaxLen As Integer = 20
        ''' <summary>
        ''' PropertyName values are ordinary string literals, so renaming a property does not change
        ''' them; each one has to be edited by hand.
        ''' </summary>
        Public Const AngelegtWannPropertyName As String = "AngelegtWann"
        ''' <summary>
        ''' Three properties of this class, StatusExportRechnung, ForderungZweifelhaft and
        ''' Zahlbetrag, have no PropertyName constant. Adding one means writing the literal by hand.
        ''' </summary>
        Public Const AngelegtWerPropertyName As String = "AngelegtWer"
        Public Const ArchivDMSGUIDPropertyName As String = "ArchivDMSGUID"
        Public Const AusbuchenPropertyName As String = "Ausbuchen"
        Public Const BankPropertyName As String = "Bank"
        Public Const BearbeitetWannPropertyName As String = "BearbeitetWann"
        Public Const BearbeitetWerPropertyName As String = "BearbeitetWer"
        Public Const BetragPropertyName As String = "Betrag"
        Public Const BuchungsartPropertyName As String = "Buchungsart"
        Public Const BuchungsNrPropertyName As String = "BuchungsNr"
        Public Const BuchungsNrBezugPropertyName As String = "BuchungsNrBezug"
        Public Const DatumPropertyName As String = "Datum"
        Public Const FälligkeitPropertyName As String = "Fälligkeit"
        Public Const GrundAusgebuchtPropertyName As String = "GrundAusgebucht"
        Public Const KundenNamePropertyName As String = "KundenName"
        Public Const KundenNKZPropertyName As String = "KundenNKZ"
        Public Const KundenNrPropertyName As String = "KundenNr"
        Public Const KundenOrtPropertyName As String = "KundenOrt"
        Public Const KundenPLZPropertyName As String = "KundenPLZ"
        Public Const KundenStraßePropertyName As String = "KundenStraße"
        Public Const MahndatumPropertyName As String = "Mahndatum"
        Public Const MahnstufePropertyName As String = "Mahnstufe"
        Public Const MandatIDPropertyName As String = "MandatID"
        Public Const MandatDatumPropertyName As String = "MandatDatum"
        Public Const MWSTPropertyName As String = "MWST"
        Public Const PalettenPropertyName As String = "Paletten"
        Public Const ProjektNrPropertyName As String = "ProjektNr"
        Public Const RechnungsKZPropertyName As String = "RechnungsKZ"
        Public Const RechnungsNrPropertyName As String = "RechnungsNr"
        Public Const SkontoPropertyName As String = "Skonto"
        Public Const SkontoBezugAufPropertyName As String = "SkontoBezug"
        Public Const SkontoZeitPropertyName As String = "SkontoZeit"
        Public Const UStG13bHinweisGedrucktPropertyName As String = "UStG13bHinweisGedruckt"
        Public Const ZBedDatevNrPropertyName As String = "ZBedDatevNr"

        ''' <summary>
        ''' Unset dates stay Nothing, while numbers start at 0 and strings at "". For the number
        ''' fields, a stored 0 and a value never set look the same.
        ''' </summary>
        Private _AngelegtWann As System.Nullable(Of Date) = Nothing
        ''' <summary>
        ''' An Integer with no range check. Any Int32 value, negative ones included, is stored.
        ''' </summary>
        Private _AngelegtWer As Integer = 0
        ''' <summary>
        ''' Starting at "" matches what the setter stores for Nothing, so a new instance and one
        ''' assigned Nothing read the same.
        ''' </summary>
        Private _ArchivDMSGUID As String = ""
        ''' <summary>
        ''' A Double holding 0 until set. No setter in the class links it to _Betrag.
        ''' </summary>
        Private _Ausbuchen As Double = 0
        ''' <summary>
        ''' Starts at "", the same value the Bank setter produces for Nothing.
        ''' </summary>
        Private _Bank As String = ""
        Private _BearbeitetWann As System.Nullable(Of Date) = Nothing
        Private _BearbeitetWer As Integer = 0
        Private _Betrag As Double = 0
        Private _Buchungsart As String = ""
        Private _BuchungsNrBezug As Integer = 0
        Private _BuchungsNr As Integer = 0
        ''' <summary>
        ''' HasValue stays False until a date is assigned. Reading .Value before that throws
        ''' InvalidOperationException, so callers test HasValue or use GetValueOrDefault.
        ''' </summary>
        Private _Datum As System.Nullable(Of Date) = Nothing
        Private _Fälligkeit As Integer = 0
        Private _GrundAusgebucht As String = ""
        Private _KundenName As String = ""
        Private _KundenNKZ As String = ""
        Private _KundenNr As String = ""
        Private _KundenOrt As String = ""
        Private _KundenPLZ As String = ""
        Private _KundenStraße As String = ""
        Private _Mahndatum As System.Nullable(Of Date) = Nothing
        Private _Mahnstufe As Integer = 0
        Private _MandatDatum As System.Nullable(Of Date) = Nothing
        Private _MandatID As String = ""
        Private _MWST As Double = 0
        ''' <summary>
        ''' A plain Boolean that starts False and cannot express "not yet known" the way the
        ''' Nullable date fields can.
        ''' </summary>
        Private _Paletten As Boolean = False
        Private _ProjektNr As String = ""
        Private _RechnungsKZ As Integer = 0
        Private _RechnungsNr As String = ""
        Private _Skonto As Double = 0
        Private _SkontoBezugAuf As String = ""
        Private _SkontoZeit As Integer = 0
        ''' <summary>
        ''' With no initializer, this Boolean starts as False like the other flags.
        ''' </summary>
        Private _UStG13bHinweisGedruckt As Boolean
        ''' <summary>
        ''' Backing field for ZBedDATEVNr. Visual Basic identifiers ignore case, so the different
        ''' capitals of field and property do not matter to the compiler.
        ''' </summary>
        Private _ZBedDatevNr As Integer = 0


        ''' <summary>
        ''' Getter and setter pass the Nullable value straight through, and assigning Nothing
        ''' returns the property to its unset state.
        ''' </summary>
        Public Property AngelegtWann As Date?
            Set(value As Date?)
                _AngelegtWann = value
            End Set
            Get
                Return _AngelegtWann
            End Get
        End Property

        ''' <summary>
        ''' The class never fills AngelegtWann, AngelegtWer, BearbeitetWann or BearbeitetWer by
        ''' itself. Each holds only what a caller last assigned.
        ''' </summary>
        Public Property AngelegtWer As Integer
            Set(value As Integer)
                _AngelegtWer = value
            End Set
            Get
                Return _AngelegtWer
            End Get
        End Property

        ''' <summary>
        ''' This setter assigns the cut value directly instead of going through a local variable as
        ''' the later setters do. The stored result is the same.
        ''' </summary>
        Public Property ArchivDMSGUID As String
            Set(value As String)
                ' Concatenating "" turns Nothing into "" before Left runs, so null input is stored
                ' as "". Left cuts extra characters without stripping spaces: a 45-character value
                ' keeps its first 40, trailing blanks included.
                _ArchivDMSGUID = Left(value & "", ArchivDMSGUIDMaxLen)
            End Set
            Get
                Return _ArchivDMSGUID
            End Get
        End Property

        ''' <summary>
        ''' Any Double is stored here, including negative values, NaN and infinity. Nothing compares
        ''' it with Betrag.
        ''' </summary>
        Public Property Ausbuchen As Double
            Set(value As Double)
                _Ausbuchen = value
            End Set
            Get
                Return _Ausbuchen
            End Get
        End Property

        Public Property Bank As String
            Set(value As String)
                ' Left returns the whole string when it is shorter than the limit. "ABC" is stored
                ' unchanged, and only input over 50 characters is cut.
                Dim newVal As String = Left(value & "", BankMaxLen)
                _Bank = newVal
            End Set
            Get
                Return _Bank
            End Get
        End Property

        ''' <summary>
        ''' Passes the value through unchanged. Setting it does not touch AngelegtWann, and no order
        ''' between the two dates is enforced.
        ''' </summary>
        Public Property BearbeitetWann As Date?
            Set(value As Date?)
                _BearbeitetWann = value
            End Set
            Get
                Return _BearbeitetWann
            End Get
        End Property

        ''' <summary>
        ''' Stored as given, with the same lack of checks as AngelegtWer.
        ''' </summary>
        Public Property BearbeitetWer As Integer
            Set(value As Integer)
                _BearbeitetWer = value
            End Set
            Get
                Return _BearbeitetWer
            End Get
        End Property

        ''' <summary>
        ''' Double is binary floating point, so 0.1 + 0.2 is not exactly 0.3. Summed amounts can
        ''' differ from a decimal total in the last digits, and equality tests on them can fail.
        ''' </summary>
        Public Property Betrag As Double
            Set(value As Double)
                ' No rounding happens here. A value like 10.005 keeps its binary approximation as
                ' it is.
                _Betrag = value
            End Set
            Get
                Return _Betrag
            End Get
        End Property

        Public Property Buchungsart As String
            Set(value As String)
                ' Fifty characters, the same limit as Buchungsart in the supplier class, so the
                ' text moves between the two booking classes unchanged.
                Dim newVal As String = Left(value & "", BuchungsartMaxLen)
                _Buchungsart = newVal
            End Set
            Get
                Return _Buchungsart
            End Get
        End Property

        ''' <summary>
        ''' A plain Integer with no uniqueness or sign check. Two instances can hold the same
        ''' number, and 0 is both the default and an accepted value.
        ''' </summary>
        Public Property BuchungsNr As Integer
            Set(value As Integer)
                _BuchungsNr = value
            End Set
            Get
                Return _BuchungsNr
            End Get
        End Property

        ''' <summary>
        ''' Stored independently of BuchungsNr. Nothing here checks that it refers to an existing
        ''' booking or that it differs from BuchungsNr.
        ''' </summary>
        Public Property BuchungsNrBezug As Integer
            Set(value As Integer)
                _BuchungsNrBezug = value
            End Set
            Get
                Return _BuchungsNrBezug
            End Get
        End Property


        ''' <summary>
        ''' Date? carries a time of day as well as a date, and the setter stores both parts as given
        ''' without reducing the value to midnight.
        ''' </summary>
        Public Property Datum As Date?
            Set(value As Date?)
                _Datum = value
            End Set
            Get
                Return _Datum
            End Get
        End Property


        ''' <summary>
        ''' An Integer, not a date. The class does not combine it with Datum or with any other
        ''' field.
        ''' </summary>
        Public Property Fälligkeit As Integer
            Set(value As Integer)
                _Fälligkeit = value
            End Set
            Get
                Return _Fälligkeit
            End Get
        End Property


        ''' <summary>
        ''' The class has no GrundAusgebuchtMaxLen constant, which matches this setter doing no cut.
        ''' </summary>
        Public Property GrundAusgebucht As String
            Set(value As String)
                ' Only Nothing is replaced here. There is no length limit, so text of any length
                ' is stored unchanged.
                Dim newVal As String = value & ""
                _GrundAusgebucht = newVal
            End Set
            Get
                Return _GrundAusgebucht
            End Get
        End Property

        Public Property KundenName As String
            Set(value As String)
                ' Nothing & "" gives "", and Left of "" returns "", so assigning Nothing to
                ' KundenName never throws.
                Dim newVal As String = Left(value & "", KundenNameMaxLen)
                _KundenName = newVal
            End Set
            Get
                Return _KundenName
            End Get
        End Property

        Public Property KundenNKZ As String
            Set(value As String)
                ' Three-character limit: "ABCD" is stored as "ABC".
                Dim newVal As String = Left(value & "", KundenNKZMaxLen)
                _KundenNKZ = newVal
            End Set
            Get
                Return _KundenNKZ
            End Get
        End Property

        Public Property KundenNr As String
            Set(value As String)
                ' Kept as text, so leading zeros survive. Under the seven-character limit,
                ' "01234567" becomes "0123456".
                Dim newVal As String = Left(value & "", KundenNrMaxLen)
                _KundenNr = newVal
            End Set
            Get
                Return _KundenNr
            End Get
        End Property

        ''' <summary>
        ''' Fifty characters, the same as RechausRechnungen.KundenOrt, so a place name moves between
        ''' those two classes unchanged.
        ''' </summary>
        Public Property KundenOrt As String
            Set(value As String)
                Dim newVal As String = Left(value & "", KundenOrtMaxLen)
                _KundenOrt = newVal
            End Set
            Get
                Return _KundenOrt
            End Get
        End Property

        Public Property KundenPLZ As String
            Set(value As String)
                ' Stored as text, so a value like "01234" keeps its leading zero. Longer input
                ' keeps its first five characters.
                Dim newVal As String = Left(value & "", KundenPLZMaxLen)
                _KundenPLZ = newVal
            End Set
            Get
                Return _KundenPLZ
            End Get
        End Property

        ''' <summary>
        ''' Fifty characters, the same as LieferantStraße in the supplier class.
        ''' </summary>
        Public Property KundenStraße As String
            Set(value As String)
                Dim newVal As String = Left(value & "", KundenStraßeMaxLen)
                _KundenStraße = newVal
            End Set
            Get
                Return _KundenStraße
            End Get
        End Property

        ''' <summary>
        ''' System.Nullable(Of Date) is the same type as the Date? used by the other date
        ''' properties.
        ''' </summary>
        Public Property Mahndatum As System.Nullable(Of Date)
            Set(value As System.Nullable(Of Date))
                _Mahndatum = value
            End Set
            Get
                Return _Mahndatum
            End Get
        End Property

        ''' <summary>
        ''' Any Integer is accepted. Nothing ties it to Mahndatum, so a level can be set while
        ''' Mahndatum stays Nothing, and the other way round.
        ''' </summary>
        Public Property Mahnstufe As Integer
            Set(value As Integer)
                _Mahnstufe = value
            End Set
            Get
                Return _Mahnstufe
            End Get
        End Property

        ''' <summary>
        ''' Independent of MandatID. Either one can be set while the other keeps its default.
        ''' </summary>
        Public Property MandatDatum As Date?
            Set(value As Date?)
                _MandatDatum = value
            End Set
            Get
                Return _MandatDatum
            End Get
        End Property

        Public Property MandatID As String
            Set(value As String)
                ' A 40-character mandate reference keeps its first 35 characters.
                Dim newVal As String = Left(value & "", MandatIDMaxLen)
                _MandatID = newVal
            End Set
            Get
                Return _MandatID
            End Get
        End Property

        ''' <summary>
        ''' Stores whatever number is supplied. The class computes nothing from MWST and Betrag
        ''' together.
        ''' </summary>
        Public Property MWST As Double
            Set(value As Double)
                _MWST = value
            End Set
            Get
                Return _MWST
            End Get
        End Property

        ''' <summary>
        ''' A two-state flag that starts False and changes only through this setter.
        ''' </summary>
        Public Property Paletten As Boolean
            Set(value As Boolean)
                _Paletten = value
            End Set
            Get
                Return _Paletten
            End Get
        End Property


        Public Property ProjektNr As String
            Set(value As String)
                ' Nine characters here, while BuchungenLieferanten.ProjektNr keeps eight. Copying
                ' "123456789" across gives "12345678".
                Dim newVal As String = Left(value & "", ProjektNrMaxLen)
                _ProjektNr = newVal
            End Set
            Get
                Return _ProjektNr
            End Get
        End Property

        ''' <summary>
        ''' An Integer code with no range check. This class defines no meaning for its values.
        ''' </summary>
        Public Property RechnungsKZ As Integer
            Set(value As Integer)
                _RechnungsKZ = value
            End Set
            Get
                Return _RechnungsKZ
            End Get
        End Property


        Public Property RechnungsNr As String
            Set(value As String)
                ' Eight characters here, against fifty in BuchungenLieferanten.RechnungsNr. A
                ' longer supplier number copied into this property is cut to its first eight
                ' characters.
                Dim newVal As String = Left(value & "", RechnungsNrMaxLen)
                _RechnungsNr = newVal
            End Set
            Get
                Return _RechnungsNr
            End Get
        End Property

        ''' <summary>
        ''' Any Double is stored. No check keeps it at zero or above, or below Betrag.
        ''' </summary>
        Public Property Skonto As Double
            Set(value As Double)
                _Skonto = value
            End Set
            Get
                Return _Skonto
            End Get
        End Property

        Public Property SkontoBezugAuf As String
            Set(value As String)
                ' Only the first 20 characters are kept, and Nothing becomes "" before the cut.
                Dim newVal As String = Left(value & "", SkontoBezugAufMaxLen)
                _SkontoBezugAuf = newVal
            End Set
            Get
                Return _SkontoBezugAuf
            End Get
        End Property

        ''' <summary>
        ''' Stored as given. The class does not relate it to Fälligkeit or Skonto.
        ''' </summary>
        Public Property SkontoZeit As Integer
            Set(value As Integer)
                _SkontoZeit = value
            End Set
            Get
                Return _SkontoZeit
            End Get
        End Property


        ''' <summary>
        ''' Starts False through the field's default and changes only when this setter is called.
        ''' </summary>
        Public Property UStG13bHinweisGedruckt As Boolean
            Set(value As Boolean)
                _UStG13bHinweisGedruckt = value
            End Set
            Get
                Return _UStG13bHinweisGedruckt
            End Get
        End Property

        ''' <summary>
        ''' The property name uses capitals that differ from its field and its PropertyName literal.
        ''' Visual Basic resolves identifiers without regard to case, so the setter still writes
        ''' _ZBedDatevNr.
        ''' </summary>
        Public Property ZBedDATEVNr As Integer
            Set(value As Integer)
                _ZBedDatevNr = value
            End Set
            Get
                Return _ZBedDatevNr
            End Get
        End Property

        ' Columns that the OP repositories of the DATEV/Pelsaria interfaces (135/018) read and write.
        Public Property StatusExportRechnung As Integer
        ''' <summary>
        ''' Starts False and has no explicit backing field, unlike the flags above.
        ''' </summary>
        Public Property ForderungZweifelhaft As Boolean
        ''' <summary>
        ''' Starts at 0 and stores any Double. Nothing in the class links it to Betrag or Skonto.
        ''' </summary>
        Public Property Zahlbetrag As Double

    End Class


    ''' <summary>
    ''' Supplier-booking counterpart of BuchungenKunden, with the same rules: Nothing becomes "" and
    ''' text is cut to its MaxLen. Several fields shared with the customer class have different
    ''' limits, noted at their setters.
    ''' </summary>
    Public Class BuchungenLieferanten
        Public Const ArchivDMSGUIDMaxLen As Integer = 40
        Public Const BankMaxLen As Integer = 50
        Public Const BemerkungMaxLen As Integer = 80
        Public Const BuchungsartMaxLen As Integer = 50
        Public Const DokumentMaxLen As Integer = 255
        Public Const LieferantNameMaxLen As Integer = 50
        Public Const LieferantNKZMaxLen As Integer = 3
        Public Const LieferantNrMaxLen As Integer = 7
        Public Const LieferantOrtMaxLen As Integer = 50
        Public Const LieferantPLZMaxLen As Integer = 5
        Public Const LieferantStraßeMaxLen As Integer = 50
        ''' <summary>
        ''' Datevkonto2 and DatevSkontoKonto2 are text fields of up to ten characters. Datevkonto
        ''' and DatevSkontoKonto are Integer and take no text.
        ''' </summary>
        Public Const Datevkonto2MaxLen As Integer = 10
        Public Const DatevSkontoKonto2MaxLen As Integer = 10
        Public Const MandatIDMaxLen As Integer = 35
        Public Const ProjektNrMaxLen As Integer = 8
        Public Const RechnungsNrMaxLen As Integer = 50
        ''' <summary>
        ''' Limits the StatusRechnung text only. The Integer StatusExportRechnung has no limit
        ''' beyond the Integer range.
        ''' </summary>
        Public Const StatusRechnungMaxLen As Integer = 50
        ''' <summary>
        ''' Applied in the ZahlungsArt setter. Eighty is also the Bemerkung limit in this class.
        ''' </summary>
        Public Const ZahlungsArtMaxLen As Integer = 80
        ''' <summary>
        ''' StatusExportRechnung, the only auto-implemented property in this class, has no constant
        ''' in this list.
        ''' </summary>
        Public Const AngelegtWannPropertyName As String = "AngelegtWann"
        Public Const AngelegtWerPropertyName As String = "AngelegtWer"
        Public Const ArchivDMSGUIDPropertyName As String = "ArchivDMSGUID"
        Public Const BankPropertyName As String = "Bank"
        Public Const BearbeitetWannPropertyName As String = "BearbeitetWann"
        Public Const BearbeitetWerPropertyName As String = "BearbeitetWer"
        Public Const BemerkungPropertyName As String = "Bemerkung"
        Public Const BenutzerNummerPropertyName As String = "BenutzerNummer"
        Public Const BetragPropertyName As String = "Betrag"
        Public Const BuchungsartPropertyName As String = "Buchungsart"
        Public Const BuchungsNrPropertyName As String = "BuchungsNr"
        Public Const BuchungsNrBezugPropertyName As String = "BuchungsNrBezug"
        ''' <summary>
        ''' Datevkonto and Datevkonto2 have separate names, so code that looks a value up by name
        ''' chooses between the Integer and the text form.
        ''' </summary>
        Public Const DatevkontoPropertyName As String = "Datevkonto"
        Public Const Datevkonto2PropertyName As String = "Datevkonto2"
        Public Const DatevSkontoKontoPropertyName As String = "DatevSkontoKonto"
        Public Const DatevSkontoKonto2PropertyName As String = "DatevSkontoKonto2"
        Public Const DatumPropertyName As String = "Datum"
        Public Const DokumentPropertyName As String = "Dokument"
        Public Const FälligkeitPropertyName As String = "Fälligkeit"
        Public Const LieferantNamePropertyName As String = "LieferantName"
        Public Const LieferantNKZPropertyName As String = "LieferantNKZ"
        Public Const LieferantNrPropertyName As String = "LieferantNr"
        Public Const LieferantOrtPropertyName As String = "LieferantOrt"
        Public Const LieferantPLZPropertyName As String = "LieferantPLZ"
        Public Const LieferantStraßePropertyName As String = "LieferantStraße"
        Public Const MandatIDPropertyName As String = "MandatID"
        Public Const MandatDatumPropertyName As String = "MandatDatum"
        Public Const MWSTPropertyName As String = "MWST"
        Public Const ProjektNrPropertyName As String = "ProjektNr"
        Public Const RechnungsNrPropertyName As String = "RechnungsNr"
        Public Const SkontoPropertyName As String = "Skonto"
        Public Const SkontoZeitPropertyName As String = "SkontoZeit"
        Public Const StatusRechnungPropertyName As String = "StatusRechnung"
        Public Const ZahlungsArtPropertyName As String = "ZahlungsArt"

        ''' <summary>
        ''' As in BuchungenKunden, dates start as Nothing and numbers as 0, so for number fields an
        ''' explicit 0 cannot be told apart from an unset value.
        ''' </summary>
        Private _AngelegtWann As System.Nullable(Of Date) = Nothing
        Private _AngelegtWer As Integer = 0
        Private _ArchivDMSGUID As String = ""
        Private _Bank As String = ""
        Private _BearbeitetWann As System.Nullable(Of Date) = Nothing
        Private _BearbeitetWer As Integer = 0
        Private _Bemerkung As String = ""
        ''' <summary>
        ''' A number field found only in the supplier class among these four, and it starts at 0.
        ''' </summary>
        Private _BenutzerNummer As Integer = 0
        Private _Betrag As Double = 0
        Private _Buchungsart As String = ""
        Private _BuchungsNr As Integer = 0
        Private _BuchungsNrBezug As Integer = 0
        Private _Datevkonto As Integer = 0
        ''' <summary>
        ''' Starts at "", the same value the setter stores for Nothing.
        ''' </summary>
        Private _Datevkonto2 As String = ""
        Private _DatevSkontoKonto As Integer = 0
        Private _DatevSkontoKonto2 As String = ""
        Private _Datum As System.Nullable(Of Date) = Nothing
        Private _Dokument As String = ""
        Private _Fälligkeit As Integer = 0
        Private _LieferantName As String = ""
        Private _LieferantNKZ As String = ""
        Private _LieferantNr As String = ""
        Private _LieferantOrt As String = ""
        Private _LieferantPLZ As String = ""
        Private _LieferantStraße As String = ""
        ''' <summary>
        ''' Date? is shorthand for System.Nullable(Of Date), so this field has the same type as the
        ''' other date fields despite the different spelling.
        ''' </summary>
        Private _MandatDatum As Date? = Nothing
        Private _MandatID As String = ""
        Private _MWST As Double = 0
        Private _ProjektNr As String = ""
        Private _RechnungsNr As String = ""
        Private _Skonto As Double = 0
        Private _SkontoZeit As Integer = 0
        Private _StatusRechnung As String = ""
        Private _ZahlungsArt As String = ""

        ''' <summary>
        ''' Passes the Nullable value through unchanged, and Nothing clears it.
        ''' </summary>
        Public Property AngelegtWann As Date?
            Set(value As Date?)
                _AngelegtWann = value
            End Set
            Get
                Return _AngelegtWann
            End Get
        End Property

        Public Property AngelegtWer As Integer
            Set(value As Integer)
                _AngelegtWer = value
            End Set
            Get
                Return _AngelegtWer
            End Get
        End Property

        Public Property ArchivDMSGUID As String
            Set(value As String)
                ' Nothing becomes "" before the cut. At most 40 characters are kept, the same
                ' limit as the other classes use for this field.
                _ArchivDMSGUID = Left(value & "", ArchivDMSGUIDMaxLen)
            End Set
            Get
                Return _ArchivDMSGUID
            End Get
        End Property

        Public Property Bank As String
            Set(value As String)
                ' Left cuts only input longer than 50 characters. Shorter text, spaces included,
                ' is stored as given.
                Dim newVal As String = Left(value & "", BankMaxLen)
                _Bank = newVal
            End Set
            Get
                Return _Bank
            End Get
        End Property

        Public Property BearbeitetWann As Date?
            Set(value As Date?)
                _BearbeitetWann = value
            End Set
            Get
                Return _BearbeitetWann
            End Get
        End Property

        Public Property BearbeitetWer As Integer
            Set(value As Integer)
                _BearbeitetWer = value
            End Set
            Get
                Return _BearbeitetWer
            End Get
        End Property

        Public Property Bemerkung As String
            Set(value As String)
                ' Eighty characters here. Bemerkung in RechausRechnungen has no limit, so a long
                ' remark copied from there loses everything after position 80.
                Dim newVal As String = Left(value & "", BemerkungMaxLen)
                _Bemerkung = newVal
            End Set
            Get
                Return _Bemerkung
            End Get
        End Property

        ''' <summary>
        ''' An Integer with no range check. Any value, including 0 and negatives, is stored.
        ''' </summary>
        Public Property BenutzerNummer As Integer
            Set(value As Integer)
                _BenutzerNummer = value
            End Set
            Get
                Return _BenutzerNummer
            End Get
        End Property

        ''' <summary>
        ''' A Double, as in the customer class, with the same behaviour when amounts are summed or
        ''' compared for equality.
        ''' </summary>
        Public Property Betrag As Double
            Set(value As Double)
                _Betrag = value
            End Set
            Get
                Return _Betrag
            End Get
        End Property

        Public Property Buchungsart As String
            Set(value As String)
                ' Fifty characters, the same as in BuchungenKunden.
                Dim newVal As String = Left(value & "", BuchungsartMaxLen)
                _Buchungsart = newVal
            End Set
            Get
                Return _Buchungsart
            End Get
        End Property

        ''' <summary>
        ''' Numbered separately from BuchungenKunden.BuchungsNr. Nothing here prevents the same
        ''' number from appearing in both classes.
        ''' </summary>
        Public Property BuchungsNr As Integer
            Set(value As Integer)
                _BuchungsNr = value
            End Set
            Get
                Return _BuchungsNr
            End Get
        End Property

        ''' <summary>
        ''' Stored without checking that it matches any BuchungsNr.
        ''' </summary>
        Public Property BuchungsNrBezug As Integer
            Set(value As Integer)
                _BuchungsNrBezug = value
            End Set
            Get
                Return _BuchungsNrBezug
            End Get
        End Property

        ''' <summary>
        ''' An Integer, so a number given with leading zeros loses them. Datevkonto2 is the text
        ''' form that keeps them.
        ''' </summary>
        Public Property Datevkonto As Integer
            Set(value As Integer)
                _Datevkonto = value
            End Set
            Get
                Return _Datevkonto
            End Get
        End Property


        Public Property Datevkonto2 As String
            Set(value As String)
                ' Ten characters: "12345678901" is stored as "1234567890". Because this is text,
                ' leading zeros and non-digit characters are kept as given.
                Dim newVal As String = Left(value & "", Datevkonto2MaxLen)
                _Datevkonto2 = newVal
            End Set
            Get
                Return _Datevkonto2
            End Get
        End Property

        ''' <summary>
        ''' Integer counterpart of DatevSkontoKonto2. Setting one leaves the other unchanged,
        ''' because each has its own field.
        ''' </summary>
        Public Property DatevSkontoKonto As Integer
            Set(value As Integer)
                _DatevSkontoKonto = value
            End Set
            Get
                Return _DatevSkontoKonto
            End Get
        End Property

        Public Property DatevSkontoKonto2 As String
            Set(value As String)
                ' Ten characters, as for Datevkonto2. "12345678901" is stored as "1234567890".
                Dim newVal As String = Left(value & "", DatevSkontoKonto2MaxLen)
                _DatevSkontoKonto2 = newVal
            End Set
            Get
                Return _DatevSkontoKonto2
            End Get
        End Property

        ''' <summary>
        ''' Date? keeps any time of day together with the date.
        ''' </summary>
        Public Property Datum As Date?
            Set(value As Date?)
                _Datum = value
            End Set
            Get
                Return _Datum
            End Get
        End Property

        Public Property Dokument As String
            Set(value As String)
                ' 255-character cap. A longer value is cut, not rejected, so the stored text may
                ' no longer equal what was passed in.
                Dim newVal As String = Left(value & "", DokumentMaxLen)
                _Dokument = newVal
            End Set
            Get
                Return _Dokument
            End Get
        End Property

        ''' <summary>
        ''' An Integer stored as given. The class does not combine it with Datum.
        ''' </summary>
        Public Property Fälligkeit As Integer
            Set(value As Integer)
                _Fälligkeit = value
            End Set
            Get
                Return _Fälligkeit
            End Get
        End Property

        Public Property LieferantName As String
            Set(value As String)
                ' Fifty characters, the same as KundenName in the customer class.
                Dim newVal As String = Left(value & "", LieferantNameMaxLen)
                _LieferantName = newVal
            End Set
            Get
                Return _LieferantName
            End Get
        End Property

        Public Property LieferantNKZ As String
            Set(value As String)
                ' Three characters, as for KundenNKZ. "ABCD" is stored as "ABC".
                Dim newVal As String = Left(value & "", LieferantNKZMaxLen)
                _LieferantNKZ = newVal
            End Set
            Get
                Return _LieferantNKZ
            End Get
        End Property

        Public Property LieferantNr As String
            Set(value As String)
                ' Seven characters, the same as BuchungenKunden.KundenNr.
                Dim newVal As String = Left(value & "", LieferantNrMaxLen)
                _LieferantNr = newVal
            End Set
            Get
                Return _LieferantNr
            End Get
        End Property

        Public Property LieferantOrt As String
            Set(value As String)
                ' Fifty characters, the same as KundenOrt in the customer class.
                Dim newVal As String = Left(value & "", LieferantOrtMaxLen)
                _LieferantOrt = newVal
            End Set
            Get
                Return _LieferantOrt
            End Get
        End Property

        Public Property LieferantPLZ As String
            Set(value As String)
                ' Five characters, kept as text so leading zeros survive.
                Dim newVal As String = Left(value & "", LieferantPLZMaxLen)
                _LieferantPLZ = newVal
            End Set
            Get
                Return _LieferantPLZ
            End Get
        End Property

        Public Property LieferantStraße As String
            Set(value As String)
                ' Fifty characters. Nothing becomes "" before the cut.
                Dim newVal As String = Left(value & "", LieferantStraßeMaxLen)
                _LieferantStraße = newVal
            End Set
            Get
                Return _LieferantStraße
            End Get
        End Property

        ''' <summary>
        ''' Independent of MandatID. Either one can be set on its own.
        ''' </summary>
        Public Property MandatDatum As Date?
            Set(value As Date?)
                _MandatDatum = value
            End Set
            Get
                Return _MandatDatum
            End Get
        End Property

        Public Property MandatID As String
            Set(value As String)
                ' Thirty-five characters, the same as MandatID in the customer class.
                Dim newVal As String = Left(value & "", MandatIDMaxLen)
                _MandatID = newVal
            End Set
            Get
                Return _MandatID
            End Get
        End Property

        ''' <summary>
        ''' Any Double is stored, and nothing is derived from it here.
        ''' </summary>
        Public Property MWST As Double
            Set(value As Double)
                _MWST = value
            End Set
            Get
                Return _MWST
            End Get
        End Property


        Public Property ProjektNr As String
            Set(value As String)
                Dim newVal As String = Left(value & "", ProjektNrMaxLen)
                ' Eight characters. A nine-character ProjektNr taken from BuchungenKunden loses
                ' its last character here.
                _ProjektNr = newVal
            End Set
            Get
                Return _ProjektNr
            End Get
        End Property


        Public Property RechnungsNr As String
            Set(value As String)
                ' Fifty characters. Only the first eight survive when this value is copied into
                ' BuchungenKunden.RechnungsNr or RechausRechnungen.RechnungsNr.
                Dim newVal As String = Left(value & "", RechnungsNrMaxLen)
                _RechnungsNr = newVal
            End Set
            Get
                Return _RechnungsNr
            End Get
        End Property


        ''' <summary>
        ''' Any Double is stored. No check relates it to Betrag.
        ''' </summary>
        Public Property Skonto As Double
            Set(value As Double)
                _Skonto = value
            End Set
            Get
                Return _Skonto
            End Get
        End Property

        Public Property SkontoZeit As Integer
            Set(value As Integer)
                ' Stored as given, with no link to Fälligkeit.
                _SkontoZeit = value
            End Set
            Get
                Return _SkontoZeit
            End Get
        End Property

        ''' <summary>
        ''' Auto-implemented, so it starts at 0 and stores any Integer. It is separate from the text
        ''' field StatusRechnung below.
        ''' </summary>
        Public Property StatusExportRechnung As Integer

        Public Property StatusRechnung As String
            Set(value As String)
                ' Fifty characters. Nothing becomes "", so the getter never returns Nothing.
                Dim newVal As String = Left(value & "", StatusRechnungMaxLen)
                _StatusRechnung = newVal
            End Set
            Get
                Return _StatusRechnung
            End Get
        End Property


        Public Property ZahlungsArt As String
            Set(value As String)
                ' Eighty characters. Nothing becomes "", and longer text keeps its first eighty
                ' characters.
                Dim newVal As String = Left(value & "", ZahlungsArtMaxLen)
                _ZahlungsArt = newVal
            End Set
            Get
                Return _ZahlungsArt
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Invoice record. Bemerkung and RechAdr only turn Nothing into "" and have no length limit;
    ''' every other string is cut to its MaxLen.
    ''' </summary>
    Public Class RechausRechnungen
        ''' <summary>
        ''' Forty characters, the same ArchivDMSGUID limit used in both booking classes.
        ''' </summary>
        Public Const ArchivDMSGUIDMaxLen As Integer = 40
        Public Const KundenNameMaxLen As Integer = 50
        ''' <summary>
        ''' Eight characters here, one more than KundenNr in BuchungenKunden. A full-length value
        ''' copied there loses its last character.
        ''' </summary>
        Public Const KundennrMaxLen As Integer = 8
        ''' <summary>
        ''' Fifty characters, matching KundenOrt in BuchungenKunden.
        ''' </summary>
        Public Const KundenOrtMaxLen As Integer = 50
        ''' <summary>
        ''' Fifty characters, the same as Buchungsart in both booking classes.
        ''' </summary>
        Public Const RechnungsartMaxLen As Integer = 50
        ''' <summary>
        ''' Eight characters, equal to BuchungenKunden.RechnungsNrMaxLen and smaller than the
        ''' supplier class's fifty.
        ''' </summary>
        Public Const RechnungsNrMaxLen As Integer = 8
        Public Const RepPrjMaxLen As Integer = 1
        Public Const RepPrjNrMaxLen As Integer = 8
        Public Const ArchivDMSGUIDPropertyName As String = "ArchivDMSGUID"
        Public Const BemerkungPropertyName As String = "Bemerkung"
        Public Const DatumPropertyName As String = "Datum"
        Public Const KundenNamePropertyName As String = "KundenName"
        ''' <summary>
        ''' This literal has a lower-case n, matching this class's Kundennr property.
        ''' BuchungenKunden spells its property KundenNr.
        ''' </summary>
        Public Const KundennrPropertyName As String = "Kundennr"
        Public Const KundenOrtPropertyName As String = "KundenOrt"
        Public Const LoeschMarkerPropertyName As String = "LoeschMarker"
        ''' <summary>
        ''' This class spells the name MWSt, and both booking classes use MWST. Visual Basic
        ''' identifiers ignore case, but these string literals differ in their exact characters.
        ''' </summary>
        Public Const MWStPropertyName As String = "MWSt"
        Public Const NettobetragPropertyName As String = "Nettobetrag"
        Public Const RechAdrPropertyName As String = "RechAdr"
        Public Const RechnungsartPropertyName As String = "Rechnungsart"
        Public Const RechnungsNrPropertyName As String = "RechnungsNr"
        Public Const RecordNrPropertyName As String = "RecordNr"
        Public Const RepPrjPropertyName As String = "RepPrj"
        Public Const RepPrjNrPropertyName As String = "RepPrjNr"

        ''' <summary>
        ''' Starts at "", the value the setter stores for Nothing.
        ''' </summary>
        Private _ArchivDMSGUID As String = ""
        Private _Bemerkung As String = ""
        ''' <summary>
        ''' HasValue is False until a date is assigned, and reading .Value before then throws
        ''' InvalidOperationException.
        ''' </summary>
        Private _Datum As System.Nullable(Of Date) = Nothing
        Private _KundenName As String = ""
        Private _Kundennr As String = ""
        Private _KundenOrt As String = ""
        ''' <summary>
        ''' Integer flag that starts at 0. The setter accepts any value, not only 0 and 1.
        ''' </summary>
        Private _LoeschMarker As Integer = 0
        ''' <summary>
        ''' MWSt and Nettobetrag are stored separately, and no gross total is computed from them in
        ''' this class.
        ''' </summary>
        Private _MWSt As Double = 0
        Private _Nettobetrag As Double = 0
        Private _RechAdr As String = ""
        Private _Rechnungsart As String = ""
        Private _RechnungsNr As String = ""
        ''' <summary>
        ''' Starts at 0 like the other numbers. The class never assigns it by itself.
        ''' </summary>
        Private _RecordNr As Integer = 0
        Private _RepPrj As String = ""
        Private _RepPrjNr As String = ""

        Public Property ArchivDMSGUID As String
            Set(value As String)
                ' Forty characters. "" & Nothing gives "", so a null GUID is stored as "".
                Dim newVal As String = Left(value & "", ArchivDMSGUIDMaxLen)
                _ArchivDMSGUID = newVal
            End Set
            Get
                Return _ArchivDMSGUID
            End Get
        End Property

        Public Property Bemerkung As String
            Set(value As String)
                ' Nothing becomes "". No length limit applies, so the stored text can be longer
                ' than any MaxLen in these classes.
                _Bemerkung = value & ""
            End Set
            Get
                Return _Bemerkung
            End Get
        End Property

        Public Property Datum As Date?
            Set(value As Date?)
                ' Passes the value through unchanged, time of day included.
                _Datum = value
            End Set
            Get
                Return _Datum
            End Get
        End Property


        Public Property KundenName As String
            Set(value As String)
                ' Fifty characters, equal to KundenName in BuchungenKunden, so copying between the
                ' two keeps the full text.
                Dim newVal As String = Left(value & "", KundenNameMaxLen)
                _KundenName = newVal
            End Set
            Get
                Return _KundenName
            End Get
        End Property

        Public Property Kundennr As String
            Set(value As String)
                ' Nothing becomes "" before Left runs. A nine-character value such as "K1234567X"
                ' keeps "K1234567".
                Dim newVal As String = Left(value & "", KundennrMaxLen)
                _Kundennr = newVal
            End Set
            Get
                Return _Kundennr
            End Get
        End Property

        Public Property KundenOrt As String
            Set(value As String)
                ' Fifty characters. Longer text keeps its first fifty characters.
                Dim newVal As String = Left(value & "", KundenOrtMaxLen)
                _KundenOrt = newVal
            End Set
            Get
                Return _KundenOrt
            End Get
        End Property

        Public Property LoeschMarker As Integer
            Set(value As Integer)
                ' Setting it does not clear, lock or change any other property. It is only a
                ' stored number.
                _LoeschMarker = value
            End Set
            Get
                Return _LoeschMarker
            End Get
        End Property

        Public Property MWSt As Double
            Set(value As Double)
                ' Any Double is stored. No rounding happens here.
                _MWSt = value
            End Set
            Get
                Return _MWSt
            End Get
        End Property

        Public Property Nettobetrag As Double
            Set(value As Double)
                ' Any Double is kept, negative amounts included.
                _Nettobetrag = value
            End Set
            Get
                Return _Nettobetrag
            End Get
        End Property

        Public Property RechAdr As String
            Set(value As String)
                ' Same as Bemerkung: Nothing becomes "" and the text is never shortened.
                _RechAdr = value & ""
            End Set
            Get
                Return _RechAdr
            End Get
        End Property

        Public Property Rechnungsart As String
            Set(value As String)
                ' Fifty characters. Nothing becomes "" before the cut.
                Dim newVal As String = Left(value & "", RechnungsartMaxLen)
                _Rechnungsart = newVal
            End Set
            Get
                Return _Rechnungsart
            End Get
        End Property

        Public Property RechnungsNr As String
            Set(value As String)
                ' Eight characters. "1234567890" is stored as "12345678".
                Dim newVal As String = Left(value & "", RechnungsNrMaxLen)
                _RechnungsNr = newVal
            End Set
            Get
                Return _RechnungsNr
            End Get
        End Property

        Public Property RecordNr As Integer
            Set(value As Integer)
                ' A plain Integer that stores any value, with no uniqueness check.
                _RecordNr = value
            End Set
            Get
                Return _RecordNr
            End Get
        End Property

        Public Property RepPrj As String
            Set(value As String)
                ' One-character limit: "AB" is stored as "A", and "" stays "".
                Dim newVal As String = (Left(value & "", RepPrjMaxLen))
                _RepPrj = newVal
            End Set
            Get
                Return _RepPrj
            End Get
        End Property

        Public Property RepPrjNr As String
            Set(value As String)
                ' Eight characters, matching RechnungsNr in this class.
                Dim newVal As String = (Left(value & "", RepPrjNrMaxLen))
                _RepPrjNr = newVal
            End Set
            Get
                Return _RepPrjNr
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Archive category. Unlike the booking classes, each setter writes only when the new value
    ''' differs from the stored one; no event or change flag is raised either way.
    ''' </summary>
    Public Class VelvelorArchivKategorien
        ''' <summary>
        ''' Fifty characters, used by Bezeichnung both for the cut and for the comparison that
        ''' follows it.
        ''' </summary>
        Public Const BezeichnungMaxLen As Integer = 50
        Public Const DateiordnerMaxLen As Integer = 50
        ''' <summary>
        ''' The largest limit in this class. A path longer than 150 characters is cut, so the stored
        ''' path may end partway through a name.
        ''' </summary>
        Public Const IconPathMaxLen As Integer = 150
        ''' <summary>
        ''' Three characters, applied to the text KategorieNr. No numeric conversion takes place.
        ''' </summary>
        Public Const KategorieNrMaxLen As Integer = 3
        ''' <summary>
        ''' One character. Typ can hold at most a single character or "".
        ''' </summary>
        Public Const TypMaxLen As Integer = 1
        ''' <summary>
        ''' Each of the eight properties in this class has a matching PropertyName constant with the
        ''' same spelling.
        ''' </summary>
        Public Const AusblendenPropertyName As String = "Ausblenden"
        Public Const BezeichnungPropertyName As String = "Bezeichnung"
        Public Const DateiordnerPropertyName As String = "Dateiordner"
        Public Const IconPathPropertyName As String = "IconPath"
        Public Const KategorieNrPropertyName As String = "KategorieNr"
        Public Const ReihenfolgePropertyName As String = "Reihenfolge"
        Public Const SortierungBarcodeDruckenPropertyName As String = "SortierungBarcodeDrucken"
        Public Const TypPropertyName As String = "Typ"

        ''' <summary>
        ''' The starting values already equal what the setters store for Nothing, 0 or False. A
        ''' first assignment of "", 0 or False therefore leaves the field untouched.
        ''' </summary>
        Private _Ausblenden As Boolean = False
        Private _Bezeichnung As String = ""
        Private _Dateiordner As String = ""
        Private _IconPath As String = ""
        Private _KategorieNr As String = ""
        ''' <summary>
        ''' Starts at 0. Only a differing Integer replaces it.
        ''' </summary>
        Private _Reihenfolge As Integer = 0
        Private _SortierungBarcodeDrucken As Integer = 0
        Private _Typ As String = ""

        Public Property Ausblenden As Boolean
            Set(value As Boolean)
                ' Booleans compare by value, so setting the current value again leaves the field
                ' as it was.
                If value <> _Ausblenden Then
                    _Ausblenden = value
                End If
            End Set
            Get
                Return _Ausblenden
            End Get
        End Property

        Public Property Bezeichnung As String
            Set(value As String)
                ' The comparison uses the already cut value. A new 60-character text whose first
                ' 50 characters equal the stored one counts as unchanged.
                Dim newVal As String = Left(value & "", BezeichnungMaxLen)
                ' String.Equals compares ordinally and case-sensitively: "abc" replaces "ABC", but
                ' two values that differ only after position 50 do not.
                If Not String.Equals(newVal, _Bezeichnung) Then
                    _Bezeichnung = newVal
                End If
            End Set
            Get
                Return _Bezeichnung
            End Get
        End Property

        ''' <summary>
        ''' Same pattern as Bezeichnung: Nothing becomes "", the cut to 50 characters comes first,
        ''' and then an ordinal comparison decides whether to write.
        ''' </summary>
        Public Property Dateiordner As String
            Set(value As String)
                Dim newVal As String = Left(value & "", DateiordnerMaxLen)
                ' Assigning Nothing when the field already holds "" counts as no change, because
                ' Nothing & "" is "".
                If Not String.Equals(newVal, _Dateiordner) Then
                    _Dateiordner = newVal
                End If
            End Set
            Get
                Return _Dateiordner
            End Get
        End Property

        Public Property IconPath As String
            Set(value As String)
                ' 150 characters. A longer value is cut before the comparison, so only the first
                ' 150 characters decide whether it is a change.
                Dim newVal As String = Left(value & "", IconPathMaxLen)
                ' newVal is never Nothing at this point, so String.Equals always compares two real
                ' strings here.
                If Not String.Equals(newVal, _IconPath) Then
                    _IconPath = newVal
                End If
            End Set
            Get
                Return _IconPath
            End Get
        End Property

        Public Property KategorieNr As String
            Set(value As String)
                ' Three characters, as text, so "0123" is stored as "012" and leading zeros are
                ' kept.
                Dim newVal As String = Left(value & "", KategorieNrMaxLen)
                ' Compared after the cut. "0129" and "0123" both become "012", so replacing one
                ' with the other counts as unchanged.
                If Not String.Equals(newVal, _KategorieNr) Then
                    _KategorieNr = newVal
                End If
            End Set
            Get
                Return _KategorieNr
            End Get
        End Property

        Public Property Reihenfolge As Integer
            Set(value As Integer)
                ' Only a differing integer is written. Any value, including negatives, is
                ' accepted.
                If value <> _Reihenfolge Then
                    _Reihenfolge = value
                End If
            End Set
            Get
                Return _Reihenfolge
            End Get
        End Property


        ''' <summary>
        ''' An Integer. Any differing value, negative ones included, replaces the stored one.
        ''' </summary>
        Public Property SortierungBarcodeDrucken As Integer
            Set(value As Integer)
                ' Nothing else happens when the values differ, so the end state is the same as
                ' with a plain assignment.
                If value <> _SortierungBarcodeDrucken Then
                    _SortierungBarcodeDrucken = value
                End If
            End Set
            Get
                Return _SortierungBarcodeDrucken
            End Get
        End Property

        Public Property Typ As String
            Set(value As String)
                ' One character: "XY" is stored as "X". Nothing and "" both end up as "".
                Dim newVal As String = Left(value & "", TypMaxLen)
                ' "x" and "X" differ under this ordinal comparison, so changing only the case of
                ' Typ does replace the stored value.
                If Not String.Equals(newVal, _Typ) Then
                    _Typ = newVal
                End If
            End Set
            Get
                Return _Typ
            End Get
        End Property

    End Class

End Namespace
