' Holds one WPF color for each kind of position and fills them from the "Farben" section of an INI
' file. The constructor loads them at once through ReadFromIni, which can be called again with
' another file to replace every value. GetPosArtFarbe then maps a position kind to one of these
' colors. Each color is stored as a whole number in VB RGB form and turned into a Color by
' VB6ColorToWPFColorConverter.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Windows.Media
Imports Common.VB.Converters
Imports Common.VB.Data.Entities.EnumPosArt
Namespace Common.VB.Classes
    Public Class PositionsFarben

        ''' <summary>
        ''' The public setters let callers change single colors after loading; a later ReadFromIni
        ''' call overwrites them all again.
        ''' </summary>
        Public Property Abschlag As Color
        Public Property Alternativ As Color
        Public Property Artikel As Color
        Public Property Datum As Color
        Public Property DiffIstMengeAufmass As Color
        Public Property DiffMatKostenMatAuf As Color
        Public Property FPGewinn As Color
        Public Property FPVerlust As Color
        Public Property Gewerk As Color
        Public Property Hauptposition As Color
        Public Property Intern As Color
        Public Property Kurztext As Color
        Public Property Leistung As Color
        Public Property Los As Color
        Public Property LVBaustein As Color
        Public Property ManPos As Color
        Public Property Nachtrag As Color
        Public Property Rapportposition As Color
        Public Property Summe As Color
        Public Property TechnPlatz As Color
        Public Property Titel As Color
        Public Property Umbruch As Color
        Public Property Zuschlag As Color

        ''' <summary>
        ''' Every property has a value after construction, since ReadFromIni assigns all of them in
        ''' one pass.
        ''' </summary>
        Public Sub New()
            ReadFromIni("")
        End Sub

        ''' <summary>
        ''' Sixteen position kinds have a case here, and some map to a property with a different
        ''' name: POSITION_INFO gives Intern, POSITION_PLATZ gives TechnPlatz, POSITION_MANUELL
        ''' gives ManPos.
        ''' </summary>
        Public Function GetPosArtFarbe(penuPosArt As Common.VB.Data.Entities.EnumPosArt) As Color
            Select Case (penuPosArt)
                Case POSITION_ARTIKEL
                    Return Me.Artikel
                Case POSITION_BAUSTEIN
                    Return Me.LVBaustein
                Case POSITION_DATUM
                    Return Me.Datum
                Case POSITION_GEWERK
                    Return Me.Gewerk
                Case POSITION_HAUPTPOSITION
                    Return Me.Hauptposition
                Case POSITION_INFO
                    Return Me.Intern
                Case POSITION_KURZTEXT
                    Return Me.Kurztext
                Case POSITION_LEISTUNG
                    Return Me.Leistung
                Case POSITION_MANUELL
                    Return Me.ManPos
                Case POSITION_NACHTRAG
                    Return Me.Nachtrag
                Case POSITION_LOS
                    Return Me.Los
                Case POSITION_PLATZ
                    Return Me.TechnPlatz
                Case POSITION_SUMME
                    Return Me.Summe
                Case POSITION_TITEL
                    Return Me.Titel
                Case POSITION_UMBRUCH
                    Return Me.Umbruch
                Case POSITION_ZUSCHLAG
                    Return Me.Zuschlag
            End Select
            ' Returned for any position kind without a case above; this result does not depend on
            ' the INI file.
            Return System.Windows.Media.Colors.Black
        End Function

        ''' <summary>
        ''' Each key is read as text with the string form of an RGB value passed as its default,
        ''' parsed to an Integer, then converted to a Color and stored.
        ''' </summary>
        Public Sub ReadFromIni(pstrIniFile As String)
            Const strSEKTION As String = "Farben"
            ' Reused for every key; Integer.TryParse sets it to 0 when parsing fails, so
            ' unreadable text yields the converter's result for 0 rather than the key's default.
            Dim itmpColor As Integer
            Dim clrconv As New VB6ColorToWPFColorConverter()
            ' RGB(0, 0, 0) is 0, so the default text for this key is "0".
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "Artikel", CStr(RGB(0, 0, 0)), pstrIniFile), itmpColor)
            Artikel = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "LVBaustein", CStr(RGB(0, 0, 0)), pstrIniFile), itmpColor)
            LVBaustein = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "Datum", CStr(RGB(0, 0, 0)), pstrIniFile), itmpColor)
            Datum = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
            ' RGB puts red in the low byte: RGB(255, 0, 255) = 255 + 255 * 65536 = 16711935, which
            ' is the default text passed here.
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "Gewerk", CStr(RGB(255, 0, 255)), pstrIniFile), itmpColor)
            Gewerk = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "Hauptposition", CStr(RGB(0, 0, 0)), pstrIniFile), itmpColor)
            Hauptposition = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
            ' RGB(255, 0, 0) = 255, so the default text for this key is "255".
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "Intern", CStr(RGB(255, 0, 0)), pstrIniFile), itmpColor)
            Intern = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "Kurztext", CStr(RGB(0, 0, 0)), pstrIniFile), itmpColor)
            Kurztext = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "Leistung", CStr(RGB(0, 0, 0)), pstrIniFile), itmpColor)
            Leistung = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "ManPos", CStr(RGB(0, 0, 0)), pstrIniFile), itmpColor)
            ManPos = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "Nachtrag", CStr(RGB(255, 0, 0)), pstrIniFile), itmpColor)
            Nachtrag = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "Los", CStr(RGB(255, 0, 255)), pstrIniFile), itmpColor)
            Los = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
            ' TechnPlatz is stored under its own key name, although GetPosArtFarbe reaches it
            ' through POSITION_PLATZ.
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "TechnPlatz", CStr(RGB(255, 0, 0)), pstrIniFile), itmpColor)
            TechnPlatz = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "Summe", CStr(RGB(255, 0, 255)), pstrIniFile), itmpColor)
            Summe = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "Titel", CStr(RGB(255, 0, 0)), pstrIniFile), itmpColor)
            Titel = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "Umbruch", CStr(RGB(255, 0, 255)), pstrIniFile), itmpColor)
            Umbruch = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
            ' Abschlag is read here although it is declared first among the properties; the
            ' reading order does not matter, because each key is independent.
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "Abschlag", CStr(RGB(255, 0, 255)), pstrIniFile), itmpColor)
            Abschlag = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "Rapportposition", CStr(RGB(0, 0, 0)), pstrIniFile), itmpColor)
            Rapportposition = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "Zuschlag", CStr(RGB(255, 0, 255)), pstrIniFile), itmpColor)
            Zuschlag = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
            ' FPGewinn and FPVerlust get the same default text, so they show the same color unless
            ' the INI file sets them apart.
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "FPGewinn", CStr(RGB(255, 0, 0)), pstrIniFile), itmpColor)
            FPGewinn = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "FPVerlust", CStr(RGB(255, 0, 0)), pstrIniFile), itmpColor)
            FPVerlust = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "Alternativ", CStr(RGB(0, 0, 0)), pstrIniFile), itmpColor)
            Alternativ = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
            ' Each assignment runs even when the read or parse fails, so no property keeps a value
            ' from an earlier ReadFromIni call.
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "DiffMatKostenMatAuf", CStr(RGB(0, 0, 0)), pstrIniFile), itmpColor)
            DiffMatKostenMatAuf = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
            ' Key and property names match for every entry, so adding a color takes one property,
            ' one read here and, if it belongs to a position kind, one case in GetPosArtFarbe.
            Integer.TryParse(IniFileHelper.ReadFromIni(strSEKTION, "DiffIstMengeAufmass", CStr(RGB(0, 0, 0)), pstrIniFile), itmpColor)
            DiffIstMengeAufmass = CType(clrconv.Convert(itmpColor, GetType(Int32), Nothing, Nothing), Color)
        End Sub

    End Class
End Namespace
