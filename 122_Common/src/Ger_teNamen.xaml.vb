' Shows device registrations of types "T" and "Z" from the web server in an editable grid and
' writes the edits back. ContentRendered triggers InitControls, which loads the list, clears every
' IsChanged flag and binds the list to the grid. Cell navigation opens the new cell for editing.
' The OK button uploads the list only if some row is flagged as changed. Both buttons then close
' the window.
Imports System.Windows
Imports Common.VB.Dialogs
Imports Telerik.Windows.Controls

Partial Public Class GeräteNamen
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
    ''' <summary>
    ''' Evt_GerätNamen_ContentRendered: Initialisierung der Controls
    ''' </summary>
    Private Sub Evt_GerätNamen_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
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
                '--- Für 'OK' alle geänderten Daten auf WebServer setzen
                Dim lstRegistrierungen As List(Of DataObjects.Registrierung)
                Dim lstRegistrierung_Changed As List(Of String)

                ' The cast relies on InitControls having bound a List(Of Registrierung). Any other
                ' collection type throws InvalidCastException, which is shown through the catch
                ' block.
                lstRegistrierungen = DirectCast(radgrdGeräteNamen.ItemsSource, List(Of DataObjects.Registrierung))

                ' The upload runs only when at least one row has IsChanged set. It passes the
                ' complete list together with the property names DeviceName and DisplayGPSMap.
                If Not IsNothing(lstRegistrierungen.Find(Function(fc) fc.IsChanged)) Then
                    lstRegistrierung_Changed = New List(Of String) From {"DeviceName",
                                                                         "DisplayGPSMap"}
                    SynchroData.SetDataRegistrierungenWebServer(DirectCast(radgrdGeräteNamen.ItemsSource, List(Of DataObjects.Registrierung)), lstRegistrierung_Changed)
                End If
            End If

            ' If the upload throws, this Close is skipped, so the window stays open after the
            ' error message.
            Me.Close()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub Evt_radgrdGeräteNamen_CurrentCellChanged(sender As Object, e As GridViewCurrentCellChangedEventArgs) Handles radgrdGeräteNamen.CurrentCellChanged
        Try
            If Not IsNothing(e.NewCell) Then
                ' Calling BeginEdit on every cell change puts a cell into edit mode as soon as it
                ' is clicked or reached by keyboard.
                radgrdGeräteNamen.BeginEdit()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub InitControls()
        Try
            Dim listR As List(Of DataObjects.Registrierung)

            listR = SynchroData.GetDataRegistrierungWebServer({"T", "Z"}.ToList())
            ' Clearing the flags right after loading means the check in the OK handler counts only
            ' changes made after this point.
            listR.ForEach(Sub(fc)
                              fc.IsChanged = False
                          End Sub)

            radgrdGeräteNamen.ItemsSource = listR
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
