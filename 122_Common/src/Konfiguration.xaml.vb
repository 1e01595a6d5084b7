' Lets the user view and edit the time-tracking settings: time lock, GPS tracking interval and
' whether GPS uses the customer or the site address. The settings are loaded into _Konfig once the
' window has rendered and shown in the controls. On OK they are copied back from the controls,
' saved, and then sent to the web server if the license check passes. Cancel closes the window
' without writing anything.
Imports System.Windows
Imports Calvario.AppLicenseCheck.Contract
Imports Common.VB.Data.Entities

Public Class Konfiguration
	''' <summary>
	''' Loaded in InitControls and changed in place on OK, so OK relies on the load having
	''' succeeded; if it is Nothing, OK fails into the error dialog.
	''' </summary>
	Private _Konfig As TeltaLiaCloudArbeitszeitKonfig

	Public Sub New()
		InitializeComponent()
	End Sub

	Private Sub Event_Konfiguration_ContentRendered(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ContentRendered
		Try

			Me.InitControls()

		Catch ex As Exception
			Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
		End Try
	End Sub

#Region "Init"

	Private Sub InitControls()
		Try
			Dim Meldung As String = ""
			Me._Konfig = SynchroData.GetDataArbZeitKonfig(Meldung)

			If Me._Konfig.ZeitLock = True Then
				optZeitLockTrue.IsChecked = True
				optZeitLockFalse.IsChecked = False
			Else
				optZeitLockTrue.IsChecked = False
				optZeitLockFalse.IsChecked = True
			End If
			radnumGPSIntervall.Value = Me._Konfig.GPSTrackingInterval
			' Only "B" selects the site option; any other stored value, including Nothing, selects
			' the customer option.
			If Me._Konfig.AdresseGPS = "B" Then
				optAdresseBaustelle.IsChecked = True
			Else
				optAdresseKunde.IsChecked = True
			End If
		Catch ex As Exception
			Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
		End Try
	End Sub

#End Region

#Region "Events"

	Private Sub Event_radnumGPSIntervall_ValueChanged(ByVal sender As Object, ByVal e As Telerik.Windows.Controls.RadRangeBaseValueChangedEventArgs) Handles radnumGPSIntervall.ValueChanged
		Try
			If TypeOf sender Is Telerik.Windows.Controls.RadNumericUpDown Then
				Dim RadNumeric As Telerik.Windows.Controls.RadNumericUpDown = DirectCast(sender, Telerik.Windows.Controls.RadNumericUpDown)
				' Values of 1 to 9 are raised to 10; zero and below pass unchanged. Setting 10
				' fires this handler again, but 10 passes the check, so it does not loop. A stored
				' value of, say, 5 triggers the prompt while the window loads.
				If (RadNumeric.Value > 0) Then
					If (RadNumeric.Value < 10) Then
						System.Windows.MessageBox.Show("Mindestintervall bei aktivierter GPS-Funktion = 10 Minuten.", "prüfe Intervall...", MessageBoxButton.OK, MessageBoxImage.Information)
						RadNumeric.Value = 10
					End If
				End If
			End If
		Catch ex As Exception
			Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
		End Try
	End Sub

    Private Async Sub Event_radbtnOKCancel_ClickAsync(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
        Try
            If sender Is radbtnOK Then
                Me._Konfig.ZeitLock = Nullable.Equals(optZeitLockTrue.IsChecked, True)
                Me._Konfig.GPSTrackingInterval = CInt(radnumGPSIntervall.Value)
                Me._Konfig.AdresseGPS = If(optAdresseKunde.IsChecked, "K", "B")

                Dim Meldung As String = ""
                ' Errors are reported only through Meldung, and only text starting with "Fehler"
                ' counts as one; the window then stays open.
                SynchroData.UpdateOrInsertArbZeitKonfig(Me._Konfig, Meldung, Nothing, 0)

                If Not String.IsNullOrEmpty(Meldung) AndAlso Meldung.StartsWith("Fehler") Then
                    MessageBox.Show("Fehler beim Speichern der Konfigurations-Einstellungen" & vbNewLine & vbNewLine & Meldung)
                    Exit Sub
                End If

				' #11886 Vorhandene alte ZeitApp-Lizenz umschlüsseln
				Dim aplcResult As AppLicenseCheckResult = Await AppSettings.AppLicenseChecker.CheckAppLicenseAsync(AppLicenseCheckMode.CheckOnly, New List(Of String) From {
						"Z", "T", "A"
					})
				' By this point the settings are already saved, so a failed check leaves them
				' stored locally but not sent to the server, and the window stays open.
				If Not aplcResult.Success Then
					MessageBox.Show("Fehler beim Prüfen der alten ZeitApp-Lizenzen" & vbNewLine & vbNewLine & aplcResult.Message)
					Exit Sub
				End If

				' An unlicensed result is not an error: the window closes without sending the
				' settings.
				If aplcResult.Licensed Then
					SynchroData.SetDataKonfigurationWebServer(Me._Konfig)
				End If
			End If
            Me.Close()
        Catch ex As Exception
            Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

End Class
