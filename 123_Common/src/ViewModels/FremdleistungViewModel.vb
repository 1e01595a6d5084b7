' Presents one Fremdleistung entity to a bound view, passing every get and set straight through to
' the wrapped Model. A setter returns early when the new value equals the stored one; otherwise it
' writes the entity first and then calls OnPropertyChanged with the property's name constant, so
' listeners read the updated value. Only the constructor sets the Model reference.
Imports Common.VB.Classes
Imports Entities

Namespace ViewModels
Public Class FremdleistungViewModel
    Inherits PropertyChangedBase

    ''' <summary>
    ''' Never reassigned after construction; showing a different entity needs a new view model.
    ''' </summary>
    Private _Model As Fremdleistung
    Public ReadOnly Property Model() As Fremdleistung
        Get
            Return _Model
        End Get
    End Property

#Region "Properties"

    ''' <summary>
    ''' Name constants must keep matching their property names, because they are the text sent with
    ''' each change.
    ''' </summary>
    Public Const ArchivDMSGUIDPropertyName As String = "ArchivDMSGUID"
    Public Property ArchivDMSGUID() As String
        Get
            Return Model.ArchivDMSGUID
        End Get
        Set(ByVal value As String)
            ' Ordinal, case-sensitive String.Equals: Nothing equals Nothing, but Nothing against
            ' an empty string counts as a change.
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
            ' The nullable comparison yields Nothing when either date is Nothing, and If treats
            ' that as False, so such assignments always write and notify.
            If value = Model.Datum Then Exit Property
            Model.Datum = value
            OnPropertyChanged(DatumPropertyName)
        End Set
    End Property

    Public Const ImpoFIBUPropertyName As String = "ImpoFIBU"
    Public Property ImpoFIBU() As Boolean
        Get
            Return Model.ImpoFIBU
        End Get
        Set(ByVal value As Boolean)
            ' Boolean check: starting from False, setting True twice raises one change; setting
            ' False and then True again raises two more.
            If value = Model.ImpoFIBU Then Exit Property
            Model.ImpoFIBU = value
            OnPropertyChanged(ImpoFIBUPropertyName)
        End Set
    End Property

    Public Const NotizenPropertyName As String = "Notizen"
    Public Property Notizen() As String
        Get
            Return Model.Notizen
        End Get
        Set(ByVal value As String)
            If String.Equals(value, Model.Notizen) Then Exit Property
            Model.Notizen = value
            OnPropertyChanged(NotizenPropertyName)
        End Set
    End Property

    Public Const OPLieferantenBuchungsNrPropertyName As String = "OPLieferantenBuchungsNr"
    Public Property OPLieferantenBuchungsNr() As Integer
        Get
            Return Model.OPLieferantenBuchungsNr
        End Get
        Set(ByVal value As Integer)
            ' Compared only as an Integer; the setter performs no lookup to confirm that a
            ' matching booking exists.
            If value = Model.OPLieferantenBuchungsNr Then Exit Property
            Model.OPLieferantenBuchungsNr = value
            OnPropertyChanged(OPLieferantenBuchungsNrPropertyName)
        End Set
    End Property

    Public Const PosNrPropertyName As String = "PosNr"
    Public Property PosNr() As String
        Get
            Return Model.PosNr
        End Get
        Set(ByVal value As String)
            ' PosNr and PosNrNeu below are independent strings; setting one never updates or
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
    ''' <summary>
    ''' PrjNr is text while PrjRecNr is an Integer, so " 12" and "12" differ for PrjNr, but 12
    ''' always equals 12 here.
    ''' </summary>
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

    Public Const RechnungBetragPropertyName As String = "RechnungBetrag"
    Public Property RechnungBetrag() As Double
        Get
            Return Model.RechnungBetrag
        End Get
        Set(ByVal value As Double)
            ' Exact Double equality: 99.99 over 99.99 exits, while a recomputed value that is off
            ' in its last bits, or NaN, always counts as a change.
            If value = Model.RechnungBetrag Then Exit Property
            Model.RechnungBetrag = value
            OnPropertyChanged(RechnungBetragPropertyName)
        End Set
    End Property

    Public Const RechnungNrPropertyName As String = "RechnungNr"
    Public Property RechnungNr() As String
        Get
            Return Model.RechnungNr
        End Get
        Set(ByVal value As String)
            If String.Equals(value, Model.RechnungNr) Then Exit Property
            Model.RechnungNr = value
            OnPropertyChanged(RechnungNrPropertyName)
        End Set
    End Property

    Public Const RecordNrPropertyName As String = "RecordNr"
    Public Property RecordNr() As Integer
        Get
            Return Model.RecordNr
        End Get
        Set(ByVal value As Integer)
            ' RecordNr can be changed like any other field; the setter does not guard it.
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

    Public Const SubunternehmerPropertyName As String = "Subunternehmer"
    Public Property Subunternehmer() As String
        Get
            Return Model.Subunternehmer
        End Get
        Set(ByVal value As String)
            If String.Equals(value, Model.Subunternehmer) Then Exit Property
            Model.Subunternehmer = value
            OnPropertyChanged(SubunternehmerPropertyName)
        End Set
    End Property

    Public Const TitelPropertyName As String = "Titel"
    Public Property Titel() As String
        Get
            Return Model.Titel
        End Get
        Set(ByVal value As String)
            If String.Equals(value, Model.Titel) Then Exit Property
            ' Last property; like the others it writes through at once, with no stored original to
            ' undo to.
            Model.Titel = value
            OnPropertyChanged(TitelPropertyName)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' pModel is kept without a null check, so passing Nothing here makes the first property access
    ''' throw NullReferenceException.
    ''' </summary>
    Public Sub New(pModel As Fremdleistung)
        MyBase.New()
        _Model = pModel
    End Sub


End Class
End Namespace
