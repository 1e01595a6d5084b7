' Holds one project position as a record that reports its own changes. Each field sits in a
' private backing variable behind a property whose setter stores a value and calls the inherited
' OnPropertyChanged with the matching name constant, and only when the value really differs.
' String setters other than Text and IstMengenText turn Nothing into "", and all of those except
' Bemerkung also cut the value to a fixed length. PosArt holds a single letter whose character
' code maps onto EnumPositionArt, and PosArtEnum is computed from it on every read, so a PosArt
' change announces both names. ArtikelZuweisen, LeistungZuweisen and TitelZuweisen fill a position
' from another entity through these same setters, so truncation and notices apply to copied values
' too.
Option Strict On
Option Explicit On

Imports Common.Classes

Namespace Entities
    ''' <summary>
    ''' Every property below follows one pattern: a public name constant, a private backing field
    ''' with its starting value, and a setter that compares, stores and then calls OnPropertyChanged
    ''' from PropertyChangedBase. In each setter the field is written before the notice goes out, so
    ''' a handler that reads the property during the notice already sees the new value.
    ''' </summary>
    Public Class ProjektPosition

        Inherits PropertyChangedBase

        ''' <summary>
        ''' This constant is the string the Arbeitsminuten setter passes to OnPropertyChanged, so
        ''' code that matches on property names can use it instead of a literal. LeistungZuweisen
        ''' fills Arbeitsminuten from the Leistung's Fremdminuten rather than from its Lohnminuten.
        ''' </summary>
        Public Const ArbeitsminutenPropertyName As String = "Arbeitsminuten"
        Private _Arbeitsminuten As Double = 0.0
        Public Property Arbeitsminuten As Double
            Get
                Return Me._Arbeitsminuten
            End Get
            Set(value As Double)
                ' Doubles are compared exactly with "=". Assigning 0.1 + 0.2 (stored as
                ' 0.30000000000000004) over 0.3 therefore counts as a change and notifies. NaN
                ' never equals itself, so assigning NaN again stores it and notifies every time.
                If value = Me._Arbeitsminuten Then
                    Return
                End If

                Me._Arbeitsminuten = value
                Me.OnPropertyChanged(ProjektPosition.ArbeitsminutenPropertyName)
            End Set
        End Property

        Public Const BauphasePropertyName As String = "Bauphase"
        ''' <summary>
        ''' Bauphase starts at 0, so assigning 0 to a fresh instance stores nothing and raises no
        ''' notice. TitelZuweisen copies it from a Titel.
        ''' </summary>
        Private _Bauphase As Integer = 0
        Public Property Bauphase As Integer
            Get
                Return Me._Bauphase
            End Get
            Set(value As Integer)
                If value = Me._Bauphase Then
                    Return
                End If

                Me._Bauphase = value
                Me.OnPropertyChanged(ProjektPosition.BauphasePropertyName)
            End Set
        End Property

        ''' <summary>
        ''' This cap is read by name in the BauphaseBez setter, so changing the constant changes the
        ''' cut. A 120-character name keeps only its first 100 characters, and only that shortened
        ''' text is compared and stored.
        ''' </summary>
        Public Const BauphaseBezMaxLen As Integer = 100
        Public Const BauphaseBezPropertyName As String = "BauphaseBez"
        Private _BauphaseBez As String = ""
        Public Property BauphaseBez As String
            Get
                Return Me._BauphaseBez
            End Get
            Set(value As String)
                ' If turns Nothing into "", so the stored value is never Nothing. Left returns the
                ' whole string when it is shorter than the cap, so "Rohbau" passes through
                ' unchanged.
                Dim newValue As String = Left(If(value, ""), ProjektPosition.BauphaseBezMaxLen)
                ' String.Equals compares ordinally and case-sensitively, so changing "rohbau" to
                ' "Rohbau" counts as a change and notifies.
                If String.Equals(newValue, Me._BauphaseBez) Then
                    Return
                End If

                Me._BauphaseBez = newValue
                Me.OnPropertyChanged(ProjektPosition.BauphaseBezPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Bemerkung only maps Nothing to "" and applies no length cap, so text of any length is
        ''' stored. There is no BemerkungMaxLen constant for callers to check against.
        ''' </summary>
        Public Const BemerkungPropertyName As String = "Bemerkung"
        Private _Bemerkung As String = ""
        Public Property Bemerkung As String
            Get
                Return Me._Bemerkung
            End Get
            Set(value As String)
                Dim newValue As String = If(value, "")
                If String.Equals(newValue, Me._Bemerkung) Then
                    Return
                End If

                Me._Bemerkung = newValue
                Me.OnPropertyChanged(ProjektPosition.BemerkungPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' BereichBis and BereichVon are stored independently. Neither setter compares one with the
        ''' other, so BereichVon may hold a larger number than BereichBis.
        ''' </summary>
        Public Const BereichBisPropertyName As String = "BereichBis"
        Private _BereichBis As Integer = 0
        Public Property BereichBis As Integer
            Get
                Return Me._BereichBis
            End Get
            Set(value As Integer)
                ' Integer comparison is exact, so only a different whole number stores and
                ' notifies.
                If value = Me._BereichBis Then
                    Return
                End If

                Me._BereichBis = value
                Me.OnPropertyChanged(ProjektPosition.BereichBisPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Like BereichBis, it starts at 0, and it raises only its own notice; changing it
        ''' announces nothing for BereichBis.
        ''' </summary>
        Public Const BereichVonPropertyName As String = "BereichVon"
        Private _BereichVon As Integer = 0
        Public Property BereichVon As Integer
            Get
                Return Me._BereichVon
            End Get
            Set(value As Integer)
                If value = Me._BereichVon Then
                    Return
                End If

                Me._BereichVon = value
                Me.OnPropertyChanged(ProjektPosition.BereichVonPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Bezeichnung is capped at 80 characters. ArtikelZuweisen, LeistungZuweisen and
        ''' TitelZuweisen all pass their short texts through this setter, so a longer source text
        ''' arrives truncated.
        ''' </summary>
        Public Const BezeichnungMaxLen As Integer = 80
        Public Const BezeichnungPropertyName As String = "Bezeichnung"
        Private _Bezeichnung As String = ""
        Public Property Bezeichnung As String
            Get
                Return Me._Bezeichnung
            End Get
            Set(value As String)
                ' With a 90-character input, Left keeps the first 80 characters. If those 80 equal
                ' the current value, the setter returns without a notice even though the caller
                ' passed a different string.
                Dim newValue As String = Left(If(value, ""), ProjektPosition.BezeichnungMaxLen)
                If String.Equals(newValue, Me._Bezeichnung) Then
                    Return
                End If

                Me._Bezeichnung = newValue
                Me.OnPropertyChanged(ProjektPosition.BezeichnungPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' A Boolean has only two states, so a notice is raised only when the flag actually flips.
        ''' </summary>
        Public Const BildDruckPropertyName As String = "BildDruck"
        Private _BildDruck As Boolean = False
        Public Property BildDruck As Boolean
            Get
                Return Me._BildDruck
            End Get
            Set(value As Boolean)
                If value = Me._BildDruck Then
                    Return
                End If

                Me._BildDruck = value
                Me.OnPropertyChanged(ProjektPosition.BildDruckPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' The BildPfad setter writes its cap as the literal 255 instead of reading this constant.
        ''' The two agree, and a change to the cap has to be made in both places.
        ''' </summary>
        Public Const BildPfadMaxLen As Integer = 255
        Public Const BildPfadPropertyName As String = "BildPfad"
        Private _BildPfad As String = ""
        Public Property BildPfad As String
            Get
                Return Me._BildPfad
            End Get
            Set(value As String)
                ' A path longer than 255 characters is cut after its 255th character, so the
                ' stored path can end in the middle of a name. Only the cut text is compared and
                ' stored.
                Dim newValue As String = Left(If(value, ""), 255)
                If String.Equals(newValue, Me._BildPfad) Then
                    Return
                End If

                Me._BildPfad = newValue
                Me.OnPropertyChanged(ProjektPosition.BildPfadPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Same 255 cap as BildPfad, also written as a literal in its setter. The two image paths
        ''' are stored and announced separately.
        ''' </summary>
        Public Const BildPfadAufmaßBerMaxLen As Integer = 255
        Public Const BildPfadAufmaßBerPropertyName As String = "BildPfadAufmaßBer"
        Private _BildPfadAufmaßBer As String = ""
        Public Property BildPfadAufmaßBer As String
            Get
                Return Me._BildPfadAufmaßBer
            End Get
            Set(value As String)
                Dim newValue As String = Left(If(value, ""), 255)
                If String.Equals(newValue, Me._BildPfadAufmaßBer) Then
                    Return
                End If

                Me._BildPfadAufmaßBer = newValue
                Me.OnPropertyChanged(ProjektPosition.BildPfadAufmaßBerPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Collapse starts False. Setting True twice in a row stores once and notifies once.
        ''' </summary>
        Public Const CollapsePropertyName As String = "Collapse"
        Private _Collapse As Boolean = False
        Public Property Collapse As Boolean
            Get
                Return Me._Collapse
            End Get
            Set(value As Boolean)
                If value = Me._Collapse Then
                    Return
                End If

                Me._Collapse = value
                Me.OnPropertyChanged(ProjektPosition.CollapsePropertyName)
            End Set
        End Property

        Public Const DatumBisPropertyName As String = "DatumBis"
        ''' <summary>
        ''' The field starts as Nothing, so a fresh instance has no DatumBis. No setter checks
        ''' DatumBis against DatumVon.
        ''' </summary>
        Private _DatumBis As Date? = Nothing
        Public Property DatumBis As Date?
            Get
                Return Me._DatumBis
            End Get
            Set(value As Date?)
                ' With a nullable Date, "=" yields Nothing when either side is Nothing, so the
                ' comparison uses Nullable.Equals. A change to or from Nothing is stored and
                ' announced, while assigning Nothing over Nothing raises no notice.
                If System.Nullable.Equals(value, Me._DatumBis) Then
                    Return
                End If

                Me._DatumBis = value
                Me.OnPropertyChanged(ProjektPosition.DatumBisPropertyName)
            End Set
        End Property

        Public Const DatumVonPropertyName As String = "DatumVon"
        ''' <summary>
        ''' Like DatumBis, it starts as Nothing and is not checked against the other date, so either
        ''' date may lie after the other.
        ''' </summary>
        Private _DatumVon As Date? = Nothing
        Public Property DatumVon As Date?
            Get
                Return Me._DatumVon
            End Get
            Set(value As Date?)
                ' Same comparison rule as DatumBis: Nothing over Nothing raises no notice, while a
                ' change to or from Nothing is stored and announced.
                If System.Nullable.Equals(value, Me._DatumVon) Then
                    Return
                End If

                Me._DatumVon = value
                Me.OnPropertyChanged(ProjektPosition.DatumVonPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' LeistungZuweisen copies EHPreisKalkuliert here. No member of this class computes EHPreis
        ''' from quantities or rates, so it holds whatever was last assigned.
        ''' </summary>
        Public Const EHPreisPropertyName As String = "EHPreis"
        Private _EHPreis As Double = 0.0
        Public Property EHPreis As Double
            Get
                Return Me._EHPreis
            End Get
            Set(value As Double)
                ' Because -0.0 = 0.0 is True for Doubles, assigning -0.0 over 0.0 is treated as no
                ' change, and the sign is not stored.
                If value = Me._EHPreis Then
                    Return
                End If

                Me._EHPreis = value
                Me.OnPropertyChanged(ProjektPosition.EHPreisPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' No range is enforced here. Values such as -5.0 or 150.0 are stored and announced like
        ''' any other.
        ''' </summary>
        Public Const FertigstellungsgradPropertyName As String = "Fertigstellungsgrad"
        Private _Fertigstellungsgrad As Double = 0.0
        Public Property Fertigstellungsgrad As Double
            Get
                Return Me._Fertigstellungsgrad
            End Get
            Set(value As Double)
                If value = Me._Fertigstellungsgrad Then
                    Return
                End If

                Me._Fertigstellungsgrad = value
                Me.OnPropertyChanged(ProjektPosition.FertigstellungsgradPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Both ArtikelZuweisen and LeistungZuweisen assign Festpreis, so whichever of them ran
        ''' last decides the stored value.
        ''' </summary>
        Public Const FestpreisPropertyName As String = "Festpreis"
        Private _Festpreis As Double = 0.0
        Public Property Festpreis As Double
            Get
                Return Me._Festpreis
            End Get
            Set(value As Double)
                If value = Me._Festpreis Then
                    Return
                End If

                Me._Festpreis = value
                Me.OnPropertyChanged(ProjektPosition.FestpreisPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' The Fremd, Lohn and Material rates are plain Doubles with no range or unit checks.
        ''' LeistungZuweisen fills them from the FremdKalk, LohnKalk and MatKalk objects of a
        ''' Leistung.
        ''' </summary>
        Public Const FremdGemeinkostenSatzPropertyName As String = "FremdGemeinkostenSatz"
        Private _FremdGemeinkostenSatz As Double = 0.0
        Public Property FremdGemeinkostenSatz As Double
            Get
                Return Me._FremdGemeinkostenSatz
            End Get
            Set(value As Double)
                If value = Me._FremdGemeinkostenSatz Then
                    Return
                End If

                Me._FremdGemeinkostenSatz = value
                Me.OnPropertyChanged(ProjektPosition.FremdGemeinkostenSatzPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' LeistungZuweisen sets FremdGewinnSatz right after FremdGemeinkostenSatz, so a handler
        ''' receives two separate notices, one per rate, not one for the pair.
        ''' </summary>
        Public Const FremdGewinnSatzPropertyName As String = "FremdGewinnSatz"
        Private _FremdGewinnSatz As Double = 0.0
        Public Property FremdGewinnSatz As Double
            Get
                Return Me._FremdGewinnSatz
            End Get
            Set(value As Double)
                If value = Me._FremdGewinnSatz Then
                    Return
                End If

                Me._FremdGewinnSatz = value
                Me.OnPropertyChanged(ProjektPosition.FremdGewinnSatzPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Holds the Nummer of the Leistung's FremdKalk when filled by LeistungZuweisen. The setter
        ''' does not check that the number refers to anything.
        ''' </summary>
        Public Const FremdgruppePropertyName As String = "Fremdgruppe"
        Private _Fremdgruppe As Integer = 0
        Public Property Fremdgruppe As Integer
            Get
                Return Me._Fremdgruppe
            End Get
            Set(value As Integer)
                If value = Me._Fremdgruppe Then
                    Return
                End If

                Me._Fremdgruppe = value
                Me.OnPropertyChanged(ProjektPosition.FremdgruppePropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Copied from the Leistung's Fremdkosten. No member here combines it with
        ''' FremdGemeinkostenSatz or FremdGewinnSatz into a price.
        ''' </summary>
        Public Const FremdKostenPropertyName As String = "FremdKosten"
        Private _FremdKosten As Double = 0.0
        Public Property FremdKosten As Double
            Get
                Return Me._FremdKosten
            End Get
            Set(value As Double)
                If value = Me._FremdKosten Then
                    Return
                End If

                Me._FremdKosten = value
                Me.OnPropertyChanged(ProjektPosition.FremdKostenPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Stored as a plain Integer. No enum in this class is tied to it, and the setter accepts
        ''' any value.
        ''' </summary>
        Public Const GewinnVerrechnungstypPropertyName As String = "GewinnVerrechnungstyp"
        Private _GewinnVerrechnungstyp As Integer = 0
        Public Property GewinnVerrechnungstyp As Integer
            Get
                Return Me._GewinnVerrechnungstyp
            End Get
            Set(value As Integer)
                If value = Me._GewinnVerrechnungstyp Then
                    Return
                End If

                Me._GewinnVerrechnungstyp = value
                Me.OnPropertyChanged(ProjektPosition.GewinnVerrechnungstypPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Any Integer is accepted, and a notice follows only when the number differs from the
        ''' stored one.
        ''' </summary>
        Public Const HauptpositionsArtPropertyName As String = "HauptpositionsArt"
        Private _HauptpositionsArt As Integer = 0
        Public Property HauptpositionsArt As Integer
            Get
                Return Me._HauptpositionsArt
            End Get
            Set(value As Integer)
                If value = Me._HauptpositionsArt Then
                    Return
                End If

                Me._HauptpositionsArt = value
                Me.OnPropertyChanged(ProjektPosition.HauptpositionsArtPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Herkunft is an Integer, not EnumPositionHerkunft. Storing HERKUNFT_GAEB stores 1, and
        ''' the setter does not check whether a number names any member of that enum.
        ''' </summary>
        Public Const HerkunftPropertyName As String = "Herkunft"
        Private _Herkunft As Integer = 0
        Public Property Herkunft As Integer
            Get
                Return Me._Herkunft
            End Get
            Set(value As Integer)
                If value = Me._Herkunft Then
                    Return
                End If

                Me._Herkunft = value
                Me.OnPropertyChanged(ProjektPosition.HerkunftPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Starts at 0. Negative numbers are stored as given, since the setter does no range check.
        ''' </summary>
        Public Const IntervallPropertyName As String = "Intervall"
        Private _Intervall As Integer = 0
        Public Property Intervall As Integer
            Get
                Return Me._Intervall
            End Get
            Set(value As Integer)
                If value = Me._Intervall Then
                    Return
                End If

                Me._Intervall = value
                Me.OnPropertyChanged(ProjektPosition.IntervallPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' IstMenge and IstMengenText are independent. Setting one neither updates nor announces
        ''' the other.
        ''' </summary>
        Public Const IstMengePropertyName As String = "IstMenge"
        Private _IstMenge As Double = 0.0
        Public Property IstMenge As Double
            Get
                Return Me._IstMenge
            End Get
            Set(value As Double)
                If value = Me._IstMenge Then
                    Return
                End If

                Me._IstMenge = value
                Me.OnPropertyChanged(ProjektPosition.IstMengePropertyName)
            End Set
        End Property

        Public Const IstMengenTextPropertyName As String = "IstMengenText"
        Private _IstMengenText As String = ""
        Public Property IstMengenText As String
            Get
                Return Me._IstMengenText
            End Get
            Set(value As String)
                ' Unlike most string setters, this one uses VB's "=" without If or Left. "="
                ' treats Nothing and "" as equal, so Nothing over "" is ignored. Nothing over a
                ' non-empty text is stored, however, and the getter can then return Nothing. No
                ' length cap applies, and letter case is compared according to the project's
                ' Option Compare setting.
                If (value = Me._IstMengenText) Then
                    Return
                End If

                Me._IstMengenText = value
                Me.OnPropertyChanged(ProjektPosition.IstMengenTextPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' LfdNr is a plain Integer. The setter neither renumbers other positions nor checks for
        ''' duplicates, so two positions may hold the same number.
        ''' </summary>
        Public Const LfdNrPropertyName As String = "LfdNr"
        Private _LfdNr As Integer = 0
        Public Property LfdNr As Integer
            Get
                Return Me._LfdNr
            End Get
            Set(value As Integer)
                If value = Me._LfdNr Then
                    Return
                End If

                Me._LfdNr = value
                Me.OnPropertyChanged(ProjektPosition.LfdNrPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' The cap of 7 is repeated as a literal in the setter. An eight-character number such as
        ''' "12345678" is stored as "1234567".
        ''' </summary>
        Public Const LieferantenNrMaxLen As Integer = 7
        Public Const LieferantenNrPropertyName As String = "LieferantenNr"
        Private _LieferantenNr As String = ""
        Public Property LieferantenNr As String
            Get
                Return Me._LieferantenNr
            End Get
            Set(value As String)
                Dim newValue As String = Left(If(value, ""), 7)
                If String.Equals(newValue, Me._LieferantenNr) Then
                    Return
                End If

                Me._LieferantenNr = newValue
                Me.OnPropertyChanged(ProjektPosition.LieferantenNrPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' LeistungZuweisen copies this from the Leistung's LohnKalk.BezLohn.
        ''' </summary>
        Public Const LohnBezahltPropertyName As String = "LohnBezahlt"
        Private _LohnBezahlt As Double = 0.0
        Public Property LohnBezahlt As Double
            Get
                Return Me._LohnBezahlt
            End Get
            Set(value As Double)
                If value = Me._LohnBezahlt Then
                    Return
                End If

                Me._LohnBezahlt = value
                Me.OnPropertyChanged(ProjektPosition.LohnBezahltPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' LeistungZuweisen fills this from LohnKalk.Gemeinkosten. The value is stored as given,
        ''' with no scaling between percent and fraction.
        ''' </summary>
        Public Const LohnGemeinkostenSatzPropertyName As String = "LohnGemeinkostenSatz"
        Private _LohnGemeinkostenSatz As Double = 0.0
        Public Property LohnGemeinkostenSatz As Double
            Get
                Return Me._LohnGemeinkostenSatz
            End Get
            Set(value As Double)
                If value = Me._LohnGemeinkostenSatz Then
                    Return
                End If

                Me._LohnGemeinkostenSatz = value
                Me.OnPropertyChanged(ProjektPosition.LohnGemeinkostenSatzPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' LeistungZuweisen fills this from LohnKalk.Gewinn, right after the Gemeinkosten rate,
        ''' each with its own notice.
        ''' </summary>
        Public Const LohnGewinnSatzPropertyName As String = "LohnGewinnSatz"
        Private _LohnGewinnSatz As Double = 0.0
        Public Property LohnGewinnSatz As Double
            Get
                Return Me._LohnGewinnSatz
            End Get
            Set(value As Double)
                If value = Me._LohnGewinnSatz Then
                    Return
                End If

                Me._LohnGewinnSatz = value
                Me.OnPropertyChanged(ProjektPosition.LohnGewinnSatzPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Holds the Nummer of the Leistung's LohnKalk when filled by LeistungZuweisen.
        ''' </summary>
        Public Const LohngruppePropertyName As String = "Lohngruppe"
        Private _Lohngruppe As Integer = 0
        Public Property Lohngruppe As Integer
            Get
                Return Me._Lohngruppe
            End Get
            Set(value As Integer)
                If value = Me._Lohngruppe Then
                    Return
                End If

                Me._Lohngruppe = value
                Me.OnPropertyChanged(ProjektPosition.LohngruppePropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Lohnminuten and LohnminutenFertigung are separate values. LeistungZuweisen fills the
        ''' first from Lohnminuten and the second from FertigungMinuten, and neither setter adjusts
        ''' the other.
        ''' </summary>
        Public Const LohnminutenPropertyName As String = "Lohnminuten"
        Private _Lohnminuten As Double = 0.0
        Public Property Lohnminuten As Double
            Get
                Return Me._Lohnminuten
            End Get
            Set(value As Double)
                If value = Me._Lohnminuten Then
                    Return
                End If

                Me._Lohnminuten = value
                Me.OnPropertyChanged(ProjektPosition.LohnminutenPropertyName)
            End Set
        End Property

        Public Const LohnminutenFertigungPropertyName As String = "LohnminutenFertigung"
        Private _LohnminutenFertigung As Double = 0.0
        Public Property LohnminutenFertigung As Double
            Get
                Return Me._LohnminutenFertigung
            End Get
            Set(value As Double)
                If value = Me._LohnminutenFertigung Then
                    Return
                End If

                Me._LohnminutenFertigung = value
                Me.OnPropertyChanged(ProjektPosition.LohnminutenFertigungPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Lohnwert is never computed from Lohnminuten or the Lohn rates in this class.
        ''' LeistungZuweisen leaves it untouched, so it keeps whatever value it had before that
        ''' call.
        ''' </summary>
        Public Const LohnwertPropertyName As String = "Lohnwert"
        Private _Lohnwert As Double = 0.0
        Public Property Lohnwert As Double
            Get
                Return Me._Lohnwert
            End Get
            Set(value As Double)
                If value = Me._Lohnwert Then
                    Return
                End If

                Me._Lohnwert = value
                Me.OnPropertyChanged(ProjektPosition.LohnwertPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' LeistungZuweisen fills this from MatKalk.Gemeinkosten. It starts at 0.0, so assigning 0
        ''' to a fresh instance raises no notice.
        ''' </summary>
        Public Const MaterialGemeinkostenSatzPropertyName As String = "MaterialGemeinkostenSatz"
        Private _MaterialGemeinkostenSatz As Double = 0.0
        Public Property MaterialGemeinkostenSatz As Double
            Get
                Return Me._MaterialGemeinkostenSatz
            End Get
            Set(value As Double)
                If value = Me._MaterialGemeinkostenSatz Then
                    Return
                End If

                Me._MaterialGemeinkostenSatz = value
                Me.OnPropertyChanged(ProjektPosition.MaterialGemeinkostenSatzPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' LeistungZuweisen fills this from MatKalk.Gewinn. As with every Double here, the
        ''' comparison is exact, so a rounding difference in the last digit counts as a change.
        ''' </summary>
        Public Const MaterialGewinnSatzPropertyName As String = "MaterialGewinnSatz"
        Private _MaterialGewinnSatz As Double = 0.0
        Public Property MaterialGewinnSatz As Double
            Get
                Return Me._MaterialGewinnSatz
            End Get
            Set(value As Double)
                If value = Me._MaterialGewinnSatz Then
                    Return
                End If

                Me._MaterialGewinnSatz = value
                Me.OnPropertyChanged(ProjektPosition.MaterialGewinnSatzPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Holds the Nummer of the Leistung's MatKalk when filled by LeistungZuweisen.
        ''' </summary>
        Public Const MaterialgruppePropertyName As String = "Materialgruppe"
        Private _Materialgruppe As Integer = 0
        Public Property Materialgruppe As Integer
            Get
                Return Me._Materialgruppe
            End Get
            Set(value As Integer)
                If value = Me._Materialgruppe Then
                    Return
                End If

                Me._Materialgruppe = value
                Me.OnPropertyChanged(ProjektPosition.MaterialgruppePropertyName)
            End Set
        End Property

        ''' <summary>
        ''' LeistungZuweisen puts MatKosten into MaterialKosten and MatKostenVK into Materialwert.
        ''' The class never derives one from the other.
        ''' </summary>
        Public Const MaterialKostenPropertyName As String = "MaterialKosten"
        Private _MaterialKosten As Double = 0.0
        Public Property MaterialKosten As Double
            Get
                Return Me._MaterialKosten
            End Get
            Set(value As Double)
                If value = Me._MaterialKosten Then
                    Return
                End If

                Me._MaterialKosten = value
                Me.OnPropertyChanged(ProjektPosition.MaterialKostenPropertyName)
            End Set
        End Property

        Public Const MaterialwertPropertyName As String = "Materialwert"
        Private _Materialwert As Double = 0.0
        Public Property Materialwert As Double
            Get
                Return Me._Materialwert
            End Get
            Set(value As Double)
                If value = Me._Materialwert Then
                    Return
                End If

                Me._Materialwert = value
                Me.OnPropertyChanged(ProjektPosition.MaterialwertPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Capped at 10 characters through this constant. ArtikelZuweisen and LeistungZuweisen copy
        ''' a unit here, while TitelZuweisen does not, so a title line keeps whatever unit it held
        ''' before.
        ''' </summary>
        Public Const MengeneinheitMaxLen As Integer = 10
        Public Const MengeneinheitPropertyName As String = "Mengeneinheit"
        Private _Mengeneinheit As String = ""
        Public Property Mengeneinheit As String
            Get
                Return Me._Mengeneinheit
            End Get
            Set(value As String)
                Dim newValue As String = Left(If(value, ""), ProjektPosition.MengeneinheitMaxLen)
                If String.Equals(newValue, Me._Mengeneinheit) Then
                    Return
                End If

                Me._Mengeneinheit = newValue
                Me.OnPropertyChanged(ProjektPosition.MengeneinheitPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' A plain Integer. Nothing in this class ties it to the Nachtrag kind of PosArt.
        ''' </summary>
        Public Const NachtragstypPropertyName As String = "Nachtragstyp"
        Private _Nachtragstyp As Integer = 0
        Public Property Nachtragstyp As Integer
            Get
                Return Me._Nachtragstyp
            End Get
            Set(value As Integer)
                If value = Me._Nachtragstyp Then
                    Return
                End If

                Me._Nachtragstyp = value
                Me.OnPropertyChanged(ProjektPosition.NachtragstypPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' NettoMenge, SollMenge and IstMenge are stored separately. No setter recomputes one from
        ''' the others.
        ''' </summary>
        Public Const NettoMengePropertyName As String = "NettoMenge"
        Private _NettoMenge As Double = 0.0
        Public Property NettoMenge As Double
            Get
                Return Me._NettoMenge
            End Get
            Set(value As Double)
                If value = Me._NettoMenge Then
                    Return
                End If

                Me._NettoMenge = value
                Me.OnPropertyChanged(ProjektPosition.NettoMengePropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Each of the three fill methods writes Nr: ArtikelNr, LeistNr or the Titel's Nr. Values
        ''' longer than 50 characters are cut by the literal 50 in the setter, which matches
        ''' NrMaxLen.
        ''' </summary>
        Public Const NrMaxLen As Integer = 50
        Public Const NrPropertyName As String = "Nr"
        Private _Nr As String = ""
        Public Property Nr As String
            Get
                Return Me._Nr
            End Get
            Set(value As String)
                Dim newValue As String = Left(If(value, ""), 50)
                If String.Equals(newValue, Me._Nr) Then
                    Return
                End If

                Me._Nr = newValue
                Me.OnPropertyChanged(ProjektPosition.NrPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Capped at 50 by a literal in the setter. None of the fill methods writes NrStamm, so it
        ''' survives them unchanged.
        ''' </summary>
        Public Const NrStammMaxLen As Integer = 50
        Public Const NrStammPropertyName As String = "NrStamm"
        Private _NrStamm As String = ""
        Public Property NrStamm As String
            Get
                Return Me._NrStamm
            End Get
            Set(value As String)
                Dim newValue As String = Left(If(value, ""), 50)
                If String.Equals(newValue, Me._NrStamm) Then
                    Return
                End If

                Me._NrStamm = newValue
                Me.OnPropertyChanged(ProjektPosition.NrStammPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Allows 255 characters, five times the cap of NrStamm. The setter repeats 255 as a
        ''' literal.
        ''' </summary>
        Public Const NrStammLeistMaxLen As Integer = 255
        Public Const NrStammLeistPropertyName As String = "NrStammLeist"
        Private _NrStammLeist As String = ""
        Public Property NrStammLeist As String
            Get
                Return Me._NrStammLeist
            End Get
            Set(value As String)
                Dim newValue As String = Left(If(value, ""), 255)
                If String.Equals(newValue, Me._NrStammLeist) Then
                    Return
                End If

                Me._NrStammLeist = newValue
                Me.OnPropertyChanged(ProjektPosition.NrStammLeistPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' PosArt keeps a single character: "AB" becomes "A", and "" or Nothing clears it, which
        ''' GetPosArtEnum reads as POSITION_LEER.
        ''' </summary>
        Public Const PosArtMaxLen As Integer = 1
        Public Const PosArtPropertyName As String = "PosArt"
        Private _PosArt As String = ""
        Public Property PosArt As String
            Get
                Return Me._PosArt
            End Get
            Set(value As String)
                Dim newValue As String = Left(If(value, ""), 1)
                If String.Equals(newValue, Me._PosArt) Then
                    Return
                End If

                Me._PosArt = newValue
                Me.OnPropertyChanged(ProjektPosition.PosArtPropertyName)
                ' PosArtEnum has no backing field and is computed from PosArt, so its notice is
                ' raised here, after PosArt's own, whenever the letter changes. Handlers listening
                ' for PosArtEnum would otherwise never hear of the change.
                Me.OnPropertyChanged(ProjektPosition.PosArtEnumPropertyName)
            End Set
        End Property
        ''' <summary>
        ''' PosArtEnum is a computed view of PosArt. The getter maps the letter through
        ''' GetPosArtEnum on every read, and the setter writes a letter back into PosArt, so the two
        ''' never hold separate values.
        ''' </summary>
        Public Const PosArtEnumPropertyName As String = "PosArtEnum"
        Public Property PosArtEnum As EnumPositionArt
            Get
                ' Setting POSITION_TITEL writes ChrW(84), which is "T", and reading it back gives
                ' POSITION_TITEL again. A value that names no member, such as 120, writes "x", and
                ' "x" reads back as POSITION_LEER.
                Return GetPosArtEnum(Me.PosArt)
            End Get
            Set(value As EnumPositionArt)
                ' the kind's letter; POSITION_LEER clears it
                Me.PosArt = If(value = EnumPositionArt.POSITION_LEER, "", ChrW(value))
            End Set
        End Property

        ''' <summary>
        ''' Maps a PosArt string to its kind using only the code of its first character. Nothing or
        ''' "" gives POSITION_LEER. "T" gives 84, which is defined, so the result is POSITION_TITEL.
        ''' Lowercase "t" gives 116, which no member has, so the result is POSITION_LEER. Later
        ''' characters are ignored, so "TX" also yields POSITION_TITEL.
        ''' </summary>
        Public Shared Function GetPosArtEnum(ByVal pstrPosArt As String) As EnumPositionArt
            GetPosArtEnum = EnumPositionArt.POSITION_LEER
            If String.IsNullOrEmpty(pstrPosArt) Then
            Else
                ' For the uppercase ASCII letters the enum uses, Asc returns the letter's ASCII
                ' value, the same number the enum members were built from.
                Dim intAsc As Integer = Asc(pstrPosArt.Chars(0))
                ' The check sends any code that names no member, such as 81 for "Q", to
                ' POSITION_LEER instead of letting an unnamed value through the cast.
                If Not [Enum].IsDefined(GetType(EnumPositionArt), intAsc) Then
                Else
                    GetPosArtEnum = DirectCast(intAsc, EnumPositionArt)
                End If
            End If
        End Function

        ''' <summary>
        ''' PosNr is separate from Nr and LfdNr. None of the fill methods writes it, so it survives
        ''' ArtikelZuweisen, LeistungZuweisen and TitelZuweisen unchanged.
        ''' </summary>
        Public Const PosNrMaxLen As Integer = 50
        Public Const PosNrPropertyName As String = "PosNr"
        Private _PosNr As String = ""
        Public Property PosNr As String
            Get
                Return Me._PosNr
            End Get
            Set(value As String)
                Dim newValue As String = Left(If(value, ""), 50)
                If String.Equals(newValue, Me._PosNr) Then
                    Return
                End If

                Me._PosNr = newValue
                Me.OnPropertyChanged(ProjektPosition.PosNrPropertyName)
            End Set
        End Property

        Public Const PreiseinheitPropertyName As String = "Preiseinheit"
        ''' <summary>
        ''' Unlike the other Integers, Preiseinheit starts at 1. Assigning 1 to a fresh instance
        ''' raises no notice, while 0 does. The setter accepts 0 and negative numbers.
        ''' </summary>
        Private _Preiseinheit As Integer = 1
        Public Property Preiseinheit As Integer
            Get
                Return Me._Preiseinheit
            End Get
            Set(value As Integer)
                If value = Me._Preiseinheit Then
                    Return
                End If

                Me._Preiseinheit = value
                Me.OnPropertyChanged(ProjektPosition.PreiseinheitPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Capped at 8 by a literal in the setter, so "ABCDEFGHIJ" is stored as "ABCDEFGH".
        ''' </summary>
        Public Const PrjNrMaxLen As Integer = 8
        Public Const PrjNrPropertyName As String = "PrjNr"
        Private _PrjNr As String = ""
        Public Property PrjNr As String
            Get
                Return Me._PrjNr
            End Get
            Set(value As String)
                Dim newValue As String = Left(If(value, ""), 8)
                If String.Equals(newValue, Me._PrjNr) Then
                    Return
                End If

                Me._PrjNr = newValue
                Me.OnPropertyChanged(ProjektPosition.PrjNrPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Projspez is a plain Integer. EnumSpezifisch flags combined with Or can be stored here,
        ''' but the setter neither checks nor decodes their bits.
        ''' </summary>
        Public Const ProjspezPropertyName As String = "Projspez"
        Private _Projspez As Integer = 0
        Public Property Projspez As Integer
            Get
                Return Me._Projspez
            End Get
            Set(value As Integer)
                If value = Me._Projspez Then
                    Return
                End If

                Me._Projspez = value
                Me.OnPropertyChanged(ProjektPosition.ProjspezPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Stored as given. Nothing in this class applies Rabatt to EHPreis or Festpreis.
        ''' </summary>
        Public Const RabattPropertyName As String = "Rabatt"
        Private _Rabatt As Double = 0.0
        Public Property Rabatt As Double
            Get
                Return Me._Rabatt
            End Get
            Set(value As Double)
                If value = Me._Rabatt Then
                    Return
                End If

                Me._Rabatt = value
                Me.OnPropertyChanged(ProjektPosition.RabattPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Rapport starts False and raises a notice only when it flips.
        ''' </summary>
        Public Const RapportPropertyName As String = "Rapport"
        Private _Rapport As Boolean = False
        Public Property Rapport As Boolean
            Get
                Return Me._Rapport
            End Get
            Set(value As Boolean)
                If value = Me._Rapport Then
                    Return
                End If

                Me._Rapport = value
                Me.OnPropertyChanged(ProjektPosition.RapportPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Starts at 0, and no method in the class assigns it, so it stays 0 until a caller sets
        ''' it.
        ''' </summary>
        Public Const RecordNrPropertyName As String = "RecordNr"
        Private _RecordNr As Integer = 0
        Public Property RecordNr As Integer
            Get
                Return Me._RecordNr
            End Get
            Set(value As Integer)
                If value = Me._RecordNr Then
                    Return
                End If

                Me._RecordNr = value
                Me.OnPropertyChanged(ProjektPosition.RecordNrPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' A plain Double with no range check. It starts at 0.0.
        ''' </summary>
        Public Const ReservePropertyName As String = "Reserve"
        Private _Reserve As Double = 0.0
        Public Property Reserve As Double
            Get
                Return Me._Reserve
            End Get
            Set(value As Double)
                If value = Me._Reserve Then
                    Return
                End If

                Me._Reserve = value
                Me.OnPropertyChanged(ProjektPosition.ReservePropertyName)
            End Set
        End Property

        ''' <summary>
        ''' The three estimate values are stored separately. Setting SchaetzArbZeitStunden does not
        ''' recompute SchaetzArbZeitTage or SchaetzArbZeitMann, and each raises only its own notice.
        ''' </summary>
        Public Const SchaetzArbZeitMannPropertyName As String = "SchaetzArbZeitMann"
        Private _SchaetzArbZeitMann As Double = 0.0
        Public Property SchaetzArbZeitMann As Double
            Get
                Return Me._SchaetzArbZeitMann
            End Get
            Set(value As Double)
                If value = Me._SchaetzArbZeitMann Then
                    Return
                End If

                Me._SchaetzArbZeitMann = value
                Me.OnPropertyChanged(ProjektPosition.SchaetzArbZeitMannPropertyName)
            End Set
        End Property

        Public Const SchaetzArbZeitStundenPropertyName As String = "SchaetzArbZeitStunden"
        Private _SchaetzArbZeitStunden As Double = 0.0
        Public Property SchaetzArbZeitStunden As Double
            Get
                Return Me._SchaetzArbZeitStunden
            End Get
            Set(value As Double)
                If value = Me._SchaetzArbZeitStunden Then
                    Return
                End If

                Me._SchaetzArbZeitStunden = value
                Me.OnPropertyChanged(ProjektPosition.SchaetzArbZeitStundenPropertyName)
            End Set
        End Property

        Public Const SchaetzArbZeitTagePropertyName As String = "SchaetzArbZeitTage"
        Private _SchaetzArbZeitTage As Double = 0.0
        Public Property SchaetzArbZeitTage As Double
            Get
                Return Me._SchaetzArbZeitTage
            End Get
            Set(value As Double)
                If value = Me._SchaetzArbZeitTage Then
                    Return
                End If

                Me._SchaetzArbZeitTage = value
                Me.OnPropertyChanged(ProjektPosition.SchaetzArbZeitTagePropertyName)
            End Set
        End Property

        ''' <summary>
        ''' The cap is read from SchluesselMaxLen in the setter, so changing the constant changes
        ''' the cut. A 40-character key keeps its first 32 characters, so two keys that share those
        ''' 32 end up stored equal.
        ''' </summary>
        Public Const SchluesselMaxLen As Integer = 32
        Public Const SchluesselPropertyName As String = "Schluessel"
        Private _Schluessel As String = ""
        Public Property Schluessel As String
            Get
                Return Me._Schluessel
            End Get
            Set(value As String)
                Dim newValue As String = Left(If(value, ""), ProjektPosition.SchluesselMaxLen)
                If String.Equals(newValue, Me._Schluessel) Then
                    Return
                End If

                Me._Schluessel = newValue
                Me.OnPropertyChanged(ProjektPosition.SchluesselPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' SollMenge is independent of IstMenge. Setting either announces only itself.
        ''' </summary>
        Public Const SollMengePropertyName As String = "SollMenge"
        Private _SollMenge As Double = 0.0
        Public Property SollMenge As Double
            Get
                Return Me._SollMenge
            End Get
            Set(value As Double)
                If value = Me._SollMenge Then
                    Return
                End If

                Me._SollMenge = value
                Me.OnPropertyChanged(ProjektPosition.SollMengePropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Capped at 7 by a literal in the setter, the same length as LieferantenNr.
        ''' </summary>
        Public Const SubunternehmerNrMaxLen As Integer = 7
        Public Const SubunternehmerNrPropertyName As String = "SubunternehmerNr"
        Private _SubunternehmerNr As String = ""
        Public Property SubunternehmerNr As String
            Get
                Return Me._SubunternehmerNr
            End Get
            Set(value As String)
                Dim newValue As String = Left(If(value, ""), 7)
                If String.Equals(newValue, Me._SubunternehmerNr) Then
                    Return
                End If

                Me._SubunternehmerNr = newValue
                Me.OnPropertyChanged(ProjektPosition.SubunternehmerNrPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Text holds the long text copied by ArtikelZuweisen and LeistungZuweisen. Its setter has
        ''' no cap and no Nothing mapping, so a Nothing long text is stored as Nothing whenever the
        ''' current Text is non-empty.
        ''' </summary>
        Public Const TextPropertyName As String = "Text"
        Private _Text As String = ""
        Public Property Text As String
            Get
                Return Me._Text
            End Get
            Set(value As String)
                ' VB's "=" decides equality here, under the project's Option Compare setting. With
                ' Option Compare Text, a change in letter case alone would be ignored.
                If (value = Me._Text) Then
                    Return
                End If

                Me._Text = value
                Me.OnPropertyChanged(ProjektPosition.TextPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' UnterArt is an Integer. EnumPositionUnterart below has no member with the value 2, yet
        ''' this setter stores 2 like any other number.
        ''' </summary>
        Public Const UnterArtPropertyName As String = "UnterArt"
        Private _UnterArt As Integer = 0
        Public Property UnterArt As Integer
            Get
                Return Me._UnterArt
            End Get
            Set(value As Integer)
                If value = Me._UnterArt Then
                    Return
                End If

                Me._UnterArt = value
                Me.OnPropertyChanged(ProjektPosition.UnterArtPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' A plain Integer that starts at 0. Any value is stored.
        ''' </summary>
        Public Const VariantePropertyName As String = "Variante"
        Private _Variante As Integer = 0
        Public Property Variante As Integer
            Get
                Return Me._Variante
            End Get
            Set(value As Integer)
                If value = Me._Variante Then
                    Return
                End If

                Me._Variante = value
                Me.OnPropertyChanged(ProjektPosition.VariantePropertyName)
            End Set
        End Property

        ''' <summary>
        ''' VerschnittAufMenge starts False. Flipping it does not change any quantity property in
        ''' this class.
        ''' </summary>
        Public Const VerschnittAufMengePropertyName As String = "VerschnittAufMenge"
        Private _VerschnittAufMenge As Boolean = False
        Public Property VerschnittAufMenge As Boolean
            Get
                Return Me._VerschnittAufMenge
            End Get
            Set(value As Boolean)
                If value = Me._VerschnittAufMenge Then
                    Return
                End If

                Me._VerschnittAufMenge = value
                Me.OnPropertyChanged(ProjektPosition.VerschnittAufMengePropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Capped at 20 characters, and the setter reads this constant by name.
        ''' </summary>
        Public Const VerschnittBezeichnungMaxLen As Integer = 20
        Public Const VerschnittBezeichnungPropertyName As String = "VerschnittBezeichnung"
        Private _VerschnittBezeichnung As String = ""
        Public Property VerschnittBezeichnung As String
            Get
                Return Me._VerschnittBezeichnung
            End Get
            Set(value As String)
                Dim newValue As String = Left(If(value, ""), ProjektPosition.VerschnittBezeichnungMaxLen)
                If String.Equals(newValue, Me._VerschnittBezeichnung) Then
                    Return
                End If

                Me._VerschnittBezeichnung = newValue
                Me.OnPropertyChanged(ProjektPosition.VerschnittBezeichnungPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Keeps one character, capped by the literal 1 in the setter: "PZ" is stored as "P".
        ''' </summary>
        Public Const ZuAbschlagArtMaxLen As Integer = 1
        Public Const ZuAbschlagArtPropertyName As String = "ZuAbschlagArt"
        Private _ZuAbschlagArt As String = ""
        Public Property ZuAbschlagArt As String
            Get
                Return Me._ZuAbschlagArt
            End Get
            Set(value As String)
                Dim newValue As String = Left(If(value, ""), 1)
                If String.Equals(newValue, Me._ZuAbschlagArt) Then
                    Return
                End If

                Me._ZuAbschlagArt = newValue
                Me.OnPropertyChanged(ProjektPosition.ZuAbschlagArtPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Also one character, cut by a literal 1. It is stored independently of ZuAbschlagArt.
        ''' </summary>
        Public Const ZuAbschlagAufWasMaxLen As Integer = 1
        Public Const ZuAbschlagAufWasPropertyName As String = "ZuAbschlagAufWas"
        Private _ZuAbschlagAufWas As String = ""
        Public Property ZuAbschlagAufWas As String
            Get
                Return Me._ZuAbschlagAufWas
            End Get
            Set(value As String)
                Dim newValue As String = Left(If(value, ""), 1)
                If String.Equals(newValue, Me._ZuAbschlagAufWas) Then
                    Return
                End If

                Me._ZuAbschlagAufWas = newValue
                Me.OnPropertyChanged(ProjektPosition.ZuAbschlagAufWasPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' A plain flag. No member here reads it before applying any surcharge.
        ''' </summary>
        Public Const ZuAbschlagBerücksichtigenPropertyName As String = "ZuAbschlagBerücksichtigen"
        Private _ZuAbschlagBerücksichtigen As Boolean = False
        Public Property ZuAbschlagBerücksichtigen As Boolean
            Get
                Return Me._ZuAbschlagBerücksichtigen
            End Get
            Set(value As Boolean)
                If value = Me._ZuAbschlagBerücksichtigen Then
                    Return
                End If

                Me._ZuAbschlagBerücksichtigen = value
                Me.OnPropertyChanged(ProjektPosition.ZuAbschlagBerücksichtigenPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Stored as given. Nothing in the class combines it with the ZuAbschlag rates.
        ''' </summary>
        Public Const ZuAbschlagBetragPropertyName As String = "ZuAbschlagBetrag"
        Private _ZuAbschlagBetrag As Double = 0.0
        Public Property ZuAbschlagBetrag As Double
            Get
                Return Me._ZuAbschlagBetrag
            End Get
            Set(value As Double)
                If value = Me._ZuAbschlagBetrag Then
                    Return
                End If

                Me._ZuAbschlagBetrag = value
                Me.OnPropertyChanged(ProjektPosition.ZuAbschlagBetragPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' A plain flag with its own notice. It is set independently of ZuAbschlagFestpreisSatz.
        ''' </summary>
        Public Const ZuAbschlagFestpreisPropertyName As String = "ZuAbschlagFestpreis"
        Private _ZuAbschlagFestpreis As Boolean = False
        Public Property ZuAbschlagFestpreis As Boolean
            Get
                Return Me._ZuAbschlagFestpreis
            End Get
            Set(value As Boolean)
                If value = Me._ZuAbschlagFestpreis Then
                    Return
                End If

                Me._ZuAbschlagFestpreis = value
                Me.OnPropertyChanged(ProjektPosition.ZuAbschlagFestpreisPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' A plain Double. Setting it does not touch ZuAbschlagFestpreis.
        ''' </summary>
        Public Const ZuAbschlagFestpreisSatzPropertyName As String = "ZuAbschlagFestpreisSatz"
        Private _ZuAbschlagFestpreisSatz As Double = 0.0
        Public Property ZuAbschlagFestpreisSatz As Double
            Get
                Return Me._ZuAbschlagFestpreisSatz
            End Get
            Set(value As Double)
                If value = Me._ZuAbschlagFestpreisSatz Then
                    Return
                End If

                Me._ZuAbschlagFestpreisSatz = value
                Me.OnPropertyChanged(ProjektPosition.ZuAbschlagFestpreisSatzPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' The Fremd, Lohn and Material surcharge rates are three separate Doubles. No setter keeps
        ''' them in step with each other.
        ''' </summary>
        Public Const ZuAbschlagFremdSatzPropertyName As String = "ZuAbschlagFremdSatz"
        Private _ZuAbschlagFremdSatz As Double = 0.0
        Public Property ZuAbschlagFremdSatz As Double
            Get
                Return Me._ZuAbschlagFremdSatz
            End Get
            Set(value As Double)
                If value = Me._ZuAbschlagFremdSatz Then
                    Return
                End If

                Me._ZuAbschlagFremdSatz = value
                Me.OnPropertyChanged(ProjektPosition.ZuAbschlagFremdSatzPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Stored exactly as given and compared exactly, like the other Doubles.
        ''' </summary>
        Public Const ZuAbschlagLohnSatzPropertyName As String = "ZuAbschlagLohnSatz"
        Private _ZuAbschlagLohnSatz As Double = 0.0
        Public Property ZuAbschlagLohnSatz As Double
            Get
                Return Me._ZuAbschlagLohnSatz
            End Get
            Set(value As Double)
                If value = Me._ZuAbschlagLohnSatz Then
                    Return
                End If

                Me._ZuAbschlagLohnSatz = value
                Me.OnPropertyChanged(ProjektPosition.ZuAbschlagLohnSatzPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Starts at 0.0, and any value, including a negative one, is stored.
        ''' </summary>
        Public Const ZuAbschlagMaterialSatzPropertyName As String = "ZuAbschlagMaterialSatz"
        Private _ZuAbschlagMaterialSatz As Double = 0.0
        Public Property ZuAbschlagMaterialSatz As Double
            Get
                Return Me._ZuAbschlagMaterialSatz
            End Get
            Set(value As Double)
                If value = Me._ZuAbschlagMaterialSatz Then
                    Return
                End If

                Me._ZuAbschlagMaterialSatz = value
                Me.OnPropertyChanged(ProjektPosition.ZuAbschlagMaterialSatzPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' A plain flag that starts False. Nothing in this class interprets it.
        ''' </summary>
        Public Const ZuAbschlagProzBetrPropertyName As String = "ZuAbschlagProzBetr"
        Private _ZuAbschlagProzBetr As Boolean = False
        Public Property ZuAbschlagProzBetr As Boolean
            Get
                Return Me._ZuAbschlagProzBetr
            End Get
            Set(value As Boolean)
                If value = Me._ZuAbschlagProzBetr Then
                    Return
                End If

                Me._ZuAbschlagProzBetr = value
                Me.OnPropertyChanged(ProjektPosition.ZuAbschlagProzBetrPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Each kind's value is the character code of the letter stored in PosArt, so GetPosArtEnum
        ''' and the PosArtEnum setter convert with Asc and ChrW alone. A new kind needs an uppercase
        ''' letter no other kind uses, or the two kinds could not be told apart.
        ''' </summary>
        Public Enum EnumPositionArt
            ''' <summary>
            ''' ChrW(0) would be a NUL character, so the PosArtEnum setter maps this value to "".
            ''' GetPosArtEnum maps "" back to this value.
            ''' </summary>
            POSITION_LEER = 0

            'The letters found in the PosArt column of in Memory are as follows:
            POSITION_ARTIKEL = Asc("A")
            POSITION_BAUSTEIN = Asc("B")
            POSITION_DATUM = Asc("D")
            POSITION_GEWERK = Asc("G")
            POSITION_HAUPTPOSITION = Asc("H")
            POSITION_INFO = Asc("I")
            POSITION_KURZTEXT = Asc("K")
            POSITION_LEISTUNG = Asc("L")
            POSITION_MANUELL = Asc("M")
            POSITION_NACHTRAG = Asc("N")
            POSITION_LOS = Asc("O") '79
            POSITION_PLATZ = Asc("P") '80
            POSITION_SUMME = Asc("S") '83
            POSITION_TITEL = Asc("T") '84
            POSITION_UMBRUCH = Asc("U")
            POSITION_ZUSCHLAG = Asc("Z")

            ' the same kinds under the names that 066 uses
            Artikel = POSITION_ARTIKEL
            LVBaustein = POSITION_BAUSTEIN
            Datum = POSITION_DATUM
            Gewerk = POSITION_GEWERK
            Hauptposition = POSITION_HAUPTPOSITION
            Interna = POSITION_INFO
            Kurztext = POSITION_KURZTEXT
            Leistung = POSITION_LEISTUNG
            ManuellePosition = POSITION_MANUELL
            Nachtrag = POSITION_NACHTRAG
            Los = POSITION_LOS
            TechnPlatz = POSITION_PLATZ
            Summe = POSITION_SUMME
            Titel = POSITION_TITEL
            Umbruch = POSITION_UMBRUCH
            Zuschlag = POSITION_ZUSCHLAG
            ''' <summary>
            ''' Untertitel and Baugruppe reuse the values of TITEL and BAUSTEIN. A PosArt of "T"
            ''' therefore cannot tell a Titel from an Untertitel, nor "B" a Baustein from a
            ''' Baugruppe, and ToString may show either name for the shared value.
            ''' </summary>
            Untertitel = POSITION_TITEL
            Baugruppe = POSITION_BAUSTEIN
            ''' <summary>
            ''' Neu has the value 0, so assigning Neu to PosArtEnum clears PosArt exactly as
            ''' POSITION_LEER does.
            ''' </summary>
            Neu = POSITION_LEER
        End Enum

        ''' <summary>
        ''' Members take the implicit values 0 to 6 in declaration order, so HERKUNFT_NORMAL is 0,
        ''' the value a fresh instance holds in Herkunft. Inserting a member anywhere but the end
        ''' renumbers every member after it.
        ''' </summary>
        Public Enum EnumPositionHerkunft
            HERKUNFT_NORMAL
            HERKUNFT_GAEB
            HERKUNFT_BLITZKALK
            HERKUNFT_MAREON_FPA_MATERIAL
            HERKUNFT_MAREON_FPA_DIENSTLEIST
            HERKUNFT_MAREON_FPA_FREI
            HERKUNFT_OENORM
        End Enum

        ''' <summary>
        ''' POSITION_NORMAL is 0 and POSITION_ALTERNATIV is 1. The explicit 3 makes the following
        ''' members 4 through 11, ending with POSITION_BEDARFMGP = 11, and leaves 2 without a name.
        ''' </summary>
        Public Enum EnumPositionUnterart
            POSITION_NORMAL
            POSITION_ALTERNATIV
            POSITION_AUF_WUNSCH = 3
            POSITION_FALLS_ERFORDERLICH
            POSITION_OHNE_BERECHNUNG
            POSITION_EVENTUAL
            POSITION_BEDARF
            POSITION_BAUSEITS
            POSITION_PERIODISCH
            POSITION_ENTFAELLT
            POSITION_BEDARFMGP
        End Enum

        ''' <summary>
        ''' Each member after NICHT_SPEZIFISCH (0) is a distinct power of two, so members can be
        ''' combined with Or and tested with And. SPEZIFISCH_FESTPREIS Or SPEZIFISCH_RABATT is 17,
        ''' and 17 And SPEZIFISCH_RABATT is 16, which is non-zero. The enum has no Flags attribute,
        ''' so ToString of 17 gives "17".
        ''' </summary>
        Public Enum EnumSpezifisch
            NICHT_SPEZIFISCH
            SPEZIFISCH_FESTPREIS = 1
            SPEZIFISCH_LOHNMINUTEN = 2
            SPEZIFISCH_LOHNWERT = 4
            SPEZIFISCH_MATERIALKOSTEN = 8
            SPEZIFISCH_RABATT = 16
            SPEZIFISCH_VERKAUFSPREIS = 32
            SPEZIFISCH_MATERIAL = 64
            SPEZIFISCH_FREMD = 128
            SPEZIFISCH_BILD = 256
            SPEZIFISCH_TEXT = 512
        End Enum

        ''' <summary>
        ''' Makes this position an article line: it sets PosArt to "A" (POSITION_ARTIKEL, which also
        ''' announces PosArtEnum) and copies the number, short text, long text, fixed price and
        ''' unit. Every other field keeps its value, including any calculation rates left by an
        ''' earlier LeistungZuweisen.
        ''' </summary>
        Public Sub ArtikelZuweisen(pArtikel As Entities.Artikel)
            ' PosArt is written before pArtikel is touched. A Nothing argument therefore leaves
            ' PosArt as "A" and then fails with a NullReferenceException on the next line.
            Me.PosArt = "A"
            Me.Nr = pArtikel.ArtikelNr
            Me.Bezeichnung = pArtikel.Kurztext
            Me.Text = pArtikel.Langtext
            Me.Festpreis = pArtikel.Festpreis
            Me.Mengeneinheit = pArtikel.Mengeneinheit
        End Sub

        ''' <summary>
        ''' Makes this position a service line ("L") and copies the Leistung's material, external
        ''' and labour calculation data, then its texts and prices. Each assignment runs through its
        ''' setter, so Bezeichnung is cut to 80, Nr to 50 and Mengeneinheit to 10 characters. Every
        ''' changed property raises its own notice, in the order written.
        ''' </summary>
        Public Sub LeistungZuweisen(pLeistung As Entities.Leistung)
            Me.PosArt = "L"
            'Materialgruppe
            Me.Materialgruppe = pLeistung.MatKalk.Nummer
            Me.MaterialKosten = pLeistung.MatKosten
            Me.Materialwert = pLeistung.MatKostenVK
            Me.MaterialGewinnSatz = pLeistung.MatKalk.Gewinn
            Me.MaterialGemeinkostenSatz = pLeistung.MatKalk.Gemeinkosten
            'Fremdgruppe
            Me.Fremdgruppe = pLeistung.FremdKalk.Nummer
            Me.FremdKosten = pLeistung.Fremdkosten
            Me.FremdGemeinkostenSatz = pLeistung.FremdKalk.Gemeinkosten
            Me.FremdGewinnSatz = pLeistung.FremdKalk.Gewinn
            Me.Arbeitsminuten = pLeistung.Fremdminuten
            'Lohngruppe
            Me.Lohngruppe = pLeistung.LohnKalk.Nummer
            Me.Lohnminuten = pLeistung.Lohnminuten
            Me.LohnminutenFertigung = pLeistung.FertigungMinuten
            Me.LohnBezahlt = pLeistung.LohnKalk.BezLohn
            Me.LohnGemeinkostenSatz = pLeistung.LohnKalk.Gemeinkosten
            Me.LohnGewinnSatz = pLeistung.LohnKalk.Gewinn
            'Kopfdaten
            Me.Nr = pLeistung.LeistNr
            Me.Bezeichnung = pLeistung.Kurztext
            Me.Text = pLeistung.Langtext
            'Preise
            Me.EHPreis = pLeistung.EHPreisKalkuliert
            Me.Festpreis = pLeistung.Festpreis
            Me.Mengeneinheit = pLeistung.Mengeneinheit
        End Sub

        ''' <summary>
        ''' Makes this position a title line ("T", read back as POSITION_TITEL) and copies the
        ''' building phase, its name (cut to 100 characters), the title text and the number. Prices,
        ''' quantities, units and rates are left as they were.
        ''' </summary>
        Public Sub TitelZuweisen(pTitel As Entities.Titel)
            Me.PosArt = "T"
            Me.Bauphase = pTitel.Bauphase
            Me.BauphaseBez = pTitel.BauphaseBez
            Me.Bezeichnung = pTitel.Bezeichnung
            Me.Nr = pTitel.Nr
        End Sub

    End Class

End Namespace
