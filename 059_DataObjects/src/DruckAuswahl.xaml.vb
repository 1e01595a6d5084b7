' Code-behind for a print-selection user control that works through a view model it lazily creates
' as its own DataContext from the application settings. When the control loads, it shows or hides
' the project hours report option depending on the licence. Picking an entry in the
' image-documentation format combo box writes that entry's Tag into the view model's print-list
' module. A helper counts the image files in a project's folder, whose path is built from the
' customer number, and returns 0 on any failure.
Imports System.Windows
Imports DataObjects
Imports Telerik.Windows.Controls

Partial Public Class DruckAuswahl
    Inherits System.Windows.Controls.UserControl



    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Creates the view model on first access if no DataContext is set; an existing DataContext is
    ''' returned as it is, converted to the view model type.
    ''' </summary>
    ReadOnly Property VM As ViewModels.DruckAuswahlViewModel
        Get
            If IsNothing(DataContext) Then DataContext = New ViewModels.DruckAuswahlViewModel(AppSettings.Einstellungen)
            Return DataContext
        End Get
    End Property

    ''' <summary>
    ''' Every exception is shown in an error dialog rather than passed on to the caller.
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
            ' Matching ignores case and surrounding spaces on both sides, and the first matching
            ' project wins.
            Dim prjRecord = AppSettings.ProjektList.Find(Function(m) (m.PrjNr.Trim.ToUpper = pstrPrjNr.ToUpper?.Trim))
            If IsNothing(prjRecord) Then Return 0
            If String.IsNullOrEmpty(prjRecord.KundenNr) Then Return 0
            Dim strKundenNr As String = prjRecord.KundenNr
            'Ordnermanne anpassen
            Select Case True
                Case strKundenNr.Trim.ToUpper.StartsWith("K")       'Kunde
                    ' The subfolder is appended directly, so VelvelorDokuPath has to end with a
                    ' backslash.
                    strBilderPath = strBilderPath & "Kunden\"
                    strKundenNr = strKundenNr.Trim.Substring(1)
                Case strKundenNr.Trim.ToUpper.StartsWith("I")       'Interessent
                    strBilderPath = strBilderPath & "Interessenten\"
                    strKundenNr = strKundenNr.Trim.Substring(1)
                Case strKundenNr.Trim.ToUpper.StartsWith("M")       'manuell
                    strBilderPath = strBilderPath & "Manuell\"
                Case Else                      'alle anderen
                    strBilderPath = strBilderPath & "Kunden\"

            End Select

            ' With VelvelorDokuPath "D:\Doku\", customer "K1234", project "P-12" and pbolReparatur
            ' False, this gives "D:\Doku\Kunden\1234\Projekt\P-12\Bilder".
            strBilderPath = strBilderPath & If(strBilderPath.EndsWith("\"), "", "\") & strKundenNr & "\" & If(pbolReparatur, "Reparatur", "Projekt") & "\" & pstrPrjNr & "\Bilder"

            ' The count is the number of entries StartScan returns for that folder and the
            ' configured image extensions.
            Dim l = ScanDirectories.StartScan(strBilderPath, Settings._ImageExtensions)
            Return l.Count
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
            ' Errors are reported in a dialog and counted as no images.
            Return 0
        End Try
    End Function

    Private Sub Event_DruckAuswahl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            LizenzPruefung()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub LizenzPruefung()
        ' Abruf Lizenz-Freigabe für Stunden-Nachweis
        Dim StundNachweisChecked As Boolean
        If IsNothing(AppSettings.Lizenzierung) Then
            StundNachweisChecked = False
        Else
            StundNachweisChecked = AppSettings.Lizenzierung.IstModulAktiviert(Common.VB.Classes.EnumModul.ProjektStundenNachweis)
        End If
        ' The option is collapsed both when there is no licensing object and when the module is
        ' not activated.
        Me.radexpDruckProjektStundenNachweis.Visibility = If(StundNachweisChecked, Visibility.Visible, Visibility.Collapsed)
    End Sub

    Private Sub Event_radcboFormatBildDoku_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles radcboFormatBildDoku.SelectionChanged
        Try
            ' Selection changes raised before Loaded are ignored, so an initial selection set
            ' during XAML initialization does not overwrite the view model.
            If Not IsLoaded Then Exit Sub
            Dim itm As RadComboBoxItem = TryCast(radcboFormatBildDoku.SelectedItem, RadComboBoxItem)
            ' Selections that are not RadComboBoxItem entries leave the module unchanged.
            If IsNothing(itm) Then Exit Sub
            VM.DruckListen.Modul = itm.Tag
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
        End Try
    End Sub

End Class
