' A modal form for capturing a company address. Init fills its text boxes from a list of key=value
' strings and opens the form with ShowDialog. The check button validates the fields and enables
' the finish button only when every field passes. Finish then appends the entered values to
' FirmenAdresse as key=value strings and hides the form, which lets ShowDialog return to the
' caller of Init.
Imports Common.VB.Classes
Imports Common.VB.Dialogs

Public Class frmFirmenAdresse
    Inherits Form

#Region "Properties"

    ''' <summary>
    ''' Result list read by the caller after Init returns. It starts as an empty list unless the
    ''' setter replaces it.
    ''' </summary>
    Private _FirmenAdresse As New List(Of String)
    Public Property FirmenAdresse As List(Of String)
        Get
            Return _FirmenAdresse
        End Get
        Set(ByVal value As List(Of String))
            _FirmenAdresse = value
        End Set
    End Property

#End Region

#Region "EventHandler"

    Private Sub Evt_cmdFertig_Click(sender As Object, e As EventArgs) Handles cmdFertig.Click
        Try
            ' Entries are appended, not replaced, in the order Anrede, Name1, Name2, Strasse, PLZ,
            ' Ort, EMail. Anrede and Name2 always get an empty value because the form has no field
            ' for them.
            FirmenAdresse.Add("Anrede=")
            FirmenAdresse.Add("Name1=" & txtName.Text)
            FirmenAdresse.Add("Name2=")
            FirmenAdresse.Add("Strasse=" & txtStrasse.Text)
            FirmenAdresse.Add("PLZ=" & txtPLZ.Text)
            FirmenAdresse.Add("Ort=" & txtOrt.Text)
            FirmenAdresse.Add("EMail=" & txtEMail.Text)
            ' Hide rather than Close ends the modal ShowDialog in Init and keeps the form instance
            ' and its values.
            Hide()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), System.Diagnostics.TraceEventType.Error, "")
        End Try
    End Sub

    Private Sub Evt_cmdPruefen_Click(sender As Object, e As EventArgs) Handles cmdPruefen.Click
        EingabePruefung()
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Prüft die Eingaben
    ''' </summary>
    Private Sub EingabePruefung()

        Dim tmpName As String = txtName.Text
        Dim tmpStrasse As String = txtStrasse.Text
        Dim tmpOrt As String = txtOrt.Text
        Dim tmpPLZ As String = txtPLZ.Text
        Dim tmpEMail As String = txtEMail.Text

        Dim isError As Boolean = False

        ' The e-mail check only tests for an empty value and for at least one "@". For example,
        ' "a@b" passes.
        If String.IsNullOrEmpty(txtEMail.Text) Then
            Me.errProv.SetError(Me.txtEMail, "Bitte geben Sie Ihre Mailadresse ein")
            isError = True
        ElseIf InStr(tmpEMail, "@") = 0 Then
            Me.errProv.SetError(Me.txtEMail, "Bitte fügen Sie ein  '@' in die Mailadresse ein")
            isError = True
        Else
            Me.errProv.SetError(Me.txtEMail, "")
        End If

        ' Both conditions are evaluated because the code uses Or. For example, "12345" passes,
        ' while "1234" fails on length.
        If Not IsNumeric(txtPLZ.Text) Or Not Len(txtPLZ.Text) = 5 Then
            Me.errProv.SetError(Me.txtPLZ, "Bitte geben Sie 5 Zeichen für die PLZ ein")
            isError = True
        Else
            Me.errProv.SetError(Me.txtPLZ, "")
        End If

        If String.IsNullOrEmpty(txtName.Text) Then
            Me.errProv.SetError(Me.txtName, "Bitte geben Sie Ihren Namen ein")
            isError = True
        Else
            Me.errProv.SetError(Me.txtName, "")
        End If

        If String.IsNullOrEmpty(txtOrt.Text) Then
            Me.errProv.SetError(Me.txtOrt, "Bitte geben Sie Ihren Ort ein")
            isError = True
        Else
            Me.errProv.SetError(Me.txtOrt, "")
        End If

        If String.IsNullOrEmpty(txtStrasse.Text) Then
            Me.errProv.SetError(Me.txtStrasse, "Bitte geben Sie Ihre Strasse ein")
            isError = True
        Else
            Me.errProv.SetError(Me.txtStrasse, "")
        End If

        ' The message joins the error text of every field. Fields that passed have their error
        ' cleared to an empty string, so they show up as blank lines.
        If isError = True Then
            MessageBox.Show(errProv.GetError(txtName) & vbNewLine &
                                errProv.GetError(txtStrasse) & vbNewLine &
                                errProv.GetError(txtPLZ) & vbNewLine &
                                errProv.GetError(txtOrt) & vbNewLine &
                                errProv.GetError(txtEMail), "Bitte prüfen Sie die Eingaben")
            ' A failed check locks Finish again, even if an earlier check had enabled it.
            cmdFertig.Enabled = False
            Exit Sub
        End If
        cmdFertig.Enabled = True
    End Sub

#End Region

#Region "Interface"

    Public Sub Init(plisAdresse As List(Of String))

        Try

            ' Each entry is matched by a substring test on the whole string. The value is
            ' everything after the first "=", so "PLZ=12345" gives "12345". Without an "=",
            ' IndexOf returns -1, and the whole entry is used.
            For Each item As String In plisAdresse
                If item.Contains("Name1") Then
                    txtName.Text = item.Substring(item.IndexOf("=") + 1)
                End If

                If item.Contains("PLZ") Then
                    txtPLZ.Text = item.Substring(item.IndexOf("=") + 1)
                End If

                If item.Contains("Strasse") Then
                    txtStrasse.Text = item.Substring(item.IndexOf("=") + 1)
                End If

                If item.Contains("Ort") Then
                    txtOrt.Text = item.Substring(item.IndexOf("=") + 1)
                End If

                If item.Contains("EMail") Then
                    txtEMail.Text = item.Substring(item.IndexOf("=") + 1)
                End If
            Next
            ' Noch ohne Eingaben
            cmdFertig.Enabled = False
            ' This blocks until Finish hides the form or the user closes it.
            ShowDialog()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), System.Diagnostics.TraceEventType.Error, "")
        End Try

    End Sub

#End Region

End Class
