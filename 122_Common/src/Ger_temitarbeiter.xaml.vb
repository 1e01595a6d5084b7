' Lets the user assign an employee to each device registration of types "Z", "T" and "A" and
' stores the assignments on the web server. InitControls loads the existing device-employee pairs,
' the registrations and the employees with IstEingestellt set. It puts a "keine Zuordnung..."
' entry with an empty Nummer at the top of the employee list and builds one view model per device,
' preselecting the stored employee or that entry. OK sends one pair of device ID and employee
' number for every row, then closes. The AutoCompleteTextBox handlers select the editor's whole
' text when it gains focus.
Imports System.Windows
Imports Common.VB.Dialogs
Imports EvdaVel.Shared
Imports EvdaVel.Shared.Models
Imports EvdaVel.Synchro

Partial Public Class GerätMitarbeiter
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
    Private Sub Evt_AutoCompleteTextBox_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim uiTextBox As AutoCompleteTextBox.Editors.AutoCompleteTextBox

        uiTextBox = TryCast(sender, AutoCompleteTextBox.Editors.AutoCompleteTextBox)

        If IsNothing(uiTextBox) Then
            Exit Sub
        End If
        If Not IsNothing(uiTextBox.Editor) Then
            uiTextBox.Editor.SelectAll()
        End If
    End Sub
    Private Sub Evt_AutoCompleteTextBox_PreviewMouseDown(ByVal sender As Object, ByVal e As Windows.Input.MouseButtonEventArgs)
        Dim uiTextBox As AutoCompleteTextBox.Editors.AutoCompleteTextBox

        uiTextBox = TryCast(sender, AutoCompleteTextBox.Editors.AutoCompleteTextBox)
        If IsNothing(uiTextBox) Then
            Exit Sub
        End If
        ' Once the editor has keyboard focus, clicks pass through normally so the caret can be
        ' placed.
        If IsNothing(uiTextBox.Editor) OrElse uiTextBox.Editor.IsKeyboardFocusWithin Then
            Exit Sub
        End If

        'set focus and select all
        e.Handled = True
        uiTextBox.Editor.Focus()
    End Sub
    ''' <summary>
    ''' Evt_GerätMitarbeiter_ContentRendered: Initialisierung der Controls
    ''' </summary>
    Private Sub Evt_GerätMitarbeiter_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            '--- Init
            InitControls()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Evt_radbtnOKAbbrechen_Click: Ereignisbehandlung Klick auf 'OK'- und 'Abbrechen'- Schaltfläche.
    ''' </summary>
    Private Sub Evt_radbtnOKAbbrechen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click,
                                                                                             radbtnAbbrechen.Click
        Try
            If sender Is radbtnOK Then
                '--- Auf WebServer stellen
                Dim lst As List(Of (String, String))
                Dim r As String = ""

                With DirectCast(radgrdGerätMitarbeiter.ItemsSource, IEnumerable(Of ViewModels.GeraetMitarbeiterViewModel))
                    ' Every row is sent, not just edited ones. A device left on the placeholder
                    ' sends an empty Nummer, for example ("G1", ""). It sends Nothing only if no
                    ' employee is selected.
                    lst = .Select(Function(x) (x.Registrierung.GeräteID, x.MitarbeiterSelected?.Nummer)).ToList()
                End With

                SynchroData.SetDataGeräteMitarbeiterWebServer(lst, r)

                ' The upload reports failure through the ByRef string r. An empty string means
                ' success, and any text is wrapped as the inner exception.
                If Not String.IsNullOrEmpty(r) Then
                    Throw New Exception("Fehler beim Hochladen der Geräte-Mitarbeiter-Zuordnungen", New Exception(r))
                End If
            End If

            Me.Close()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub InitControls()
        Try
            Dim error1 As String = ""

            ' RecordNr given to the placeholder employee row.
            Const AB_geräteMitarbeiter = 0
            '--- Geräte-Zuordnung im WebServer:
            Dim geräteMitarbeiter = SynchroData.GetDataGeraeteMitarbeiterWebServer(error1)
            If Not String.IsNullOrEmpty(error1) Then
                Throw New Exception("Fehler beim Laden der Geräte-Mitarbeiter-Zuordnungen vom WebServer", New Exception(error1))
            End If
            '--- Alle Geräte im WebServer:
            Dim listReg = SynchroData.GetDataRegistrierungWebServer({"Z", "T", "A"}.ToList())
            Dim listMitarbeiter = SynchroData.GetDataMitarbeiterStammdaten().
                    Where(Function(x) x.IstEingestellt).ToList()
            ' The placeholder goes in at index 0 so that the fallback below, listMitarbeiter(0),
            ' picks it.
            listMitarbeiter.Insert(0, New Common.VB.Data.Entities.Mitarbeiter() With {
                .RecordNr = AB_geräteMitarbeiter,
                .Nummer = "",
                .Name1 = "keine Zuordnung..."
            })

            Dim tmp As New ObjectModel.ObservableCollection(Of ViewModels.GeraetMitarbeiterViewModel)
            ' The ObservableCollection is bound before it is filled, so the grid shows each row as
            ' it is added.
            radgrdGerätMitarbeiter.ItemsSource = tmp
            For Each r In listReg
                Dim x As New ViewModels.GeraetMitarbeiterViewModel(r, listMitarbeiter)

                ' Devices are matched by GeräteID. If several assignments share an ID, only the
                ' first one counts.
                Dim g = geräteMitarbeiter.FirstOrDefault(Function(gm) gm.GeräteID = r.GeräteID)
                If Not IsNothing(g) Then
                    ' If the stored MitarbeiterNr belongs to an employee who was filtered out or
                    ' does not exist, this gives Nothing and the next line falls back to the
                    ' placeholder.
                    x.MitarbeiterSelected = listMitarbeiter.FirstOrDefault(Function(y) y.Nummer = g.MitarbeiterNr)
                End If
                If IsNothing(x.MitarbeiterSelected) Then x.MitarbeiterSelected = listMitarbeiter(0)

                tmp.Add(x)
            Next

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
End Class
