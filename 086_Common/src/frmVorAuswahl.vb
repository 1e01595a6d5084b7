' Asks which of three options (Arbeitplatz, Installation, Notebook) applies. Weiter only hides the
' form once one is checked, so the instance and its radio states stay available.
Imports System.Windows.Forms

Public Class frmVorAuswahl

    Private Sub Evt_Evt_cmdWeiter_Click(sender As Object, e As EventArgs) Handles cmdWeiter.Click

        Try

            ' If none of the three is checked, the message appears and the form stays open.
            If radArbeitplatz.Checked = False AndAlso radInstallation.Checked = False AndAlso radNotebook.Checked = False Then
                'Frage wurde nicht beantwortet
                MsgBox("Auswahl treffen")
            Else

                'Antwort wurde gemacht
                Me.Hide()

            End If

        Catch ex As Exception

        End Try


    End Sub

    Private Sub Evt_frmVorAuswahl_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try

            ' The title shows the current year from the application settings.
            lblTitel.Text = "Codex Software " & Classes.AppSettings.AktuellesJahr.ToString

        Catch ex As Exception
            Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try

    End Sub

End Class
