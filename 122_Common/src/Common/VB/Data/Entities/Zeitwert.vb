' Models one time entry as a bindable object: a start and end time, the hours between them,
' descriptive and audit texts, and a source kept both as an enum and as its name. Beginn and Ende
' are cut to whole minutes and raised to at least 1900-01-01. Each of their setters moves the
' other time when needed, so Ende is never before Beginn. Arbeitszeit has no field and is read
' from and written through these two, while Quelle and QuelleEnum share the single _QuelleEnum
' field. Every change goes out through OnPropertyChanged from PropertyChangedBase, and unchanged
' values are skipped.
Option Explicit On
Option Infer Off
Option Strict On

Namespace Common.VB.Data.Entities
Public Class Zeitwert
    Inherits Common.VB.Classes.PropertyChangedBase


#Region "Konstanten"
    ''' <summary>
    ''' The PropertyName constants match the names the setters pass to OnPropertyChanged. The MaxLen
    ''' constants set how many characters Strings.Left keeps in each text setter.
    ''' </summary>
    Public Const ArbeitszeitPropertyName As String = "Arbeitszeit"
    Public Const BeginnPropertyName As String = "Beginn"
    Public Const BemerkungMaxLen As Integer = 100
    Public Const BemerkungPropertyName As String = "Bemerkung"
    Public Const DownloadAmPropertyName As String = "DownloadAm"
    Public Const DownloadVonMaxLen As Integer = 100
    Public Const DownloadVonPropertyName As String = "DownloadVon"
    Public Const EndePropertyName As String = "Ende"
    Public Const GeprüftAmPropertyName As String = "GeprüftAm"
    Public Const GeprüftVonMaxLen As Integer = 100
    Public Const GeprüftVonPropertyName As String = "GeprüftVon"
    Public Const Hinweis_FehlerPropertyName As String = "Hinweis_Fehler"
    Public Const Hinweis_InfoPropertyName As String = "Hinweis_Info"
    Public Const Hinweis_WarnungPropertyName As String = "Hinweis_Warnung"
    Public Const Hinweis_ZeitPropertyName As String = "Hinweis_Zeit"
    Public Const ID_ZeitwertPropertyName As String = "ID_Zeitwert"
    Public Const ImportiertAmPropertyName As String = "ImportiertAm"
    Public Const ImportiertVonMaxLen As Integer = 100
    Public Const ImportiertVonPropertyName As String = "ImportiertVon"
    Public Const ImportPropertyName As String = "Import"
    Public Const LohnartNrMaxLen As Integer = 4
    Public Const LohnartNrPropertyName As String = "LohnartNr"
    'entspricht LohnNrMaxLen
    Public Const MitarbeiterNrMaxLen As Integer = 4
    Public Const MitarbeiterNrPropertyName As String = "MitarbeiterNr"
    Public Const PosSchluesselMaxLen As Integer = 32
    Public Const PosSchluesselPropertyName As String = "PosSchluessel"
    Public Const PrjNrMaxLen As Integer = 8
    Public Const PrjNrPropertyName As String = "PrjNr"
    Public Const QuelleEnumPropertyName As String = "QuelleEnum"
    Public Const QuelleMaxLen As Integer = 100
    Public Const QuellePropertyName As String = "Quelle"
    Public Const RecordNrPropertyName As String = "RecordNr"
    Public Const ReparaturPropertyName As String = "Reparatur"
    Public Const TätigkeitMaxLen As Integer = 150
    Public Const TätigkeitPropertyName As String = "Tätigkeit"
    Public Const ZeitwertTabellePropertyName As String = "ZeitwertTabelle"

    'Werte müssen gleich sein wie value in database: CK_v4SynchDaten_Zeitwert_Beginn
    Public Shared ReadOnly BeginnMinVal As New Date(1900, 1, 1)

    'Werte müssen gleich sein wie value in database: CK_v4SynchDaten_Zeitwert_Ende
    Public Shared ReadOnly EndeMinVal As New Date(1900, 1, 1)
#End Region

