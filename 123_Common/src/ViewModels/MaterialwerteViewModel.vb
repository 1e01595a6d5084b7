' Binds one Materialwerte entity to a view, forwarding every property read and write directly to
' the wrapped Model so the entity changes immediately. Each setter exits when the value is
' unchanged; otherwise it stores the value before calling OnPropertyChanged with the matching name
' constant. No property derives from another: Summe, EK, VK, Menge and Rabatt are stored
' independently, so changing one neither recalculates nor announces the others.
Imports Common.VB.Classes
Imports Entities

Namespace ViewModels
Public Class MaterialwerteViewModel
    Inherits PropertyChangedBase

    ''' <summary>
    ''' Set only by the constructor; every property depends on it not being Nothing.
    ''' </summary>
    Private _Model As Materialwerte
    Public ReadOnly Property Model() As Materialwerte
        Get
            Return _Model
        End Get
    End Property

#Region "Properties"

    ''' <summary>
    ''' Each constant must keep the exact name of its property, because that text is what listeners
    ''' receive.
    ''' </summary>
    Public Const ArchivDMSGUIDPropertyName As String = "ArchivDMSGUID"
    Public Property ArchivDMSGUID() As String
        Get
            Return Model.ArchivDMSGUID
        End Get
        Set(ByVal value As String)
            ' Ordinal, case-sensitive comparison; Nothing over Nothing exits, but Nothing over an
            ' empty string writes and notifies.
            If String.Equals(value, Model.ArchivDMSGUID) Then Exit Property
            Model.ArchivDMSGUID = value
            OnPropertyChanged(ArchivDMSGUIDPropertyName)
        End Set
    End Property

    Public Const DatumPropertyName As String = "Datum"
    Public Property Datum() As Date?
        Get
            Return Model.Datum
        End Get
        Set(ByVal value As Date?)
            ' Lifted Date? comparison: if either side is Nothing the result is Nothing, which If
            ' treats as False, so the write and notification always happen in that case.
            If value = Model.Datum Then Exit Property
            Model.Datum = value
            OnPropertyChanged(DatumPropertyName)
        End Set
    End Property

    Public Const EKPropertyName As String = "EK"
    Public Property EK() As Double
        Get
            Return Model.EK
        End Get
        Set(ByVal value As Double)
            ' Exact Double equality: 2.5 over 2.5 exits, while any difference in the last bits, or
            ' NaN, is written and raised.
            If value = Model.EK Then Exit Property
            Model.EK = value
            OnPropertyChanged(EKPropertyName)
        End Set
    End Property

    Public Const ImpoFIBUPropertyName As String = "ImpoFIBU"
    Public Property ImpoFIBU() As Boolean
        Get
            Return Model.ImpoFIBU
        End Get
        Set(ByVal value As Boolean)
            If value = Model.ImpoFIBU Then Exit Property
            Model.ImpoFIBU = value
            OnPropertyChanged(ImpoFIBUPropertyName)
        End Set
    End Property

    Public Const ImportDatumPropertyName As String = "ImportDatum"
    Public Property ImportDatum() As String
        Get
            Return Model.ImportDatum
        End Get
        Set(ByVal value As String)
            ' ImportDatum is a String rather than a Date? like Datum, so it is compared character
            ' by character: two spellings of the same moment count as different values.
            If String.Equals(value, Model.ImportDatum) Then Exit Property
            Model.ImportDatum = value
            OnPropertyChanged(ImportDatumPropertyName)
        End Set
    End Property

    Public Const ImportFirmaPropertyName As String = "ImportFirma"
    Public Property ImportFirma() As Integer
        Get
            Return Model.ImportFirma
        End Get
        Set(ByVal value As Integer)
            ' Integer compared by value; no check that the number refers to anything.
            If value = Model.ImportFirma Then Exit Property
            Model.ImportFirma = value
            OnPropertyChanged(ImportFirmaPropertyName)
        End Set
    End Property

    Public Const LangtextPropertyName As String = "Langtext"
    Public Property Langtext() As String
        Get
            Return Model.Langtext
        End Get
        Set(ByVal value As String)
            If String.Equals(value, Model.Langtext) Then Exit Property
            Model.Langtext = value
            OnPropertyChanged(LangtextPropertyName)
        End Set
    End Property

    Public Const MengePropertyName As String = "Menge"
    Public Property Menge() As Double
        Get
            Return Model.Menge
        End Get
        Set(ByVal value As Double)
            ' Setting Menge does not update Summe; a caller that keeps Summe consistent must set
            ' it separately.
            If value = Model.Menge Then Exit Property
            Model.Menge = value
            OnPropertyChanged(MengePropertyName)
        End Set
    End Property

    Public Const MengenEinheitPropertyName As String = "MengenEinheit"
    Public Property MengenEinheit() As String
        Get
            Return Model.MengenEinheit
        End Get
        Set(ByVal value As String)
            ' Unit text is case-sensitive, so a unit written in different letter case counts as a
            ' new value.
            If String.Equals(value, Model.MengenEinheit) Then Exit Property
            Model.MengenEinheit = value
            OnPropertyChanged(MengenEinheitPropertyName)
        End Set
    End Property

    Public Const NrPropertyName As String = "Nr"
    Public Property Nr() As String
        Get
            Return Model.Nr
        End Get
        Set(ByVal value As String)
            If String.Equals(value, Model.Nr) Then Exit Property
            Model.Nr = value
            OnPropertyChanged(NrPropertyName)
        End Set
    End Property

    Public Const OPLieferantenBuchungsNrPropertyName As String = "OPLieferantenBuchungsNr"
    Public Property OPLieferantenBuchungsNr() As Integer
        Get
            Return Model.OPLieferantenBuchungsNr
        End Get
        Set(ByVal value As Integer)
            ' Compared only as an Integer; nothing here checks it against an existing booking.
            If value = Model.OPLieferantenBuchungsNr Then Exit Property
            Model.OPLieferantenBuchungsNr = value
            OnPropertyChanged(OPLieferantenBuchungsNrPropertyName)
        End Set
    End Property

    Public Const PosArtPropertyName As String = "PosArt"
    Public Property PosArt() As String
        Get
            Return Model.PosArt
        End Get
        Set(ByVal value As String)
            If String.Equals(value, Model.PosArt) Then Exit Property
            Model.PosArt = value
            OnPropertyChanged(PosArtPropertyName)
        End Set
    End Property

    Public Const PosNrPropertyName As String = "PosNr"
    Public Property PosNr() As String
        Get
            Return Model.PosNr
        End Get
        Set(ByVal value As String)
            ' PosNr and PosNrNeu are independent strings; changing one neither copies to nor
            ' notifies the other.
            If String.Equals(value, Model.PosNr) Then Exit Property
            Model.PosNr = value
            OnPropertyChanged(PosNrPropertyName)
        End Set
    End Property

    Public Const PosNrNeuPropertyName As String = "PosNrNeu"
    Public Property PosNrNeu() As String
        Get
            Return Model.PosNrNeu
        End Get
        Set(ByVal value As String)
            If String.Equals(value, Model.PosNrNeu) Then Exit Property
            Model.PosNrNeu = value
            OnPropertyChanged(PosNrNeuPropertyName)
        End Set
    End Property

    Public Const PreiseinheitPropertyName As String = "Preiseinheit"
    Public Property Preiseinheit() As Integer
        Get
            Return Model.Preiseinheit
        End Get
        Set(ByVal value As Integer)
            ' Zero or negative values are accepted unchecked; only equality with the stored value
            ' is tested.
            If value = Model.Preiseinheit Then Exit Property
            Model.Preiseinheit = value
            OnPropertyChanged(PreiseinheitPropertyName)
        End Set
    End Property

    Public Const PrjNrPropertyName As String = "PrjNr"
    Public Property PrjNr() As String
        Get
            Return Model.PrjNr
        End Get
        Set(ByVal value As String)
            If String.Equals(value, Model.PrjNr) Then Exit Property
            Model.PrjNr = value
            OnPropertyChanged(PrjNrPropertyName)
        End Set
    End Property

    Public Const PrjRecNrPropertyName As String = "PrjRecNr"
    Public Property PrjRecNr() As Integer
        Get
            Return Model.PrjRecNr
        End Get
        Set(ByVal value As Integer)
            If value = Model.PrjRecNr Then Exit Property
            Model.PrjRecNr = value
            OnPropertyChanged(PrjRecNrPropertyName)
        End Set
    End Property

    Public Const RabattPropertyName As String = "Rabatt"
    Public Property Rabatt() As Double
        Get
            Return Model.Rabatt
        End Get
        Set(ByVal value As Double)
            ' No range check; any Double, including negative values, is compared exactly and
            ' stored.
            If value = Model.Rabatt Then Exit Property
            Model.Rabatt = value
            OnPropertyChanged(RabattPropertyName)
        End Set
    End Property

    Public Const RapportPropertyName As String = "Rapport"
    Public Property Rapport() As Boolean
        Get
            Return Model.Rapport
        End Get
        Set(ByVal value As Boolean)
            ' Boolean: toggling from False to True and back raises two separate changes.
            If value = Model.Rapport Then Exit Property
            Model.Rapport = value
            OnPropertyChanged(RapportPropertyName)
        End Set
    End Property

    Public Const RecordNrPropertyName As String = "RecordNr"
    Public Property RecordNr() As Integer
        Get
            Return Model.RecordNr
        End Get
        Set(ByVal value As Integer)
            If value = Model.RecordNr Then Exit Property
            Model.RecordNr = value
            OnPropertyChanged(RecordNrPropertyName)
        End Set
    End Property

    Public Const ReparaturPropertyName As String = "Reparatur"
    Public Property Reparatur() As Boolean
        Get
            Return Model.Reparatur
        End Get
        Set(ByVal value As Boolean)
            If value = Model.Reparatur Then Exit Property
            Model.Reparatur = value
            OnPropertyChanged(ReparaturPropertyName)
        End Set
    End Property

    Public Const SummePropertyName As String = "Summe"
    Public Property Summe() As Double
        Get
            Return Model.Summe
        End Get
        Set(ByVal value As Double)
            ' Summe is stored as given; nothing in this class computes it from Menge, EK, VK or
            ' Rabatt.
            If value = Model.Summe Then Exit Property
            Model.Summe = value
            OnPropertyChanged(SummePropertyName)
        End Set
    End Property

    Public Const TitelPropertyName As String = "Titel"
    Public Property Titel() As String
        Get
            Return Model.Titel
        End Get
        Set(ByVal value As String)
            ' Case and spacing differences count as changes under the ordinal String.Equals.
            If String.Equals(value, Model.Titel) Then Exit Property
            Model.Titel = value
            OnPropertyChanged(TitelPropertyName)
        End Set
    End Property

    Public Const VKPropertyName As String = "VK"
    Public Property VK() As Double
        Get
            Return Model.VK
        End Get
        Set(ByVal value As Double)
            ' Same exact Double rule as EK; VK is not tied to EK, Rabatt or Summe.
            If value = Model.VK Then Exit Property
            Model.VK = value
            OnPropertyChanged(VKPropertyName)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' pModel is stored without a check; passing Nothing makes the first property access throw
    ''' NullReferenceException, and edits made here change the same entity object the caller passed
    ''' in.
    ''' </summary>
    Public Sub New(pModel As Materialwerte)
        MyBase.New()
        _Model = pModel
    End Sub


End Class
End Namespace
