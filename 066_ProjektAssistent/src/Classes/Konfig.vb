' Holds display settings: number of decimal places, position colours, a user-defined order flag,
' title labels and a font size. Konfig raises PropertyChanged in every setter so that bound views
' refresh. The font size is stored in device-independent pixels, with point, heading and
' heading-point views derived from it. The size can only change through SetSchriftgroessePt, which
' converts points to pixels and announces all four size properties. PositionsFarben reads one
' colour per position kind from section "Farben" of an INI file when it is constructed, and
' GetPosArtFarbe maps a position kind to one of those colours.
Imports System.ComponentModel
Imports Common.Classes
Imports System.Windows
Imports Common.Dialogs
Imports Common.Converters
Imports System.Windows.Media

Namespace Classes
Public Class Konfig
    Inherits PropertyChangedBase

    Private _NKStellen As Integer
    Public Property NKStellen As Integer
        Get
            Return _NKStellen
        End Get
        Set(value As Integer)
            _NKStellen = value
            OnPropertyChanged("NKStellen")
        End Set
    End Property

    ''' <summary>
    ''' Only replacing the whole object raises a notification. PositionsFarben has plain
    ''' auto-properties, so changing a single colour inside it does not notify bindings.
    ''' </summary>
    Private _PositionsFarben As PositionsFarben
    Public Property PositionsFarben As PositionsFarben
        Get
            Return _PositionsFarben
        End Get
        Set(value As PositionsFarben)
            _PositionsFarben = value
            OnPropertyChanged("PositionsFarben")
        End Set
    End Property

    Private _ReihenfolgeBenutzerSpez As Boolean
    Public Property ReihenfolgeBenutzerSpez As Boolean
        Get
            Return _ReihenfolgeBenutzerSpez
        End Get
        Set(value As Boolean)
            _ReihenfolgeBenutzerSpez = value
            OnPropertyChanged("ReihenfolgeBenutzerSpez")
        End Set
    End Property

    Private _TitelBez As TitelBezeichnungen
    Public Property TitelBez As TitelBezeichnungen
        Get
            Return _TitelBez
        End Get
        Set(value As TitelBezeichnungen)
            _TitelBez = value
            OnPropertyChanged("TitelBez")
        End Set
    End Property

    ''' <summary>
    ''' Stored in pixels (1/96 inch). It stays 0 until SetSchriftgroessePt is first called.
    ''' </summary>
    Private _Schriftgroesse As Double
    Public ReadOnly Property Schriftgroesse As Double
        Get
            Return _Schriftgroesse
        End Get
    End Property

    ''' <summary>
    ''' Example: 16 px times 0.75 gives 12 pt.
    ''' </summary>
    Public ReadOnly Property SchriftgroessePt As Double
        Get
            Return PixelsToPoints(_Schriftgroesse)
        End Get
    End Property

    ''' <summary>
    ''' The heading is one point larger than the body text, capped at 16 pt (about 21.33 px).
    ''' Example: a 12 pt body is 16 px, plus 1.333 px gives 17.33 px, which is 13 pt. A body of 16
    ''' pt or more hits the cap, so the heading is 16 pt, no larger than the body.
    ''' </summary>
    Public ReadOnly Property SchriftgroesseUeberschrift As Double
        Get
            Return Math.Min(Schriftgroesse + PointsToPixels(1), PointsToPixels(16))
        End Get
    End Property

    Public ReadOnly Property SchriftgroesseUeberschriftPt As Double
        Get
            Return PixelsToPoints(SchriftgroesseUeberschrift)
        End Get
    End Property

    ''' <summary>
    ''' 72 points per inch divided by 96 pixels per inch gives 0.75.
    ''' </summary>
    Private Shared Function PixelsToPoints(pixels As Double) As Double
        Return pixels * 0.75
    End Function

    Private Shared Function PointsToPixels(points As Double) As Double
        ' The inverse of PixelsToPoints: 96 / 72 = 4/3.
        Return points * 1.3333333333333333
    End Function

    ''' <summary>
    ''' The two pixel properties and the two point properties derived from them are announced
    ''' here.
    ''' </summary>
    Public Sub SetSchriftgroessePt(pdblSetSchriftgroessePt As Double)

        ' Example: 9 pt becomes 12 px. No range check is made, so zero or negative values are
        ' stored as they are.
        _Schriftgroesse = PointsToPixels(pdblSetSchriftgroessePt)
        OnPropertyChanged("Schriftgroesse")
        OnPropertyChanged("SchriftgroesseUeberschrift")
        OnPropertyChanged("SchriftgroessePt")
        OnPropertyChanged("SchriftgroesseUeberschriftPt")

    End Sub