#Region "Eigenschaften"
    ''' <summary>
    ''' Derived hours, not stored: both times start at 1900-01-01 00:00, so a new instance reports
    ''' 0.
    ''' </summary>
    Public Property Arbeitszeit As Double
        Get
            ' Example: Beginn 08:00 and Ende 16:30 give 8.5. Because the setters keep Ende at or
            ' after Beginn, the result is never negative.
            Return (Ende - Beginn).TotalHours
        End Get
        Set
            ' Writing hours moves Ende, never Beginn: setting 1.25 from Beginn 08:00 gives Ende
            ' 09:15. The Ende setter drops seconds, so 0.01 hours (36 seconds) reads back as 0. A
            ' negative value puts Ende before Beginn, and the Ende setter then pulls Beginn down
            ' to it: Beginn 10:00 with -2 leaves both at 08:00 and Arbeitszeit at 0.
            If Value <> Arbeitszeit Then
                Ende = Beginn.AddHours(Value)
            End If
        End Set
    End Property

    Private _Beginn As Date = #1900-01-01#

    Public Property Beginn As Date
        Get
            Return _Beginn
        End Get
        Set
            ' The early exit compares the untruncated value. So 08:00:30 against a stored 08:00
            ' passes, is cut back to 08:00, and still raises notifications.
            If Value = _Beginn Then Exit Property
            ' Seconds and milliseconds are dropped while the DateTimeKind is kept, so 08:14:59 is
            ' stored as 08:14.
            _Beginn = New DateTime(Value.Year, Value.Month, Value.Day, Value.Hour, Value.Minute, 0, 0, Value.Kind)
            ' Earlier dates are raised to 1900-01-01. This literal has the same value as
            ' BeginnMinVal but is written separately, so a change to the minimum must be made in
            ' both places.
            If (_Beginn < #1900-01-01#) Then _Beginn = #1900-01-01#
            OnPropertyChanged(NameOf(Beginn))
            ' Arbeitszeit is announced too because it is computed from Beginn.
            OnPropertyChanged(NameOf(Arbeitszeit))

            ' Moving Beginn past Ende pushes Ende along to the same time: Beginn 18:00 with Ende
            ' 17:00 leaves both at 18:00. The Ende setter's own check then finds them equal, so
            ' the two setters stop calling each other.
            If Beginn > Ende Then Ende = Beginn


        End Set
    End Property

    Private _Bemerkung As String = ""

    Public Property Bemerkung As String
        Get
            Return _Bemerkung
        End Get
        Set
            ' Bemerkung keeps at most 100 characters; longer text is cut without notice.
            Dim newValue As String = Strings.Left(Value, BemerkungMaxLen)
            If String.Equals(newValue, _Bemerkung) Then Exit Property
            _Bemerkung = newValue
            OnPropertyChanged(NameOf(Bemerkung))
        End Set
    End Property
    Private _DownloadAm As Date? = Nothing
    Public Property DownloadAm As Date?
        Get
            Return _DownloadAm
        End Get
        Set
            ' As with the other Date? properties, a comparison with Nothing on either side is not
            ' treated as equal, so such assignments always store and notify.
            If Value = _DownloadAm Then Exit Property
            _DownloadAm = Value
            OnPropertyChanged(NameOf(DownloadAm))
        End Set
    End Property

    Private _DownloadVon As String = ""

    Public Property DownloadVon As String
        Get
            Return _DownloadVon
        End Get
        Set
            Dim newValue As String = Strings.Left(Value, DownloadVonMaxLen)
            If String.Equals(newValue, _DownloadVon) Then Exit Property
            _DownloadVon = newValue
            OnPropertyChanged(NameOf(DownloadVon))
        End Set
    End Property


    ''' <summary>
    ''' Mirrors _Beginn: both start at 1900-01-01, which keeps Arbeitszeit at 0 until one of them is
    ''' set.
    ''' </summary>
    Private _Ende As Date = #1900-01-01#

    Public Property Ende As Date
        Get
            Return _Ende
        End Get
        Set
            If Value = _Ende Then Exit Property
            ' Ende is cut to whole minutes and clamped to 1900-01-01 the same way as Beginn.
            _Ende = New DateTime(Value.Year, Value.Month, Value.Day, Value.Hour, Value.Minute, 0, 0, Value.Kind)
            If (_Ende < #1900-01-01#) Then _Ende = #1900-01-01#
            OnPropertyChanged(NameOf(Ende))
            OnPropertyChanged(NameOf(Arbeitszeit))

            ' Moving Ende before Beginn pulls Beginn back to it, so shortening an entry below zero
            ' collapses it to a zero-length entry at the new end time.
            If Ende < Beginn Then Beginn = Ende
        End Set
    End Property
    Private _GeprüftAm As Date? = Nothing
    Public Property GeprüftAm As Date?
        Get
            Return _GeprüftAm
        End Get
        Set
            If Value = _GeprüftAm Then Exit Property
            _GeprüftAm = Value
            OnPropertyChanged(NameOf(GeprüftAm))
        End Set
    End Property

    Private _GeprüftVon As String = ""

    Public Property GeprüftVon As String
        Get
            Return _GeprüftVon
        End Get
        Set
            Dim newValue As String = Strings.Left(Value, GeprüftVonMaxLen)
            If String.Equals(newValue, _GeprüftVon) Then Exit Property
            _GeprüftVon = newValue
            OnPropertyChanged(NameOf(GeprüftVon))
        End Set
    End Property

    Private _Hinweis_Fehler As String = ""
    Public Property Hinweis_Fehler As String
        Get
            Return _Hinweis_Fehler
        End Get
        Set
            ' The Hinweis texts only map Nothing to "" and have no length limit.
            Dim newValue As String = If(Value, "")
            If String.Equals(newValue, _Hinweis_Fehler) Then Exit Property
            _Hinweis_Fehler = newValue
            OnPropertyChanged(NameOf(Hinweis_Fehler))
        End Set
    End Property

    Private _Hinweis_Info As String = ""
    Public Property Hinweis_Info As String
        Get
            Return _Hinweis_Info
        End Get
        Set
            Dim newValue As String = If(Value, "")
            If String.Equals(newValue, _Hinweis_Info) Then Exit Property
            _Hinweis_Info = newValue
            OnPropertyChanged(NameOf(Hinweis_Info))
        End Set
    End Property
    Private _Hinweis_Warnung As String = ""
    Public Property Hinweis_Warnung As String
        Get
            Return _Hinweis_Warnung
        End Get
        Set
            Dim newValue As String = If(Value, "")
            If String.Equals(newValue, _Hinweis_Warnung) Then Exit Property
            _Hinweis_Warnung = newValue
            OnPropertyChanged(NameOf(Hinweis_Warnung))
        End Set
    End Property
    Private _Hinweis_Zeit As String = ""
    Public Property Hinweis_Zeit As String
        Get
            Return _Hinweis_Zeit
        End Get
        Set
            Dim newValue As String = If(Value, "")
            If String.Equals(newValue, _Hinweis_Zeit) Then Exit Property
            _Hinweis_Zeit = newValue
            OnPropertyChanged(NameOf(Hinweis_Zeit))
        End Set
    End Property
    Private _ID_Zeitwert As Integer = 0

    Public Property ID_Zeitwert As Integer
        Get
            Return _ID_Zeitwert
        End Get
        Set
            If Value = _ID_Zeitwert Then Exit Property
            _ID_Zeitwert = Value
            OnPropertyChanged(NameOf(ID_Zeitwert))
        End Set
    End Property

    Private _Import As Boolean = False
    Public Property Import As Boolean
        Get
            Return _Import
        End Get
        Set
            If Value = _Import Then Exit Property
            _Import = Value
            OnPropertyChanged(NameOf(Import))
        End Set
    End Property

    Private _ImportiertAm As Date? = Nothing
    Public Property ImportiertAm As Date?
        Get
            Return _ImportiertAm
        End Get
        Set
            If Value = _ImportiertAm Then Exit Property
            _ImportiertAm = Value
            OnPropertyChanged(NameOf(ImportiertAm))
        End Set
    End Property

    Private _ImportiertVon As String = ""

    Public Property ImportiertVon As String
        Get
            Return _ImportiertVon
        End Get
        Set
            Dim newValue As String = Strings.Left(Value, ImportiertVonMaxLen)
            If String.Equals(newValue, _ImportiertVon) Then Exit Property
            _ImportiertVon = newValue
            OnPropertyChanged(NameOf(ImportiertVon))
        End Set
    End Property
    Private _LohnartNr As String = ""

    Public Property LohnartNr As String
        Get
            Return _LohnartNr
        End Get
        Set
            Dim newValue As String = Strings.Left(Value, LohnartNrMaxLen)
            If String.Equals(newValue, _LohnartNr) Then Exit Property
            _LohnartNr = newValue
            OnPropertyChanged(NameOf(LohnartNr))
        End Set
    End Property

    Private _MitarbeiterNr As String = ""

    Public Property MitarbeiterNr As String
        Get
            Return _MitarbeiterNr
        End Get
        Set
            ' MitarbeiterNr is cut to 4 characters, so "12345" is stored as "1234".
            Dim newValue As String = Strings.Left(Value, MitarbeiterNrMaxLen)
            If String.Equals(newValue, _MitarbeiterNr) Then Exit Property
            _MitarbeiterNr = newValue
            OnPropertyChanged(NameOf(MitarbeiterNr))
        End Set
    End Property

    Private _PosSchluessel As String = ""

    Public Property PosSchluessel As String
        Get
            Return _PosSchluessel
        End Get
        Set
            Dim newValue As String = Strings.Left(Value, PosSchluesselMaxLen)
            If String.Equals(newValue, _PosSchluessel) Then Exit Property
            _PosSchluessel = newValue
            OnPropertyChanged(NameOf(PosSchluessel))
        End Set
    End Property

    Private _PrjNr As String = ""

    Public Property PrjNr As String
        Get
            Return _PrjNr
        End Get
        Set
            ' PrjNr keeps only its first 8 characters.
            Dim newValue As String = Strings.Left(Value, PrjNrMaxLen)
            If String.Equals(newValue, _PrjNr) Then Exit Property
            _PrjNr = newValue
            OnPropertyChanged(NameOf(PrjNr))
        End Set
    End Property

    ''' <summary>
    ''' Quelle has no field of its own: it reads the name of _QuelleEnum.
    ''' </summary>
    Public Property Quelle As String
        Get
            Return _QuelleEnum.ToString
        End Get
        Set
            Dim newValue As String = Strings.Left(Value, QuelleMaxLen)
            ' Text equal to the current enum name changes nothing. Any other text is parsed, and
            ' both notifications are raised even when the parsed result leaves the enum where it
            ' was.
            If Not String.Equals(newValue, _QuelleEnum.ToString) Then
                ' Enum.TryParse is case-sensitive here. When parsing fails, it writes the enum's
                ' zero value into _QuelleEnum rather than keeping the previous one.
                System.Enum.TryParse(newValue, _QuelleEnum)
                OnPropertyChanged(NameOf(Quelle))
                OnPropertyChanged(NameOf(QuelleEnum))
            End If
        End Set
    End Property


    ''' <summary>
    ''' ZeitApp is the starting source, so Quelle reads "ZeitApp" on a new instance.
    ''' </summary>
    Private _QuelleEnum As EnumZeitwertQuelle = EnumZeitwertQuelle.ZeitApp

    Public Property QuelleEnum As EnumZeitwertQuelle
        Get
            Return _QuelleEnum
        End Get
        Set
            ' Changes through QuelleEnum also announce Quelle, since that property is read from
            ' the same field.
            If Value = _QuelleEnum Then Exit Property
            _QuelleEnum = Value
            OnPropertyChanged(NameOf(QuelleEnum))
            OnPropertyChanged(NameOf(Quelle))
        End Set
    End Property

    Private _RecordNr As Integer = 0
    Public Property RecordNr As Integer
        Get
            Return _RecordNr
        End Get
        Set
            If Value = _RecordNr Then Exit Property
            _RecordNr = Value
            OnPropertyChanged(NameOf(RecordNr))
        End Set
    End Property

    Private _Reparatur As Boolean = False

    Public Property Reparatur As Boolean
        Get
            Return _Reparatur
        End Get
        Set
            If Value = _Reparatur Then Exit Property
            _Reparatur = Value
            OnPropertyChanged(NameOf(Reparatur))
        End Set
    End Property

    Private _Tätigkeit As String = ""

    Public Property Tätigkeit As String
        Get
            Return _Tätigkeit
        End Get
        Set
            Dim newValue As String = Strings.Left(Value, TätigkeitMaxLen)
            If String.Equals(newValue, _Tätigkeit) Then Exit Property
            _Tätigkeit = newValue
            OnPropertyChanged(NameOf(Tätigkeit))
        End Set
    End Property

    ''' <summary>
    ''' Has no initializer, so a new instance holds the enum's zero value.
    ''' </summary>
    Private _ZeitwertTabelle As EnumZeitwertTabelle

    Public Property ZeitwertTabelle As EnumZeitwertTabelle
        Get
            Return _ZeitwertTabelle
        End Get
        Set
            If Value = _ZeitwertTabelle Then Exit Property
            _ZeitwertTabelle = Value
            OnPropertyChanged(NameOf(ZeitwertTabelle))
        End Set
    End Property
#End Region

End Class
End Namespace
