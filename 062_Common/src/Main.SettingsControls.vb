' Dokumentenmanagement API
Imports Dokumentenmanagement.API
Imports Dokumentenmanagement.API.Logic
Imports Dokumentenmanagement.API.Contract
Imports Dokumentenmanagement.API.Contract.Data
Imports Dokumentenmanagement.API.Contract.Data.DocumentManagement
Imports Dokumentenmanagement.API.Utils


' Anderes
Imports Microsoft.Win32
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView

Partial Public Class Main
    Inherits System.Windows.Window

#Region "XAML objects"

    ''' <summary>
    ''' WithEvents lets handlers in the other parts of this partial class attach through Handles
    ''' clauses. Assigning a different control to one of these fields detaches those handlers from
    ''' the old instance and attaches them to the new one. While a field is Nothing, no handler is
    ''' attached.
    ''' </summary>
    Friend WithEvents radobiKonfiguration As Telerik.Windows.Controls.RadOutlookBarItem
    Friend WithEvents radmnuFarben As Telerik.Windows.Controls.RadContextMenu
    Friend WithEvents radmnuitmCopy As Telerik.Windows.Controls.RadMenuItem

    ' Arbeitszeit


    ' Geräteplanung
    Friend WithEvents radbtnFarbenBauphasenÜbernehmen As Telerik.Windows.Controls.RadButton

    ' Farben
    ''' <summary>
    ''' The radio buttons, progress bars and threshold fields share only the suffixes 1 to 3 by
    ''' name. Renaming one set alone breaks any code that matches them by number.
    ''' </summary>
    Friend WithEvents radFarbeAuslastung1 As System.Windows.Controls.RadioButton
    Friend WithEvents radFarbeAuslastung2 As System.Windows.Controls.RadioButton
    Friend WithEvents radFarbeAuslastung3 As System.Windows.Controls.RadioButton
    Friend WithEvents radcolAuslastung As Telerik.Windows.Controls.RadColorSelector
    Friend WithEvents radbtnAmpelÜbernehmen As Telerik.Windows.Controls.RadButton


    ' Mitarbeiteransicht
    Friend WithEvents txbAnzahlMitarbeiterInfo As System.Windows.Controls.TextBlock
    Friend WithEvents radgrdMitarbeiter As Telerik.Windows.Controls.RadGridView
    Friend WithEvents radbtnMitarbeiterAnzahlÜbernehmen As Telerik.Windows.Controls.RadButton

    ' Feiertage
    Friend WithEvents txbHeaderFeiertage As System.Windows.Controls.TextBlock
    Friend WithEvents radcboFeiertageJahr As Telerik.Windows.Controls.RadComboBox
    Friend WithEvents radgrdFeiertage As Telerik.Windows.Controls.RadGridView

    ' Fahrtenbuch Auswertung
    Friend WithEvents hypCheckMitarbeiterbezüge As System.Windows.Documents.Hyperlink

    ' Chart
    Friend WithEvents radbtnAnsichtStandardKolonneÜbernehmen As Telerik.Windows.Controls.RadButton

    ' Gerüstplanung
    Friend WithEvents radbtnGerüstPlanungÜbernehmen As Telerik.Windows.Controls.RadButton

    ' Auswertung
    Friend WithEvents radtabChart As Telerik.Windows.Controls.RadTabControl

    ' Res: TAB - Mitarbeiter Auslastung ab Betrachtungszeitraum
    Friend WithEvents radtabitmAuslastungBeobachtungszeitraum As Telerik.Windows.Controls.RadTabItem

    ' Auswahl zus. DatePicker --> Past
    Friend WithEvents btnAuslastungOK As System.Windows.Controls.Button

    ' Res: TAB - Mitarbeiter Auslastung letzte 6 Monate

    ' Res: TAB - Projektarten in den letzten 6 Monaten

#End Region


End Class
