Imports System.Security
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.Controls.GridView
Imports Microsoft.Win32
Imports System
Imports System.Xaml
Imports System.Xml.Serialization
Imports System.Windows.Threading
Imports Common.VB.Classes
Imports DataObjects
Imports Enumerations
Imports Globals

''' <summary>
''' Interaction logic for Main.xaml
''' </summary>
Partial Public Class Main
    Inherits System.Windows.Window


#Region "Konstanten"
    ''' <summary>
    ''' As a WPF width this value is in device-independent units of 1/96 inch, so 320.0 is 320 / 96
    ''' = 3.33 inches at any screen DPI.
    ''' </summary>
    Private Const _dblDefaultWidthWinPlanerProjekt As Double = 320.0
    ''' <summary>
    ''' Same device-independent units as the default width above. 400.0 is 400 / 96 = 4.17 inches.
    ''' </summary>
    Private Const _dblColWidthBezeichnungMax As Double = 400.0      'Maximum (erlaubt) für Spalte "Bezeichnung" in Projekt-Gantt und Mitarbeiter-Gantt
    ''' <summary>
    ''' This matches the connection-string keyword for the database name. Connection-string keywords
    ''' are case-insensitive, so a text holding "Initial Catalog=" only matches this lower-case
    ''' value if the comparison ignores case.
    ''' </summary>
    Private Const _InitialCatalog As String = "initial catalog="

    ''' <summary>
    ''' Public constants are copied into every assembly that reads them when that assembly is
    ''' compiled. Changing one of these four values therefore also needs every such assembly to be
    ''' rebuilt. Any text that uses these names as parameter keys has to change with them.
    ''' </summary>
    Public Const ParaDateStart As String = "DateStart"
    Public Const ParaBauleiterNr As String = "BauleiterNummer"
    Public Const ParaPrjNrVelveLor As String = "PrjNr"
    Public Const ParaPrjRepVelveLor As String = "Reparatur"

#End Region

#Region "Felder"


    ''' <summary>
    ''' Unlike the timer above, this field is not WithEvents. Handlers for it can only be attached
    ''' with AddHandler, and they are not moved when the field is reassigned.
    ''' </summary>
    Private _dispTimer As DispatcherTimer

    Private _CustomFilterDescriptorProjekte As CustomFilterDescriptor
#End Region


#Region "Controls"

    '.Net/Xaml
    '---------
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Tk
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Xaml

    '.Net/Tk
    '.Net/Tk
    '.Net/Xaml
    '.Net/Tk
    '.Net/Tk
    '.Net/Xaml
    '.Net/Tk
    '.Net/Tk

    '.Net/Xaml
    '.Net/Tk
    '.Net/Xaml
    '.Net/Tk
    '.Net/Xaml
    '.Net/Tk
    '.Net/Xaml

    '.Net/Xaml
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Tk
    '.Net/Tk
    '.Net/Xaml
    '.Net/Tk
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Tk
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Xaml
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Xaml
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Xaml
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Tk
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk

    '.Net/Xaml
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Tk
    '.Net/Xaml
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Xaml


    '.Net/Tk
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Xaml

    '.Net/Xaml
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Tk
    '.Net/Tk
    '.Net/Xaml
    '.Net/Tk
    '.Net/Xaml
    '.Net/Tk
    '.Net/Tk
    '.Net/Xaml
    '.Net/Tk
#End Region


End Class
