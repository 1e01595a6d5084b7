' Configuration window that searches for barcode scanners, imports or resets demo data and shows
' live logs of both. While the window is open it subscribes to the scan event and to the demo-data
' event. Each scan is appended as a line to a text buffer shown in a text box, and each demo
' message goes into a protocol list. The scanner test saves whether scanners were found in the
' user settings, then asks the main window to refresh its scanner status.
Imports System.Windows.Threading
Imports Common.VB.Dialogs
Imports Classes
Imports ScannerInterface.DataObjects

''' <summary>
''' Interaction logic for Konfiguration.xaml
''' </summary>
Public Class Konfiguration

    ''' <summary>
    ''' Its backing field _DeviceBuffer holds every scan line shown in txtScanEvents. GetScanInfo
    ''' appends to it and the clear link empties it.
    ''' </summary>
    Public Property DeviceBuffer As String

    ''' <summary>
    ''' Set to True after a successful demo import or reset. Nothing in this window sets it back to
    ''' False.
    ''' </summary>
    Public Property DataRefresh As Boolean

#Region "Eventhandler"

    Private Sub Event_radbtnScannerCheck_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' The wait cursor covers the whole scanner search, and Finally restores the default
            ' cursor even when the test throws.
            Me.Cursor = Input.Cursors.Wait

            Me.StartScannerTest()

        Catch exc As Exception
            CdMsgBox.ShowErr(exc, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    Private Sub Event_hypClearBuffer_Click(sender As Object, e As RoutedEventArgs) Handles hypClearBuffer.Click
        Try
            ''Buffer leeren
            Me._DeviceBuffer = String.Empty
            ' The text box is written through the application dispatcher, the same way GetScanInfo
            ' writes it.
            Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, Sub() Me.txtScanEvents.Text = Me._DeviceBuffer)
        Catch exc As Exception
            CdMsgBox.ShowErr(exc, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Subscriptions are made once the content is rendered and removed again in Closed, so the
    ''' window stops receiving scan and demo events after it closes.
    ''' </summary>
    Private Sub Event_Konfiguration_ContentRendered(sender As Object, e As EventArgs) Handles MyBase.ContentRendered
        Try
            'Event abonnieren
            AddHandler ScannerInterface.BarCode.SendScanInfo, AddressOf Me.GetScanInfo
            AddHandler DemoData.DemoInfoEvent, AddressOf Me.GetDemoInfo

        Catch exc As Exception
            CdMsgBox.ShowErr(exc, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_Konfiguration_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed
        Try
            'Event abbestellen
            RemoveHandler ScannerInterface.BarCode.SendScanInfo, AddressOf Me.GetScanInfo
            RemoveHandler DemoData.DemoInfoEvent, AddressOf Me.GetDemoInfo

        Catch exc As Exception
            CdMsgBox.ShowErr(exc, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radbtnDemoImportClear_Click(sender As Object, e As RoutedEventArgs)
        Try
            'Import von Demodaten aufrufen
            Dim lngControlID As Telerik.Windows.Controls.RadButton = CType(sender, Telerik.Windows.Controls.RadButton)
            ' One handler serves both buttons and branches on the sender's name, and a button with
            ' any other name does nothing. Only the import asks for confirmation first. The reset
            ' runs at once.
            Select Case lngControlID.Name
                Case "radbtnDemoImport"
                    Dim lngResult As MessageBoxResult = MessageBox.Show("Wollen Sie die Demodaten (betrifft nur Geräte) importieren?", "Import-Demodaten...", MessageBoxButton.YesNo, MessageBoxImage.Question)
                    If lngResult = MessageBoxResult.Yes Then
                        If Classes.DemoData.Import = True Then
                            'Daten aktualisieren
                            Me.DataRefresh = True
                        End If
                    End If

                Case "radbtnDemoReset"
                    If Classes.DemoData.Reset = True Then
                        'Daten aktualisieren
                        Me.DataRefresh = True
                    End If

            End Select

        Catch exc As Exception
            CdMsgBox.ShowErr(exc, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region


    Private Sub GetScanInfo(pobjEventData As Object, e As EventArgs)
        Try
            ' A line break goes only between entries. For example, scans "A" then "B" give "A" &
            ' vbCrLf & "B", with no leading or trailing break.
            If Not String.IsNullOrEmpty(Me._DeviceBuffer) Then Me._DeviceBuffer &= vbCrLf
            Me._DeviceBuffer &= String.Format("{0}", pobjEventData.ToString)
            ' Dispatcher.Invoke runs the assignment on the application dispatcher and waits for
            ' it, so the box is updated from whichever thread raises the event.
            Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, Sub() Me.txtScanEvents.Text = Me._DeviceBuffer)
        Catch exc As Exception
            MessageBox.Show(exc.Message, "Fehler...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub GetDemoInfo(pobjEventData As Object, e As EventArgs)
        Try
            Dim strData As String = pobjEventData.ToString
            With Me.radlstProtokoll
                ' An empty string is the signal to clear the protocol list. Any other text is
                ' appended as a new item.
                If strData = String.Empty Then
                    .Items.Clear()
                Else
                    .Items.Add(New Telerik.Windows.Controls.RadListBoxItem With {.Content = strData, .FontSize = 12I})
                End If

                ' The layout update is queued at Background priority, so it runs after pending
                ' higher-priority dispatcher work.
                .Dispatcher.Invoke(Sub() Me.RefreshDemoInfo(), DispatcherPriority.Background)
            End With
        Catch exc As Exception
            MessageBox.Show(exc.Message, "Fehler...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub RefreshDemoInfo()
        Me.radlstProtokoll.UpdateLayout()
    End Sub

    Private Sub StartScannerTest()
        Try
            Me.txtBarCodeScanners.Text = String.Empty

            ScannerInterface.ScanTools.GetScanners()
            ' Only the report text "OK" counts as success. If the report is OK but no scanners are
            ' found, neither the cleared text box nor the ScannerSupport setting changes. Any
            ' other report is shown as an error and switches support off.
            If ScannerInterface.ScanTools.ScanningReport = "OK" Then
                If ScannerInterface.ScanTools.Scanners.Count > 0 Then
                    Dim strInfo As String = String.Empty
                    For Each newScanner As BarCodeScanner In ScannerInterface.ScanTools.Scanners
                        strInfo &= String.Format("{0} - {1}{2}", newScanner.ScannerId, newScanner.ModelNo, vbCrLf)
                    Next

                    Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, Sub() Me.txtBarCodeScanners.Text = strInfo)
                    My.Settings.ScannerSupport = True
                    My.Settings.Save()
                End If

            Else
                Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, Sub() Me.txtBarCodeScanners.Text = String.Format("Fehler: {0}{1}", vbCrLf, ScannerInterface.ScanTools.ScanningReport))
                My.Settings.ScannerSupport = False
                My.Settings.Save()
            End If

            ' Runs after every test that completes without an exception, so the main window
            ' reflects the saved setting. The cast throws, and the error is shown, if the main
            ' window is not a Main.
            DirectCast(My.Application.MainWindow, Main).SetBarCodeScannerStatus()

        Catch exc As Exception
            CdMsgBox.ShowErr(exc, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
