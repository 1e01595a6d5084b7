' Declares, as part of the Main window class, Friend WithEvents references to its menu items,
' panels, grids, tab items, labels, a border, a bauleiter table and a hyperlink, so the class's
' other members can reach these elements and bind handlers to them with Handles clauses.
Imports System.Data.SqlClient
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.Controls
Imports AutoCompleteTextBox.Editors
Imports Telerik.Windows.Data
Imports Telerik.Windows.Controls.Charting
Imports Telerik.Windows
Imports Telerik.Windows.Documents.FormatProviders.Pdf
Imports Telerik.Windows.Controls.GridView
Imports SelectionChangedEventArgs = Telerik.Windows.Controls.SelectionChangedEventArgs
Imports System.Management
Imports CommonPlanBZP

Partial Public Class Main
    Inherits System.Windows.Window

#Region "Controls"

    ''' <summary>
    ''' Because these fields are WithEvents, assigning a new object to one moves every Handles-bound
    ''' handler from the old object to the new one, and assigning Nothing detaches them.
    ''' </summary>
    Friend WithEvents radmnuitmRefreshAll As Telerik.Windows.Controls.RadMenuItem
    Friend WithEvents radmnuitmInfo2 As Telerik.Windows.Controls.RadMenuItem
    Friend WithEvents radmnuitmWinPlaner As Telerik.Windows.Controls.RadMenuItem
    Friend WithEvents radmnuitmBeenden As Telerik.Windows.Controls.RadMenuItem
    Friend WithEvents lblEventHandler As System.Windows.Controls.Label
    Friend WithEvents stpAnsicht As System.Windows.Controls.StackPanel
    Friend WithEvents stpBauleiter As System.Windows.Controls.StackPanel
    Friend WithEvents borRepOrArbAuf As System.Windows.Controls.Border
    Friend WithEvents lblRepOrArbAuf As System.Windows.Controls.Label
    Friend WithEvents grdRepArbAuf As System.Windows.Controls.Grid
    Friend WithEvents grdStandardplanung As System.Windows.Controls.Grid
    Friend WithEvents grdKolonnenplanung As System.Windows.Controls.Grid
    Friend WithEvents radtabAnsichten As Telerik.Windows.Controls.RadTabControl
    Friend WithEvents radtabitmViewProjektkalender12Monate As Telerik.Windows.Controls.RadTabItem
    Friend WithEvents radtabitmViewProjektkalender As Telerik.Windows.Controls.RadTabItem
    Friend WithEvents radtabitmBauleiterGrid As Telerik.Windows.Controls.RadTabItem
    ''' <summary>
    ''' The Global qualifier is needed because the field has the same name as its type; without it,
    ''' the type name would be taken as the field.
    ''' </summary>
    Friend WithEvents ProjektÜbersichtBauleiterTabelle As Global.ProjektÜbersichtBauleiterTabelle
    Friend WithEvents radtabitmViewGeräte As Telerik.Windows.Controls.RadTabItem
    Friend WithEvents radtabitmViewMitarbeiter As Telerik.Windows.Controls.RadTabItem
    Friend WithEvents stpVisibleDays As System.Windows.Controls.StackPanel
    Friend WithEvents hypReferenzen As System.Windows.Documents.Hyperlink

#End Region

End Class