End Class

Public Class PositionsFarben

    Property Artikel As Color
    Property Leistung As Color
    Property ManPos As Color
    Property Titel As Color
    Property Summe As Color
    Property Zuschlag As Color
    Property Abschlag As Color
    Property Los As Color
    Property Gewerk As Color
    Property Hauptposition As Color
    Property Nachtrag As Color
    Property Intern As Color
    Property Datum As Color
    Property Umbruch As Color
    Property Kurztext As Color
    Property LVBaustein As Color
    Property TechnPlatz As Color
    Property FPGewinn As Color
    Property FPVerlust As Color
    Property Alternativ As Color
    Property DiffMatKostenMatAuf As Color
    Property Rapportposition As Color
    Property DiffIstMengeAufmass As Color

    Public Sub New()

        ' Loading happens in the constructor, so each new instance re-reads the settings.
        ReadFromIni("")

    End Sub

    ''' <summary>
    ''' Sixteen position kinds have a case here; the enum names Interna and ManuellePosition map to
    ''' the Intern and ManPos colours. Abschlag, FPGewinn, FPVerlust, Alternativ,
    ''' DiffMatKostenMatAuf, Rapportposition and DiffIstMengeAufmass have no case and can only be
    ''' read directly from their properties.
    ''' </summary>
    Public Function GetPosArtFarbe(penuPosArt As MeldaRo.Entities.ProjektPosition.EnumPositionArt) As Color

        Select Case penuPosArt

            Case MeldaRo.Entities.ProjektPosition.EnumPositionArt.Artikel
                Return Me.Artikel
            Case MeldaRo.Entities.ProjektPosition.EnumPositionArt.LVBaustein
                Return Me.LVBaustein
            Case MeldaRo.Entities.ProjektPosition.EnumPositionArt.Datum
                Return Me.Datum
            Case MeldaRo.Entities.ProjektPosition.EnumPositionArt.Gewerk
                Return Me.Gewerk
            Case MeldaRo.Entities.ProjektPosition.EnumPositionArt.Hauptposition
                Return Me.Hauptposition
            Case MeldaRo.Entities.ProjektPosition.EnumPositionArt.Interna
                Return Me.Intern
            Case MeldaRo.Entities.ProjektPosition.EnumPositionArt.Kurztext
                Return Me.Kurztext
            Case MeldaRo.Entities.ProjektPosition.EnumPositionArt.Leistung
                Return Me.Leistung
            Case MeldaRo.Entities.ProjektPosition.EnumPositionArt.ManuellePosition
                Return Me.ManPos
            Case MeldaRo.Entities.ProjektPosition.EnumPositionArt.Nachtrag
                Return Me.Nachtrag
            Case MeldaRo.Entities.ProjektPosition.EnumPositionArt.Los
                Return Me.Los
            Case MeldaRo.Entities.ProjektPosition.EnumPositionArt.TechnPlatz
                Return Me.TechnPlatz
            Case MeldaRo.Entities.ProjektPosition.EnumPositionArt.Summe
                Return Me.Summe
            Case MeldaRo.Entities.ProjektPosition.EnumPositionArt.Titel
                Return Me.Titel
            Case MeldaRo.Entities.ProjektPosition.EnumPositionArt.Umbruch
                Return Me.Umbruch
            Case MeldaRo.Entities.ProjektPosition.EnumPositionArt.Zuschlag
                Return Me.Zuschlag

        End Select

        ' Returned for any position kind without a case above.
        Return Colors.Black

    End Function

    ''' <summary>
    ''' Each key is read as text, with the default 0 or the VB colour constant vbRed or vbMagenta,
    ''' parsed to an integer and converted to a WPF Color.
    ''' </summary>
    Public Sub ReadFromIni(pstrIniFile As String)

        Try
            ' Shared by all reads. Integer.TryParse sets it to 0 when parsing fails, so a
            ' non-numeric entry gives the colour for 0, not the key's default.
            Dim inum As Integer

            ' Converts a VB6 integer colour into a WPF Color. It is called with no parameter or
            ' culture and its result is cast to Color.
            Dim conv As New VB6ColorToWPFColorConverter

            Dim setValue As String

            ' Example: with no "Artikel" entry the default "0" is returned, parsed to 0 and
            ' converted.
            setValue = IniFileHelper.ReadFromIni("Farben", "Artikel", CStr(0), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.Artikel = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)

            setValue = IniFileHelper.ReadFromIni("Farben", "LVBaustein", CStr(0), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.LVBaustein = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)

            setValue = IniFileHelper.ReadFromIni("Farben", "Datum", CStr(0), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.Datum = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)

            ' Unlike the keys that default to 0, Gewerk defaults to vbMagenta when the entry is
            ' missing.
            setValue = IniFileHelper.ReadFromIni("Farben", "Gewerk", CStr(vbMagenta), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.Gewerk = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)

            setValue = IniFileHelper.ReadFromIni("Farben", "Hauptposition", CStr(0), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.Hauptposition = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)

            setValue = IniFileHelper.ReadFromIni("Farben", "Intern", CStr(vbRed), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.Intern = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)

            setValue = IniFileHelper.ReadFromIni("Farben", "Kurztext", CStr(0), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.Kurztext = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)

            setValue = IniFileHelper.ReadFromIni("Farben", "Leistung", CStr(0), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.Leistung = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)

            setValue = IniFileHelper.ReadFromIni("Farben", "ManPos", CStr(0), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.ManPos = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)

            setValue = IniFileHelper.ReadFromIni("Farben", "Nachtrag", CStr(vbRed), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.Nachtrag = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)

            setValue = IniFileHelper.ReadFromIni("Farben", "Los", CStr(vbMagenta), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.Los = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)

            setValue = IniFileHelper.ReadFromIni("Farben", "TechnPlatz", CStr(vbRed), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.TechnPlatz = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)

            setValue = IniFileHelper.ReadFromIni("Farben", "Summe", CStr(vbMagenta), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.Summe = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)

            setValue = IniFileHelper.ReadFromIni("Farben", "Titel", CStr(vbRed), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.Titel = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)

            setValue = IniFileHelper.ReadFromIni("Farben", "Umbruch", CStr(vbMagenta), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.Umbruch = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)

            setValue = IniFileHelper.ReadFromIni("Farben", "Abschlag", CStr(vbMagenta), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.Abschlag = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)

            setValue = IniFileHelper.ReadFromIni("Farben", "Rapportposition", CStr(0), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.Rapportposition = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)

            setValue = IniFileHelper.ReadFromIni("Farben", "Zuschlag", CStr(vbMagenta), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.Zuschlag = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)

            setValue = IniFileHelper.ReadFromIni("Farben", "FPGewinn", CStr(vbRed), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.FPGewinn = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)

            setValue = IniFileHelper.ReadFromIni("Farben", "FPVerlust", CStr(vbRed), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.FPVerlust = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)

            setValue = IniFileHelper.ReadFromIni("Farben", "Alternativ", CStr(0), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.Alternativ = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)

            setValue = IniFileHelper.ReadFromIni("Farben", "DiffMatKostenMatAuf", CStr(0), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.DiffMatKostenMatAuf = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)

            setValue = IniFileHelper.ReadFromIni("Farben", "DiffIstMengeAufmass", CStr(0), pstrIniFile)
            Integer.TryParse(setValue, inum)
            Me.DiffIstMengeAufmass = CType(conv.Convert(inum, GetType(Integer), Nothing, Nothing), Color)


        Catch ex As Exception
            ' Any exception stops the sequence. Colours already read keep their values, and later
            ' ones stay at the default Color with all channels zero. The error is shown rather
            ' than thrown, so the constructor completes.
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

End Class
End Namespace
