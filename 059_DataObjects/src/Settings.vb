' Holds module-wide settings: WPF colors per position type and project state, a default window
' size, a change flag, working hours per day, folder subpaths, a row height, default assignment
' ids, the title code and two file extension lists. Module members are reachable by name from
' anywhere in the assembly. The Const values are fixed, while the colors, arrays and
' RegisterChanges are public fields that any caller can reassign at runtime.
Imports System.Windows.Media

Friend Module Settings
  ''' <summary>
  ''' Has no initializer, so it is Nothing until code assigns it.
  ''' </summary>
  Public _strFileNameEllapsedTime As String

  Public colorDefault As Color = Colors.Black
  Public colorTransparent As Color = Colors.Transparent

#Region "PositionTyp"
  ''' <summary>
  ''' Members default to 0, 1 and 2, and each has its own Default and Projekt color pair below.
  ''' </summary>
  Public Enum PositionTyp
    Mitarbeiter
    Fahrzeug
    Maschine
  End Enum

  Public colorMitarbeiterDefault As Color = Colors.Black
  Public colorMitarbeiterProjekt As Color = Colors.Blue
  Public colorFahrzeugDefault As Color = Colors.Black
  Public colorFahrzeugProjekt As Color = Colors.Blue
  Public colorMaschineDefault As Color = Colors.Black
  Public colorMaschineProjekt As Color = Colors.Blue

  ''' <summary>
  ''' Legt die Farbe für die die Anzeige Projekte fest ( Schriftzug im Kalender ) 
  ''' </summary>
  Public colorProjektDefault As Color = Colors.Black

  ''' <summary>
  ''' Legt die Frabe als Hintergrund fest wenn ein Projekt die Tagesplanung überschreitet
  ''' </summary>
  Public colorProjektTagesplanung As Color = Colors.DarkRed

  ''' <summary>
  ''' Hintergrundfarbe für Ab nächgster Woche geändert
  ''' </summary>
  Public colorBLTrue As Color = Colors.LightCoral
  Public colorTLTrue As Color = Colors.LightCoral
  Public colorNMTrue As Color = Colors.LightGreen

#End Region

#Region "Windows als Icon im Taskafleiste"
  Public dblDefaultWidthWinPlanerProjekt As Double = 320
  Public dblDefaultHeightWinPlanerProjekt As Double = 250
#End Region

#Region "Register Changes"
  'set to 'true' if you change the database content
  Public RegisterChanges As Boolean = False
#End Region

#Region "ArbeitsStunden pro Tag"
  Public Const ArbeitsstundenTag As Single = 8
#End Region

#Region "Type Pfade"
  ''' <summary>
  ''' Each path ends with a backslash, so a file name can be appended directly, e.g. "Kunden\" &amp;
  ''' name.
  ''' </summary>
  Public Const TypKundePath As String = "Kunden\"
  Public Const TypInteressentPath As String = "Interessenten\"
  Public Const TypManuellPath As String = "Manuell\"
#End Region

#Region "Tagesplanung RowHeight"
  Public Const RowHeightNotizen As Double = 45

#End Region

#Region "Standard Projekt Default ZuWeisung"
  ''' <summary>
  ''' The five assignment ids run consecutively from 1000 to 1004.
  ''' </summary>
  Public Const Standard_Projekt_Default_Mitarbeiter As Integer = 1000
  Public Const Standard_Projekt_Default_Mitarbeiter_Alternative_1 As Integer = 1001
  Public Const Standard_Projekt_Default_Mitarbeiter_Alternative_2 As Integer = 1002
  Public Const Standard_Projekt_Default_Mitarbeiter_Alternative_3 As Integer = 1003
  Public Const Standard_Projekt_Default_FahrzeugGerät As Integer = 1004

#End Region

#Region "Positionsart Titel"
  Public Const Positionsart_Titel As String = "T"
#End Region

#Region "Dokumente mit Galerieansicht öffnen"
  ''' <summary>
  ''' Entries are uppercase with a leading dot, so ".jpg" matches only after upper-casing.
  ''' </summary>
  Public _ImageExtensions() As String = {".BMP", ".JPG", ".PNG"}
  Public _SprachnotizenExtensions() As String = {".M4A", ".MP3", ".WAV"}
#End Region

End Module
