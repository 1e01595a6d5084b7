' Edits six shared web service addresses for the current user number. On load, the stored settings
' are read from a repository into text boxes; OK writes the boxes back and then closes the window.
' The repository reports errors through a string, which is turned into an exception; each handler
' catches it and shows an error dialog. A failed save therefore leaves the window open.
Imports System.Windows
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Common.VB.Dialogs

Public Class SupervisorEinstellungen

#Region "Event-Behandlung"

   Private Sub Evt_radbtnCancel_Click(sender As Object, e As RoutedEventArgs) Handles radbtnCancel.Click
      Try
         Me.Close()

      Catch ex As Exception
         CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub

   Private Sub Evt_radbtnOK_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click
      Try
         EinstellungenSpeichern()
         ' The restart notice only appears after a successful save, because EinstellungenSpeichern
         ' throws before this line on any repository error.
         MessageBox.Show("Einstellungen gespeichert." & vbCrLf & vbCrLf & "Bitte schließen Sie jetzt alle Fabrikam-Programme und starten Sie sie erneut, damit die Einstellungen wirksam werden.", "Neu-Start aller Fabrikam-Programme erforderlich", MessageBoxButton.OK, MessageBoxImage.Information)

         Me.Close()

      Catch ex As Exception
         CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub

   Private Sub Evt_VerbindungsEinstellungen_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
      Try
         EinstellungenLaden()

      Catch ex As Exception
         CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub
#End Region

#Region "Methoden"

   Private Sub EinstellungenLaden()
      Dim rep As New XPASGlobalEinstellungenRepository(AppSettings.DataAccess)
      Dim err As String = ""
      ' Get reports failure through the err string rather than by throwing, so err must be checked
      ' before the result is used.
      Dim gemeinsame_Einstellungen As XPASGlobalEinstellungen = rep.Get(AppSettings.BenutzerNr, err)

      If Not String.IsNullOrEmpty(err) Then
         Throw New Exception(err)
      End If

      ' If no record exists for the user, a new settings object fills the text boxes instead of
      ' dereferencing Nothing.
      gemeinsame_Einstellungen = If(gemeinsame_Einstellungen, New XPASGlobalEinstellungen())

      'Eintragen von WebService-URLs
      Me.txtWebSrvAdr.Text = gemeinsame_Einstellungen.WebServerAdresse
      Me.txtDokuAppWebSrvUrl.Text = gemeinsame_Einstellungen.DokuAppWebServiceBaseUrl
      Me.txtUnterschriftWebSrvUrl.Text = gemeinsame_Einstellungen.OnlineUnterschriftWebServiceBaseUrl
      Me.txtAdminWebSrvUrl.Text = gemeinsame_Einstellungen.AdminWebServiceBaseUrl
      Me.txtDatenWebSrvUrl.Text = gemeinsame_Einstellungen.DatenWebServiceBaseUrl
      Me.txtSyncWebSrvUrl.Text = gemeinsame_Einstellungen.SyncWebServiceBaseUrl

   End Sub

   Private Sub EinstellungenSpeichern()
      '== Parameter
      Dim einstellungen As New XPASGlobalEinstellungen()
      Dim rep As New XPASGlobalEinstellungenRepository(AppSettings.DataAccess)

      'Eintragen von WebService-URLs
      einstellungen.WebServerAdresse = Me.txtWebSrvAdr.Text
      einstellungen.DokuAppWebServiceBaseUrl = Me.txtDokuAppWebSrvUrl.Text
      einstellungen.OnlineUnterschriftWebServiceBaseUrl = Me.txtUnterschriftWebSrvUrl.Text
      einstellungen.AdminWebServiceBaseUrl = Me.txtAdminWebSrvUrl.Text
      einstellungen.DatenWebServiceBaseUrl = Me.txtDatenWebSrvUrl.Text
      einstellungen.SyncWebServiceBaseUrl = Me.txtSyncWebSrvUrl.Text

      ' These filter strings match the six properties set above by name, so renaming a property
      ' means changing its string here too.
      rep.PropertiesFilter.Add("WebServerAdresse")
      rep.PropertiesFilter.Add("DokuAppWebServiceBaseUrl")
      rep.PropertiesFilter.Add("OnlineUnterschriftWebServiceBaseUrl")
      rep.PropertiesFilter.Add("AdminWebServiceBaseUrl")
      rep.PropertiesFilter.Add("DatenWebServiceBaseUrl")
      rep.PropertiesFilter.Add("SyncWebServiceBaseUrl")

      Dim err As String = ""
      ' The update uses the same user number as the load, so edits go back to the record that was
      ' displayed.
      rep.Update(einstellungen, AppSettings.BenutzerNr, err)

      If Not String.IsNullOrEmpty(err) Then
         Throw New Exception(err)
      End If

   End Sub

#End Region

End Class
