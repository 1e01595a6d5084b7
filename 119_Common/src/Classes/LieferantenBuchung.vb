' Holds one supplier booking as a bindable object. Each settable property stores a backing field
' and calls OnPropertyChanged from PropertyChangedBase with its own name. It also raises the name
' of every read-only property computed from it. String setters turn Nothing into an empty string
' and cut the text to the matching MaxLen constant before comparing, so stored strings stay within
' those limits. The read-only properties recompute due date, discount deadline, discount amount,
' payable amount, last-change stamp and status flags from the stored values on each read. A setter
' that feeds a new derived property must raise that property's name too, or bound views keep stale
' values.
Namespace Classes
''' <summary>
''' Setters exit early when the incoming value equals the stored one, so assigning the same value
''' twice raises no second notification.
''' </summary>
Public Class LieferantenBuchung
    Inherits Common.VB.Classes.PropertyChangedBase
    ''' <summary>
    ''' Maximum lengths for the string properties. Each string setter passes its value through Left
    ''' with the matching constant, so longer input is cut silently rather than rejected. For
    ''' example, a 60-character Bank value is stored as its first 50 characters.
    ''' </summary>
    Public Const BankMaxLen = 50
    Public Const BemerkungMaxLen = 80
    Public Const BuchungsartMaxLen = 50
    Public Const Datevkonto2MaxLen = 10
    Public Const DokumentMaxLen = 255
    Public Const ArchivDMSGUIDMaxLen = 40
    Public Const DatevSkontoKonto2MaxLen = 10
    Public Const MandatIDMaxLen = 35
    Public Const LieferantNameMaxLen = 50
    Public Const LieferantNKZMaxLen = 3
    Public Const LieferantNrMaxLen = 7
    Public Const LieferantOrtMaxLen = 50
    Public Const LieferantPLZMaxLen = 5
    Public Const LieferantStraßeMaxLen = 50
    Public Const ProjektNrMaxLen = 8
    Public Const RechnungsNrMaxLen = 50
    Public Const StatusRechnungMaxLen = 50
    Public Const ZahlungsArtMaxLen = 80
    ''' <summary>
    ''' The three values that IstUngeprüft, IstGeprüft and IstAbgelehnt compare StatusRechnung
    ''' against. The comparison is exact and case-sensitive, so any other spelling, including the
    ''' initial empty string, makes all three flags False.
    ''' </summary>
    Public Const StatusRechnungUngeprüft = "ungeprüft"
    Public Const StatusRechnungGeprüft = "geprüft"
    Public Const StatusRechnungAbgelehnt = "abgelehnt"

    ''' <summary>
    ''' Names passed to OnPropertyChanged; each must match its property's name exactly so the
    ''' notification names the right property. Several belong to read-only properties and are raised
    ''' only from the setters they depend on.
    ''' </summary>
    Public Const AngelegtWannPropertyName = "AngelegtWann"
    Public Const AngelegtWerPropertyName = "AngelegtWer"
    Public Const ArchivDMSGUIDPropertyName = "ArchivDMSGUID"
    Public Const BankPropertyName = "Bank"
    Public Const BearbeitetWannPropertyName = "BearbeitetWann"
    Public Const BearbeitetWerPropertyName = "BearbeitetWer"
    Public Const BemerkungPropertyName = "Bemerkung"
    Public Const BenutzerNummerPropertyName = "BenutzerNummer"
    Public Const BetragPropertyName = "Betrag"
    Public Const BuchungsartPropertyName = "Buchungsart"
    Public Const BuchungsNrBezugPropertyName = "BuchungsNrBezug"
    Public Const BuchungsNrPropertyName = "BuchungsNr"
    Public Const Datevkonto2PropertyName = "Datevkonto2"
    Public Const DatevkontoPropertyName = "Datevkonto"
    Public Const DatevSkontoKonto2PropertyName = "DatevSkontoKonto2"
    Public Const DatevSkontoKontoPropertyName = "DatevSkontoKonto"
    Public Const DatumPropertyName = "Datum"
    Public Const DokumentPropertyName = "Dokument"
    Public Const FälligkeitPropertyName = "Fälligkeit"
    Public Const FälligkeitsDatumPropertyName = "FälligkeitsDatum"
    Public Const GeändertWannPropertyName = "GeändertWann"
    Public Const GeändertWerPropertyName = "GeändertWer"
    Public Const IstAbgelehntPropertyName = "IstAbgelehnt"
    Public Const IstGeprüftPropertyName = "IstGeprüft"
    Public Const IstUngeprüftPropertyName = "IstUngeprüft"
    Public Const LieferantNamePropertyName = "LieferantName"
    Public Const LieferantNKZPropertyName = "LieferantNKZ"
    Public Const LieferantNrPropertyName = "LieferantNr"
    Public Const LieferantOrtPropertyName = "LieferantOrt"
    Public Const LieferantPLZPropertyName = "LieferantPLZ"
    Public Const LieferantStraßePropertyName = "LieferantStraße"
    Public Const MandatDatumPropertyName = "MandatDatum"
    Public Const MandatIDPropertyName = "MandatID"
    Public Const MWSTPropertyName = "MWST"
    Public Const ProjektNrPropertyName = "ProjektNr"
    Public Const RechnungsBetragPropertyName = "RechnungsBetrag"
    Public Const RechnungsNrPropertyName = "RechnungsNr"
    Public Const SaldoPropertyName = "Saldo"
    Public Const SkontoBetragPropertyName = "SkontoBetrag"
    Public Const SkontoFristPropertyName = "SkontoFrist"
    Public Const SkontoPropertyName = "Skonto"
    Public Const SkontoZeitPropertyName = "SkontoZeit"
    Public Const StatusRechnungPropertyName = "StatusRechnung"
    Public Const ZahlungsArtPropertyName = "ZahlungsArt"

    ''' <summary>
    ''' Integer and Double fields set to Nothing start at 0, Date? fields start at Nothing, and
    ''' strings start empty, so no string getter returns Nothing.
    ''' </summary>
    Dim _AngelegtWann As Date? = Nothing
    Dim _AngelegtWer As Integer = Nothing
    Dim _ArchivDMSGUID As String = ""
    Dim _Bank As String = ""
    Dim _BearbeitetWann As Date? = Nothing
    Dim _BearbeitetWer As Integer = Nothing
    Dim _Bemerkung As String = ""
    Dim _BenutzerNummer As Integer = 0
    Dim _Betrag As Double = Nothing
    Dim _Buchungsart As String = ""
    Dim _BuchungsNr As Integer = Nothing
    Dim _BuchungsNrBezug As Integer = Nothing
    Dim _Datevkonto As Integer = Nothing
    Dim _Datevkonto2 As String = ""
    Dim _DatevSkontoKonto As Integer = Nothing
    Dim _DatevSkontoKonto2 As String = ""
    Dim _Datum As Date? = Nothing
    Dim _Dokument As String = ""
    Dim _Fälligkeit As Integer = Nothing
    Dim _LieferantName As String = ""
    Dim _LieferantNKZ As String = ""
    Dim _LieferantNr As String = ""
    Dim _LieferantOrt As String = ""
    Dim _LieferantPLZ As String = ""
    Dim _LieferantStraße As String = ""
    Dim _MandatDatum As Date? = Nothing
    Dim _MandatID As String = ""
    Dim _MWST As Double = Nothing
    Dim _ProjektNr As String = ""
    Dim _RechnungsNr As String = ""
    Dim _Saldo As Double = Nothing
    Dim _Skonto As Double = Nothing
    Dim _SkontoZeit As Integer = 0
    Dim _StatusRechnung As String = ""
    Dim _ZahlungsArt As String = ""

    Public Property AngelegtWann As Date?
        Get
            Return _AngelegtWann
        End Get
        Set(ByVal value As Date?)
            ' Under Option Infer this is a lifted Boolean? comparison. If either side is Nothing
            ' the result is Nothing, Not keeps it Nothing, and If treats that as False. The setter
            ' then stores the value and notifies, even when both sides are Nothing.
            Dim dateChanged = value <> _AngelegtWann
            If Not dateChanged Then Exit Property
            _AngelegtWann = value
            OnPropertyChanged(AngelegtWannPropertyName)

            ' GeändertWann falls back to AngelegtWann while BearbeitetWann is Nothing, so a change
            ' here can alter that derived value.
            OnPropertyChanged(GeändertWannPropertyName)
        End Set
    End Property

    Public Property AngelegtWer As Integer
        Get
            Return _AngelegtWer
        End Get
        Set(ByVal value As Integer)
            If value = _AngelegtWer Then Exit Property
            _AngelegtWer = value
            OnPropertyChanged(AngelegtWerPropertyName)

            ' GeändertWer returns AngelegtWer whenever BearbeitetWer is 0, so a new creator number
            ' can change it.
            OnPropertyChanged(GeändertWerPropertyName)
        End Set
    End Property

    Public Property ArchivDMSGUID As String
        Get
            Return _ArchivDMSGUID
        End Get
        Set(ByVal value As String)
            Dim newValue As String
            ' If(value, "") maps Nothing to the empty string, so clearing the property stores ""
            ' and the getter never returns Nothing.
            newValue = If(value, "")
            ' Truncation runs before the comparison, so input whose first 40 characters equal the
            ' stored value counts as unchanged and raises nothing. String.Equals compares
            ' ordinally, so a change only in letter case still counts as a change.
            newValue = Left(newValue, ArchivDMSGUIDMaxLen) : If (String.Equals(newValue, _ArchivDMSGUID)) Then Exit Property
            _ArchivDMSGUID = newValue

            OnPropertyChanged(ArchivDMSGUIDPropertyName)

        End Set
    End Property

    Public Property Bank As String
        Get
            Return _Bank
        End Get
        Set(ByVal value As String)
            Dim newValue As String
            newValue = If(value, "")
            newValue = Left(newValue, BankMaxLen) : If (String.Equals(newValue, _Bank)) Then Exit Property
            _Bank = newValue

            OnPropertyChanged(BankPropertyName)

        End Set
    End Property

    Public Property BearbeitetWann As Date?
        Get
            Return _BearbeitetWann
        End Get
        Set(ByVal value As Date?)
            Dim dateChanged = value <> _BearbeitetWann
            If Not dateChanged Then Exit Property
            _BearbeitetWann = value
            OnPropertyChanged(BearbeitetWannPropertyName)

            ' BearbeitetWann takes precedence in GeändertWann whenever it is not Nothing, so any
            ' change here moves that derived stamp.
            OnPropertyChanged(GeändertWannPropertyName)
        End Set
    End Property

    Public Property BearbeitetWer As Integer
        Get
            Return _BearbeitetWer
        End Get
        Set(ByVal value As Integer)
            If value = _BearbeitetWer Then Exit Property
            _BearbeitetWer = value
            OnPropertyChanged(BearbeitetWerPropertyName)

            ' A nonzero BearbeitetWer is what GeändertWer returns. Setting it back to 0 makes
            ' GeändertWer fall back to AngelegtWer, which is why that name is raised as well.
            OnPropertyChanged(GeändertWerPropertyName)
        End Set
    End Property

    Public Property Bemerkung As String
        Get
            Return _Bemerkung
        End Get
        Set(ByVal value As String)
            Dim newValue As String
            newValue = If(value, "")
            newValue = Left(newValue, BemerkungMaxLen) : If (String.Equals(newValue, _Bemerkung)) Then Exit Property
            _Bemerkung = newValue

            OnPropertyChanged(BemerkungPropertyName)

        End Set
    End Property

    Public Property BenutzerNummer As Integer
        Get
            Return _BenutzerNummer
        End Get
        Set(ByVal value As Integer)
            If value = _BenutzerNummer Then Exit Property
            _BenutzerNummer = value
            OnPropertyChanged(BenutzerNummerPropertyName)

        End Set
    End Property

    Public Property Betrag As Double
        Get
            Return _Betrag
        End Get
        Set(ByVal value As Double)
            ' Double equality is exact, so a value that differs only in its last bit counts as a
            ' change. NaN never equals itself, so assigning NaN always stores and notifies.
            If value = _Betrag Then Exit Property
            _Betrag = value
            OnPropertyChanged(BetragPropertyName)

        End Set
    End Property

    Public Property Buchungsart As String
        Get
            Return _Buchungsart
        End Get
        Set(ByVal value As String)
            Dim newValue As String
            newValue = If(value, "")
            newValue = Left(newValue, BuchungsartMaxLen) : If (String.Equals(newValue, _Buchungsart)) Then Exit Property
            _Buchungsart = newValue

            OnPropertyChanged(BuchungsartPropertyName)

        End Set
    End Property

    Public Property BuchungsNr As Integer
        Get
            Return _BuchungsNr
        End Get
        Set(ByVal value As Integer)
            If value = _BuchungsNr Then Exit Property
            _BuchungsNr = value
            OnPropertyChanged(BuchungsNrPropertyName)

        End Set
    End Property

    Public Property BuchungsNrBezug As Integer
        Get
            Return _BuchungsNrBezug
        End Get
        Set(ByVal value As Integer)
            If value = _BuchungsNrBezug Then Exit Property
            _BuchungsNrBezug = value
            OnPropertyChanged(BuchungsNrBezugPropertyName)

        End Set
    End Property

    Public Property Datevkonto As Integer
        Get
            Return _Datevkonto
        End Get
        Set(ByVal value As Integer)
            If value = _Datevkonto Then Exit Property
            _Datevkonto = value
            OnPropertyChanged(DatevkontoPropertyName)

        End Set
    End Property

    Public Property Datevkonto2 As String
        Get
            Return _Datevkonto2
        End Get
        Set(ByVal value As String)
            Dim newValue As String
            newValue = If(value, "")
            ' This text account of up to 10 characters is independent of the Integer Datevkonto;
            ' no setter keeps the two in step.
            newValue = Left(newValue, Datevkonto2MaxLen) : If (String.Equals(newValue, _Datevkonto2)) Then Exit Property
            _Datevkonto2 = newValue

            OnPropertyChanged(Datevkonto2PropertyName)

        End Set
    End Property

    Public Property DatevSkontoKonto As Integer
        Get
            Return _DatevSkontoKonto
        End Get
        Set(ByVal value As Integer)
            If value = _DatevSkontoKonto Then Exit Property
            _DatevSkontoKonto = value

            OnPropertyChanged(DatevSkontoKontoPropertyName)
        End Set
    End Property

    Public Property DatevSkontoKonto2 As String
        Get
            Return _DatevSkontoKonto2
        End Get
        Set(ByVal value As String)
            Dim newValue As String
            newValue = If(value, "")
            newValue = Left(newValue, DatevSkontoKonto2MaxLen) : If (String.Equals(newValue, _DatevSkontoKonto2)) Then Exit Property
            _DatevSkontoKonto2 = newValue

            OnPropertyChanged(DatevSkontoKonto2PropertyName)

        End Set
    End Property

    Public Property Datum As Date?
        Get
            Return _Datum
        End Get
        Set(ByVal value As Date?)
            Dim dateChanged = value <> _Datum
            If Not dateChanged Then Exit Property
            _Datum = value
            OnPropertyChanged(DatumPropertyName)

            ' SkontoFrist and FälligkeitsDatum both count from the date part of Datum, and
            ' RechnungsBetrag reads SkontoFrist, so all three must be refreshed whenever Datum
            ' changes.
            OnPropertyChanged(SkontoFristPropertyName)

            OnPropertyChanged(FälligkeitsDatumPropertyName)

            OnPropertyChanged(RechnungsBetragPropertyName)
        End Set
    End Property

    Public Property Dokument As String
        Get
            Return _Dokument
        End Get
        Set(ByVal value As String)
            Dim newValue As String
            newValue = If(value, "")
            newValue = Left(newValue, DokumentMaxLen) : If (String.Equals(newValue, _Dokument)) Then Exit Property
            _Dokument = newValue

            OnPropertyChanged(DokumentPropertyName)

        End Set
    End Property

    Public Property Fälligkeit As Integer
        Get
            Return _Fälligkeit
        End Get
        Set(ByVal value As Integer)
            If value = _Fälligkeit Then Exit Property
            _Fälligkeit = value
            OnPropertyChanged(FälligkeitPropertyName)

            ' FälligkeitsDatum adds this number of days to Datum. SkontoFrist does not depend on
            ' it, so only the due date is announced.
            OnPropertyChanged(FälligkeitsDatumPropertyName)
        End Set
    End Property

    Public ReadOnly Property FälligkeitsDatum As Date?
        Get
            ' Without a Datum there is nothing to count from, so the due date is Nothing rather
            ' than a default date.
            If Datum Is Nothing Then Return Nothing
            ' .Date drops the time of day before the days are added. For example, a Datum at 14:30
            ' with Fälligkeit 30 gives midnight 30 days later; a negative Fälligkeit moves the due
            ' date earlier.
            Return Datum.Value.Date.AddDays(Fälligkeit)
        End Get
    End Property

    Public ReadOnly Property GeändertWann As Date?
        Get
            ' The creation time stands in only while BearbeitetWann is Nothing, so the result is
            ' Nothing only when both are Nothing.
            If BearbeitetWann IsNot Nothing Then Return BearbeitetWann
            Return AngelegtWann
        End Get
    End Property

    Public ReadOnly Property GeändertWer As Integer
        Get
            ' 0 counts as no editor, so a record never edited reports its creator; if the creator
            ' is also 0, the result is 0.
            If BearbeitetWer <> 0 Then Return BearbeitetWer
            Return AngelegtWer
        End Get
    End Property

    Public ReadOnly Property IstAbgelehnt As Boolean
        Get
            Return String.Equals(StatusRechnung, StatusRechnungAbgelehnt)
        End Get
    End Property

    Public ReadOnly Property IstGeprüft As Boolean
        Get
            Return String.Equals(StatusRechnung, StatusRechnungGeprüft)
        End Get
    End Property

    Public ReadOnly Property IstUngeprüft As Boolean
        Get
            Return String.Equals(StatusRechnung, StatusRechnungUngeprüft)
        End Get
    End Property

    Public Property LieferantName As String
        Get
            Return _LieferantName
        End Get
        Set(ByVal value As String)
            Dim newValue As String
            newValue = If(value, "")
            newValue = Left(newValue, LieferantNameMaxLen) : If (String.Equals(newValue, _LieferantName)) Then Exit Property
            _LieferantName = newValue

            OnPropertyChanged(LieferantNamePropertyName)

        End Set
    End Property

    Public Property LieferantNKZ As String
        Get
            Return _LieferantNKZ
        End Get
        Set(ByVal value As String)
            Dim newValue As String
            newValue = If(value, "")
            newValue = Left(newValue, LieferantNKZMaxLen) : If (String.Equals(newValue, _LieferantNKZ)) Then Exit Property
            _LieferantNKZ = newValue

            OnPropertyChanged(LieferantNKZPropertyName)

        End Set
    End Property

    Public Property LieferantNr As String
        Get
            Return _LieferantNr
        End Get
        Set(ByVal value As String)
            Dim newValue As String
            newValue = If(value, "")
            newValue = Left(newValue, LieferantNrMaxLen) : If (String.Equals(newValue, _LieferantNr)) Then Exit Property
            _LieferantNr = newValue

            OnPropertyChanged(LieferantNrPropertyName)

        End Set
    End Property

    Public Property LieferantOrt As String
        Get
            Return _LieferantOrt
        End Get
        Set(ByVal value As String)
            Dim newValue As String
            newValue = If(value, "")
            newValue = Left(newValue, LieferantOrtMaxLen) : If (String.Equals(newValue, _LieferantOrt)) Then Exit Property
            _LieferantOrt = newValue

            OnPropertyChanged(LieferantOrtPropertyName)

        End Set
    End Property

    Public Property LieferantPLZ As String
        Get
            Return _LieferantPLZ
        End Get
        Set(ByVal value As String)
            Dim newValue As String
            newValue = If(value, "")
            newValue = Left(newValue, LieferantPLZMaxLen) : If (String.Equals(newValue, _LieferantPLZ)) Then Exit Property
            _LieferantPLZ = newValue

            OnPropertyChanged(LieferantPLZPropertyName)

        End Set
    End Property

    Public Property LieferantStraße As String
        Get
            Return _LieferantStraße
        End Get
        Set(ByVal value As String)
            Dim newValue As String
            newValue = If(value, "")
            newValue = Left(newValue, LieferantStraßeMaxLen) : If (String.Equals(newValue, _LieferantStraße)) Then Exit Property
            _LieferantStraße = newValue

            OnPropertyChanged(LieferantStraßePropertyName)

        End Set
    End Property

    Public Property MandatDatum As Date?
        Get
            Return _MandatDatum
        End Get
        Set(ByVal value As Date?)
            ' Same nullable comparison as in AngelegtWann. MandatDatum has no derived dependents,
            ' so only its own name is raised.
            Dim dateChanged = value <> _MandatDatum
            If Not dateChanged Then Exit Property
            _MandatDatum = value
            OnPropertyChanged(MandatDatumPropertyName)

        End Set
    End Property

    Public Property MandatID As String
        Get
            Return _MandatID
        End Get
        Set(ByVal value As String)
            Dim newValue As String
            newValue = If(value, "")
            newValue = Left(newValue, MandatIDMaxLen) : If (String.Equals(newValue, _MandatID)) Then Exit Property
            _MandatID = newValue

            OnPropertyChanged(MandatIDPropertyName)

        End Set
    End Property

    Public Property MWST As Double
        Get
            Return _MWST
        End Get
        Set(ByVal value As Double)
            If value = _MWST Then Exit Property
            _MWST = value
            OnPropertyChanged(MWSTPropertyName)

        End Set
    End Property

    Public Property ProjektNr As String
        Get
            Return _ProjektNr
        End Get
        Set(ByVal value As String)
            Dim newValue As String
            newValue = If(value, "")
            newValue = Left(newValue, ProjektNrMaxLen) : If (String.Equals(newValue, _ProjektNr)) Then Exit Property
            _ProjektNr = newValue

            OnPropertyChanged(ProjektNrPropertyName)

        End Set
    End Property

    Public ReadOnly Property RechnungsBetrag As Double
        Get
            ' Saldo is negated, so a negative balance gives a positive payable amount.
            Dim re = Saldo * -1
            ' When Datum is Nothing, SkontoFrist is Nothing too; the lifted comparison then yields
            ' Nothing, If treats it as False, and no discount is taken. Both sides are at
            ' midnight, so the discount applies through the whole last day of the period. Example:
            ' Saldo -1000 and Skonto 2 give re = 1000 and SkontoBetrag = 20, so the result is 980
            ' up to the deadline and 1000 after it. The result depends on today's date, so it can
            ' differ on a later day with no setter called.
            If Date.Today <= SkontoFrist Then re -= SkontoBetrag

            Return re
        End Get
    End Property

    Public Property RechnungsNr As String
        Get
            Return _RechnungsNr
        End Get
        Set(ByVal value As String)
            Dim newValue As String
            newValue = If(value, "")
            newValue = Left(newValue, RechnungsNrMaxLen) : If (String.Equals(newValue, _RechnungsNr)) Then Exit Property
            _RechnungsNr = newValue

            OnPropertyChanged(RechnungsNrPropertyName)

        End Set
    End Property

    Public Property Saldo As Double
        Get
            Return _Saldo
        End Get
        Set(ByVal value As Double)
            If value = _Saldo Then Exit Property
            _Saldo = value
            OnPropertyChanged(SaldoPropertyName)

            ' SkontoBetrag scales Saldo and RechnungsBetrag starts from it, so both derived values
            ' are raised after Saldo itself.
            OnPropertyChanged(SkontoBetragPropertyName)

            OnPropertyChanged(RechnungsBetragPropertyName)
        End Set
    End Property

    Public Property Skonto As Double
        Get
            Return _Skonto
        End Get
        Set(ByVal value As Double)
            If value = _Skonto Then Exit Property
            _Skonto = value
            OnPropertyChanged(SkontoPropertyName)

            ' SkontoBetrag reads Skonto as a percentage, and RechnungsBetrag subtracts
            ' SkontoBetrag inside the discount period.
            OnPropertyChanged(SkontoBetragPropertyName)

            OnPropertyChanged(RechnungsBetragPropertyName)
        End Set
    End Property

    Public ReadOnly Property SkontoBetrag As Double
        Get
            ' The sign is flipped to match the negated Saldo in RechnungsBetrag: Saldo -500 with
            ' Skonto 3 gives -500 * 3 / 100 * -1 = 15. For a positive Saldo both values come out
            ' negative, and the discount still moves the payable amount toward zero: 500 and 3
            ' give -485.
            Return Saldo * Skonto / 100 * -1
        End Get
    End Property

    Public ReadOnly Property SkontoFrist As Date?
        Get
            If Datum Is Nothing Then Return Nothing
            ' Like FälligkeitsDatum, this counts from the date part of Datum. SkontoZeit starts at
            ' 0, so by default the deadline is the booking day itself.
            Return Datum.Value.Date.AddDays(SkontoZeit)
        End Get
    End Property

    Public Property SkontoZeit As Integer
        Get
            Return _SkontoZeit
        End Get
        Set(ByVal value As Integer)
            If value = _SkontoZeit Then Exit Property
            _SkontoZeit = value

            OnPropertyChanged(SkontoZeitPropertyName)

            ' SkontoFrist moves with SkontoZeit, and RechnungsBetrag compares today with
            ' SkontoFrist, so both are announced.
            OnPropertyChanged(SkontoFristPropertyName)

            OnPropertyChanged(RechnungsBetragPropertyName)
        End Set
    End Property

    Public Property StatusRechnung As String
        Get
            Return _StatusRechnung
        End Get
        Set(ByVal value As String)
            Dim newValue As String
            newValue = If(value, "")
            newValue = Left(newValue, StatusRechnungMaxLen) : If (String.Equals(newValue, _StatusRechnung)) Then Exit Property
            _StatusRechnung = newValue

            OnPropertyChanged(StatusRechnungPropertyName)

            ' The three flags are computed from StatusRechnung on each read, so all must be
            ' announced on every status change. At most one of them is True, and none is for a
            ' value outside the three constants.
            OnPropertyChanged(IstAbgelehntPropertyName)

            OnPropertyChanged(IstUngeprüftPropertyName)

            OnPropertyChanged(IstGeprüftPropertyName)
        End Set
    End Property

    Public Property ZahlungsArt As String
        Get
            Return _ZahlungsArt
        End Get
        Set(ByVal value As String)
            Dim newValue As String
            newValue = If(value, "")
            newValue = Left(newValue, ZahlungsArtMaxLen) : If (String.Equals(newValue, _ZahlungsArt)) Then Exit Property
            _ZahlungsArt = newValue

            OnPropertyChanged(ZahlungsArtPropertyName)

        End Set
    End Property


End Class
End Namespace
