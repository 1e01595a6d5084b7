' Holds the editable fields of one project template as flat properties and announces each real
' change through the inherited OnPropertyChanged, so listeners can follow edits. Most properties
' own one backing field. ArchAdresse, BAdresse and HTelefon each pack two or three values behind »
' and « markers. The properties that expose those parts keep no state: they read by splitting the
' stored text and write by rebuilding it through the stored property's setter. HNr feeds the
' read-only Adressgruppe, which is obtained from Adresse.GetAdressgruppe, and KundenNr, which
' depends on Adressgruppe. A public name constant sits beside each property, and a length constant
' beside each capped text, so callers can match notifications and size input without repeating
' literals.
Imports Common.VB.Classes

Namespace Common.VB.Data.Entities
''' <summary>
''' Record for one project template, exposed through IVormaske and through change notification.
''' Every settable property follows the same order: normalise the incoming value, compare it with
''' the stored one, return early if they are equal, otherwise store it and raise OnPropertyChanged
''' with the matching name constant. Text setters turn Nothing into "", and every text backing field
''' starts as "", so text getters never return Nothing. The derived getters that call IndexOf on
''' ArchAdresse, BAdresse and HTelefon depend on that. Text comparison with String.Equals is ordinal
''' and case-sensitive, so a change in letter case alone counts as a change and raises the event.
''' For BDatum, Bezeichnung, BName, EDatum, EName, PrjRepNr and Suchbegriff, the name carried by the
''' event differs from the property's own name. Listeners that filter by name must use the
''' constants.
''' </summary>
Public Class PrjVormaske
    Inherits PropertyChangedBase
    Implements Common.VB.Data.Entities.IVormaske

    ''' <summary>
    ''' Public, so a PropertyChanged handler can compare against exactly the text the setter raises
    ''' instead of retyping the literal. Each property in the class is paired with a constant of
    ''' this kind, including the read-only and derived ones.
    ''' </summary>
    Public Const AbnahmeAmPropertyName As String = "AbnahmeAm"
    ''' <summary>
    ''' Starts as Nothing, so a new record reports no date. The first assignment of a real date
    ''' raises the event, because Nothing never compares equal.
    ''' </summary>
    Private _AbnahmeAm As Nullable(Of Date) = Nothing
    Public Property AbnahmeAm As Nullable(Of Date) Implements IVormaske.AbnahmeAm
        Get
            Return _AbnahmeAm
        End Get
        Set
            ' For Nullable(Of Date), = yields Nothing when either side is Nothing, and If treats
            ' that as False. The early return therefore fires only when both sides hold the same
            ' Date. Ticks are included, so the same day at a different time counts as a change.
            ' Nothing to a date, a date to Nothing, and Nothing to Nothing all go on to store the
            ' value and raise the event. Every other Nullable(Of Date) setter in this class
            ' behaves the same way.
            If Value = _AbnahmeAm Then Return

            _AbnahmeAm = Value
            ' Raised after the field is written, so a handler that reads AbnahmeAm back already
            ' sees the new value. Every setter in this class keeps the order store, then notify.
            OnPropertyChanged(AbnahmeAmPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Nothing writes Adressgruppe directly. This name is raised only from the HNr setter, so a
    ''' listener bound to Adressgruppe depends on HNr being set through its property.
    ''' </summary>
    Public Const AdressgruppePropertyName As String = "Adressgruppe"
    ''' <summary>
    ''' First digit of HNr, e.g. 1 for the first letter of '1PA000' etc.
    ''' </summary>
    Public ReadOnly Property Adressgruppe As EnumAdressgruppe Implements IVormaske.Adressgruppe
        Get
            ' Only the first character of HNr decides the group, which is why the HNr setter also
            ' raises the Adressgruppe and KundenNr notifications. With an empty HNr, an empty
            ' string is passed.
            Return Adresse.GetAdressgruppe(Left(If(HNr, ""), 1))
        End Get
    End Property

    Public Const AktVariantePropertyName As String = "AktVariante"
    ''' <summary>
    ''' Integer setters in this class accept any value, zero and negatives included, with no range
    ''' check. 0 is the starting value, so assigning 0 to a new record raises nothing.
    ''' </summary>
    Private _AktVariante As Integer = 0
    ''' <summary>
    ''' Has no Implements clause, so code that holds the record only as IVormaske cannot reach
    ''' AktVariante. The same applies to every property here that lacks one.
    ''' </summary>
    Public Property AktVariante As Integer
        Get
            Return _AktVariante
        End Get
        Set
            ' Integer equality is exact, so the event fires only when the number really differs.
            ' Repeated writes of the same value during loading stay silent.
            If Value = _AktVariante Then Return

            _AktVariante = Value
            OnPropertyChanged(AktVariantePropertyName)
        End Set
    End Property

    Public Const AngebotAdressePropertyName As String = "AngebotAdresse"
    Private _AngebotAdresse As String = ""
    ''' <summary>
    ''' Part of IVormaske, so callers that know only the interface can read and write it. The
    ''' normalising setter still runs for them.
    ''' </summary>
    Public Property AngebotAdresse As String Implements IVormaske.AngebotAdresse
        Get
            Return _AngebotAdresse
        End Get
        Set
            ' This and the other free-text setters without a length constant keep input of any
            ' length; they only replace Nothing with "".
            Value = If(Value, "")
            ' The shared String.Equals receives two non-Nothing strings here, because the line
            ' above already replaced Nothing and the field never holds Nothing.
            If String.Equals(Value, _AngebotAdresse) Then Return

            _AngebotAdresse = Value
            OnPropertyChanged(AngebotAdressePropertyName)
        End Set
    End Property

    Public Const AngebotGueltigDatumPropertyName As String = "AngebotGueltigDatum"
    Private _AngebotGueltigDatum As Nullable(Of Date) = Nothing
    ''' <summary>
    ''' Not part of IVormaske, unlike the neighbouring Angebotsabgabe date. Interface callers cannot
    ''' see or change AngebotGueltigDatum.
    ''' </summary>
    Public Property AngebotGueltigDatum As Nullable(Of Date)
        Get
            Return _AngebotGueltigDatum
        End Get
        Set
            If Value = _AngebotGueltigDatum Then Return

            _AngebotGueltigDatum = Value
            OnPropertyChanged(AngebotGueltigDatumPropertyName)
        End Set
    End Property

    Public Const AngebotsabgabePropertyName As String = "Angebotsabgabe"
    Private _Angebotsabgabe As Nullable(Of Date) = Nothing
    ''' <summary>
    ''' Implements IVormaske.Angebotsabgabe with the same setter path, so a write through the
    ''' interface also raises the event under AngebotsabgabePropertyName.
    ''' </summary>
    Public Property Angebotsabgabe As Nullable(Of Date) Implements IVormaske.Angebotsabgabe
        Get
            Return _Angebotsabgabe
        End Get
        Set
            If Value = _Angebotsabgabe Then Return

            _Angebotsabgabe = Value
            OnPropertyChanged(AngebotsabgabePropertyName)
        End Set
    End Property

    ''' <summary>
    ''' AnschreibenAngebot and the five Anschreiben properties after it follow the plain free-text
    ''' pattern. None of the six implements IVormaske, and each raises only its own name.
    ''' </summary>
    Public Const AnschreibenAngebotPropertyName As String = "AnschreibenAngebot"
    Private _AnschreibenAngebot As String = ""
    Public Property AnschreibenAngebot As String
        Get
            Return _AnschreibenAngebot
        End Get
        Set
            ' Because Nothing is replaced first, clearing with Nothing and clearing with "" store
            ' the same value. Whichever of the two comes second finds the texts equal and raises
            ' nothing.
            Value = If(Value, "")
            If String.Equals(Value, _AnschreibenAngebot) Then Return

            _AnschreibenAngebot = Value
            OnPropertyChanged(AnschreibenAngebotPropertyName)
        End Set
    End Property

    Public Const AnschreibenAuftragsbestPropertyName As String = "AnschreibenAuftragsbest"
    Private _AnschreibenAuftragsbest As String = ""
    Public Property AnschreibenAuftragsbest As String
        Get
            Return _AnschreibenAuftragsbest
        End Get
        Set
            Value = If(Value, "")
            If String.Equals(Value, _AnschreibenAuftragsbest) Then Return

            _AnschreibenAuftragsbest = Value
            OnPropertyChanged(AnschreibenAuftragsbestPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Each Deckblatt text is independent of the matching Anschreiben text. Changing one leaves the
    ''' other untouched and announces only its own name.
    ''' </summary>
    Public Const AnschreibenDeckblattAngebotPropertyName As String = "AnschreibenDeckblattAngebot"
    Private _AnschreibenDeckblattAngebot As String = ""
    Public Property AnschreibenDeckblattAngebot As String
        Get
            Return _AnschreibenDeckblattAngebot
        End Get
        Set
            Value = If(Value, "")
            If String.Equals(Value, _AnschreibenDeckblattAngebot) Then Return

            _AnschreibenDeckblattAngebot = Value
            OnPropertyChanged(AnschreibenDeckblattAngebotPropertyName)
        End Set
    End Property

    Public Const AnschreibenDeckblattAuftragsbestPropertyName As String = "AnschreibenDeckblattAuftragsbest"
    Private _AnschreibenDeckblattAuftragsbest As String = ""
    Public Property AnschreibenDeckblattAuftragsbest As String
        Get
            Return _AnschreibenDeckblattAuftragsbest
        End Get
        Set
            Value = If(Value, "")
            If String.Equals(Value, _AnschreibenDeckblattAuftragsbest) Then Return

            _AnschreibenDeckblattAuftragsbest = Value
            OnPropertyChanged(AnschreibenDeckblattAuftragsbestPropertyName)
        End Set
    End Property

    Public Const AnschreibenDeckblattRechnungPropertyName As String = "AnschreibenDeckblattRechnung"
    Private _AnschreibenDeckblattRechnung As String = ""
    Public Property AnschreibenDeckblattRechnung As String
        Get
            Return _AnschreibenDeckblattRechnung
        End Get
        Set
            Value = If(Value, "")
            If String.Equals(Value, _AnschreibenDeckblattRechnung) Then Return

            _AnschreibenDeckblattRechnung = Value
            OnPropertyChanged(AnschreibenDeckblattRechnungPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' The last of the six Anschreiben texts. Like the others, it has no length cut and is not
    ''' reachable through IVormaske.
    ''' </summary>
    Public Const AnschreibenRechnungPropertyName As String = "AnschreibenRechnung"
    Private _AnschreibenRechnung As String = ""
    Public Property AnschreibenRechnung As String
        Get
            Return _AnschreibenRechnung
        End Get
        Set
            Value = If(Value, "")
            If String.Equals(Value, _AnschreibenRechnung) Then Return

            _AnschreibenRechnung = Value
            OnPropertyChanged(AnschreibenRechnungPropertyName)
        End Set
    End Property

    Public Const AnsprechpartnerNrPropertyName As String = "AnsprechpartnerNr"
    ''' <summary>
    ''' Starts at 0. The setter stores any Integer, and no check ties the number to an existing
    ''' record.
    ''' </summary>
    Private _AnsprechpartnerNr As Integer = 0
    Public Property AnsprechpartnerNr As Integer
        Get
            Return _AnsprechpartnerNr
        End Get
        Set
            If Value = _AnsprechpartnerNr Then Return

            _AnsprechpartnerNr = Value
            OnPropertyChanged(AnsprechpartnerNrPropertyName)
        End Set
    End Property

    Public Const ArbAufDruckDatumPropertyName As String = "ArbAufDruckDatum"
    Private _ArbAufDruckDatum As Nullable(Of Date) = Nothing
    ''' <summary>
    ''' Implements IVormaske.ArbAufDruckDatum. Its setter follows the shared nullable-date
    ''' comparison, so only a change to a different instant or to or from Nothing notifies.
    ''' </summary>
    Public Property ArbAufDruckDatum As Nullable(Of Date) Implements IVormaske.ArbAufDruckDatum
        Get
            Return _ArbAufDruckDatum
        End Get
        Set
            If Value = _ArbAufDruckDatum Then Return

            _ArbAufDruckDatum = Value
            OnPropertyChanged(ArbAufDruckDatumPropertyName)
        End Set
    End Property

    Public Const ArchAdressePropertyName As String = "ArchAdresse"
    ''' <summary>
    ''' Holds three parts in one string: address, then », then telephone, then «, then number, for
    ''' example "Street»123«A7". ArchitektAdresse, ArchitektTelefon and ArchitektNr have no fields
    ''' of their own. They read only this text and write only through this property.
    ''' </summary>
    Private _ArchAdresse As String = ""
    ''' <summary>
    ''' Bei DB File wird ArchAdresse als Architekt Adresse benutzt
    ''' </summary>
    Public Property ArchAdresse As String
        Get
            ' Returns the packed text with its markers. Callers that want a single part use
            ' ArchitektAdresse, ArchitektTelefon or ArchitektNr.
            Return _ArchAdresse
        End Get
        Set
            Value = If(Value, "")
            ' A rebuild from one of the three part setters that produces the same text ends here.
            ' For example, setting ArchitektTelefon to "123" on "Street»123«A7" rebuilds an equal
            ' string, so none of the four names is raised.
            If String.Equals(Value, _ArchAdresse) Then Return

            _ArchAdresse = Value
            ' The three derived properties change whenever this text changes, so their
            ' notifications are raised here; their own setters raise nothing directly.
            OnPropertyChanged(ArchAdressePropertyName)
            ' Four events follow one change, in the order packed text, address, telephone, number.
            ' A handler for any one of them can read all three parts already updated.
            OnPropertyChanged(ArchitektAdressePropertyName)
            OnPropertyChanged(ArchitektTelefonPropertyName)
            OnPropertyChanged(ArchitektNrPropertyName)
        End Set
    End Property

    Public Const ArchitektAdressePropertyName As String = "ArchitektAdresse"
    ''' <summary>
    ''' Bei DB File wird ArchAdresse als Architekt Adresse benutzt
    ''' </summary>
    Public Property ArchitektAdresse As String
        Get
            ' The text is cut before the first » and then again before the first «, so the address
            ' is found even when the telephone marker is missing. For "Street»123«A7",
            ' IndexOf("»") is 6 and Left gives "Street". For "Street«A7", the second cut gives
            ' "Street".
            Dim strResult As String = ArchAdresse
            ' String.IndexOf is 0-based, which is why its result can be passed to Left directly as
            ' a character count: index 6 means six characters before the marker.
            If strResult.IndexOf("»") >= 0 Then
                strResult = Left(strResult, strResult.IndexOf("»"))
            End If
            ' This second cut works on the already shortened text. For "Street»123«A7" the first
            ' cut has already removed the « along with the telephone, so this test finds nothing.
            If strResult.IndexOf("«") >= 0 Then
                strResult = Left(strResult, strResult.IndexOf("«"))
            End If
            ' A text with no markers at all comes back whole, so a plain address reads as the
            ' address while the telephone and the number read as empty.
            Return strResult
        End Get
        Set
            ' The right-hand side reads ArchitektTelefon and ArchitektNr from the current
            ' ArchAdresse before anything is assigned, so the other two parts survive. Both
            ' markers are always written. Setting "" on an empty ArchAdresse stores "»«", which
            ' differs from "" and raises the events. No part may contain » or «, because every
            ' getter splits on the first occurrence. An address containing » would push its tail
            ' into the telephone.
            ArchAdresse = Value & "»" & ArchitektTelefon & "«" & ArchitektNr
        End Set
    End Property

    Public Const ArchitektNrPropertyName As String = "ArchitektNr"
    Public Property ArchitektNr As String
        Get
            Dim strResult As String = String.Empty
            ' Without «, the number is empty.
            If ArchAdresse.IndexOf("«") >= 0 Then
                ' IndexOf is 0-based and Mid is 1-based, so +2 starts just after the marker. In
                ' "Street»123«A7" the « is at index 10, and Mid(…, 12) returns "A7".
                strResult = Mid(ArchAdresse, ArchAdresse.IndexOf("«") + 2)
            End If
            ' The number runs to the end of the text. Any character typed after it, markers
            ' included, stays part of the number.
            Return strResult
        End Get
        Set
            ' Rebuilds all three parts from the current values. A plain "Street" with no markers,
            ' given the number "A7", becomes "Street»«A7".
            ArchAdresse = ArchitektAdresse & "»" & ArchitektTelefon & "«" & Value
        End Set
    End Property

    Public Const ArchitektTelefonPropertyName As String = "ArchitektTelefon"
    Public Property ArchitektTelefon As String
        Get
            Dim strResult As String = String.Empty
            ' With « but no », the telephone is empty.
            If ArchAdresse.IndexOf("»") >= 0 Then
                ' The same +2 offset applies here. For "Street»123«A7", IndexOf("»") is 6 and
                ' Mid(…, 8) gives "123«A7"; the cut at « then leaves "123".
                strResult = Mid(ArchAdresse, ArchAdresse.IndexOf("»") + 2)
                ' The setters write » before «, so the first « after the » is the one that starts
                ' the number. The telephone is the span between the two.
                If strResult.IndexOf("«") >= 0 Then
                    strResult = Left(strResult, strResult.IndexOf("«"))
                End If
            End If
            ' A text with » but no « yields everything after the », and the number then reads as
            ' empty. For "Street»123", the result is "123".
            Return strResult
        End Get
        Set
            ' Replaces only the middle part: "Street»123«A7" with "456" becomes "Street»456«A7".
            ArchAdresse = ArchitektAdresse & "»" & Value & "«" & ArchitektNr
        End Set
    End Property

    Public Const AufbestAdressePropertyName As String = "AufbestAdresse"
    Private _AufbestAdresse As String = ""
    ''' <summary>
    ''' Another free-text address with no length limit and no IVormaske link. Unlike ArchAdresse, it
    ''' is stored as one piece and has no derived parts.
    ''' </summary>
    Public Property AufbestAdresse As String
        Get
            Return _AufbestAdresse
        End Get
        Set
            Value = If(Value, "")
            If String.Equals(Value, _AufbestAdresse) Then Return

            _AufbestAdresse = Value
            OnPropertyChanged(AufbestAdressePropertyName)
        End Set
    End Property

    Public Const AuftragseingangPropertyName As String = "Auftragseingang"
    Private _Auftragseingang As Nullable(Of Date) = Nothing
    ''' <summary>
    ''' Implements IVormaske.Auftragseingang. The value is stored as given, and no other date in
    ''' this record is checked or changed when it moves.
    ''' </summary>
    Public Property Auftragseingang As Nullable(Of Date) Implements IVormaske.Auftragseingang
        Get
            Return _Auftragseingang
        End Get
        Set
            If Value = _Auftragseingang Then Return

            _Auftragseingang = Value
            OnPropertyChanged(AuftragseingangPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' AusführungGeplantVon and AusführungGeplantBis are independent. Neither setter checks that
    ''' the start lies before the end, so any pair is stored as given.
    ''' </summary>
    Public Const AusführungGeplantBisPropertyName As String = "AusführungGeplantBis"
    Private _AusführungGeplantBis As Nullable(Of Date) = Nothing
    Public Property AusführungGeplantBis As Nullable(Of Date) Implements IVormaske.AusführungGeplantBis
        Get
            Return _AusführungGeplantBis
        End Get
        Set
            If Value = _AusführungGeplantBis Then Return

            _AusführungGeplantBis = Value
            OnPropertyChanged(AusführungGeplantBisPropertyName)
        End Set
    End Property

    Public Const AusführungGeplantVonPropertyName As String = "AusführungGeplantVon"
    Private _AusführungGeplantVon As Nullable(Of Date) = Nothing
    Public Property AusführungGeplantVon As Nullable(Of Date) Implements IVormaske.AusführungGeplantVon
        Get
            Return _AusführungGeplantVon
        End Get
        Set
            If Value = _AusführungGeplantVon Then Return

            _AusführungGeplantVon = Value
            OnPropertyChanged(AusführungGeplantVonPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' The Ist pair behaves like the Geplant pair. Each date notifies alone, and no setter compares
    ''' the start with the end or with the planned dates.
    ''' </summary>
    Public Const AusführungIstBisPropertyName As String = "AusführungIstBis"
    Private _AusführungIstBis As Nullable(Of Date) = Nothing
    Public Property AusführungIstBis As Nullable(Of Date) Implements IVormaske.AusführungIstBis
        Get
            Return _AusführungIstBis
        End Get
        Set
            If Value = _AusführungIstBis Then Return

            _AusführungIstBis = Value
            OnPropertyChanged(AusführungIstBisPropertyName)
        End Set
    End Property

    Public Const AusführungIstVonPropertyName As String = "AusführungIstVon"
    Private _AusführungIstVon As Nullable(Of Date) = Nothing
    Public Property AusführungIstVon As Nullable(Of Date) Implements IVormaske.AusführungIstVon
        Get
            Return _AusführungIstVon
        End Get
        Set
            If Value = _AusführungIstVon Then Return

            _AusführungIstVon = Value
            OnPropertyChanged(AusführungIstVonPropertyName)
        End Set
    End Property

    Public Const AuslBerechnungPropertyName As String = "AuslBerechnung"
    Private _AuslBerechnung As Integer = 0
    ''' <summary>
    ''' Not part of IVormaske. Like the other Integer settings, it takes any value without
    ''' validation.
    ''' </summary>
    Public Property AuslBerechnung As Integer
        Get
            Return _AuslBerechnung
        End Get
        Set
            If Value = _AuslBerechnung Then Return

            _AuslBerechnung = Value
            OnPropertyChanged(AuslBerechnungPropertyName)
        End Set
    End Property

    Public Const AuslBetragPropertyName As String = "AuslBetrag"
    ''' <summary>
    ''' Starts at 0.0, so assigning 0 to a new record raises nothing. Assigning -0.0 also raises
    ''' nothing, because -0.0 = 0.0 is True for Double.
    ''' </summary>
    Private _AuslBetrag As Double = 0.0R
    Public Property AuslBetrag As Double
        Get
            Return _AuslBetrag
        End Get
        Set
            ' The Double comparison is exact. Values that differ only by rounding, such as 0.1 +
            ' 0.2 against 0.3, count as a change. NaN never equals itself, so assigning NaN raises
            ' the event every time. The other Double setters behave the same way.
            If Value = _AuslBetrag Then Return

            _AuslBetrag = Value
            OnPropertyChanged(AuslBetragPropertyName)
        End Set
    End Property

    Public Const AuszuführendeArbeitenPropertyName As String = "AuszuführendeArbeiten"
    Private _AuszuführendeArbeiten As String = ""
    ''' <summary>
    ''' Part of IVormaske. The text is kept at full length, with only Nothing replaced by "".
    ''' </summary>
    Public Property AuszuführendeArbeiten As String Implements IVormaske.AuszuführendeArbeiten
        Get
            Return _AuszuführendeArbeiten
        End Get
        Set
            Value = If(Value, "")
            If String.Equals(Value, _AuszuführendeArbeiten) Then Return

            _AuszuführendeArbeiten = Value
            OnPropertyChanged(AuszuführendeArbeitenPropertyName)
        End Set
    End Property

    Public Const AutoNrPropertyName As String = "AutoNr"
    Private _AutoNr As Boolean = False
    ''' <summary>
    ''' For a Boolean, the early return means only a flip notifies. Setting True on a record that
    ''' already holds True stays silent.
    ''' </summary>
    Public Property AutoNr As Boolean Implements IVormaske.AutoNr
        Get
            Return _AutoNr
        End Get
        Set
            If Value = _AutoNr Then Return

            _AutoNr = Value
            OnPropertyChanged(AutoNrPropertyName)
        End Set
    End Property

    Public Const BAdressePropertyName As String = "BAdresse"
    Private _BAdresse As String = ""
    ''' <summary>
    ''' Part of IVormaske together with both derived views. Interface callers can therefore write
    ''' the whole packed text or either single part.
    ''' </summary>
    Public Property BAdresse As String Implements IVormaske.BAdresse
        Get
            Return _BAdresse
        End Get
        Set
            ' Nothing becomes "". The derived getters then see no marker and return "" for the
            ' telephone and "" for the address.
            Value = If(Value, "")
            ' An unchanged rebuilt text stops here. For example, setting BTelefon to "111" on
            ' "111»Main St 1" produces the same string and raises none of the three names.
            If String.Equals(Value, _BAdresse) Then Return

            _BAdresse = Value
            ' BAdresse stores the telephone first, then », then the address, for example "111»Main
            ' St 1". Both derived properties are computed from this field, so their notifications
            ' are raised with it.
            OnPropertyChanged(BAdressePropertyName)
            OnPropertyChanged(BAdresseOhneTelPropertyName)
            OnPropertyChanged(BTelefonPropertyName)
        End Set
    End Property

    Public Const BAdresseOhneTelPropertyName As String = "BAdresseOhneTel"
    ''' <summary>
    ''' Computed on every read from BAdresse. No copy is kept, so it cannot drift out of step with
    ''' the packed text.
    ''' </summary>
    Public Property BAdresseOhneTel As String Implements IVormaske.BAdresseOhneTel
        Get
            Dim strResult As String

            ' Without a marker, the whole text counts as the address and BTelefon is empty. With a
            ' marker, everything after the first » is the address, so the address may itself
            ' contain » but the telephone must not.
            If BAdresse.IndexOf("»") < 0 Then
                ' A plain address with no marker is returned unchanged, and BTelefon reads as ""
                ' for the same text.
                strResult = BAdresse
            Else
                ' For "111»Main St 1", IndexOf is 3 and Mid(…, 5) gives "Main St 1".
                strResult = Mid(BAdresse, BAdresse.IndexOf("»") + 2)
            End If

            Return strResult
        End Get
        Set
            ' The marker is always written. An address set while no telephone is known is stored
            ' as "»Main St 1".
            BAdresse = BTelefon & "»" & Value
        End Set
    End Property

    Public Const BemerkungPropertyName As String = "Bemerkung"
    Private _Bemerkung As String = ""
    ''' <summary>
    ''' Part of IVormaske. Free text of any length, normalised only for Nothing.
    ''' </summary>
    Public Property Bemerkung As String Implements IVormaske.Bemerkung
        Get
            Return _Bemerkung
        End Get
        Set
            Value = If(Value, "")
            If String.Equals(Value, _Bemerkung) Then Return

            _Bemerkung = Value
            OnPropertyChanged(BemerkungPropertyName)
        End Set
    End Property

    Public Const BestellzeichenPropertyName As String = "Bestellzeichen"
    ''' <summary>
    ''' Public so callers can check or cap input at the same length the setter cuts to, instead of
    ''' learning about the cut after the fact.
    ''' </summary>
    Public Const BestellzeichenMaxLen As Integer = 100
    Private _Bestellzeichen As String = ""
    Public Property Bestellzeichen As String Implements IVormaske.Bestellzeichen
        Get
            Return _Bestellzeichen
        End Get
        Set
            ' Left returns the whole text when it is shorter than the limit, so only longer input
            ' is altered. A 120-character input is stored as its first 100 characters. Cutting
            ' happens before the comparison, so a longer input whose first 100 characters equal
            ' the stored text changes nothing and raises no event. All setters that use a MaxLen
            ' constant work this way.
            Value = Left(If(Value, ""), BestellzeichenMaxLen)
            If String.Equals(Value, _Bestellzeichen) Then Return

            _Bestellzeichen = Value
            OnPropertyChanged(BestellzeichenPropertyName)
        End Set
    End Property

    Public Const BNrPropertyName As String = "BNr"
    ''' <summary>
    ''' 50 characters. A 60-character BNr keeps its first 50, and the cut text is what the
    ''' comparison and the event see.
    ''' </summary>
    Public Const BNrMaxLen As Integer = 50
    Private _BNr As String = ""
    Public Property BNr As String Implements IVormaske.BNr
        Get
            Return _BNr
        End Get
        Set
            Value = Left(If(Value, ""), BNrMaxLen)
            If String.Equals(Value, _BNr) Then Return

            _BNr = Value
            OnPropertyChanged(BNrPropertyName)
        End Set
    End Property

    Public Const BTelefonPropertyName As String = "BTelefon"
    Public Property BTelefon As String Implements IVormaske.BTelefon
        Get
            Dim strResult As String
            ' Without a marker the telephone is empty even if the text looks like a number,
            ' because an unmarked text counts entirely as address.
            If BAdresse.IndexOf("»") < 0 Then
                strResult = String.Empty
            Else
                ' Left with the 0-based index of the first » takes exactly the characters before
                ' it: 3 characters for "111»Main St 1", giving "111".
                strResult = Left(BAdresse, BAdresse.IndexOf("»"))
            End If
            Return strResult
        End Get
        Set
            ' BAdresseOhneTel is read before the assignment. An unmarked "Main St 1" given the
            ' telephone "111" becomes "111»Main St 1", so the old text stays as the address.
            BAdresse = Value & "»" & BAdresseOhneTel
        End Set
    End Property

    Public Const DBVersionPropertyName As String = "DBVersion"
    ''' <summary>
    ''' 10 characters. A longer version string keeps only its first 10, so two versions that differ
    ''' only after that point are stored as equal.
    ''' </summary>
    Public Const DBVersionMaxLen As Integer = 10
    Private _DBVersion As String = ""
    Public Property DBVersion As String
        Get
            Return _DBVersion
        End Get
        Set
            Value = Left(If(Value, ""), DBVersionMaxLen)
            If String.Equals(Value, _DBVersion) Then Return

            _DBVersion = Value
            OnPropertyChanged(DBVersionPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' DruckNotizAngebot and the two DruckNotiz texts after it are free text with no length cut and
    ''' are not part of IVormaske. Each raises only its own name.
    ''' </summary>
    Public Const DruckNotizAngebotPropertyName As String = "DruckNotizAngebot"
    Private _DruckNotizAngebot As String = ""
    Public Property DruckNotizAngebot As String
        Get
            Return _DruckNotizAngebot
        End Get
        Set
            Value = If(Value, "")
            If String.Equals(Value, _DruckNotizAngebot) Then Return

            _DruckNotizAngebot = Value
            OnPropertyChanged(DruckNotizAngebotPropertyName)
        End Set
    End Property

    Public Const DruckNotizAuftragsbestPropertyName As String = "DruckNotizAuftragsbest"
    Private _DruckNotizAuftragsbest As String = ""
    Public Property DruckNotizAuftragsbest As String
        Get
            Return _DruckNotizAuftragsbest
        End Get
        Set
            Value = If(Value, "")
            If String.Equals(Value, _DruckNotizAuftragsbest) Then Return

            _DruckNotizAuftragsbest = Value
            OnPropertyChanged(DruckNotizAuftragsbestPropertyName)
        End Set
    End Property

    Public Const DruckNotizRechnungPropertyName As String = "DruckNotizRechnung"
    Private _DruckNotizRechnung As String = ""
    Public Property DruckNotizRechnung As String
        Get
            Return _DruckNotizRechnung
        End Get
        Set
            Value = If(Value, "")
            If String.Equals(Value, _DruckNotizRechnung) Then Return

            _DruckNotizRechnung = Value
            OnPropertyChanged(DruckNotizRechnungPropertyName)
        End Set
    End Property

    Public Const EndwertPropertyName As String = "Endwert"
    Private _Endwert As Double = 0.0R
    ''' <summary>
    ''' Part of IVormaske, starting at 0.0. No other amount here is recomputed when it changes.
    ''' </summary>
    Public Property Endwert As Double Implements IVormaske.Endwert
        Get
            Return _Endwert
        End Get
        Set
            If Value = _Endwert Then Return

            _Endwert = Value
            OnPropertyChanged(EndwertPropertyName)
        End Set
    End Property

    Public Const ErledigtPropertyName As String = "Erledigt"
    ''' <summary>
    ''' Erledigt holds text, not a flag, and is capped at 50 characters like many short texts in
    ''' this class.
    ''' </summary>
    Public Const ErledigtMaxLen As Integer = 50
    Private _Erledigt As String = ""
    Public Property Erledigt As String
        Get
            Return _Erledigt
        End Get
        Set
            Value = Left(If(Value, ""), ErledigtMaxLen)
            If String.Equals(Value, _Erledigt) Then Return

            _Erledigt = Value
            OnPropertyChanged(ErledigtPropertyName)
        End Set
    End Property

    Public Const FahrtpauschalePropertyName As String = "Fahrtpauschale"
    Private _Fahrtpauschale As Boolean = False
    ''' <summary>
    ''' Part of IVormaske. A plain Boolean that notifies only when it flips.
    ''' </summary>
    Public Property Fahrtpauschale As Boolean Implements IVormaske.Fahrtpauschale
        Get
            Return _Fahrtpauschale
        End Get
        Set
            If Value = _Fahrtpauschale Then Return

            _Fahrtpauschale = Value
            OnPropertyChanged(FahrtpauschalePropertyName)
        End Set
    End Property

    Public Const FremdgruppePropertyName As String = "Fremdgruppe"
    Private _Fremdgruppe As Integer = 0
    ''' <summary>
    ''' Not part of IVormaske. Any Integer is stored, starting at 0.
    ''' </summary>
    Public Property Fremdgruppe As Integer
        Get
            Return _Fremdgruppe
        End Get
        Set
            If Value = _Fremdgruppe Then Return

            _Fremdgruppe = Value
            OnPropertyChanged(FremdgruppePropertyName)
        End Set
    End Property

    Public Const GAEBIMPOFilePropertyName As String = "GAEBIMPOFile"
    ''' <summary>
    ''' 50 characters. A longer value keeps only its first 50 characters.
    ''' </summary>
    Public Const GAEBIMPOFileMaxLen As Integer = 50
    Private _GAEBIMPOFile As String = ""
    Public Property GAEBIMPOFile As String
        Get
            Return _GAEBIMPOFile
        End Get
        Set
            Value = Left(If(Value, ""), GAEBIMPOFileMaxLen)
            If String.Equals(Value, _GAEBIMPOFile) Then Return

            _GAEBIMPOFile = Value
            OnPropertyChanged(GAEBIMPOFilePropertyName)
        End Set
    End Property

    Public Const GebäudebezeichnungPropertyName As String = "Gebäudebezeichnung"
    ''' <summary>
    ''' 40 characters, shorter than most of the text fields here. Input of 41 or more characters
    ''' keeps its first 40.
    ''' </summary>
    Public Const GebäudebezeichnungMaxLen As Integer = 40
    Private _Gebäudebezeichnung As String = ""
    Public Property Gebäudebezeichnung As String
        Get
            Return _Gebäudebezeichnung
        End Get
        Set
            Value = Left(If(Value, ""), GebäudebezeichnungMaxLen)
            If String.Equals(Value, _Gebäudebezeichnung) Then Return

            _Gebäudebezeichnung = Value
            OnPropertyChanged(GebäudebezeichnungPropertyName)
        End Set
    End Property

    Public Const GebäudetypPropertyName As String = "Gebäudetyp"
    Private _Gebäudetyp As Integer = 0
    ''' <summary>
    ''' Integer starting at 0, not part of IVormaske, with no check on the allowed values.
    ''' </summary>
    Public Property Gebäudetyp As Integer
        Get
            Return _Gebäudetyp
        End Get
        Set
            If Value = _Gebäudetyp Then Return

            _Gebäudetyp = Value
            OnPropertyChanged(GebäudetypPropertyName)
        End Set
    End Property

    Public Const GewaehrleistungBezPropertyName As String = "GewaehrleistungBez"
    ''' <summary>
    ''' 100 characters. Gewaehrleistung texts, dates and numbers are separate properties, and none
    ''' updates another.
    ''' </summary>
    Public Const GewaehrleistungBezMaxLen As Integer = 100
    Private _GewaehrleistungBez As String = ""
    Public Property GewaehrleistungBez As String
        Get
            Return _GewaehrleistungBez
        End Get
        Set
            Value = Left(If(Value, ""), GewaehrleistungBezMaxLen)
            If String.Equals(Value, _GewaehrleistungBez) Then Return

            _GewaehrleistungBez = Value
            OnPropertyChanged(GewaehrleistungBezPropertyName)
        End Set
    End Property

    Public Const GewaehrleistungDatumPropertyName As String = "GewaehrleistungDatum"
    Private _GewaehrleistungDatum As Nullable(Of Date) = Nothing
    ''' <summary>
    ''' Not part of IVormaske. It follows the nullable-date rules of the other date setters.
    ''' </summary>
    Public Property GewaehrleistungDatum As Nullable(Of Date)
        Get
            Return _GewaehrleistungDatum
        End Get
        Set
            If Value = _GewaehrleistungDatum Then Return

            _GewaehrleistungDatum = Value
            OnPropertyChanged(GewaehrleistungDatumPropertyName)
        End Set
    End Property

    Public Const GewaehrleistungProzPropertyName As String = "GewaehrleistungProz"
    Private _GewaehrleistungProz As Double = 0.0R
    ''' <summary>
    ''' Stored exactly as given. No range check is applied, so negative values and values above 100
    ''' pass through.
    ''' </summary>
    Public Property GewaehrleistungProz As Double
        Get
            Return _GewaehrleistungProz
        End Get
        Set
            If Value = _GewaehrleistungProz Then Return

            _GewaehrleistungProz = Value
            OnPropertyChanged(GewaehrleistungProzPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' GewerkErhöhen and GewerkStart are independent 50-character texts. Neither setter reads or
    ''' updates the other.
    ''' </summary>
    Public Const GewerkErhöhenPropertyName As String = "GewerkErhöhen"
    Public Const GewerkErhöhenMaxLen As Integer = 50
    Private _GewerkErhöhen As String = ""
    Public Property GewerkErhöhen As String
        Get
            Return _GewerkErhöhen
        End Get
        Set
            Value = Left(If(Value, ""), GewerkErhöhenMaxLen)
            If String.Equals(Value, _GewerkErhöhen) Then Return

            _GewerkErhöhen = Value
            OnPropertyChanged(GewerkErhöhenPropertyName)
        End Set
    End Property

    Public Const GewerkStartPropertyName As String = "GewerkStart"
    Public Const GewerkStartMaxLen As Integer = 50
    Private _GewerkStart As String = ""
    Public Property GewerkStart As String
        Get
            Return _GewerkStart
        End Get
        Set
            Value = Left(If(Value, ""), GewerkStartMaxLen)
            If String.Equals(Value, _GewerkStart) Then Return

            _GewerkStart = Value
            OnPropertyChanged(GewerkStartPropertyName)
        End Set
    End Property

    Public Const GutschriftNrPropertyName As String = "GutschriftNr"
    ''' <summary>
    ''' 8 characters, the same cap as RechnungsNr, PrjRepNr, PrjNr2, WartungAuftrNr and
    ''' WartungPrjNr.
    ''' </summary>
    Public Const GutschriftNrMaxLen As Integer = 8
    Private _GutschriftNr As String = ""
    Public Property GutschriftNr As String Implements IVormaske.GutschriftNr
        Get
            Return _GutschriftNr
        End Get
        Set
            Value = Left(If(Value, ""), GutschriftNrMaxLen)
            If String.Equals(Value, _GutschriftNr) Then Return

            _GutschriftNr = Value
            OnPropertyChanged(GutschriftNrPropertyName)
        End Set
    End Property

    Public Const HAnredePropertyName As String = "HAnrede"
    ''' <summary>
    ''' 25 characters. A longer value keeps its first 25.
    ''' </summary>
    Public Const HAnredeMaxLen As Integer = 25
    Private _HAnrede As String = ""
    Public Property HAnrede As String Implements IVormaske.HAnrede
        Get
            Return _HAnrede
        End Get
        Set
            Value = Left(If(Value, ""), HAnredeMaxLen)
            If String.Equals(Value, _HAnrede) Then Return

            _HAnrede = Value
            OnPropertyChanged(HAnredePropertyName)
        End Set
    End Property

    Public Const HEMailPropertyName As String = "HEMail"
    ''' <summary>
    ''' 100 characters. Not part of IVormaske, unlike HFax, which sits under the same H prefix.
    ''' </summary>
    Public Const HEMailMaxLen As Integer = 100
    Private _HEMail As String = ""
    Public Property HEMail As String
        Get
            Return _HEMail
        End Get
        Set
            Value = Left(If(Value, ""), HEMailMaxLen)
            If String.Equals(Value, _HEMail) Then Return

            _HEMail = Value
            OnPropertyChanged(HEMailPropertyName)
        End Set
    End Property

    Public Const HFaxPropertyName As String = "HFax"
    ''' <summary>
    ''' 50 characters and part of IVormaske. A stored fax number is plain text with no marker
    ''' splitting.
    ''' </summary>
    Public Const HFaxMaxLen As Integer = 50
    Private _HFax As String = ""
    Public Property HFax As String Implements IVormaske.HFax
        Get
            Return _HFax
        End Get
        Set
            Value = Left(If(Value, ""), HFaxMaxLen)
            If String.Equals(Value, _HFax) Then Return

            _HFax = Value
            OnPropertyChanged(HFaxPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' HMobil and HMobil2 are two separate fields with their own caps. Unlike HTelefon, nothing is
    ''' packed or derived from them.
    ''' </summary>
    Public Const HMobilPropertyName As String = "HMobil"
    Public Const HMobilMaxLen As Integer = 50
    Private _HMobil As String = ""
    Public Property HMobil As String
        Get
            Return _HMobil
        End Get
        Set
            Value = Left(If(Value, ""), HMobilMaxLen)
            If String.Equals(Value, _HMobil) Then Return

            _HMobil = Value
            OnPropertyChanged(HMobilPropertyName)
        End Set
    End Property

    Public Const HMobil2PropertyName As String = "HMobil2"
    Public Const HMobil2MaxLen As Integer = 50
    Private _HMobil2 As String = ""
    Public Property HMobil2 As String
        Get
            Return _HMobil2
        End Get
        Set
            Value = Left(If(Value, ""), HMobil2MaxLen)
            If String.Equals(Value, _HMobil2) Then Return

            _HMobil2 = Value
            OnPropertyChanged(HMobil2PropertyName)
        End Set
    End Property

    Public Const HName1PropertyName As String = "HName1"
    ''' <summary>
    ''' 50 characters. The cap applies to the whole "Nachname, Vorname" text, not to each part.
    ''' </summary>
    Public Const HName1MaxLen As Integer = 50
    Private _HName1 As String = ""
    Public Property HName1 As String Implements IVormaske.HName1
        Get
            Return _HName1
        End Get
        Set
            ' Cutting happens before the split into the two name parts. A 60-character "Nachname,
            ' Vorname" therefore loses its tail from the first-name side of the result.
            Value = Left(If(Value, ""), HName1MaxLen)
            If String.Equals(Value, _HName1) Then Return

            _HName1 = Value
            OnPropertyChanged(HName1PropertyName)
            ' HName1VornameVorNachname is computed from HName1 alone, so its notification follows
            ' every HName1 change.
            OnPropertyChanged(HName1VornameVorNachnamePropertyName)
        End Set
    End Property

    Public Const HName1VornameVorNachnamePropertyName As String = "HName1VornameVorNachname"
    ''' <summary>
    ''' Computed on every read and never cached, so it always reflects the current HName1, including
    ''' any cut the setter made.
    ''' </summary>
    Public ReadOnly Property HName1VornameVorNachname As String Implements IVormaske.HName1VornameVorNachname
        Get
            Dim strResult As String
            Dim strHNAme1 As String = If(HName1, "")
            ' Turns "Nachname, Vorname" into "Vorname Nachname", splitting at the first comma
            ' only. InStr is 1-based and returns 0 when there is no comma, in which case the name
            ' is only trimmed.
            Dim lngResult As Integer = InStr(strHNAme1, ",", CompareMethod.Binary)
            If lngResult > 0 Then
                Dim strNachname As String = Trim(Left(strHNAme1, lngResult - 1))
                ' For "Nachname, Vorname" the comma is at 9. Left(…, 8) gives "Nachname" and
                ' Mid(…, 10) gives " Vorname", so the result is "Vorname Nachname". Text after any
                ' further comma stays in the first-name part.
                strHNAme1 = Trim(Mid(strHNAme1, lngResult + 1)) & " " & strNachname
            End If
            ' If the comma is at either end, one side is empty and this Trim removes the space
            ' left over: "Nachname," gives "Nachname".
            strResult = Trim(strHNAme1)
            Return strResult
        End Get
    End Property

    ''' <summary>
    ''' HName2, HName3 and HName4 have no derived values. Each raises only its own name and is
    ''' capped at 50 characters.
    ''' </summary>
    Public Const HName2PropertyName As String = "HName2"
    Public Const HName2MaxLen As Integer = 50
    Private _HName2 As String = ""
    Public Property HName2 As String Implements IVormaske.HName2
        Get
            Return _HName2
        End Get
        Set
            Value = Left(If(Value, ""), HName2MaxLen)
            If String.Equals(Value, _HName2) Then Return

            _HName2 = Value
            OnPropertyChanged(HName2PropertyName)
        End Set
    End Property

    Public Const HName3PropertyName As String = "HName3"
    Public Const HName3MaxLen As Integer = 50
    Private _HName3 As String = ""
    Public Property HName3 As String Implements IVormaske.HName3
        Get
            Return _HName3
        End Get
        Set
            Value = Left(If(Value, ""), HName3MaxLen)
            If String.Equals(Value, _HName3) Then Return

            _HName3 = Value
            OnPropertyChanged(HName3PropertyName)
        End Set
    End Property

    Public Const HName4PropertyName As String = "HName4"
    Public Const HName4MaxLen As Integer = 50
    Private _HName4 As String = ""
    Public Property HName4 As String Implements IVormaske.HName4
        Get
            Return _HName4
        End Get
        Set
            Value = Left(If(Value, ""), HName4MaxLen)
            If String.Equals(Value, _HName4) Then Return

            _HName4 = Value
            OnPropertyChanged(HName4PropertyName)
        End Set
    End Property

    Public Const HNKZPropertyName As String = "HNKZ"
    ''' <summary>
    ''' 3 characters. "ABCD" is stored as "ABC".
    ''' </summary>
    Public Const HNKZMaxLen As Integer = 3
    Private _HNKZ As String = ""
    Public Property HNKZ As String
        Get
            Return _HNKZ
        End Get
        Set
            Value = Left(If(Value, ""), HNKZMaxLen)
            If String.Equals(Value, _HNKZ) Then Return

            _HNKZ = Value
            OnPropertyChanged(HNKZPropertyName)
        End Set
    End Property

    Public Const HNrPropertyName As String = "HNr"
    Public Const HNrMaxLen As Integer = 10
    Private _HNr As String = ""
    ''' <summary>
    ''' HNr enthält Adressgruppe und Kontonummer (oft nach KundenNr genannt), z.B. "1001123"
    ''' </summary>
    Public Property HNr As String Implements IVormaske.HNr
        Get
            Return _HNr
        End Get
        Set
            ' HNr is cut to 10 characters, so KundenNr holds at most 9.
            Value = Left(If(Value, ""), HNrMaxLen)
            ' A new value whose first 10 characters match the stored text stops here, so
            ' Adressgruppe and KundenNr are not announced again.
            If String.Equals(Value, _HNr) Then Return

            _HNr = Value
            OnPropertyChanged(HNrPropertyName)
            ' Adressgruppe and KundenNr read only HNr, so both are announced on every HNr change,
            ' even when only later characters differ.
            OnPropertyChanged(AdressgruppePropertyName)
            OnPropertyChanged(KundenNrPropertyName)
        End Set
    End Property

    Public Const HOrtPropertyName As String = "HOrt"
    ''' <summary>
    ''' 50 characters and part of IVormaske. A plain text field.
    ''' </summary>
    Public Const HOrtMaxLen As Integer = 50
    Private _HOrt As String = ""
    Public Property HOrt As String Implements IVormaske.HOrt
        Get
            Return _HOrt
        End Get
        Set
            Value = Left(If(Value, ""), HOrtMaxLen)
            If String.Equals(Value, _HOrt) Then Return

            _HOrt = Value
            OnPropertyChanged(HOrtPropertyName)
        End Set
    End Property

    Public Const HPLZPropertyName As String = "HPLZ"
    ''' <summary>
    ''' 5 characters. "123456" is stored as "12345", and a shorter code is kept as typed.
    ''' </summary>
    Public Const HPLZMaxLen As Integer = 5
    Private _HPLZ As String = ""
    Public Property HPLZ As String Implements IVormaske.HPLZ
        Get
            Return _HPLZ
        End Get
        Set
            Value = Left(If(Value, ""), HPLZMaxLen)
            If String.Equals(Value, _HPLZ) Then Return

            _HPLZ = Value
            OnPropertyChanged(HPLZPropertyName)
        End Set
    End Property

    Public Const HStadtteilPropertyName As String = "HStadtteil"
    ''' <summary>
    ''' 40 characters and not part of IVormaske.
    ''' </summary>
    Public Const HStadtteilMaxLen As Integer = 40
    Private _HStadtteil As String = ""
    Public Property HStadtteil As String
        Get
            Return _HStadtteil
        End Get
        Set
            Value = Left(If(Value, ""), HStadtteilMaxLen)
            If String.Equals(Value, _HStadtteil) Then Return

            _HStadtteil = Value
            OnPropertyChanged(HStadtteilPropertyName)
        End Set
    End Property

    Public Const HStraßePropertyName As String = "HStraße"
    ''' <summary>
    ''' 50 characters and part of IVormaske.
    ''' </summary>
    Public Const HStraßeMaxLen As Integer = 50
    Private _HStraße As String = ""
    Public Property HStraße As String Implements IVormaske.HStraße
        Get
            Return _HStraße
        End Get
        Set
            Value = Left(If(Value, ""), HStraßeMaxLen)
            If String.Equals(Value, _HStraße) Then Return

            _HStraße = Value
            OnPropertyChanged(HStraßePropertyName)
        End Set
    End Property

    Public Const HTelefonPropertyName As String = "HTelefon"
    Public Const HTelefonMaxLen As Integer = 50
    Private _HTelefon As String = ""
    ''' <summary>
    ''' Not part of IVormaske. Interface callers reach its parts only through HTelefon1, whose
    ''' setter still reads HTelefon2 from this packed text.
    ''' </summary>
    Public Property HTelefon As String
        Get
            Return _HTelefon
        End Get
        Set
            ' Nothing becomes "". Both derived getters then see no marker: HTelefon1 returns ""
            ' and HTelefon2 returns "".
            Value = If(Value, "")
            ' Writing the same pair again through HTelefon1 or HTelefon2 rebuilds an equal text
            ' and stops here, so none of the three names is raised.
            If String.Equals(Value, _HTelefon) Then Return

            _HTelefon = Value
            OnPropertyChanged(HTelefonPropertyName)
            ' HTelefon stores the second number first, as "HTelefon2»HTelefon1", for example
            ' "222»111". Both derived properties are computed from this field.
            OnPropertyChanged(HTelefon1PropertyName)
            OnPropertyChanged(HTelefon2PropertyName)
        End Set
    End Property

    Public Const HTelefon1PropertyName As String = "HTelefon1"
    Public Property HTelefon1 As String Implements IVormaske.HTelefon1
        Get
            Dim strResult As String

            ' Without a marker, the whole text is the first number and HTelefon2 is empty, so a
            ' plain stored number is read as HTelefon1.
            If HTelefon.IndexOf("»") < 0 Then
                strResult = HTelefon
            Else
                ' For "222»111", IndexOf is 3 and Mid(…, 5) gives "111".
                strResult = Mid(HTelefon, HTelefon.IndexOf("»") + 2)
            End If

            Return strResult
        End Get
        Set
            ' HTelefon2 is read before the assignment and the marker is always written. On a plain
            ' "111", setting HTelefon1 to "333" stores "»333".
            HTelefon = HTelefon2 & "»" & Value
        End Set
    End Property

    Public Const HTelefon2PropertyName As String = "HTelefon2"
    ''' <summary>
    ''' Not part of IVormaske, unlike HTelefon1. Reading and writing the second number needs the
    ''' concrete class.
    ''' </summary>
    Public Property HTelefon2 As String
        Get
            Dim strResult As String
            ' Only the text before the first » is the second number, so an unmarked "111" yields
            ' "" here.
            If HTelefon.IndexOf("»") < 0 Then
                strResult = String.Empty
            Else
                ' For "222»111", IndexOf is 3, and Left takes the three characters "222".
                strResult = Left(HTelefon, HTelefon.IndexOf("»"))
            End If
            Return strResult
        End Get
        Set
            ' HTelefon1 is read before the assignment. A plain "111" given HTelefon2 "222" becomes
            ' "222»111", so the existing number keeps the first slot.
            HTelefon = Value & "»" & HTelefon1
        End Set
    End Property

    Public Const IstReparaturPropertyName As String = "IstReparatur"
    ''' <summary>
    ''' Because the getter is constant, code that branches on IstReparatur always takes the False
    ''' branch for this class, whatever the other fields hold.
    ''' </summary>
    Public ReadOnly Property IstReparatur As Boolean Implements IVormaske.IstReparatur
        Get
            ' This record always reports False and has no setter, so IstReparaturPropertyName is
            ' never raised from this class.
            Return False
        End Get
    End Property

    Public Const IstSynchronisiertPropertyName As String = "IstSynchronisiert"
    Private _IstSynchronisiert As Boolean = False
    ''' <summary>
    ''' Independent of Synchronisierung. Setting one never changes the other, and each raises only
    ''' its own name.
    ''' </summary>
    Public Property IstSynchronisiert As Boolean Implements IVormaske.IstSynchronisiert
        Get
            Return _IstSynchronisiert
        End Get
        Set
            If Value = _IstSynchronisiert Then Return

            _IstSynchronisiert = Value
            OnPropertyChanged(IstSynchronisiertPropertyName)
        End Set
    End Property

    Public Const KontierungsobjektPropertyName As String = "Kontierungsobjekt"
    ''' <summary>
    ''' 50 characters and not part of IVormaske.
    ''' </summary>
    Public Const KontierungsobjektMaxLen As Integer = 50
    Private _Kontierungsobjekt As String = ""
    Public Property Kontierungsobjekt As String
        Get
            Return _Kontierungsobjekt
        End Get
        Set
            Value = Left(If(Value, ""), KontierungsobjektMaxLen)
            If String.Equals(Value, _Kontierungsobjekt) Then Return

            _Kontierungsobjekt = Value
            OnPropertyChanged(KontierungsobjektPropertyName)
        End Set
    End Property

    Public Const KorrekturNotwendigPropertyName As String = "KorrekturNotwendig"
    ''' <summary>
    ''' Held as an Integer, not a Boolean. Any number is stored, starting at 0.
    ''' </summary>
    Private _KorrekturNotwendig As Integer = 0
    Public Property KorrekturNotwendig As Integer
        Get
            Return _KorrekturNotwendig
        End Get
        Set
            If Value = _KorrekturNotwendig Then Return

            _KorrekturNotwendig = Value
            OnPropertyChanged(KorrekturNotwendigPropertyName)
        End Set
    End Property

    Public Const KostenstellePropertyName As String = "Kostenstelle"
    ''' <summary>
    ''' Integer starting at 0 with no range check.
    ''' </summary>
    Private _Kostenstelle As Integer = 0
    Public Property Kostenstelle As Integer
        Get
            Return _Kostenstelle
        End Get
        Set
            If Value = _Kostenstelle Then Return

            _Kostenstelle = Value
            OnPropertyChanged(KostenstellePropertyName)
        End Set
    End Property

    ''' <summary>
    ''' KundenNr has no setter. Its name is announced from the HNr setter, and each read calls
    ''' Adressgruppe, which passes the first character of HNr to Adresse.GetAdressgruppe.
    ''' </summary>
    Public Const KundenNrPropertyName As String = "KundenNr"
    ''' <summary>
    ''' Ohne erstes Zeichen aus HNr
    ''' </summary>
    Public ReadOnly Property KundenNr As String Implements IVormaske.KundenNr
        Get
            ' Nothing compared with an enum stands for its zero value, so KundenNr is empty
            ' whenever Adressgruppe is the zero member, whatever HNr holds. Otherwise Mid(HNr, 2)
            ' drops the first character: "1001123" gives "001123", and a one-character HNr gives
            ' "".
            Return If(Adressgruppe <> Nothing, Mid(HNr, 2), String.Empty)
        End Get
    End Property

    Public Const KurztextWVPropertyName As String = "KurztextWV"
    ''' <summary>
    ''' 255 characters, the largest cap in this class.
    ''' </summary>
    Public Const KurztextWVMaxLen As Integer = 255
    Private _KurztextWV As String = ""
    Public Property KurztextWV As String
        Get
            Return _KurztextWV
        End Get
        Set
            Value = Left(If(Value, ""), KurztextWVMaxLen)
            If String.Equals(Value, _KurztextWV) Then Return

            _KurztextWV = Value
            OnPropertyChanged(KurztextWVPropertyName)
        End Set
    End Property

    Public Const LBedPropertyName As String = "LBed"
    ''' <summary>
    ''' 255 characters and part of IVormaske.
    ''' </summary>
    Public Const LBedMaxLen As Integer = 255
    Private _LBed As String = ""
    Public Property LBed As String Implements IVormaske.LBed
        Get
            Return _LBed
        End Get
        Set
            Value = Left(If(Value, ""), LBedMaxLen)
            If String.Equals(Value, _LBed) Then Return

            _LBed = Value
            OnPropertyChanged(LBedPropertyName)
        End Set
    End Property

    Public Const LetztenPreisVerwendenPropertyName As String = "LetztenPreisVerwenden"
    Private _LetztenPreisVerwenden As Boolean = False
    ''' <summary>
    ''' Part of IVormaske. A Boolean that notifies only on a flip.
    ''' </summary>
    Public Property LetztenPreisVerwenden As Boolean Implements IVormaske.LetztenPreisVerwenden
        Get
            Return _LetztenPreisVerwenden
        End Get
        Set
            If Value = _LetztenPreisVerwenden Then Return

            _LetztenPreisVerwenden = Value
            OnPropertyChanged(LetztenPreisVerwendenPropertyName)
        End Set
    End Property

    Public Const LieferDatumPropertyName As String = "LieferDatum"
    Private _LieferDatum As Nullable(Of Date) = Nothing
    ''' <summary>
    ''' Part of IVormaske. Stored with its full time part, like every date here.
    ''' </summary>
    Public Property LieferDatum As Nullable(Of Date) Implements IVormaske.LieferDatum
        Get
            Return _LieferDatum
        End Get
        Set
            If Value = _LieferDatum Then Return

            _LieferDatum = Value
            OnPropertyChanged(LieferDatumPropertyName)
        End Set
    End Property

    Public Const LieferungPropertyName As String = "Lieferung"
    ''' <summary>
    ''' 100 characters and part of IVormaske.
    ''' </summary>
    Public Const LieferungMaxLen As Integer = 100
    Private _Lieferung As String = ""
    Public Property Lieferung As String Implements IVormaske.Lieferung
        Get
            Return _Lieferung
        End Get
        Set
            Value = Left(If(Value, ""), LieferungMaxLen)
            If String.Equals(Value, _Lieferung) Then Return

            _Lieferung = Value
            OnPropertyChanged(LieferungPropertyName)
        End Set
    End Property

    Public Const LohngruppePropertyName As String = "Lohngruppe"
    Private _Lohngruppe As Integer = 0
    ''' <summary>
    ''' Integer starting at 0 and not part of IVormaske.
    ''' </summary>
    Public Property Lohngruppe As Integer
        Get
            Return _Lohngruppe
        End Get
        Set
            If Value = _Lohngruppe Then Return

            _Lohngruppe = Value
            OnPropertyChanged(LohngruppePropertyName)
        End Set
    End Property

    Public Const LohnMatgruppenausLVPropertyName As String = "LohnMatgruppenausLV"
    Private _LohnMatgruppenausLV As Boolean = False
    ''' <summary>
    ''' Not part of IVormaske. A Boolean starting at False.
    ''' </summary>
    Public Property LohnMatgruppenausLV As Boolean
        Get
            Return _LohnMatgruppenausLV
        End Get
        Set
            If Value = _LohnMatgruppenausLV Then Return

            _LohnMatgruppenausLV = Value
            OnPropertyChanged(LohnMatgruppenausLVPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' LosErhöhen and LosStart are independent 50-character texts, like the Gewerk, Pos and Titel
    ''' pairs.
    ''' </summary>
    Public Const LosErhöhenPropertyName As String = "LosErhöhen"
    Public Const LosErhöhenMaxLen As Integer = 50
    Private _LosErhöhen As String = ""
    Public Property LosErhöhen As String
        Get
            Return _LosErhöhen
        End Get
        Set
            Value = Left(If(Value, ""), LosErhöhenMaxLen)
            If String.Equals(Value, _LosErhöhen) Then Return

            _LosErhöhen = Value
            OnPropertyChanged(LosErhöhenPropertyName)
        End Set
    End Property

    Public Const LosStartPropertyName As String = "LosStart"
    Public Const LosStartMaxLen As Integer = 50
    Private _LosStart As String = ""
    Public Property LosStart As String
        Get
            Return _LosStart
        End Get
        Set
            Value = Left(If(Value, ""), LosStartMaxLen)
            If String.Equals(Value, _LosStart) Then Return

            _LosStart = Value
            OnPropertyChanged(LosStartPropertyName)
        End Set
    End Property

    Public Const MareonAuftragsartPropertyName As String = "MareonAuftragsart"
    ''' <summary>
    ''' Integer starting at 0. No check limits it to any set of codes.
    ''' </summary>
    Private _MareonAuftragsart As Integer = 0
    Public Property MareonAuftragsart As Integer
        Get
            Return _MareonAuftragsart
        End Get
        Set
            If Value = _MareonAuftragsart Then Return

            _MareonAuftragsart = Value
            OnPropertyChanged(MareonAuftragsartPropertyName)
        End Set
    End Property

    Public Const MareonChangeDatePropertyName As String = "MareonChangeDate"
    Private _MareonChangeDate As Nullable(Of Date) = Nothing
    ''' <summary>
    ''' Not part of IVormaske. It follows the shared nullable-date rules, so a time-only difference
    ''' counts as a change.
    ''' </summary>
    Public Property MareonChangeDate As Nullable(Of Date)
        Get
            Return _MareonChangeDate
        End Get
        Set
            If Value = _MareonChangeDate Then Return

            _MareonChangeDate = Value
            OnPropertyChanged(MareonChangeDatePropertyName)
        End Set
    End Property

    Public Const MareonEPPropertyName As String = "MareonEP"
    ''' <summary>
    ''' 20 characters. The five other text fields with this name prefix use the same 20-character
    ''' cap.
    ''' </summary>
    Public Const MareonEPMaxLen As Integer = 20
    Private _MareonEP As String = ""
    Public Property MareonEP As String
        Get
            Return _MareonEP
        End Get
        Set
            Value = Left(If(Value, ""), MareonEPMaxLen)
            If String.Equals(Value, _MareonEP) Then Return

            _MareonEP = Value
            OnPropertyChanged(MareonEPPropertyName)
        End Set
    End Property

    Public Const MareonInvoiceNrPropertyName As String = "MareonInvoiceNr"
    Public Const MareonInvoiceNrMaxLen As Integer = 20
    Private _MareonInvoiceNr As String = ""
    Public Property MareonInvoiceNr As String
        Get
            Return _MareonInvoiceNr
        End Get
        Set
            Value = Left(If(Value, ""), MareonInvoiceNrMaxLen)
            If String.Equals(Value, _MareonInvoiceNr) Then Return

            _MareonInvoiceNr = Value
            OnPropertyChanged(MareonInvoiceNrPropertyName)
        End Set
    End Property

    Public Const MareonJobERPPropertyName As String = "MareonJobERP"
    Public Const MareonJobERPMaxLen As Integer = 20
    Private _MareonJobERP As String = ""
    Public Property MareonJobERP As String
        Get
            Return _MareonJobERP
        End Get
        Set
            Value = Left(If(Value, ""), MareonJobERPMaxLen)
            If String.Equals(Value, _MareonJobERP) Then Return

            _MareonJobERP = Value
            OnPropertyChanged(MareonJobERPPropertyName)
        End Set
    End Property

    Public Const MareonPNPropertyName As String = "MareonPN"
    Public Const MareonPNMaxLen As Integer = 20
    Private _MareonPN As String = ""
    Public Property MareonPN As String
        Get
            Return _MareonPN
        End Get
        Set
            Value = Left(If(Value, ""), MareonPNMaxLen)
            If String.Equals(Value, _MareonPN) Then Return

            _MareonPN = Value
            OnPropertyChanged(MareonPNPropertyName)
        End Set
    End Property

    Public Const MareonSchaetzkostenPropertyName As String = "MareonSchaetzkosten"
    ''' <summary>
    ''' Double starting at 0.0 and compared exactly.
    ''' </summary>
    Private _MareonSchaetzkosten As Double = 0.0R
    Public Property MareonSchaetzkosten As Double
        Get
            Return _MareonSchaetzkosten
        End Get
        Set
            If Value = _MareonSchaetzkosten Then Return

            _MareonSchaetzkosten = Value
            OnPropertyChanged(MareonSchaetzkostenPropertyName)
        End Set
    End Property

    Public Const MareonSubUNRPropertyName As String = "MareonSubUNR"
    Public Const MareonSubUNRMaxLen As Integer = 20
    Private _MareonSubUNR As String = ""
    Public Property MareonSubUNR As String
        Get
            Return _MareonSubUNR
        End Get
        Set
            Value = Left(If(Value, ""), MareonSubUNRMaxLen)
            If String.Equals(Value, _MareonSubUNR) Then Return

            _MareonSubUNR = Value
            OnPropertyChanged(MareonSubUNRPropertyName)
        End Set
    End Property

    Public Const MareonUNRPropertyName As String = "MareonUNR"
    Public Const MareonUNRMaxLen As Integer = 20
    Private _MareonUNR As String = ""
    Public Property MareonUNR As String
        Get
            Return _MareonUNR
        End Get
        Set
            Value = Left(If(Value, ""), MareonUNRMaxLen)
            If String.Equals(Value, _MareonUNR) Then Return

            _MareonUNR = Value
            OnPropertyChanged(MareonUNRPropertyName)
        End Set
    End Property

    Public Const MaterialPropertyName As String = "Material"
    Private _Material As String = ""
    ''' <summary>
    ''' Part of IVormaske. Free text with no length cut.
    ''' </summary>
    Public Property Material As String Implements IVormaske.Material
        Get
            Return _Material
        End Get
        Set
            Value = If(Value, "")
            If String.Equals(Value, _Material) Then Return

            _Material = Value
            OnPropertyChanged(MaterialPropertyName)
        End Set
    End Property

    Public Const MaterialgruppePropertyName As String = "Materialgruppe"
    Private _Materialgruppe As Integer = 0
    ''' <summary>
    ''' Integer starting at 0.
    ''' </summary>
    Public Property Materialgruppe As Integer
        Get
            Return _Materialgruppe
        End Get
        Set
            If Value = _Materialgruppe Then Return

            _Materialgruppe = Value
            OnPropertyChanged(MaterialgruppePropertyName)
        End Set
    End Property

    Public Const MusterprojektPropertyName As String = "Musterprojekt"
    Private _Musterprojekt As Boolean = False
    ''' <summary>
    ''' Boolean starting at False and not part of IVormaske.
    ''' </summary>
    Public Property Musterprojekt As Boolean
        Get
            Return _Musterprojekt
        End Get
        Set
            If Value = _Musterprojekt Then Return

            _Musterprojekt = Value
            OnPropertyChanged(MusterprojektPropertyName)
        End Set
    End Property

    Public Const MWStPropertyName As String = "MWSt"
    Private _MWSt As Double = 0.0R
    ''' <summary>
    ''' Part of IVormaske. Stored exactly as given with no range check, and no other amount is
    ''' recalculated when it changes.
    ''' </summary>
    Public Property MWSt As Double Implements IVormaske.MWSt
        Get
            Return _MWSt
        End Get
        Set
            If Value = _MWSt Then Return

            _MWSt = Value
            OnPropertyChanged(MWStPropertyName)
        End Set
    End Property

    Public Const ObjektwertPlanPropertyName As String = "ObjektwertPlan"
    Private _ObjektwertPlan As Double = 0.0R
    ''' <summary>
    ''' Double starting at 0.0, not part of IVormaske.
    ''' </summary>
    Public Property ObjektwertPlan As Double
        Get
            Return _ObjektwertPlan
        End Get
        Set
            If Value = _ObjektwertPlan Then Return

            _ObjektwertPlan = Value
            OnPropertyChanged(ObjektwertPlanPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' PosErhöhen and PosStart are 50-character texts that implement IVormaske. Neither setter
    ''' reads or updates the other.
    ''' </summary>
    Public Const PosErhöhenPropertyName As String = "PosErhöhen"
    Public Const PosErhöhenMaxLen As Integer = 50
    Private _PosErhöhen As String = ""
    Public Property PosErhöhen As String Implements IVormaske.PosErhöhen
        Get
            Return _PosErhöhen
        End Get
        Set
            Value = Left(If(Value, ""), PosErhöhenMaxLen)
            If String.Equals(Value, _PosErhöhen) Then Return

            _PosErhöhen = Value
            OnPropertyChanged(PosErhöhenPropertyName)
        End Set
    End Property

    Public Const PosStartPropertyName As String = "PosStart"
    Public Const PosStartMaxLen As Integer = 50
    Private _PosStart As String = ""
    Public Property PosStart As String Implements IVormaske.PosStart
        Get
            Return _PosStart
        End Get
        Set
            Value = Left(If(Value, ""), PosStartMaxLen)
            If String.Equals(Value, _PosStart) Then Return

            _PosStart = Value
            OnPropertyChanged(PosStartPropertyName)
        End Set
    End Property

    Public Const PrivatkundePropertyName As String = "Privatkunde"
    Private _Privatkunde As Integer = 0
    ''' <summary>
    ''' Held as an Integer, not a Boolean. Any number is accepted.
    ''' </summary>
    Public Property Privatkunde As Integer
        Get
            Return _Privatkunde
        End Get
        Set
            If Value = _Privatkunde Then Return

            _Privatkunde = Value
            OnPropertyChanged(PrivatkundePropertyName)
        End Set
    End Property

    Public Const PrjBDatumPropertyName As String = "PrjBDatum"
    Private _PrjBDatum As Nullable(Of Date) = Nothing
    Public Property BDatum As Nullable(Of Date) Implements IVormaske.BDatum
        Get
            Return _PrjBDatum
        End Get
        Set
            If Value = _PrjBDatum Then Return

            _PrjBDatum = Value
            ' The event carries "PrjBDatum" from PrjBDatumPropertyName, not the property name
            ' BDatum.
            OnPropertyChanged(PrjBDatumPropertyName)
        End Set
    End Property

    Public Const PrjBezeichnungPropertyName As String = "PrjBezeichnung"
    ''' <summary>
    ''' 255 characters. The constant carries the Prj prefix of the notification name, not the
    ''' property name Bezeichnung.
    ''' </summary>
    Public Const PrjBezeichnungMaxLen As Integer = 255
    Private _PrjBezeichnung As String = ""
    Public Property Bezeichnung As String Implements IVormaske.Bezeichnung
        Get
            Return _PrjBezeichnung
        End Get
        Set
            Value = Left(If(Value, ""), PrjBezeichnungMaxLen)
            If String.Equals(Value, _PrjBezeichnung) Then Return

            _PrjBezeichnung = Value
            ' The event carries "PrjBezeichnung", not the property name Bezeichnung.
            OnPropertyChanged(PrjBezeichnungPropertyName)
        End Set
    End Property

    Public Const PrjBNamePropertyName As String = "PrjBName"
    ''' <summary>
    ''' 50 characters, applied before the comparison like every capped text.
    ''' </summary>
    Public Const PrjBNameMaxLen As Integer = 50
    Private _PrjBName As String = ""
    Public Property BName As String Implements IVormaske.BName
        Get
            Return _PrjBName
        End Get
        Set
            Value = Left(If(Value, ""), PrjBNameMaxLen)
            If String.Equals(Value, _PrjBName) Then Return

            _PrjBName = Value
            ' The event carries "PrjBName", not the property name BName.
            OnPropertyChanged(PrjBNamePropertyName)
        End Set
    End Property

    Public Const PrjEDatumPropertyName As String = "PrjEDatum"
    Private _PrjEDatum As Nullable(Of Date) = Nothing
    Public Property EDatum As Nullable(Of Date) Implements IVormaske.EDatum
        Get
            Return _PrjEDatum
        End Get
        Set
            If Value = _PrjEDatum Then Return

            _PrjEDatum = Value
            ' The event carries "PrjEDatum", not the property name EDatum.
            OnPropertyChanged(PrjEDatumPropertyName)
        End Set
    End Property

    Public Const PrjENamePropertyName As String = "PrjEName"
    ''' <summary>
    ''' 50 characters, the same cap as PrjBNameMaxLen.
    ''' </summary>
    Public Const PrjENameMaxLen As Integer = 50
    Private _PrjEName As String = ""
    Public Property EName As String Implements IVormaske.EName
        Get
            Return _PrjEName
        End Get
        Set
            Value = Left(If(Value, ""), PrjENameMaxLen)
            If String.Equals(Value, _PrjEName) Then Return

            _PrjEName = Value
            ' The event carries "PrjEName", not the property name EName.
            OnPropertyChanged(PrjENamePropertyName)
        End Set
    End Property

    Public Const PrjNrPropertyName As String = "PrjNr"
    Public Const PrjNrMaxLen As Integer = 8
    Private _PrjNr As String = ""
    Public Property PrjRepNr As String Implements IVormaske.PrjRepNr
        Get
            Return _PrjNr
        End Get
        Set
            ' PrjRepNr is stored in _PrjNr and limited by PrjNrMaxLen, 8 characters.
            Value = Left(If(Value, ""), PrjNrMaxLen)
            If String.Equals(Value, _PrjNr) Then Return

            _PrjNr = Value
            ' The event carries "PrjNr", not the property name PrjRepNr.
            OnPropertyChanged(PrjNrPropertyName)
        End Set
    End Property

    Public Const PrjNr2PropertyName As String = "PrjNr2"
    ''' <summary>
    ''' 8 characters. Independent of PrjRepNr: no setter copies a value between the two numbers.
    ''' </summary>
    Public Const PrjNr2MaxLen As Integer = 8
    Private _PrjNr2 As String = ""
    Public Property PrjNr2 As String
        Get
            Return _PrjNr2
        End Get
        Set
            Value = Left(If(Value, ""), PrjNr2MaxLen)
            If String.Equals(Value, _PrjNr2) Then Return

            _PrjNr2 = Value
            OnPropertyChanged(PrjNr2PropertyName)
        End Set
    End Property

    Public Const PrjSuchbegriffPropertyName As String = "PrjSuchbegriff"
    ''' <summary>
    ''' 50 characters for the search text.
    ''' </summary>
    Public Const PrjSuchbegriffMaxLen As Integer = 50
    Private _PrjSuchbegriff As String = ""
    Public Property Suchbegriff As String Implements IVormaske.Suchbegriff
        Get
            Return _PrjSuchbegriff
        End Get
        Set
            Value = Left(If(Value, ""), PrjSuchbegriffMaxLen)
            If String.Equals(Value, _PrjSuchbegriff) Then Return

            _PrjSuchbegriff = Value
            ' The event carries "PrjSuchbegriff", not the property name Suchbegriff.
            OnPropertyChanged(PrjSuchbegriffPropertyName)
        End Set
    End Property

    Public Const ProjektartPropertyName As String = "Projektart"
    ''' <summary>
    ''' 255 characters and part of IVormaske.
    ''' </summary>
    Public Const ProjektartMaxLen As Integer = 255
    Private _Projektart As String = ""
    Public Property Projektart As String Implements IVormaske.Projektart
        Get
            Return _Projektart
        End Get
        Set
            Value = Left(If(Value, ""), ProjektartMaxLen)
            If String.Equals(Value, _Projektart) Then Return

            _Projektart = Value
            OnPropertyChanged(ProjektartPropertyName)
        End Set
    End Property

    Public Const ProjektGesperrtPropertyName As String = "ProjektGesperrt"
    Private _ProjektGesperrt As Boolean = False
    ''' <summary>
    ''' Boolean starting at False. Nothing in this class stops other setters from running while it
    ''' is True.
    ''' </summary>
    Public Property ProjektGesperrt As Boolean
        Get
            Return _ProjektGesperrt
        End Get
        Set
            If Value = _ProjektGesperrt Then Return

            _ProjektGesperrt = Value
            OnPropertyChanged(ProjektGesperrtPropertyName)
        End Set
    End Property

    Public Const ProjektgruppePropertyName As String = "Projektgruppe"
    ''' <summary>
    ''' 100 characters, not part of IVormaske.
    ''' </summary>
    Public Const ProjektgruppeMaxLen As Integer = 100
    Private _Projektgruppe As String = ""
    Public Property Projektgruppe As String
        Get
            Return _Projektgruppe
        End Get
        Set
            Value = Left(If(Value, ""), ProjektgruppeMaxLen)
            If String.Equals(Value, _Projektgruppe) Then Return

            _Projektgruppe = Value
            OnPropertyChanged(ProjektgruppePropertyName)
        End Set
    End Property

    Public Const RechnungsAdressePropertyName As String = "RechnungsAdresse"
    Private _RechnungsAdresse As String = ""
    ''' <summary>
    ''' Part of IVormaske. Free text with no length cut, stored as one piece.
    ''' </summary>
    Public Property RechnungsAdresse As String Implements IVormaske.RechnungsAdresse
        Get
            Return _RechnungsAdresse
        End Get
        Set
            Value = If(Value, "")
            If String.Equals(Value, _RechnungsAdresse) Then Return

            _RechnungsAdresse = Value
            OnPropertyChanged(RechnungsAdressePropertyName)
        End Set
    End Property

    Public Const RechnungsDatumPropertyName As String = "RechnungsDatum"
    Private _RechnungsDatum As Nullable(Of Date) = Nothing
    ''' <summary>
    ''' Part of IVormaske. Nothing links it to RechnungsNr, so either can change alone.
    ''' </summary>
    Public Property RechnungsDatum As Nullable(Of Date) Implements IVormaske.RechnungsDatum
        Get
            Return _RechnungsDatum
        End Get
        Set
            If Value = _RechnungsDatum Then Return

            _RechnungsDatum = Value
            OnPropertyChanged(RechnungsDatumPropertyName)
        End Set
    End Property

    Public Const RechnungsNrPropertyName As String = "RechnungsNr"
    ''' <summary>
    ''' 8 characters, like the other number texts in the record.
    ''' </summary>
    Public Const RechnungsNrMaxLen As Integer = 8
    Private _RechnungsNr As String = ""
    Public Property RechnungsNr As String Implements IVormaske.RechnungsNr
        Get
            Return _RechnungsNr
        End Get
        Set
            Value = Left(If(Value, ""), RechnungsNrMaxLen)
            If String.Equals(Value, _RechnungsNr) Then Return

            _RechnungsNr = Value
            OnPropertyChanged(RechnungsNrPropertyName)
        End Set
    End Property

    Public Const RecordNrPropertyName As String = "RecordNr"
    Private _RecordNr As Integer = 0
    ''' <summary>
    ''' Part of IVormaske and starting at 0. RecordNr2 below is a separate field that this setter
    ''' does not touch.
    ''' </summary>
    Public Property RecordNr As Integer Implements IVormaske.RecordNr
        Get
            Return _RecordNr
        End Get
        Set
            If Value = _RecordNr Then Return

            _RecordNr = Value
            OnPropertyChanged(RecordNrPropertyName)
        End Set
    End Property

    Public Const RecordNr2PropertyName As String = "RecordNr2"
    Private _RecordNr2 As Integer = 0
    ''' <summary>
    ''' Not part of IVormaske, and independent of RecordNr.
    ''' </summary>
    Public Property RecordNr2 As Integer
        Get
            Return _RecordNr2
        End Get
        Set
            If Value = _RecordNr2 Then Return

            _RecordNr2 = Value
            OnPropertyChanged(RecordNr2PropertyName)
        End Set
    End Property

    Public Const RundungPropertyName As String = "Rundung"
    Private _Rundung As Integer = 0
    ''' <summary>
    ''' Integer starting at 0 and part of IVormaske, with no check on the allowed values.
    ''' </summary>
    Public Property Rundung As Integer Implements IVormaske.Rundung
        Get
            Return _Rundung
        End Get
        Set
            If Value = _Rundung Then Return

            _Rundung = Value
            OnPropertyChanged(RundungPropertyName)
        End Set
    End Property

    Public Const SachbearbeiterPropertyName As String = "Sachbearbeiter"
    ''' <summary>
    ''' 50 characters and part of IVormaske.
    ''' </summary>
    Public Const SachbearbeiterMaxLen As Integer = 50
    Private _Sachbearbeiter As String = ""
    Public Property Sachbearbeiter As String Implements IVormaske.Sachbearbeiter
        Get
            Return _Sachbearbeiter
        End Get
        Set
            Value = Left(If(Value, ""), SachbearbeiterMaxLen)
            If String.Equals(Value, _Sachbearbeiter) Then Return

            _Sachbearbeiter = Value
            OnPropertyChanged(SachbearbeiterPropertyName)
        End Set
    End Property

    Public Const SAPAngebotsNrPropertyName As String = "SAPAngebotsNr"
    ''' <summary>
    ''' 15 characters. A longer number keeps only its first 15.
    ''' </summary>
    Public Const SAPAngebotsNrMaxLen As Integer = 15
    Private _SAPAngebotsNr As String = ""
    Public Property SAPAngebotsNr As String
        Get
            Return _SAPAngebotsNr
        End Get
        Set
            Value = Left(If(Value, ""), SAPAngebotsNrMaxLen)
            If String.Equals(Value, _SAPAngebotsNr) Then Return

            _SAPAngebotsNr = Value
            OnPropertyChanged(SAPAngebotsNrPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' SchlußtextAngebot and the two Schlußtext texts after it are free text with no length cut and
    ''' are not part of IVormaske.
    ''' </summary>
    Public Const SchlußtextAngebotPropertyName As String = "SchlußtextAngebot"
    Private _SchlußtextAngebot As String = ""
    Public Property SchlußtextAngebot As String
        Get
            Return _SchlußtextAngebot
        End Get
        Set
            Value = If(Value, "")
            If String.Equals(Value, _SchlußtextAngebot) Then Return

            _SchlußtextAngebot = Value
            OnPropertyChanged(SchlußtextAngebotPropertyName)
        End Set
    End Property

    Public Const SchlußtextAuftragsbestPropertyName As String = "SchlußtextAuftragsbest"
    Private _SchlußtextAuftragsbest As String = ""
    Public Property SchlußtextAuftragsbest As String
        Get
            Return _SchlußtextAuftragsbest
        End Get
        Set
            Value = If(Value, "")
            If String.Equals(Value, _SchlußtextAuftragsbest) Then Return

            _SchlußtextAuftragsbest = Value
            OnPropertyChanged(SchlußtextAuftragsbestPropertyName)
        End Set
    End Property

    Public Const SchlußtextRechnungPropertyName As String = "SchlußtextRechnung"
    Private _SchlußtextRechnung As String = ""
    Public Property SchlußtextRechnung As String
        Get
            Return _SchlußtextRechnung
        End Get
        Set
            Value = If(Value, "")
            If String.Equals(Value, _SchlußtextRechnung) Then Return

            _SchlußtextRechnung = Value
            OnPropertyChanged(SchlußtextRechnungPropertyName)
        End Set
    End Property

    Public Const StatusPropertyName As String = "Status"
    ''' <summary>
    ''' Status holds text, not an enumeration, and is capped at 50 characters.
    ''' </summary>
    Public Const StatusMaxLen As Integer = 50
    Private _Status As String = ""
    Public Property Status As String Implements IVormaske.Status
        Get
            Return _Status
        End Get
        Set
            Value = Left(If(Value, ""), StatusMaxLen)
            If String.Equals(Value, _Status) Then Return

            _Status = Value
            OnPropertyChanged(StatusPropertyName)
        End Set
    End Property

    Public Const StreckenpreisPropertyName As String = "Streckenpreis"
    Private _Streckenpreis As Boolean = False
    ''' <summary>
    ''' Boolean starting at False.
    ''' </summary>
    Public Property Streckenpreis As Boolean
        Get
            Return _Streckenpreis
        End Get
        Set
            If Value = _Streckenpreis Then Return

            _Streckenpreis = Value
            OnPropertyChanged(StreckenpreisPropertyName)
        End Set
    End Property

    Public Const SynchronisierungPropertyName As String = "Synchronisierung"
    Private _Synchronisierung As Boolean = False
    ''' <summary>
    ''' Part of IVormaske, unlike nothing else in the pair: IstSynchronisiert is part of it too, and
    ''' the two are stored separately.
    ''' </summary>
    Public Property Synchronisierung As Boolean Implements IVormaske.Synchronisierung
        Get
            Return _Synchronisierung
        End Get
        Set
            If Value = _Synchronisierung Then Return

            _Synchronisierung = Value
            OnPropertyChanged(SynchronisierungPropertyName)
        End Set
    End Property

    Public Const Technischer_LeiterPropertyName As String = "Technischer_Leiter"
    ''' <summary>
    ''' 100 characters and part of IVormaske.
    ''' </summary>
    Public Const Technischer_LeiterMaxLen As Integer = 100
    Private _Technischer_Leiter As String = ""
    Public Property Technischer_Leiter As String Implements IVormaske.Technischer_Leiter
        Get
            Return _Technischer_Leiter
        End Get
        Set
            Value = Left(If(Value, ""), Technischer_LeiterMaxLen)
            If String.Equals(Value, _Technischer_Leiter) Then Return

            _Technischer_Leiter = Value
            OnPropertyChanged(Technischer_LeiterPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' TitelErhöhen and TitelStart are independent 50-character texts that implement IVormaske.
    ''' </summary>
    Public Const TitelErhöhenPropertyName As String = "TitelErhöhen"
    Public Const TitelErhöhenMaxLen As Integer = 50
    Private _TitelErhöhen As String = ""
    Public Property TitelErhöhen As String Implements IVormaske.TitelErhöhen
        Get
            Return _TitelErhöhen
        End Get
        Set
            Value = Left(If(Value, ""), TitelErhöhenMaxLen)
            If String.Equals(Value, _TitelErhöhen) Then Return

            _TitelErhöhen = Value
            OnPropertyChanged(TitelErhöhenPropertyName)
        End Set
    End Property

    Public Const TitelStartPropertyName As String = "TitelStart"
    Public Const TitelStartMaxLen As Integer = 50
    Private _TitelStart As String = ""
    Public Property TitelStart As String Implements IVormaske.TitelStart
        Get
            Return _TitelStart
        End Get
        Set
            Value = Left(If(Value, ""), TitelStartMaxLen)
            If String.Equals(Value, _TitelStart) Then Return

            _TitelStart = Value
            OnPropertyChanged(TitelStartPropertyName)
        End Set
    End Property

    Public Const VarPrjSpezPropertyName As String = "VarPrjSpez"
    Private _VarPrjSpez As Boolean = False
    ''' <summary>
    ''' Boolean starting at False and not part of IVormaske.
    ''' </summary>
    Public Property VarPrjSpez As Boolean
        Get
            Return _VarPrjSpez
        End Get
        Set
            If Value = _VarPrjSpez Then Return

            _VarPrjSpez = Value
            OnPropertyChanged(VarPrjSpezPropertyName)
        End Set
    End Property

    Public Const VerfügungsbetragPropertyName As String = "Verfügungsbetrag"
    Private _Verfügungsbetrag As Double = 0.0R
    ''' <summary>
    ''' Double starting at 0.0 and compared exactly.
    ''' </summary>
    Public Property Verfügungsbetrag As Double
        Get
            Return _Verfügungsbetrag
        End Get
        Set
            If Value = _Verfügungsbetrag Then Return

            _Verfügungsbetrag = Value
            OnPropertyChanged(VerfügungsbetragPropertyName)
        End Set
    End Property

    Public Const VolumenPropertyName As String = "Volumen"
    Private _Volumen As Double = 0.0R
    ''' <summary>
    ''' Part of IVormaske. Double starting at 0.0.
    ''' </summary>
    Public Property Volumen As Double Implements IVormaske.Volumen
        Get
            Return _Volumen
        End Get
        Set
            If Value = _Volumen Then Return

            _Volumen = Value
            OnPropertyChanged(VolumenPropertyName)
        End Set
    End Property

    Public Const WartungAuftrNrPropertyName As String = "WartungAuftrNr"
    ''' <summary>
    ''' 8 characters, and not part of IVormaske.
    ''' </summary>
    Public Const WartungAuftrNrMaxLen As Integer = 8
    Private _WartungAuftrNr As String = ""
    Public Property WartungAuftrNr As String
        Get
            Return _WartungAuftrNr
        End Get
        Set
            Value = Left(If(Value, ""), WartungAuftrNrMaxLen)
            If String.Equals(Value, _WartungAuftrNr) Then Return

            _WartungAuftrNr = Value
            OnPropertyChanged(WartungAuftrNrPropertyName)
        End Set
    End Property

    Public Const WartungFolgeDatumPropertyName As String = "WartungFolgeDatum"
    Private _WartungFolgeDatum As Nullable(Of Date) = Nothing
    ''' <summary>
    ''' Stored as given. Nothing here derives it from WartungsIntervall or from any other field.
    ''' </summary>
    Public Property WartungFolgeDatum As Nullable(Of Date)
        Get
            Return _WartungFolgeDatum
        End Get
        Set
            If Value = _WartungFolgeDatum Then Return

            _WartungFolgeDatum = Value
            OnPropertyChanged(WartungFolgeDatumPropertyName)
        End Set
    End Property

    Public Const WartungPrjNrPropertyName As String = "WartungPrjNr"
    ''' <summary>
    ''' 8 characters, and independent of PrjRepNr and PrjNr2.
    ''' </summary>
    Public Const WartungPrjNrMaxLen As Integer = 8
    Private _WartungPrjNr As String = ""
    Public Property WartungPrjNr As String
        Get
            Return _WartungPrjNr
        End Get
        Set
            Value = Left(If(Value, ""), WartungPrjNrMaxLen)
            If String.Equals(Value, _WartungPrjNr) Then Return

            _WartungPrjNr = Value
            OnPropertyChanged(WartungPrjNrPropertyName)
        End Set
    End Property

    Public Const WartungsErinnerungTageVorPropertyName As String = "WartungsErinnerungTageVor"
    ''' <summary>
    ''' Integer starting at 0. Negative values are accepted, because no setter checks the range.
    ''' </summary>
    Private _WartungsErinnerungTageVor As Integer = 0
    Public Property WartungsErinnerungTageVor As Integer
        Get
            Return _WartungsErinnerungTageVor
        End Get
        Set
            If Value = _WartungsErinnerungTageVor Then Return

            _WartungsErinnerungTageVor = Value
            OnPropertyChanged(WartungsErinnerungTageVorPropertyName)
        End Set
    End Property

    Public Const WartungsIntervallPropertyName As String = "WartungsIntervall"
    ''' <summary>
    ''' Integer starting at 0. No date is recalculated when it changes.
    ''' </summary>
    Private _WartungsIntervall As Integer = 0
    Public Property WartungsIntervall As Integer
        Get
            Return _WartungsIntervall
        End Get
        Set
            If Value = _WartungsIntervall Then Return

            _WartungsIntervall = Value
            OnPropertyChanged(WartungsIntervallPropertyName)
        End Set
    End Property

    Public Const WartungsProjektPropertyName As String = "WartungsProjekt"
    Private _WartungsProjekt As Boolean = False
    ''' <summary>
    ''' Boolean starting at False. Setting it does not fill or clear the other Wartung fields.
    ''' </summary>
    Public Property WartungsProjekt As Boolean
        Get
            Return _WartungsProjekt
        End Get
        Set
            If Value = _WartungsProjekt Then Return

            _WartungsProjekt = Value
            OnPropertyChanged(WartungsProjektPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Werbezeilen1 and Werbezeilen2 are separate Booleans that implement IVormaske. Each notifies
    ''' only its own name.
    ''' </summary>
    Public Const Werbezeilen1PropertyName As String = "Werbezeilen1"
    Private _Werbezeilen1 As Boolean = False
    Public Property Werbezeilen1 As Boolean Implements IVormaske.Werbezeilen1
        Get
            Return _Werbezeilen1
        End Get
        Set
            If Value = _Werbezeilen1 Then Return

            _Werbezeilen1 = Value
            OnPropertyChanged(Werbezeilen1PropertyName)
        End Set
    End Property

    Public Const Werbezeilen2PropertyName As String = "Werbezeilen2"
    Private _Werbezeilen2 As Boolean = False
    Public Property Werbezeilen2 As Boolean Implements IVormaske.Werbezeilen2
        Get
            Return _Werbezeilen2
        End Get
        Set
            If Value = _Werbezeilen2 Then Return

            _Werbezeilen2 = Value
            OnPropertyChanged(Werbezeilen2PropertyName)
        End Set
    End Property

    Public Const WetterabhängigPropertyName As String = "Wetterabhängig"
    ''' <summary>
    ''' Held as an Integer, not a Boolean, and part of IVormaske.
    ''' </summary>
    Private _Wetterabhängig As Integer = 0
    Public Property Wetterabhängig As Integer Implements IVormaske.Wetterabhängig
        Get
            Return _Wetterabhängig
        End Get
        Set
            If Value = _Wetterabhängig Then Return

            _Wetterabhängig = Value
            OnPropertyChanged(WetterabhängigPropertyName)
        End Set
    End Property

    Public Const WiedervorlagePropertyName As String = "Wiedervorlage"
    Private _Wiedervorlage As Nullable(Of Date) = Nothing
    ''' <summary>
    ''' Part of IVormaske. It follows the shared nullable-date rules.
    ''' </summary>
    Public Property Wiedervorlage As Nullable(Of Date) Implements IVormaske.Wiedervorlage
        Get
            Return _Wiedervorlage
        End Get
        Set
            If Value = _Wiedervorlage Then Return

            _Wiedervorlage = Value
            OnPropertyChanged(WiedervorlagePropertyName)
        End Set
    End Property

    Public Const ZBedFristPropertyName As String = "ZBedFrist"
    Private _ZBedFrist As Integer = 0
    ''' <summary>
    ''' Integer starting at 0 and part of IVormaske.
    ''' </summary>
    Public Property ZBedFrist As Integer Implements IVormaske.ZBedFrist
        Get
            Return _ZBedFrist
        End Get
        Set
            If Value = _ZBedFrist Then Return

            _ZBedFrist = Value
            OnPropertyChanged(ZBedFristPropertyName)
        End Set
    End Property

    Public Const ZBedSkontoPropertyName As String = "ZBedSkonto"
    Private _ZBedSkonto As Double = 0.0R
    ''' <summary>
    ''' Double compared exactly. Assigning -0.0 over 0.0 raises nothing.
    ''' </summary>
    Public Property ZBedSkonto As Double Implements IVormaske.ZBedSkonto
        Get
            Return _ZBedSkonto
        End Get
        Set
            If Value = _ZBedSkonto Then Return

            _ZBedSkonto = Value
            OnPropertyChanged(ZBedSkontoPropertyName)
        End Set
    End Property

    Public Const ZBedSkontoZeitPropertyName As String = "ZBedSkontoZeit"
    Private _ZBedSkontoZeit As Integer = 0
    ''' <summary>
    ''' Integer starting at 0. No check relates it to ZBedFrist.
    ''' </summary>
    Public Property ZBedSkontoZeit As Integer Implements IVormaske.ZBedSkontoZeit
        Get
            Return _ZBedSkontoZeit
        End Get
        Set
            If Value = _ZBedSkontoZeit Then Return

            _ZBedSkontoZeit = Value
            OnPropertyChanged(ZBedSkontoZeitPropertyName)
        End Set
    End Property

    Public Const ZBedTextPropertyName As String = "ZBedText"
    ''' <summary>
    ''' 255 characters and part of IVormaske.
    ''' </summary>
    Public Const ZBedTextMaxLen As Integer = 255
    Private _ZBedText As String = ""
    Public Property ZBedText As String Implements IVormaske.ZBedText
        Get
            Return _ZBedText
        End Get
        Set
            Value = Left(If(Value, ""), ZBedTextMaxLen)
            If String.Equals(Value, _ZBedText) Then Return

            _ZBedText = Value
            OnPropertyChanged(ZBedTextPropertyName)
        End Set
    End Property

    Public Const ZeitPropertyName As String = "Zeit"
    Private _Zeit As String = ""
    ''' <summary>
    ''' Zeit holds free text, not a date or number, with no length cut.
    ''' </summary>
    Public Property Zeit As String Implements IVormaske.Zeit
        Get
            Return _Zeit
        End Get
        Set
            Value = If(Value, "")
            If String.Equals(Value, _Zeit) Then Return

            _Zeit = Value
            OnPropertyChanged(ZeitPropertyName)
        End Set
    End Property

    Public Const ZeitZuschlagPropertyName As String = "ZeitZuschlag"
    Private _ZeitZuschlag As Double = 0.0R
    ''' <summary>
    ''' Double starting at 0.0 and not part of IVormaske.
    ''' </summary>
    Public Property ZeitZuschlag As Double
        Get
            Return _ZeitZuschlag
        End Get
        Set
            If Value = _ZeitZuschlag Then Return

            _ZeitZuschlag = Value
            OnPropertyChanged(ZeitZuschlagPropertyName)
        End Set
    End Property

    Public Const ZuschlagsfristPropertyName As String = "Zuschlagsfrist"
    Private _Zuschlagsfrist As Nullable(Of Date) = Nothing
    ''' <summary>
    ''' Part of IVormaske. Stored with its time part, like the other dates.
    ''' </summary>
    Public Property Zuschlagsfrist As Nullable(Of Date) Implements IVormaske.Zuschlagsfrist
        Get
            Return _Zuschlagsfrist
        End Get
        Set
            If Value = _Zuschlagsfrist Then Return

            _Zuschlagsfrist = Value
            OnPropertyChanged(ZuschlagsfristPropertyName)
        End Set
    End Property

End Class
End Namespace
