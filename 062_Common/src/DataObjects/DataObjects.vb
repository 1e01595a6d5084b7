' Plain data holders for the staff planner: construction managers, vehicles and machines, colours,
' crews with their staff, wage types, staff members and project kinds, most of them
' auto-properties with no logic. Only KolonnenplanungDetailInfo raises change notifications, and
' only when Dauer is set, at which point it also derives EndeDatum from StartDatum. Mitarbeiter
' offers Clone to copy a member's master data into a new instance.
Imports System.ComponentModel
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView


Namespace DataObjects
#Region "Struktur des Mitarbeiterplaner"
    Public Class Bauleiter
        Public Property Name() As String
        Public Property BauleiterPersNr As String
        Public Property IsChecked() As Boolean
    End Class
    ''' <summary>
    ''' Planning detail whose end is derived: EndeDatum is StartDatum plus Dauer days, computed only
    ''' at the moment Dauer is assigned.
    ''' </summary>
    Public Class KolonnenplanungDetailInfo
        Implements INotifyPropertyChanged


        Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
        ''' <summary>
        ''' Setting Dauer stores the value, notifies, recomputes EndeDatum and notifies again.
        ''' StartDatum has to be set first, because changing StartDatum or EndeDatum later raises
        ''' nothing and leaves the other two as they are. Example: a Dauer of 3 puts EndeDatum three
        ''' calendar days after StartDatum, 0 makes the two equal, and a negative value moves
        ''' EndeDatum before StartDatum.
        ''' </summary>
        Public Property Dauer() As Integer
            Get
                Return _Dauer
            End Get
            Set(value As Integer)
                _Dauer = value
                sendPropertyChanged("Dauer")
                Me.EndeDatum = DateAdd(DateInterval.Day, Me.Dauer, Me.StartDatum)
                sendPropertyChanged("EndeDatum")
            End Set
        End Property
        Public Property EndeDatum() As Date
        Public Property StartDatum() As Date

        Private _Dauer As Integer
        Private _KolonneAddNew As Boolean

        ''' <summary>
        ''' Friend and Overridable, so subclasses in the assembly can hook the notification; the
        ''' name passed in must match a property name for bindings to refresh.
        ''' </summary>
        Friend Overridable Sub sendPropertyChanged(sProp As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(sProp))
        End Sub
    End Class


    Public Class FahrzeugMaschine
        Public Property Anzeigen As Boolean
        Public Property Bezeichnung As String
        Public Property Checked As Boolean
        Public Property FahrerNummer As String
        Public Property FM_Index As Long

    End Class

    Public Class Farbe
        Public Property Bezeichnung As String
        Public Property Farbe As Windows.Media.Color
        Public Property SaveConfig As String

    End Class


    Public Class Kolonne
        Public Property Bezeichnung As String
        Public Property Index As Integer
        Public Property KO_Index As Integer
        Public Property KurzBezeichnung As String
        Public Property MediaBrush As Windows.Media.Brush
        Public Property MediaColor As Windows.Media.Color
        ''' <summary>
        ''' The list is not created here, so it is Nothing until a caller assigns one.
        ''' </summary>
        Public Property Mitarbeiter As List(Of Mitarbeiter)

    End Class
    Public Class KolonneMitarbeiter
        Public Property Bezeichnung As String
        Public Property KO_Index As Integer
        Public Property KurzBezeichnung As String
        Public Property Name1 As String
        Public Property Nummer As String

    End Class
    Public Class Lohnart
        Public Property Bezeichnung As String
        Public Property Nummer As String
        Public Property RecordNr As Integer
        Public Property StundenNichtRechnen As Boolean

    End Class

    Public Class Mitarbeiter

        ''' <summary>
        ''' Builds a new Mitarbeiter and copies Aktiv, both entry and exit dates, Geburtstag, Name1,
        ''' Nummer, RecordNr and Status; Checked, Farbe, ListIndexKolonne and ZusatzInfo stay at
        ''' their defaults in the copy.
        ''' </summary>
        Public Function Clone() As Mitarbeiter
            Dim myRes As New Mitarbeiter
            With myRes
                .Aktiv = Me.Aktiv
                .DatumAustritt = Me.DatumAustritt
                .DatumEintritt = Me._DatumEintritt
                .Geburtstag = Me.Geburtstag
                .Name1 = Me.Name1
                .Nummer = Me.Nummer
                .RecordNr = Me.RecordNr
                .Status = Me.Status
            End With
            Clone = myRes
        End Function
        Public Property Checked As Boolean
        Public Property DatumAustritt As Date?
        Public Property DatumEintritt As Date?
        Public Property Farbe As String
        Public Property Geburtstag As Date?
        Public Property ListIndexKolonne As Integer
        Public Property Name1 As String
        Public Property Nummer As String
        Public Property RecordNr As Long
        Public Property Status As Integer
        ''' <summary>
        ''' Public backing store of Aktiv; writing either one changes the same value.
        ''' </summary>
        Public Property _Aktiv As Boolean
        Public Property Aktiv As Boolean
            Get
                Return _Aktiv
            End Get
            Set(value As Boolean)
                _Aktiv = value
            End Set
        End Property
        Public Property ZusatzInfo As String

    End Class

    Public Class ProjektArt
        Public Property Aufwand As Integer
        Public Property Bezeichnung As String
        Public Property Checked As Boolean
        Public Property MediaBrush As Windows.Media.Brush
        Public Property MediaColor As Windows.Media.Color
        Public Property PA_Index As Long

    End Class
#End Region

End Namespace
