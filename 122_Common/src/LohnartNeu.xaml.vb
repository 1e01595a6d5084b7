' Collects a new wage type's number and description in a WPF window and reports through Cancel
' whether the user confirmed it. Cancel stays True unless OK is clicked with both fields
' non-blank, so the caller can read it once the window has closed. The number field is normalised
' when it loses focus. Handler exceptions are shown through CdMsgBox.ShowErr.
Imports System.Windows
Imports Common.VB.Dialogs

Public Class LohnartNeu
    ''' <summary>
    ''' Defaults to True so that any close without a valid OK counts as cancelled.
    ''' </summary>
    Private _Cancel As Boolean = True

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    Public Property Cancel As Boolean
        Get
            Return _Cancel
        End Get
        Set(ByVal value As Boolean)
            _Cancel = value
        End Set
    End Property

    Private Sub Event_LohnartNeu_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            InitControls()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub InitControls()
    End Sub

    Private Sub Event_radbtnOKCancel_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
        Try
            If sender Is Me.radbtnOK Then
                ' Whitespace-only input counts as empty, and the window stays open with Cancel
                ' unchanged.
                If Me.txtNummer.Text.Trim.Length = 0 Or Me.txtBezeichnung.Text.Trim.Length = 0 Then
                    MessageBox.Show("Ihre Angaben (Nummer bzw. Bezeichnung) sind unvollständig.",
                                     "Prüfe Eingaben",
                                     MessageBoxButton.OK,
                                     MessageBoxImage.Information)
                    Exit Sub
                Else
                    _Cancel = False
                End If
            End If
            ' Abbrechen always closes the window, while OK closes it only after validation passes.
            Me.Close()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_txtNummer_LostFocus(sender As Object, e As RoutedEventArgs) Handles txtNummer.LostFocus
        Try
            Dim lohnartnum As Integer = 0
            If Integer.TryParse(Me.txtNummer.Text.Trim, lohnartnum) Then
                ' Pads the number to four digits: " 42 " becomes "0042", "12345" stays as it is,
                ' and -5 becomes "-0005".
                Me.txtNummer.Text = lohnartnum.ToString("0000")
            Else
                MessageBox.Show("Bitte geben Sie einen numerischen Wert ein.", "prüfe Nummer...", MessageBoxButton.OK, MessageBoxImage.Information)
                ' An empty field makes the OK validation reject the input until a valid number is
                ' entered.
                Me.txtNummer.Text = String.Empty
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
