' Holds one project's evaluation figures as change-notifying properties. Each setter stores its
' value and announces it through the inherited OnPropertyChanged, using the matching name
' constant. Some stored values are kept as differences of others: setting Berechnet or
' NachKaErbracht recomputes VerlustGewinn, setting KostenKalk or Erbracht recomputes
' OffenerBetrag, and setting StundenIst or StundenPlan recomputes StundenRest. HatIstwerte and the
' two overhead percentages are computed on each read from the current Ist and Soll cost fields.
' Because the derived values are written inside the input setters, any order of assigning the
' inputs leaves them consistent, but their own public setters can overwrite them until the next
' input change.
Namespace DataClasses
Public Class Projektauswertung
    Inherits Common.VB.Classes.PropertyChangedBase

    ''' <summary>
    ''' These constants are the names passed to OnPropertyChanged, so each must stay equal to its
    ''' property's name for listeners that bind by name to keep receiving updates.
    ''' </summary>
    Public Const BauleiterPropertyName As String = "Bauleiter"
    Public Const BemerkungPropertyName As String = "Bemerkung"
    Public Const BerechnetPropertyName As String = "Berechnet"
    Public Const BezahltPropertyName As String = "Bezahlt"
    Public Const BuchungenPropertyName As String = "Buchungen"
    Public Const ErbrachtPropertyName As String = "Erbracht"
    Public Const HatIstwertePropertyName As String = "HatIstwerte"
    Public Const InfoLohnMaterialFremdPropertyName As String = "InfoLohnMaterialFremd"
    Public Const KostenKalkPropertyName As String = "KostenKalk"
    Public Const LohnGemeinkostenIstPropertyName As String = "LohnGemeinkostenIst"
    Public Const LohnGemeinkostenSollPropertyName As String = "LohnGemeinkostenSoll"
    Public Const LohnKostenIstPropertyName As String = "LohnKostenIst"
    Public Const LohnKostenSollPropertyName As String = "LohnKostenSoll"
    Public Const LohnwertePropertyName As String = "Lohnwerte"
    Public Const MaterialGemeinkostenIstPropertyName As String = "MaterialGemeinkostenIst"
    Public Const MaterialGemeinkostenSollPropertyName As String = "MaterialGemeinkostenSoll"
    Public Const MaterialKostenIstPropertyName As String = "MaterialKostenIst"
    Public Const MaterialKostenSollPropertyName As String = "MaterialKostenSoll"
    Public Const NachKaErbrachtPropertyName As String = "NachKaErbracht"
    Public Const NachKaErbrachtFremdleistungPropertyName As String = "NachKaErbrachtFremdleistung"
    Public Const NachKaErbrachtLohnPropertyName As String = "NachKaErbrachtLohn"
    Public Const NachKaErbrachtMaterialPropertyName As String = "NachKaErbrachtMaterial"
    Public Const WertSchoepfungPropertyName As String = "WertSchoepfung"
    Public Const OffenerBetragPropertyName As String = "OffenerBetrag"
    Public Const PrjNrPropertyName As String = "PrjNr"
    Public Const ProjektartPropertyName As String = "Projektart"
    Public Const RechnungenPropertyName As String = "Rechnungen"
    Public Const RechnungLetztePropertyName As String = "RechnungLetzte"
    Public Const StatusPropertyName As String = "Status"
    Public Const StundenIstPropertyName As String = "StundenIst"
    Public Const StundenPlanPropertyName As String = "StundenPlan"
    Public Const StundenRestPropertyName As String = "StundenRest"
    Public Const SuchbegriffPropertyName As String = "Suchbegriff"
    Public Const VerlustGewinnPropertyName As String = "VerlustGewinn"

    ''' <summary>
    ''' String fields start as empty strings and both lists as empty instances, so a fresh object
    ''' returns no Nothing from these getters. Numeric fields start at zero, which HatIstwerte reads
    ''' as having no actual values.
    ''' </summary>
    Private _Bauleiter As String = ""
    Private _Bemerkung As String = ""
    Private _Berechnet As Double = 0
    Private _Bezahlt As Double = 0
    Private _Buchungen As New List(Of OP_BuchungenKunden)
    Private _Erbracht As Double = 0
    Private _InfoLohnMaterialFremd As String = ""
    Private _KostenKalk As Double = 0
    Private _LohnGemeinkostenIst As Double = 0
    Private _LohnGemeinkostenSoll As Double = 0
    Private _LohnKostenIst As Double = 0
    Private _LohnKostenSoll As Double = 0
    Private _Lohnwerte As Double = 0
    Private _MaterialGemeinkostenIst As Double = 0
    Private _MaterialGemeinkostenSoll As Double = 0
    Private _MaterialKostenIst As Double = 0
    Private _MaterialKostenSoll As Double = 0
    Private _NachKaErbracht As Double = 0
    Private _NachKaErbrachtFremdleistung As Double = 0
    Private _NachKaErbrachtLohn As Double = 0
    Private _NachKaErbrachtMaterial As Double = 0
    Private _WertSchoepfung As Double = 0
    Private _OffenerBetrag As Double = 0
    Private _PrjNr As String = ""
    Private _Projektart As String = ""
    Private _Rechnungen As New List(Of RechausRechnungen)
    ''' <summary>
    ''' Nothing means no last invoice date has been set.
    ''' </summary>
    Private _RechnungLetzte As Date? = Nothing
    Private _Status As String = ""
    Private _StundenIst As Double = 0
    Private _StundenPlan As Double = 0
    Private _StundenRest As Double = 0
    Private _Suchbegriff As String = ""
    Private _VerlustGewinn As Double = 0

    Public Property Bauleiter As String
        Get
            Return _Bauleiter
        End Get
        Set(value As String)
            ' VB string inequality treats Nothing and "" as equal, so assigning Nothing while the
            ' field still holds "" changes nothing and raises no notification. Assigning Nothing
            ' over a non-empty value does store Nothing. The same check applies to every String
            ' property here.
            If value <> _Bauleiter Then
                _Bauleiter = value
                OnPropertyChanged(BauleiterPropertyName)
            End If
        End Set
    End Property

    Public Property Bemerkung As String
        Get
            Return _Bemerkung
        End Get
        Set(value As String)
            If value <> _Bemerkung Then
                _Bemerkung = value
                OnPropertyChanged(BemerkungPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Berechneter Wert inkl. Rechnungen
    ''' </summary>
    ''' <returns></returns>
    Public Property Berechnet As Double
        Get
            Return _Berechnet
        End Get
        Set(value As Double)
            If value <> _Berechnet Then
                _Berechnet = value
                OnPropertyChanged(BerechnetPropertyName)
                ' Runs after the field is stored, so the Berechnet getter already returns the new
                ' value; it runs only when the value really changed. Example: Berechnet 5000 with
                ' NachKaErbracht 4200 gives VerlustGewinn 800.
                VerlustGewinn = Berechnet - NachKaErbracht
            End If
        End Set
    End Property

    ''' <summary>
    ''' Bezahlte Akonto / Schlussrechnungen ==> $.KUNDEN.RECHNUNGEN abschql=true summe nettobetrag
    ''' </summary>
    ''' <returns></returns>
    Public Property Bezahlt As Double
        Get
            Return _Bezahlt
        End Get
        Set(value As Double)
            If value <> _Bezahlt Then
                _Bezahlt = value
                OnPropertyChanged(BezahltPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter has no equality check, so every assignment raises a notification, even of the
    ''' same list instance. Adding or removing items in the held list raises none, because only the
    ''' reference is watched.
    ''' </summary>
    Public Property Buchungen As List(Of OP_BuchungenKunden)
        Get
            Return _Buchungen
        End Get
        Set(value As List(Of OP_BuchungenKunden))
            _Buchungen = value
            OnPropertyChanged(BuchungenPropertyName)
        End Set
    End Property

    Public Property Erbracht As Double
        Get
            Return _Erbracht
        End Get
        Set(value As Double)
            If value <> _Erbracht Then
                _Erbracht = value
                OnPropertyChanged(ErbrachtPropertyName)
                ' Example: KostenKalk 10000 and Erbracht 6500 give OffenerBetrag 3500. The
                ' KostenKalk setter computes the same difference, so a change to either input
                ' refreshes it.
                OffenerBetrag = KostenKalk - Erbracht
            End If
        End Set
    End Property

    Public ReadOnly Property HatIstwerte As Boolean
        Get
            ' The comparison against zero is exact, so any nonzero actual hours or labour or
            ' material cost, however small, switches both percentage properties from Soll to Ist
            ' values.
            Return StundenIst <> 0 OrElse LohnKostenIst <> 0 OrElse LohnGemeinkostenIst <> 0 OrElse MaterialKostenIst <> 0 OrElse MaterialGemeinkostenIst <> 0
        End Get
    End Property

    ''' <summary> Datenimport von RW_CB_income
    ''' </summary>
    ''' <returns></returns>
    Public Property InfoLohnMaterialFremd As String
        Get
            Return _InfoLohnMaterialFremd
        End Get
        Set(value As String)
            If value <> _InfoLohnMaterialFremd Then
                _InfoLohnMaterialFremd = value
                OnPropertyChanged(InfoLohnMaterialFremdPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Angebotspreis K001_kalk
    ''' </summary>
    ''' <returns></returns>
    Public Property KostenKalk As Double
        Get
            Return _KostenKalk
        End Get
        Set(value As Double)
            If value <> _KostenKalk Then
                _KostenKalk = value
                OnPropertyChanged(KostenKalkPropertyName)
                OffenerBetrag = KostenKalk - Erbracht
            End If
        End Set
    End Property

    Public Property LohnGemeinkostenIst As Double
        Get
            Return _LohnGemeinkostenIst
        End Get
        Set(value As Double)
            If value <> _LohnGemeinkostenIst Then
                _LohnGemeinkostenIst = value
                OnPropertyChanged(LohnGemeinkostenIstPropertyName)
                ' HatIstwerte is computed and has no setter to notify by itself, so the setters of
                ' its five inputs announce that it may have flipped.
                OnPropertyChanged(HatIstwertePropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns labour overhead as a percentage of labour cost minus that overhead, using Ist values
    ''' when HatIstwerte is true and Soll values otherwise. It is recomputed on every read, and no
    ''' setter raises a notification for it.
    ''' </summary>
    Public ReadOnly Property LohnGemeinkostenProzentSatz As Double
        Get
            ' The choice depends on any Ist field, not only the labour ones. If only
            ' MaterialKostenIst is nonzero, labour uses LohnKostenIst and LohnGemeinkostenIst,
            ' both zero, and the result is 0.
            Dim LohnKostenWert As Double = If(Me.HatIstwerte, Me.LohnKostenIst, Me.LohnKostenSoll)
            Dim LohnGemeinkostenWert As Double = If(Me.HatIstwerte, Me.LohnGemeinkostenIst, Me.LohnGemeinkostenSoll)
            ' Both inputs are rounded to cents before subtracting, with half cents rounded away
            ' from zero, so the zero test below compares cent amounts rather than raw
            ' floating-point remainders.
            LohnKostenWert = Math.Round(LohnKostenWert, 2, MidpointRounding.AwayFromZero)
            LohnGemeinkostenWert = Math.Round(LohnGemeinkostenWert, 2, MidpointRounding.AwayFromZero)
            Dim vglWert As Double = Math.Round(LohnKostenWert - LohnGemeinkostenWert, 2, MidpointRounding.AwayFromZero)
            ' A zero base, which includes cost equal to overhead, returns 0 instead of dividing by
            ' zero. Example: cost 1000 and overhead 200 give a base of 800 and 200 / 800 * 100 =
            ' 25.00. If overhead exceeds cost, the base and the result are negative.
            If vglWert <> 0 Then
                Return Math.Round(LohnGemeinkostenWert / vglWert * 100, 2, MidpointRounding.AwayFromZero)
            Else
                Return 0
            End If
        End Get
    End Property

    Public Property LohnGemeinkostenSoll As Double
        Get
            Return _LohnGemeinkostenSoll
        End Get
        Set(value As Double)
            If value <> _LohnGemeinkostenSoll Then
                _LohnGemeinkostenSoll = value
                OnPropertyChanged(LohnGemeinkostenSollPropertyName)
            End If
        End Set
    End Property

    Public Property LohnKostenIst As Double
        Get
            Return _LohnKostenIst
        End Get
        Set(value As Double)
            If value <> _LohnKostenIst Then
                _LohnKostenIst = value
                OnPropertyChanged(LohnKostenIstPropertyName)
                OnPropertyChanged(HatIstwertePropertyName)
            End If
        End Set
    End Property

    Public Property LohnKostenSoll As Double
        Get
            Return _LohnKostenSoll
        End Get
        Set(value As Double)
            If value <> _LohnKostenSoll Then
                _LohnKostenSoll = value
                OnPropertyChanged(LohnKostenSollPropertyName)
            End If
        End Set
    End Property

    Public Property Lohnwerte As Double
        Get
            Return _Lohnwerte
        End Get
        Set(value As Double)
            If value <> _Lohnwerte Then
                _Lohnwerte = value
                OnPropertyChanged(LohnwertePropertyName)
            End If
        End Set
    End Property

    Public Property MaterialGemeinkostenIst As Double
        Get
            Return _MaterialGemeinkostenIst
        End Get
        Set(value As Double)
            If value <> _MaterialGemeinkostenIst Then
                _MaterialGemeinkostenIst = value
                OnPropertyChanged(MaterialGemeinkostenIstPropertyName)
                OnPropertyChanged(HatIstwertePropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Applies the same calculation as LohnGemeinkostenProzentSatz to the material fields. Example:
    ''' material cost 500 and overhead 100 give a base of 400 and 100 / 400 * 100 = 25.00.
    ''' </summary>
    Public ReadOnly Property MaterialGemeinkostenProzentSatz As Double
        Get
            ' HatIstwerte also counts labour and hours, so a project with only labour actuals
            ' returns 0 here, because the material Ist fields are still zero.
            Dim MaterialKostenWert As Double = If(Me.HatIstwerte, Me.MaterialKostenIst, Me.MaterialKostenSoll)
            Dim MaterialGemeinkostenWert As Double = If(Me.HatIstwerte, Me.MaterialGemeinkostenIst, Me.MaterialGemeinkostenSoll)
            MaterialKostenWert = Math.Round(MaterialKostenWert, 2, MidpointRounding.AwayFromZero)
            MaterialGemeinkostenWert = Math.Round(MaterialGemeinkostenWert, 2, MidpointRounding.AwayFromZero)
            Dim vglWert As Double = Math.Round(MaterialKostenWert - MaterialGemeinkostenWert, 2, MidpointRounding.AwayFromZero)
            If vglWert <> 0 Then
                Return Math.Round(MaterialGemeinkostenWert / vglWert * 100, 2, MidpointRounding.AwayFromZero)
            Else
                Return 0
            End If
        End Get
    End Property

    Public Property MaterialGemeinkostenSoll As Double
        Get
            Return _MaterialGemeinkostenSoll
        End Get
        Set(value As Double)
            If value <> _MaterialGemeinkostenSoll Then
                _MaterialGemeinkostenSoll = value
                OnPropertyChanged(MaterialGemeinkostenSollPropertyName)
            End If
        End Set
    End Property

    Public Property MaterialKostenIst As Double
        Get
            Return _MaterialKostenIst
        End Get
        Set(value As Double)
            If value <> _MaterialKostenIst Then
                _MaterialKostenIst = value
                OnPropertyChanged(MaterialKostenIstPropertyName)
                OnPropertyChanged(HatIstwertePropertyName)
            End If
        End Set
    End Property

    Public Property MaterialKostenSoll As Double
        Get
            Return _MaterialKostenSoll
        End Get
        Set(value As Double)
            If value <> _MaterialKostenSoll Then
                _MaterialKostenSoll = value
                OnPropertyChanged(MaterialKostenSollPropertyName)
            End If
        End Set
    End Property

    Public Property NachKaErbracht As Double
        Get
            Return _NachKaErbracht
        End Get
        Set(value As Double)
            If value <> _NachKaErbracht Then
                _NachKaErbracht = value
                OnPropertyChanged(NachKaErbrachtPropertyName)
                ' Mirrors the Berechnet setter, so VerlustGewinn follows whichever input changes
                ' last. A positive result means Berechnet exceeds NachKaErbracht.
                VerlustGewinn = Berechnet - NachKaErbracht
            End If
        End Set
    End Property

    ''' <summary>
    ''' The three NachKaErbracht component setters do not touch NachKaErbracht or VerlustGewinn;
    ''' each is stored only as given.
    ''' </summary>
    Public Property NachKaErbrachtFremdleistung As Double
        Get
            Return _NachKaErbrachtFremdleistung
        End Get
        Set(value As Double)
            If value <> _NachKaErbrachtFremdleistung Then
                _NachKaErbrachtFremdleistung = value
                OnPropertyChanged(NachKaErbrachtFremdleistungPropertyName)
            End If
        End Set
    End Property

    Public Property NachKaErbrachtLohn As Double
        Get
            Return _NachKaErbrachtLohn
        End Get
        Set(value As Double)
            If value <> _NachKaErbrachtLohn Then
                _NachKaErbrachtLohn = value
                OnPropertyChanged(NachKaErbrachtLohnPropertyName)
            End If
        End Set
    End Property

    Public Property NachKaErbrachtMaterial As Double
        Get
            Return _NachKaErbrachtMaterial
        End Get
        Set(value As Double)
            If value <> _NachKaErbrachtMaterial Then
                _NachKaErbrachtMaterial = value
                OnPropertyChanged(NachKaErbrachtMaterialPropertyName)
            End If
        End Set
    End Property

    Public Property WertSchoepfung As Double
        Get
            Return _WertSchoepfung
        End Get
        Set(value As Double)
            If value <> _WertSchoepfung Then
                _WertSchoepfung = value
                OnPropertyChanged(WertSchoepfungPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Angebotspreis abzüglich Erbracht
    ''' </summary>
    ''' <returns></returns>
    Public Property OffenerBetrag As Double
        Get
            Return _OffenerBetrag
        End Get
        Set(value As Double)
            ' A value set here directly is replaced the next time KostenKalk or Erbracht changes.
            If value <> _OffenerBetrag Then
                _OffenerBetrag = value
                OnPropertyChanged(OffenerBetragPropertyName)
            End If
        End Set
    End Property

    Public Property PrjNr As String
        Get
            Return _PrjNr
        End Get
        Set(value As String)
            If value <> _PrjNr Then
                _PrjNr = value
                OnPropertyChanged(PrjNrPropertyName)
            End If
        End Set
    End Property

    Public Property Projektart As String
        Get
            Return _Projektart
        End Get
        Set(value As String)
            If value <> _Projektart Then
                _Projektart = value
                OnPropertyChanged(ProjektartPropertyName)
            End If
        End Set
    End Property

    Public Property Rechnungen As List(Of RechausRechnungen)
        Get
            Return _Rechnungen
        End Get
        Set(value As List(Of RechausRechnungen))
            ' Like Buchungen, this setter has no comparison, so reassigning the same list still
            ' notifies, while changes to its items do not.
            _Rechnungen = value
            OnPropertyChanged(RechnungenPropertyName)
        End Set
    End Property

    Public Property RechnungLetzte As Date?
        Get
            Return _RechnungLetzte
        End Get
        Set(value As Date?)
            ' With no comparison here, assigning the same date, or Nothing again, still raises a
            ' notification.
            _RechnungLetzte = value
            OnPropertyChanged(RechnungLetztePropertyName)
        End Set
    End Property

    Public Property Status As String
        Get
            Return _Status
        End Get
        Set(value As String)
            If value <> _Status Then
                _Status = value
                OnPropertyChanged(StatusPropertyName)
            End If
        End Set
    End Property

    Public Property StundenIst As Double
        Get
            Return _StundenIst
        End Get
        Set(value As Double)
            If value <> _StundenIst Then
                _StundenIst = value
                OnPropertyChanged(StundenIstPropertyName)
                ' StundenRest is actual minus planned, so an overrun is positive: 120 actual and
                ' 100 planned give 20. The StundenRest setter already notifies when the value
                ' changes, and the explicit call below announces it again, so listeners hear it
                ' even when the difference stays the same.
                StundenRest = StundenIst - StundenPlan
                OnPropertyChanged(StundenRestPropertyName)
                OnPropertyChanged(HatIstwertePropertyName)
            End If
        End Set
    End Property

    Public Property StundenPlan As Double
        Get
            Return _StundenPlan
        End Get
        Set(value As Double)
            If value <> _StundenPlan Then
                _StundenPlan = value
                OnPropertyChanged(StundenPlanPropertyName)
                ' Computes the same difference as the StundenIst setter. Planned hours do not feed
                ' HatIstwerte, so no notification for it is raised here.
                StundenRest = StundenIst - StundenPlan
                OnPropertyChanged(StundenRestPropertyName)
            End If
        End Set
    End Property

    Public Property StundenRest As Double
        Get
            Return _StundenRest
        End Get
        Set(value As Double)
            ' A value set here directly is replaced on the next change of StundenIst or
            ' StundenPlan.
            If value <> _StundenRest Then
                _StundenRest = value
                OnPropertyChanged(StundenRestPropertyName)
            End If
        End Set
    End Property

    Public Property Suchbegriff As String
        Get
            Return _Suchbegriff
        End Get
        Set(value As String)
            If value <> _Suchbegriff Then
                _Suchbegriff = value
                OnPropertyChanged(SuchbegriffPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gewinn / Verlust momentan, Berechnete Auftragsleistungen abzüglich Nachkalkulation
    ''' </summary>
    ''' <returns></returns>
    Public Property VerlustGewinn As Double
        Get
            Return _VerlustGewinn
        End Get
        Set(value As Double)
            ' Double inequality is exact, so a recomputed difference that differs only in its last
            ' bits still counts as a change and notifies.
            If value <> _VerlustGewinn Then
                _VerlustGewinn = value
                OnPropertyChanged(VerlustGewinnPropertyName)
            End If
        End Set
    End Property

End Class
End Namespace
