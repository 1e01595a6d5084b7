' Module-level constants, brushes and an enum with no logic: fixed number strings, two parameter
' key names, three coloured brushes and a position kind.
Imports System.Windows.Media


Module Settings
    Public Const ProjektNrStandard As String = "99999999"
    Public Const MitarbeiterVorplanungNummer As String = "9999"
    Public Const ParaDateStart As String = "DateStart"
    Public Const ParaBauleiterNr As String = "BauleiterNummer"

    ''' <summary>
    ''' These brushes are public, unfrozen fields, so changing one changes it everywhere it is used.
    ''' </summary>
    Public scbDauerGT As New SolidColorBrush With {.Color = Colors.AliceBlue}
    Public scbDauerVM As New SolidColorBrush With {.Color = Colors.Gold}
    Public scbDauerNM As New SolidColorBrush With {.Color = Colors.LightGreen}

    Public Enum PositionTyp
        Mitarbeiter
        Fahrzeug
        Maschine
    End Enum


End Module
