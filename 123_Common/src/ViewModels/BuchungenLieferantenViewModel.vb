' Wraps one BuchungenLieferanten entity so a bound view can edit it and be told of each change.
' Every property reads straight from the wrapped Model, and its setter writes through to that same
' object, so nothing is buffered and the entity itself changes at once. Each setter skips the
' write when the value is unchanged; otherwise it stores the value and then calls
' OnPropertyChanged from PropertyChangedBase with the matching name constant. The only state is
' the Model reference, which the constructor sets and nothing replaces.
Imports Common.VB.Classes
Imports Entities

Namespace ViewModels
Public Class BuchungenLieferantenViewModel
    Inherits PropertyChangedBase

    ''' <summary>
    ''' Held for the view model's whole life; there is no setter, so showing another entity means
    ''' creating a new view model.
    ''' </summary>
    Private _Model As BuchungenLieferanten
    Public ReadOnly Property Model() As BuchungenLieferanten
        Get
            Return _Model
        End Get
    End Property

#Region "Properties"

    ''' <summary>
    ''' Each name constant holds the exact text of its property's name and is what the setter passes
    ''' on, so renaming a property without its constant sends a name that no longer matches.
    ''' </summary>
    Public Const AngelegtWannPropertyName As String = "AngelegtWann"
    Public Property AngelegtWann() As Date?
        Get
            Return Model.AngelegtWann
        End Get
        Set(ByVal value As Date?)
            ' Lifted comparison on Date?: when either side is Nothing the result is Nothing, which
            ' If treats as False, so clearing an already empty date still writes and raises the
            ' change; only two equal dates exit early.
            If value = Model.AngelegtWann Then Exit Property
            Model.AngelegtWann = value
            ' Raised after the write, so a handler that reads AngelegtWann through the getter
            ' already sees the new value.
            OnPropertyChanged(AngelegtWannPropertyName)
        End Set
    End Property

    Public Const AngelegtWerPropertyName As String = "AngelegtWer"
    Public Property AngelegtWer() As Integer
        Get
            Return Model.AngelegtWer
        End Get
        Set(ByVal value As Integer)
            ' Integer equality: setting 5 over 5 returns at once, while 5 over 7 stores 5 and
            ' raises the AngelegtWer name.
            If value = Model.AngelegtWer Then Exit Property
            Model.AngelegtWer = value
            OnPropertyChanged(AngelegtWerPropertyName)
        End Set
    End Property

    Public Const ArchivDMSGUIDPropertyName As String = "ArchivDMSGUID"
    Public Property ArchivDMSGUID() As String
        Get
            Return Model.ArchivDMSGUID
        End Get
        Set(ByVal value As String)
            ' The shared String.Equals compares ordinally and case-sensitively and treats two
            ' Nothing values as equal, but it treats Nothing and an empty string as different, so
            ' replacing Nothing with an empty string still raises the change.
            If String.Equals(value, Model.ArchivDMSGUID) Then Exit Property
            Model.ArchivDMSGUID = value
            OnPropertyChanged(ArchivDMSGUIDPropertyName)
        End Set
    End Property

    Public Const BankPropertyName As String = "Bank"
    Public Property Bank() As String
        Get
            Return Model.Bank
        End Get
        Set(ByVal value As String)
            ' A value that differs only in letter case, such as "abc" over "ABC", counts as a
            ' change and is written.
            If String.Equals(value, Model.Bank) Then Exit Property
            Model.Bank = value
            OnPropertyChanged(BankPropertyName)
        End Set
    End Property

    Public Const BearbeitetWannPropertyName As String = "BearbeitetWann"
    Public Property BearbeitetWann() As Date?
        Get
            Return Model.BearbeitetWann
        End Get
        Set(ByVal value As Date?)
            ' Same nullable rule as AngelegtWann: Nothing on either side never exits early, so the
            ' write and the notification always happen.
            If value = Model.BearbeitetWann Then Exit Property
            Model.BearbeitetWann = value
            OnPropertyChanged(BearbeitetWannPropertyName)
        End Set
    End Property

    Public Const BearbeitetWerPropertyName As String = "BearbeitetWer"
    Public Property BearbeitetWer() As Integer
        Get
            Return Model.BearbeitetWer
        End Get
        Set(ByVal value As Integer)
            If value = Model.BearbeitetWer Then Exit Property
            Model.BearbeitetWer = value
            OnPropertyChanged(BearbeitetWerPropertyName)
        End Set
    End Property

    Public Const BemerkungPropertyName As String = "Bemerkung"
    Public Property Bemerkung() As String
        Get
            Return Model.Bemerkung
        End Get
        Set(ByVal value As String)
            ' No length limit or trimming; the text is stored exactly as given, so trailing spaces
            ' make a new value.
            If String.Equals(value, Model.Bemerkung) Then Exit Property
            Model.Bemerkung = value
            OnPropertyChanged(BemerkungPropertyName)
        End Set
    End Property

    Public Const BenutzerNummerPropertyName As String = "BenutzerNummer"
    Public Property BenutzerNummer() As Integer
        Get
            Return Model.BenutzerNummer
        End Get
        Set(ByVal value As Integer)
            If value = Model.BenutzerNummer Then Exit Property
            Model.BenutzerNummer = value
            OnPropertyChanged(BenutzerNummerPropertyName)
        End Set
    End Property

    Public Const BetragPropertyName As String = "Betrag"
    Public Property Betrag() As Double
        Get
            Return Model.Betrag
        End Get
        Set(ByVal value As Double)
            ' Double equality is exact: 10.0 over 10.0 exits, but 0.1 + 0.2 over 0.3 counts as a
            ' change because the two differ in their last bits, and NaN never equals itself, so
            ' assigning NaN always raises.
            If value = Model.Betrag Then Exit Property
            Model.Betrag = value
            OnPropertyChanged(BetragPropertyName)
        End Set
    End Property

    Public Const BuchungsartPropertyName As String = "Buchungsart"
    Public Property Buchungsart() As String
        Get
            Return Model.Buchungsart
        End Get
        Set(ByVal value As String)
            If String.Equals(value, Model.Buchungsart) Then Exit Property
            Model.Buchungsart = value
            OnPropertyChanged(BuchungsartPropertyName)
        End Set
    End Property

    Public Const BuchungsNrPropertyName As String = "BuchungsNr"
    Public Property BuchungsNr() As Integer
        Get
            Return Model.BuchungsNr
        End Get
        Set(ByVal value As Integer)
            ' BuchungsNr is the number the repository mock matches in GetByBuchungsNr, Update and
            ' Delete, so an Update issued after changing it looks for an entry that carries the
            ' new number.
            If value = Model.BuchungsNr Then Exit Property
            Model.BuchungsNr = value
            OnPropertyChanged(BuchungsNrPropertyName)
        End Set
    End Property

    Public Const BuchungsNrBezugPropertyName As String = "BuchungsNrBezug"
    Public Property BuchungsNrBezug() As Integer
        Get
            Return Model.BuchungsNrBezug
        End Get
        Set(ByVal value As Integer)
            ' A plain Integer with no link to BuchungsNr; changing one never writes or announces
            ' the other.
            If value = Model.BuchungsNrBezug Then Exit Property
            Model.BuchungsNrBezug = value
            OnPropertyChanged(BuchungsNrBezugPropertyName)
        End Set
    End Property

    Public Const DatevkontoPropertyName As String = "Datevkonto"
    Public Property Datevkonto() As Integer
        Get
            Return Model.Datevkonto
        End Get
        Set(ByVal value As Integer)
            ' Datevkonto is an Integer while Datevkonto2 below is a String, so the two setters use
            ' different equality rules.
            If value = Model.Datevkonto Then Exit Property
            Model.Datevkonto = value
            OnPropertyChanged(DatevkontoPropertyName)
        End Set
    End Property

    Public Const Datevkonto2PropertyName As String = "Datevkonto2"
    Public Property Datevkonto2() As String
        Get
            Return Model.Datevkonto2
        End Get
        Set(ByVal value As String)
            ' String rule: "0400" over "400" is a change, although both would equal 400 as
            ' numbers.
            If String.Equals(value, Model.Datevkonto2) Then Exit Property
            Model.Datevkonto2 = value
            OnPropertyChanged(Datevkonto2PropertyName)
        End Set
    End Property

    Public Const DatevSkontoKontoPropertyName As String = "DatevSkontoKonto"
    Public Property DatevSkontoKonto() As Integer
        Get
            Return Model.DatevSkontoKonto
        End Get
        Set(ByVal value As Integer)
            ' Same pairing as Datevkonto: this one compares as Integer, and DatevSkontoKonto2
            ' compares as text.
            If value = Model.DatevSkontoKonto Then Exit Property
            Model.DatevSkontoKonto = value
            OnPropertyChanged(DatevSkontoKontoPropertyName)
        End Set
    End Property

    Public Const DatevSkontoKonto2PropertyName As String = "DatevSkontoKonto2"
    Public Property DatevSkontoKonto2() As String
        Get
            Return Model.DatevSkontoKonto2
        End Get
        Set(ByVal value As String)
            If String.Equals(value, Model.DatevSkontoKonto2) Then Exit Property
            Model.DatevSkontoKonto2 = value
            OnPropertyChanged(DatevSkontoKonto2PropertyName)
        End Set
    End Property

    Public Const DatumPropertyName As String = "Datum"
    Public Property Datum() As Date?
        Get
            Return Model.Datum
        End Get
        Set(ByVal value As Date?)
            ' Nullable date again: a value equal to the stored one exits, but any assignment where
            ' either side is Nothing writes and notifies.
            If value = Model.Datum Then Exit Property
            Model.Datum = value
            OnPropertyChanged(DatumPropertyName)
        End Set
    End Property

    Public Const DokumentPropertyName As String = "Dokument"
    Public Property Dokument() As String
        Get
            Return Model.Dokument
        End Get
        Set(ByVal value As String)
            If String.Equals(value, Model.Dokument) Then Exit Property
            Model.Dokument = value
            OnPropertyChanged(DokumentPropertyName)
        End Set
    End Property

    Public Const FälligkeitPropertyName As String = "Fälligkeit"
    Public Property Fälligkeit() As Integer
        Get
            Return Model.Fälligkeit
        End Get
        Set(ByVal value As Integer)
            If value = Model.Fälligkeit Then Exit Property
            ' Zero or negative values are stored unchecked; the setter only compares and writes.
            Model.Fälligkeit = value
            OnPropertyChanged(FälligkeitPropertyName)
        End Set
    End Property

    Public Const LieferantNamePropertyName As String = "LieferantName"
    Public Property LieferantName() As String
        Get
            Return Model.LieferantName
        End Get
        Set(ByVal value As String)
            If String.Equals(value, Model.LieferantName) Then Exit Property
            ' LieferantName and the other LieferantXxx fields are independent strings; setting one
            ' does not refresh the others.
            Model.LieferantName = value
            OnPropertyChanged(LieferantNamePropertyName)
        End Set
    End Property

    Public Const LieferantNKZPropertyName As String = "LieferantNKZ"
    Public Property LieferantNKZ() As String
        Get
            Return Model.LieferantNKZ
        End Get
        Set(ByVal value As String)
            If String.Equals(value, Model.LieferantNKZ) Then Exit Property
            Model.LieferantNKZ = value
            OnPropertyChanged(LieferantNKZPropertyName)
        End Set
    End Property

    Public Const LieferantNrPropertyName As String = "LieferantNr"
    Public Property LieferantNr() As String
        Get
            Return Model.LieferantNr
        End Get
        Set(ByVal value As String)
            If String.Equals(value, Model.LieferantNr) Then Exit Property
            Model.LieferantNr = value
            OnPropertyChanged(LieferantNrPropertyName)
        End Set
    End Property

    Public Const LieferantOrtPropertyName As String = "LieferantOrt"
    Public Property LieferantOrt() As String
        Get
            Return Model.LieferantOrt
        End Get
        Set(ByVal value As String)
            If String.Equals(value, Model.LieferantOrt) Then Exit Property
            Model.LieferantOrt = value
            OnPropertyChanged(LieferantOrtPropertyName)
        End Set
    End Property

    Public Const LieferantPLZPropertyName As String = "LieferantPLZ"
    Public Property LieferantPLZ() As String
        Get
            Return Model.LieferantPLZ
        End Get
        Set(ByVal value As String)
            ' Kept as a String, so leading zeros survive, and "01234" and "1234" stay distinct
            ' values.
            If String.Equals(value, Model.LieferantPLZ) Then Exit Property
            Model.LieferantPLZ = value
            OnPropertyChanged(LieferantPLZPropertyName)
        End Set
    End Property

    Public Const LieferantStraßePropertyName As String = "LieferantStraße"
    Public Property LieferantStraße() As String
        Get
            Return Model.LieferantStraße
        End Get
        Set(ByVal value As String)
            If String.Equals(value, Model.LieferantStraße) Then Exit Property
            Model.LieferantStraße = value
            OnPropertyChanged(LieferantStraßePropertyName)
        End Set
    End Property

    Public Const MandatDatumPropertyName As String = "MandatDatum"
    Public Property MandatDatum() As Date?
        Get
            Return Model.MandatDatum
        End Get
        Set(ByVal value As Date?)
            ' Follows the nullable Date? rule described at AngelegtWann.
            If value = Model.MandatDatum Then Exit Property
            Model.MandatDatum = value
            OnPropertyChanged(MandatDatumPropertyName)
        End Set
    End Property

    Public Const MandatIDPropertyName As String = "MandatID"
    Public Property MandatID() As String
        Get
            Return Model.MandatID
        End Get
        Set(ByVal value As String)
            If String.Equals(value, Model.MandatID) Then Exit Property
            Model.MandatID = value
            OnPropertyChanged(MandatIDPropertyName)
        End Set
    End Property

    Public Const MWSTPropertyName As String = "MWST"
    Public Property MWST() As Double
        Get
            Return Model.MWST
        End Get
        Set(ByVal value As Double)
            ' No rounding or range check; whatever Double arrives is compared exactly and stored.
            If value = Model.MWST Then Exit Property
            Model.MWST = value
            OnPropertyChanged(MWSTPropertyName)
        End Set
    End Property

    Public Const ProjektNrPropertyName As String = "ProjektNr"
    Public Property ProjektNr() As String
        Get
            Return Model.ProjektNr
        End Get
        Set(ByVal value As String)
            If String.Equals(value, Model.ProjektNr) Then Exit Property
            Model.ProjektNr = value
            OnPropertyChanged(ProjektNrPropertyName)
        End Set
    End Property

    Public Const RechnungsNrPropertyName As String = "RechnungsNr"
    Public Property RechnungsNr() As String
        Get
            Return Model.RechnungsNr
        End Get
        Set(ByVal value As String)
            If String.Equals(value, Model.RechnungsNr) Then Exit Property
            Model.RechnungsNr = value
            OnPropertyChanged(RechnungsNrPropertyName)
        End Set
    End Property

    Public Const SkontoPropertyName As String = "Skonto"
    Public Property Skonto() As Double
        Get
            Return Model.Skonto
        End Get
        Set(ByVal value As Double)
            ' Exact Double comparison as for Betrag; a recomputed figure that differs in its last
            ' digits still counts as a change.
            If value = Model.Skonto Then Exit Property
            Model.Skonto = value
            OnPropertyChanged(SkontoPropertyName)
        End Set
    End Property

    Public Const SkontoZeitPropertyName As String = "SkontoZeit"
    Public Property SkontoZeit() As Integer
        Get
            Return Model.SkontoZeit
        End Get
        Set(ByVal value As Integer)
            ' Integer, compared by value; no range is enforced.
            If value = Model.SkontoZeit Then Exit Property
            Model.SkontoZeit = value
            OnPropertyChanged(SkontoZeitPropertyName)
        End Set
    End Property

    Public Const StatusExportRechnungPropertyName As String = "StatusExportRechnung"
    Public Property StatusExportRechnung() As Integer
        Get
            Return Model.StatusExportRechnung
        End Get
        Set(ByVal value As Integer)
            ' StatusExportRechnung is an Integer, while StatusRechnung below is a String, so only
            ' the latter treats case or spacing differences as changes.
            If value = Model.StatusExportRechnung Then Exit Property
            Model.StatusExportRechnung = value
            OnPropertyChanged(StatusExportRechnungPropertyName)
        End Set
    End Property

    Public Const StatusRechnungPropertyName As String = "StatusRechnung"
    Public Property StatusRechnung() As String
        Get
            Return Model.StatusRechnung
        End Get
        Set(ByVal value As String)
            If String.Equals(value, Model.StatusRechnung) Then Exit Property
            Model.StatusRechnung = value
            OnPropertyChanged(StatusRechnungPropertyName)
        End Set
    End Property

    Public Const ZahlungsArtPropertyName As String = "ZahlungsArt"
    Public Property ZahlungsArt() As String
        Get
            Return Model.ZahlungsArt
        End Get
        Set(ByVal value As String)
            If String.Equals(value, Model.ZahlungsArt) Then Exit Property
            ' Last property; like the others it writes through to the entity immediately, and no
            ' original value is kept to roll back to.
            Model.ZahlungsArt = value
            OnPropertyChanged(ZahlungsArtPropertyName)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' pModel is stored as given, with no check; every property reads through it, so passing
    ''' Nothing makes the first get or set throw NullReferenceException. The entity is shared rather
    ''' than copied, so edits made here show up in any other holder of the same object.
    ''' </summary>
    Public Sub New(pModel As BuchungenLieferanten)
        MyBase.New()
        _Model = pModel
    End Sub


End Class
End Namespace
