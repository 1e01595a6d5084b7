''' <summary>
''' What a COM host calls on the InfoDBGrid control.
''' </summary>
Public Interface IInfoDBGrid
    Property Visible As Boolean
    Property Enabled As Boolean
    Property ForegroundColor As Integer
    Property BackgroundColor As Integer
    Property BackgroundImage As Image
    Sub Refresh()
    Property BearbeitenErlaubt As Boolean
    Property Bereich As String
    Property ButtonBereichBreite As Double
    Property DatabasePath As String
    Property DBProvider As String
    Property DruckenErlaubt As Boolean
    Property FirmenNr As Integer
    Property HinzufügenErlaubt As Boolean
    Property HwndParent As Integer
    ''' <summary>
    ''' Read-only here, so a host can query it but not set it.
    ''' </summary>
    ReadOnly Property IsDialog As Boolean
    Property KonfigÖffnenErlaubt As Boolean
    Property LöschenErlaubt As Boolean
    Property Nr As String
    Property SQLPassword As String
    Property SQLServer As String
    Property SQLUser As String
    Property StorageKey As String
    Property TelerikTheme As String
    ''' <summary>
    ''' InfoDBGridViewModel has members of the same names: there Einlesen replaces the listed values
    ''' from the database, and Übernehmen writes them back only when BearbeitenErlaubt is set, then
    ''' reads them again.
    ''' </summary>
    Sub EingabeWerteEinlesen()
    Sub EingabeWerteÜbernehmen()
End Interface
