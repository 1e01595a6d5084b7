Imports System.Windows
Imports DataObjects
Imports Telerik.Windows.Controls

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class DruckAuswahl
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents scrDruckAuswahl As System.Windows.Controls.ScrollViewer
    Friend WithEvents LayoutRoot As System.Windows.Controls.Grid
    Friend WithEvents radcboDruckListen As Telerik.Windows.Controls.RadComboBox
    Friend WithEvents stpExpanders As System.Windows.Controls.StackPanel
    Friend WithEvents radexpDruckArbeitseinteilungTag As Telerik.Windows.Controls.RadExpander
    Friend WithEvents btnPrintArbeitseinteilungTag As System.Windows.Controls.Button
    Friend WithEvents radArbeitseinteilungTagFormatQuer As System.Windows.Controls.RadioButton
    Friend WithEvents radArbeitseinteilungTagFormatHoch As System.Windows.Controls.RadioButton
    Friend WithEvents radArbeitseinteilungTagFormatA4 As System.Windows.Controls.RadioButton
    Friend WithEvents radArbeitseinteilungTagFormatA3 As System.Windows.Controls.RadioButton
    Friend WithEvents radnumArbeitseinteilungTagAnzSpalten As Telerik.Windows.Controls.RadNumericUpDown
    Friend WithEvents chkArbeitseinteilungTagBemerkSpalten As System.Windows.Controls.CheckBox
    Friend WithEvents radexpDruckArbeitseinteilungWoche As Telerik.Windows.Controls.RadExpander
    Friend WithEvents btnPrintArbeitseinteilungWoche As System.Windows.Controls.Button
    Friend WithEvents radcboArbeiteinteilungWocheKW As Telerik.Windows.Controls.RadComboBox
    Friend WithEvents radArbeitseinteilungWocheFormatA4 As System.Windows.Controls.RadioButton
    Friend WithEvents radArbeitseinteilungWocheFormatA3 As System.Windows.Controls.RadioButton
    Friend WithEvents chkArbeitseinteilungWocheInklSamstag As System.Windows.Controls.CheckBox
    Friend WithEvents radexpDruckTagesplanungProjektbezogen As Telerik.Windows.Controls.RadExpander
    Friend WithEvents btnPrintTagesplanungProjektbezogen As System.Windows.Controls.Button
    Friend WithEvents radgrdTagesPlanungProjektbezogen As Telerik.Windows.Controls.RadGridView
    Friend WithEvents radgrdcolSelectProjekt As Telerik.Windows.Controls.GridViewColumn
    Friend WithEvents radexpDruckKolonnenÜbersichtWoche As Telerik.Windows.Controls.RadExpander
    Friend WithEvents btnPrintKolonnenübersichtWoche As System.Windows.Controls.Button
    Friend WithEvents radcboKolonnenübersichtWocheKalenderwoche As Telerik.Windows.Controls.RadComboBox
    Friend WithEvents radKolonnenübersichtWocheFormatA4 As System.Windows.Controls.RadioButton
    Friend WithEvents radKolonnenübersichtWocheFormatA3 As System.Windows.Controls.RadioButton
    Friend WithEvents chkKolonnenübersichtWocheInklSamstag As System.Windows.Controls.CheckBox
    Friend WithEvents chkKolonnenübersichtWocheSeitenumbruchKolonne As System.Windows.Controls.CheckBox
    Friend WithEvents radexpDruckMitarbeiterÜbersichtMonat As Telerik.Windows.Controls.RadExpander
    Friend WithEvents btnPrintMitarbeiterübersichtMonat As System.Windows.Controls.Button
    Friend WithEvents radcboMitarbeiterübersichtMonat As Telerik.Windows.Controls.RadComboBox
    Friend WithEvents radexpDruckMitarbeiterÜbersichtJahr As Telerik.Windows.Controls.RadExpander
    Friend WithEvents btnPrintMitarbeiterübersichtJahr As System.Windows.Controls.Button
    Friend WithEvents radcboMitarbeiterÜbersichtJahr As Telerik.Windows.Controls.RadComboBox
    Friend WithEvents chkMitarbeiterÜbersichtJahrQ1 As System.Windows.Controls.CheckBox
    Friend WithEvents chkMitarbeiterÜbersichtJahrQ2 As System.Windows.Controls.CheckBox
    Friend WithEvents chkMitarbeiterÜbersichtJahrQ3 As System.Windows.Controls.CheckBox
    Friend WithEvents chkMitarbeiterÜbersichtJahrQ4 As System.Windows.Controls.CheckBox
    Friend WithEvents radexpDruckAbwesenheitJahresübersicht As Telerik.Windows.Controls.RadExpander
    Friend WithEvents btnPrintAbwesenheitJahresübersicht As System.Windows.Controls.Button
    Friend WithEvents radcboStdProjekte As Telerik.Windows.Controls.RadComboBox
    Friend WithEvents radcboMitarbeiter As Telerik.Windows.Controls.RadComboBox
    Friend WithEvents radcboKalenderjahr As Telerik.Windows.Controls.RadComboBox
    Friend WithEvents chkAbwesenheitJahresübersichtInklFeiertage As System.Windows.Controls.CheckBox
    Friend WithEvents chkAbwesenheitJahresübersichtNurAktiveMA As System.Windows.Controls.CheckBox
    Friend WithEvents radexpDruckDokumenationArbeitszeit As Telerik.Windows.Controls.RadExpander
    Friend WithEvents btnPrintDokumentationArbeitszeit As System.Windows.Controls.Button
    Friend WithEvents radcboMitarbeiterDokumentationArbeitszeit As Telerik.Windows.Controls.RadComboBox
    Friend WithEvents radcboMonatDokumentationArbeitszeit As Telerik.Windows.Controls.RadComboBox
    Friend WithEvents chkNurAktiveMADokumentationArbeitszeit As System.Windows.Controls.CheckBox
    Friend WithEvents radexpDruckZollListe As Telerik.Windows.Controls.RadExpander
    Friend WithEvents btnPrintZollListe As System.Windows.Controls.Button
    Friend WithEvents radcboMitarbeiterZollListe As Telerik.Windows.Controls.RadComboBox
    Friend WithEvents radcboMonatZollListe As Telerik.Windows.Controls.RadComboBox
    Friend WithEvents chkNurAktiveMAZollListe As System.Windows.Controls.CheckBox
    Friend WithEvents radexpDruckBilddoku As Telerik.Windows.Controls.RadExpander
    Friend WithEvents btnPrintBildDoku As System.Windows.Controls.Button
    Friend WithEvents radcboFormatBildDoku As Telerik.Windows.Controls.RadComboBox
    Friend WithEvents radcboProjektAuswahl As Telerik.Windows.Controls.RadComboBox
    Friend WithEvents radBildDokuKopftextRTF As System.Windows.Controls.RadioButton
    Friend WithEvents radBildDokuKopftextNotizen As System.Windows.Controls.RadioButton
    Friend WithEvents radBildDokuKopftextOhne As System.Windows.Controls.RadioButton
    Friend WithEvents btnBildDokuKopftextRTF As System.Windows.Controls.Button
    Friend WithEvents chkBildDokuBilderKomprimieren As System.Windows.Controls.CheckBox
    Friend WithEvents hypBildDokuProjekteAktualisieren As System.Windows.Documents.Hyperlink
    Friend WithEvents radexpDruckBautagebuchProjekt As Telerik.Windows.Controls.RadExpander
    Friend WithEvents btnPrintBautagebuchProjekt As System.Windows.Controls.Button
    Friend WithEvents radbtnBautagebuchProjektSuchen As Telerik.Windows.Controls.RadButton
    Friend WithEvents txbBautagebuchProjekt As System.Windows.Controls.TextBlock
    Friend WithEvents hypBautagebücherProjekteSuchenMarkieren As System.Windows.Documents.Hyperlink
    Friend WithEvents hypBautagebuchProjektSuchen As System.Windows.Documents.Hyperlink
    Friend WithEvents radgrdBautagebuchÜbersicht As Telerik.Windows.Controls.RadGridView
    Friend WithEvents radgrdcolSelect As Telerik.Windows.Controls.GridViewColumn
    Friend WithEvents radexpDruckBautagebuchTagesplanung As Telerik.Windows.Controls.RadExpander
    Friend WithEvents btnPrintBautagebuchTagesplanung As System.Windows.Controls.Button
    Friend WithEvents radcboBTBVariante As Telerik.Windows.Controls.RadComboBox
    Friend WithEvents chkBTBTätigkeiten As System.Windows.Controls.CheckBox
    Friend WithEvents chkBTBProjektnotizen As System.Windows.Controls.CheckBox
    Friend WithEvents chkBTBArbeitsnotizen As System.Windows.Controls.CheckBox
    Friend WithEvents chkBTBArbeitsfortschritte As System.Windows.Controls.CheckBox
    Friend WithEvents hypBautagebücherTagesplanungProjekteAktualisieren As System.Windows.Documents.Hyperlink
    Friend WithEvents hypBautagebücherTagesplanungProjekteMarkieren As System.Windows.Documents.Hyperlink
    Friend WithEvents radgrdBautagebuchTagesplanung As Telerik.Windows.Controls.RadGridView
    Friend WithEvents radgrdcolSelectTagesplanung As Telerik.Windows.Controls.GridViewColumn
    Friend WithEvents chkBTBDokuApp As System.Windows.Controls.CheckBox
    Friend WithEvents radexpDruckProjektStundenNachweis As Telerik.Windows.Controls.RadExpander
    Friend WithEvents btnPrintProjektStundenNachweis As System.Windows.Controls.Button
    Friend WithEvents raddtpProjektStundenNachweisDatumVon As Telerik.Windows.Controls.RadDatePicker
    Friend WithEvents raddtpProjektStundenNachweisDatumBis As Telerik.Windows.Controls.RadDatePicker

    Private _contentLoaded As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Creates the view model on first access when no DataContext is set. Any other DataContext
    ''' type fails the implicit conversion and throws.
    ''' </summary>
    ReadOnly Property VM As ViewModels.DruckAuswahlViewModel
        Get
            If IsNothing(DataContext) Then DataContext = New ViewModels.DruckAuswahlViewModel(AppSettings.Einstellungen)
            Return DataContext
        End Get
    End Property

    ''' <summary>
    ''' Starts the device list as an empty string rather than Nothing.
    ''' </summary>
    Private Sub InitControls()
        Try

            'alle List-Properties init
            VM.DokuAppDeviceList = String.Empty

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' ermittelt alle vorhandenen Bilder zum Projekt und übergibt Anzahl der vorhandenen Bilder
    ''' </summary>
    ''' <param name="pstrPrjNr">Projektnummer</param>
    ''' <param name="pbolReparatur">Ungleich Null, wenn das Repartur-Verzeichnis in den Bilder-Pfad einbezogen werden soll</param>
    ''' <returns>int</returns>
    Private Function GetAnzahlBilder(pstrPrjNr As String, pbolReparatur As Boolean) As Integer
        Try
            Dim strBilderPath As String = AppSettings.VelvelorDokuPath
            ' Matching ignores case and surrounding spaces, so a stored " p-12 " is found for
            ' "P-12". The path below uses pstrPrjNr exactly as passed.
            Dim prjRecord = AppSettings.ProjektList.Find(Function(m) (m.PrjNr.Trim.ToUpper = pstrPrjNr.ToUpper?.Trim))
            ' An unknown project or a project without a customer number counts as zero photos, and
            ' no error is shown.
            If IsNothing(prjRecord) Then Return 0
            If String.IsNullOrEmpty(prjRecord.KundenNr) Then Return 0
            Dim strKundenNr As String = prjRecord.KundenNr
            'Ordnermanne anpassen
            Select Case True
                Case strKundenNr.Trim.ToUpper.StartsWith("K")       'Kunde
                    ' The subfolder is appended directly, so VelvelorDokuPath has to end with a
                    ' backslash.
                    strBilderPath = strBilderPath & "Kunden\"
                    strKundenNr = strKundenNr.Substring(1)
                Case strKundenNr.Trim.ToUpper.StartsWith("I")       'Interessent
                    strBilderPath = strBilderPath & "Interessenten\"
                    strKundenNr = strKundenNr.Substring(1)
                Case strKundenNr.Trim.ToUpper.StartsWith("M")       'manuell
                    strBilderPath = strBilderPath & "Manuell\"
                Case Else                      'alle anderen
                    strBilderPath = strBilderPath & "Kunden\"

            End Select

            ' With VelvelorDokuPath "D:\Doku\", customer "K1234", project "P-12" and pbolReparatur
            ' False, this gives "D:\Doku\Kunden\1234\Projekt\P-12\Bilder".
            strBilderPath = strBilderPath & If(strBilderPath.EndsWith("\"), "", "\") & strKundenNr & "\" & If(pbolReparatur, "Reparatur", "Projekt") & "\" & pstrPrjNr & "\Bilder"

            ' Only files with the extensions in Settings._ImageExtensions are counted.
            Dim l = ScanDirectories.StartScan(strBilderPath, Settings._ImageExtensions)
            Return l.Count
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
            Return 0
        End Try
    End Function

    Private Sub Event_DruckAuswahl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' WPF can raise Loaded more than once, so the licence is checked again each time the
            ' control is shown.
            LizenzPruefung()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub LizenzPruefung()
        ' Abruf Lizenz-Freigabe für Stunden-Nachweis
        Dim StundNachweisChecked As Boolean
        ' Without licensing data the module is treated as not licensed.
        If IsNothing(AppSettings.Lizenzierung) Then
            StundNachweisChecked = False
        Else
            StundNachweisChecked = AppSettings.Lizenzierung.IstModulAktiviert(EnumModuls.Mod301_ProjektStundenNachweis)
        End If
        ' Collapsed also frees the layout space of the hours-report section, so the other
        ' expanders close up.
        Me.radexpDruckProjektStundenNachweis.Visibility = If(StundNachweisChecked, Visibility.Visible, Visibility.Collapsed)
    End Sub

    Private Sub Event_radcboFormatBildDoku_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles radcboFormatBildDoku.SelectionChanged
        Try
            ' SelectionChanged can fire while the XAML is still being set up. Leaving early keeps
            ' that initial selection from creating the view model through VM and from overwriting
            ' Modul.
            If Not IsLoaded Then Exit Sub
            Dim itm As RadComboBoxItem = TryCast(radcboFormatBildDoku.SelectedItem, RadComboBoxItem)
            ' Only RadComboBoxItem entries carry the format in Tag. Any other item is ignored.
            If IsNothing(itm) Then Exit Sub
            ' The Tag of the chosen item becomes the module used for the photo documentation
            ' printout.
            VM.DruckListen.Modul = itm.Tag
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
        End Try
    End Sub

End Class
