' Wraps one Zeitwert entity for data binding: most properties read from and write to the entity,
' while the Projekt, Mitarbeiter, Lohnart and ArbeitszeitGruppe objects live only here, and
' assigning them copies their keys into the entity. Write-through setters raise nothing
' themselves; Evt_Zeitwert_PropertyChanged relays the entity's own PropertyChanged and also raises
' the derived properties that depend on the changed field. The lookup setters raise their
' notifications directly. The constructor must attach the entity before assigning the lookups,
' since those setters write into it.
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.ExtensionMethods

Namespace ViewModels
    Public Class ZeitwertViewModel
        Inherits PropertyChangedBase

        ''' <summary>
        ''' These are the notification names used in this class. The relay compares the entity's
        ''' event names against them, so a constant used in a Case must spell the entity's property
        ''' name exactly or that case never fires.
        ''' </summary>
        Public Const ArbeitszeitGruppeBezPropertyName As String = "ArbeitszeitGruppeBez"
        Public Const ArbeitszeitGruppePropertyName As String = "ArbeitszeitGruppe"
        Public Const ArbeitszeitHHMMPropertyName As String = "ArbeitszeitHHMM"
        Public Const ArbeitszeitPropertyName As String = "Arbeitszeit"
        Public Const BeginnPropertyName As String = "Beginn"
        Public Const BemerkungPropertyName As String = "Bemerkung"
        Public Const DatumPropertyName As String = "Datum"
        Public Const DownloadAmPropertyName As String = "DownloadAm"
        Public Const DownloadVonPropertyName As String = "DownloadVon"
        Public Const EndePropertyName As String = "Ende"
        Public Const GeprüftAmPropertyName As String = "GeprüftAm"
        Public Const GeprüftPropertyName As String = "Geprüft"
        Public Const GeprüftVonPropertyName As String = "GeprüftVon"
        Public Const HatFehlerPropertyName As String = "HatFehler"
        Public Const HatInfosPropertyName As String = "HatInfos"
        Public Const HatWarnungenPropertyName As String = "HatWarnungen"
        Public Const HatZeitüberschneidungenPropertyName As String = "HatZeitüberschneidungen"
        Public Const Hinweis_FehlerPropertyName As String = "Hinweis_Fehler"
        Public Const Hinweis_InfoPropertyName As String = "Hinweis_Info"
        Public Const Hinweis_WarnungPropertyName As String = "Hinweis_Warnung"
        Public Const Hinweis_ZeitPropertyName As String = "Hinweis_Zeit"
        Public Const ID_ZeitwertPropertyName As String = "ID_Zeitwert"
        Public Const ImportiertAmPropertyName As String = "ImportiertAm"
        Public Const ImportiertVonPropertyName As String = "ImportiertVon"
        Public Const ImportPropertyName As String = "Import"
        Public Const LohnartBezPropertyName As String = "LohnartBez"
        Public Const LohnartNrPropertyName As String = "LohnartNr"
        Public Const LohnartPropertyName As String = "Lohnart"
        Public Const MitarbeiterNamePropertyName As String = "MitarbeiterName"
        Public Const MitarbeiterNrPropertyName As String = "MitarbeiterNr"
        Public Const MitarbeiterPropertyName As String = "Mitarbeiter"
        Public Const PrjNrPropertyName As String = "PrjNr"
        Public Const PrjSuchbegriffPropertyName As String = "PrjSuchbegriff"
        Public Const ProjektPropertyName As String = "Projekt"
        Public Const ProjektÜberschriftPropertyName As String = "ProjektÜberschrift"
        Public Const QuelleBezPropertyName As String = "QuelleBez"
        Public Const QuelleEnumPropertyName As String = "QuelleEnum"
        Public Const RecordNrPropertyName As String = "RecordNr"
        Public Const ReparaturPropertyName As String = "Reparatur"
        Public Const TätigkeitPropertyName As String = "Tätigkeit"
        Public Const ZeitwertPropertyName As String = "Zeitwert"
        Public Const ZeitwertTabellePropertyName As String = "ZeitwertTabelle"
        ''' <summary>
        ''' These lookup objects are kept beside the entity. Projekt, Mitarbeiter and Lohnart push
        ''' their keys into it when set; ArbeitszeitGruppe is held only here and never reaches the
        ''' entity.
        ''' </summary>
        Private _ArbeitszeitGruppe As ArbeitszeitGruppe
        Private _Lohnart As DataObjects.Lohnart
        Private _Mitarbeiter As Mitarbeiter
        Private _Projekt As DataObjects.Projekt
        ''' <summary>
        ''' User name written to GeprüftVon when Geprüft is switched on; it is fixed at
        ''' construction.
        ''' </summary>
        Private _VelvelorBenutzer As String
        ''' <summary>
        ''' WithEvents ties the entity's PropertyChanged to Evt_Zeitwert_PropertyChanged; the
        ''' handler follows whatever entity the field holds.
        ''' </summary>
        Private WithEvents _Zeitwert As Zeitwert

        Public Property Arbeitszeit As Double
            Get
                Return _Zeitwert.Arbeitszeit
            End Get
            Set(value As Double)
                ' Every write-through setter follows this pattern: compare first so an equal value
                ' never touches the entity, and raise nothing here. The notification for
                ' Arbeitszeit and ArbeitszeitHHMM comes from the entity's PropertyChanged through
                ' the relay.
                If value <> _Zeitwert.Arbeitszeit Then _Zeitwert.Arbeitszeit = value
            End Set
        End Property

        Public Property ArbeitszeitGruppe As ArbeitszeitGruppe
            Get
                Return _ArbeitszeitGruppe
            End Get
            Set(value As ArbeitszeitGruppe)
                ' Not mirrored in the entity, so nothing will be relayed; the setter raises both
                ' its own name and the dependent ArbeitszeitGruppeBez.
                _ArbeitszeitGruppe = value
                OnPropertyChanged(ArbeitszeitGruppePropertyName)
                OnPropertyChanged(ArbeitszeitGruppeBezPropertyName)
            End Set
        End Property

        Public ReadOnly Property ArbeitszeitGruppeBez As String
            Get
                ' Returns Nothing while no group is assigned, so a null group is allowed.
                Return _ArbeitszeitGruppe?.Bezeichnung
            End Get
        End Property


        Public ReadOnly Property ArbeitszeitHHMM As String
            Get
                ' Computed on every read from the entity's Arbeitszeit hours; bindings learn of a
                ' change because the relay raises this name whenever Arbeitszeit changes.
                Return DateTimeFunctions.ConvertHoursToHHMMString(Me.Arbeitszeit, False)
            End Get
        End Property

        Public Property Beginn As DateTime
            Get
                Return _Zeitwert.Beginn
            End Get
            Set(value As DateTime)
                If value <> _Zeitwert.Beginn Then _Zeitwert.Beginn = value
            End Set
        End Property

        Public Property Bemerkung As String
            Get
                Return _Zeitwert.Bemerkung
            End Get
            Set(value As String)
                ' VB's string <> treats Nothing and String.Empty as equal, so swapping one for the
                ' other is not written; the same holds for every String setter in this class.
                If value <> _Zeitwert.Bemerkung Then _Zeitwert.Bemerkung = value
            End Set
        End Property

        Public ReadOnly Property Datum As Date
            Get
                ' Date part of Beginn with the time cut off; the relay raises Datum alongside
                ' Beginn, so it needs no setter.
                Return _Zeitwert.Beginn.Date
            End Get
        End Property

        Public Property DownloadAm As Nullable(Of DateTime)
            Get
                Return _Zeitwert.DownloadAm
            End Get
            Set(value As Nullable(Of DateTime))
                ' This is a nullable comparison: if either side is Nothing, value = DownloadAm
                ' yields Nothing, GetValueOrDefault turns it into False and Not into True, so the
                ' write happens. For example, when both are Nothing, Nothing is written again;
                ' only two equal dates skip the write.
                If Not (value = _Zeitwert.DownloadAm).GetValueOrDefault() Then _Zeitwert.DownloadAm = value
            End Set
        End Property

        Public Property DownloadVon As String
            Get
                Return _Zeitwert.DownloadVon
            End Get
            Set(value As String)
                If value <> _Zeitwert.DownloadVon Then _Zeitwert.DownloadVon = value
            End Set
        End Property

        Public Property Ende As DateTime
            Get
                Return _Zeitwert.Ende
            End Get
            Set(value As DateTime)
                If value <> _Zeitwert.Ende Then _Zeitwert.Ende = value
            End Set
        End Property

        Public Property Geprüft As Boolean
            Get
                ' No flag is stored: checked means GeprüftAm has a value, and the relay raises
                ' Geprüft whenever GeprüftAm changes.
                Return _Zeitwert.GeprüftAm.HasValue
            End Get
            Set(value As Boolean)
                ' Checking stamps the current time and _VelvelorBenutzer. Unchecking clears the time
                ' to Nothing and the user to String.Empty. If GeprüftVon was Nothing, that empty
                ' string does not count as a change.
                If value <> Me.Geprüft Then
                    ' The CType keeps the If result typed as Nullable(Of DateTime); a bare Nothing
                    ' would take the Date type of Date.Now and become Date.MinValue instead of
                    ' clearing the date.
                    GeprüftAm = If(value = False, CType(Nothing, Nullable(Of DateTime)), Date.Now)
                    ' Both assignments go through the public setters, so each is compared and
                    ' written separately, and the change to GeprüftAm raises Geprüft via the
                    ' relay.
                    GeprüftVon = If(value = True, _VelvelorBenutzer, String.Empty)
                End If
            End Set
        End Property

        Public Property GeprüftAm As Nullable(Of DateTime)
            Get
                Return _Zeitwert.GeprüftAm
            End Get
            Set(value As Nullable(Of DateTime))
                ' Same null-aware comparison as DownloadAm; a missing date on either side always
                ' causes a write.
                If Not (value = _Zeitwert.GeprüftAm).GetValueOrDefault() Then _Zeitwert.GeprüftAm = value
            End Set
        End Property

        Public Property GeprüftVon As String
            Get
                Return _Zeitwert.GeprüftVon
            End Get
            Set(value As String)
                If value <> _Zeitwert.GeprüftVon Then _Zeitwert.GeprüftVon = value
            End Set
        End Property

        ''' <summary>
        ''' The four Hat flags are computed from the matching Hinweis_ text and are true when that
        ''' text is neither Nothing nor empty; the relay raises each one together with its text.
        ''' </summary>
        Public ReadOnly Property HatFehler As Boolean
            Get
                Return Not String.IsNullOrEmpty(Me.Hinweis_Fehler)
            End Get
        End Property

        Public ReadOnly Property HatInfos As Boolean
            Get
                Return Not String.IsNullOrEmpty(Me.Hinweis_Info)
            End Get
        End Property

        Public ReadOnly Property HatWarnungen As Boolean
            Get
                Return Not String.IsNullOrEmpty(Me.Hinweis_Warnung)
            End Get
        End Property

        Public ReadOnly Property HatZeitüberschneidungen As Boolean
            Get
                Return Not String.IsNullOrEmpty(Me.Hinweis_Zeit)
            End Get
        End Property

        Public Property Hinweis_Fehler As String
            Get
                Return _Zeitwert.Hinweis_Fehler
            End Get
            Set(value As String)
                If value <> _Zeitwert.Hinweis_Fehler Then _Zeitwert.Hinweis_Fehler = value
            End Set
        End Property

        Public Property Hinweis_Info As String
            Get
                Return _Zeitwert.Hinweis_Info
            End Get
            Set(value As String)
                If value <> _Zeitwert.Hinweis_Info Then _Zeitwert.Hinweis_Info = value
            End Set
        End Property

        Public Property Hinweis_Warnung As String
            Get
                Return _Zeitwert.Hinweis_Warnung
            End Get
            Set(value As String)
                If value <> _Zeitwert.Hinweis_Warnung Then _Zeitwert.Hinweis_Warnung = value
            End Set
        End Property

        Public Property Hinweis_Zeit As String
            Get
                Return _Zeitwert.Hinweis_Zeit
            End Get
            Set(value As String)
                If value <> _Zeitwert.Hinweis_Zeit Then _Zeitwert.Hinweis_Zeit = value
            End Set
        End Property

        Public Property ID_Zeitwert As Integer
            Get
                Return _Zeitwert.ID_Zeitwert
            End Get
            Set(value As Integer)
                If value <> _Zeitwert.ID_Zeitwert Then _Zeitwert.ID_Zeitwert = value
            End Set
        End Property

        Public Property Import As Boolean
            Get
                Return _Zeitwert.Import
            End Get
            Set(value As Boolean)
                If value <> _Zeitwert.Import Then _Zeitwert.Import = value
            End Set
        End Property

        Public Property ImportiertAm As Nullable(Of DateTime)
            Get
                Return _Zeitwert.ImportiertAm
            End Get
            Set(value As Nullable(Of DateTime))
                ' Same null-aware check: it writes whenever either date is Nothing or the two
                ' differ.
                If Not (value = _Zeitwert.ImportiertAm).GetValueOrDefault() Then _Zeitwert.ImportiertAm = value
            End Set
        End Property

        Public Property ImportiertVon As String
            Get
                Return _Zeitwert.ImportiertVon
            End Get
            Set(value As String)
                If value <> _Zeitwert.ImportiertVon Then _Zeitwert.ImportiertVon = value
            End Set
        End Property

        Public Property Lohnart As DataObjects.Lohnart
            Get
                Return _Lohnart
            End Get
            Set(value As DataObjects.Lohnart)
                ' Precondition: value must not be Nothing, since its Nummer is read at once. The
                ' number written into the entity is forwarded by the relay's default case if the
                ' entity raises it; Lohnart and LohnartBez are raised here because the entity has
                ' no such names.
                _Lohnart = value
                _Zeitwert.LohnartNr = _Lohnart.Nummer
                OnPropertyChanged(LohnartPropertyName)
                OnPropertyChanged(LohnartBezPropertyName)
            End Set
        End Property

        Public ReadOnly Property LohnartBez As String
            Get
                ' Reads from the held Lohnart object, which the constructor assigns, not from the
                ' entity.
                Return _Lohnart.Bezeichnung
            End Get
        End Property

        Public ReadOnly Property LohnartNr As String
            Get
                Return _Zeitwert.LohnartNr
            End Get
        End Property

        Public Property Mitarbeiter As Mitarbeiter
            Get
                Return _Mitarbeiter
            End Get
            Set(value As Mitarbeiter)
                _Mitarbeiter = value
                ' Same shape as Lohnart: value must not be Nothing, only Nummer reaches the
                ' entity, and MitarbeiterName is raised here because it reads the held object.
                _Zeitwert.MitarbeiterNr = _Mitarbeiter.Nummer
                OnPropertyChanged(MitarbeiterPropertyName)
                OnPropertyChanged(MitarbeiterNamePropertyName)
            End Set
        End Property

        Public ReadOnly Property MitarbeiterName As String
            Get
                Return _Mitarbeiter.Name1
            End Get
        End Property

        Public ReadOnly Property MitarbeiterNr As String
            Get
                Return _Zeitwert.MitarbeiterNr
            End Get
        End Property

        Public ReadOnly Property PrjNr As String
            Get
                Return _Zeitwert.PrjNr
            End Get
        End Property

        Public ReadOnly Property PrjSuchbegriff As String
            Get
                ' Read from the held project rather than the entity, which is why the Projekt
                ' setter, not the relay, raises this name.
                Return _Projekt.Suchbegriff
            End Get
        End Property

        Public Property Projekt As DataObjects.Projekt
            Get
                Return _Projekt
            End Get
            Set(value As DataObjects.Projekt)
                _Projekt = value
                ' A project assignment overwrites two entity fields, PrjNr and Reparatur.
                ' Reparatur has no setter here, so assigning a project is the only way this class
                ' changes it, and value must not be Nothing.
                _Zeitwert.PrjNr = _Projekt.PrjNr
                _Zeitwert.Reparatur = _Projekt.Reparatur
                OnPropertyChanged(ProjektPropertyName)
                OnPropertyChanged(ProjektÜberschriftPropertyName)
                OnPropertyChanged(PrjSuchbegriffPropertyName)
            End Set
        End Property

        Public ReadOnly Property ProjektÜberschrift As String
            Get
                ' Builds a caption framed by line breaks. For example, PrjNr P1 and Suchbegriff S1
                ' give CrLf P1 CrLf S1 CrLf: an empty first line, two text lines and a trailing
                ' break.
                Return vbCrLf & Projekt.PrjNr & vbCrLf & Projekt.Suchbegriff & vbCrLf
            End Get
        End Property

        Public ReadOnly Property QuelleBez As String
            Get
                ' An extension method called on the enum value supplies its description text; the
                ' relay raises this name whenever QuelleEnum changes.
                Return QuelleEnum.GetEnumDescription
            End Get
        End Property

        Public Property QuelleEnum As EnumZeitwertQuelle
            Get
                Return _Zeitwert.QuelleEnum
            End Get
            Set(value As EnumZeitwertQuelle)
                If value <> _Zeitwert.QuelleEnum Then _Zeitwert.QuelleEnum = value
            End Set
        End Property

        Public Property RecordNr As Integer
            Get
                Return _Zeitwert.RecordNr
            End Get
            Set(value As Integer)
                If value <> _Zeitwert.RecordNr Then _Zeitwert.RecordNr = value
            End Set
        End Property

        Public ReadOnly Property Reparatur As Boolean
            Get
                Return _Zeitwert.Reparatur
            End Get
        End Property

        Public Property Tätigkeit As String
            Get
                Return _Zeitwert.Tätigkeit
            End Get
            Set(value As String)
                If value <> _Zeitwert.Tätigkeit Then _Zeitwert.Tätigkeit = value
            End Set
        End Property

        ''' <summary>
        ''' Gives callers the wrapped entity itself; changes made directly on it still reach
        ''' bindings through the relay whenever the entity raises PropertyChanged.
        ''' </summary>
        Public ReadOnly Property Zeitwert As Zeitwert
            Get
                Return _Zeitwert
            End Get
        End Property

        Public Property ZeitwertTabelle As EnumZeitwertTabelle
            Get
                Return _Zeitwert.ZeitwertTabelle
            End Get
            Set(value As EnumZeitwertTabelle)
                If value <> _Zeitwert.ZeitwertTabelle Then _Zeitwert.ZeitwertTabelle = value
            End Set
        End Property

        Private Sub Evt_Zeitwert_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _Zeitwert.PropertyChanged
            ' Forwards the entity's property name unchanged, which requires the view-model
            ' properties to share the entity's names; the named cases also raise the derived
            ' property that reads the changed field.
            Select Case e.PropertyName
                Case ArbeitszeitPropertyName
                    Me.OnPropertyChanged(e.PropertyName)
                    Me.OnPropertyChanged(ArbeitszeitHHMMPropertyName)
                Case BeginnPropertyName
                    Me.OnPropertyChanged(e.PropertyName)
                    Me.OnPropertyChanged(DatumPropertyName)
                Case GeprüftAmPropertyName
                    Me.OnPropertyChanged(e.PropertyName)
                    Me.OnPropertyChanged(GeprüftPropertyName)
                Case Hinweis_FehlerPropertyName
                    Me.OnPropertyChanged(e.PropertyName)
                    Me.OnPropertyChanged(HatFehlerPropertyName)
                Case Hinweis_InfoPropertyName
                    Me.OnPropertyChanged(e.PropertyName)
                    Me.OnPropertyChanged(HatInfosPropertyName)
                Case Hinweis_WarnungPropertyName
                    Me.OnPropertyChanged(e.PropertyName)
                    Me.OnPropertyChanged(HatWarnungenPropertyName)
                Case Hinweis_ZeitPropertyName
                    Me.OnPropertyChanged(e.PropertyName)
                    Me.OnPropertyChanged(HatZeitüberschneidungenPropertyName)
                Case QuelleEnumPropertyName
                    Me.OnPropertyChanged(e.PropertyName)
                    Me.OnPropertyChanged(QuelleBezPropertyName)
                ' A change named Quelle matches this empty case and is dropped; without it, Case
                ' Else would forward it.
                Case "Quelle"
                Case Else
                    ' All remaining names, for example PrjNr, Reparatur or LohnartNr if the entity
                    ' raises them, are forwarded as they are.
                    Me.OnPropertyChanged(e.PropertyName)
            End Select

        End Sub

        ''' <summary>
        ''' Order matters: _Zeitwert is assigned first because the Projekt, Mitarbeiter and Lohnart
        ''' setters write keys into it and dereference their argument, so those three must be
        ''' non-null here. Since the WithEvents field is already set, any entity notifications from
        ''' those writes pass through the relay.
        ''' </summary>
        Public Sub New(pZeitwert As Zeitwert, pProjekt As DataObjects.Projekt, pMitarbeiter As Mitarbeiter, pLohnart As DataObjects.Lohnart, pArbeitszeitGruppe As ArbeitszeitGruppe, pstrVelvelorBenutzer As String)
            _Zeitwert = pZeitwert
            _VelvelorBenutzer = pstrVelvelorBenutzer
            Me.Projekt = pProjekt
            Me.Mitarbeiter = pMitarbeiter
            Me.Lohnart = pLohnart
            ' Nothing is accepted for the group, since only ArbeitszeitGruppeBez dereferences it
            ' and does so with the ?. operator.
            Me.ArbeitszeitGruppe = pArbeitszeitGruppe
        End Sub

    End Class
End Namespace
