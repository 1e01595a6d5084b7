' A dialog for editing one ProjektPositionVelveLor as staff count times duration. The caller must
' set ProjektPositionVelveLor before showing it. On ContentRendered the fields are loaded into the
' controls, and the product Personen * Dauer is shown. Changing either number recomputes that
' product. OK writes Personen, Dauer and the product back into the object, and Cancel sets
' Canceled.
Imports System.Windows
Imports System.Windows.Controls
Imports Telerik.Windows.Controls
''' <summary>
''' Interaction logic for ImportPositionManuell.xaml
''' </summary>
Partial Public Class ImportPositionManuell : Inherits System.Windows.Window
    ''' <summary>
    ''' Stays False until InitControls has filled every control, so the ValueChanged events raised
    ''' while loading do not run CalcAufwand with one value still old.
    ''' </summary>
    Private _bolFormLoaded As Boolean = False
    Public Property ProjektPositionVelveLor As DataObjects.ProjektPositionVelveLor
    Public Property Canceled As Boolean
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
#Region "Startup- und Exit-Routines"
    Private Sub InitControls()
        Try
            ' The text box keeps the imported Arbeitstage for comparison. On OK, Arbeitstage is
            ' overwritten with the computed product.
            txbAufwandVelveLor.Text = _ProjektPositionVelveLor.Arbeitstage
            radnumMitarbeiter.Value = _ProjektPositionVelveLor.Personen
            radnumDauer.Value = _ProjektPositionVelveLor.Dauer
            ' Set directly here because the ValueChanged handler is still blocked at this point.
            ' For example, 2 Personen and 5 Dauer give 10.
            radnumAufwandBerrechnet.Value = _ProjektPositionVelveLor.Personen * _ProjektPositionVelveLor.Dauer

            _bolFormLoaded = True
            ' Reset on every load. Closing the window any way other than the cancel button leaves
            ' it False.
            _Canceled = False
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub Event_ImportPositionManuell_ContentRendered(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ContentRendered
        Try
            InitControls()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region
#Region "OK/Cancel"
    Private Sub Event_radbtnOKCancel_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
        Try
            ' On OK, Arbeitstage takes the computed value. With 3 Personen and 4 Dauer it becomes
            ' 12, whatever was imported.
            If sender Is radbtnOK Then
                With _ProjektPositionVelveLor
                    .Personen = radnumMitarbeiter.Value
                    .Dauer = radnumDauer.Value
                    .Arbeitstage = radnumAufwandBerrechnet.Value
                End With
            ElseIf sender Is radbtnAbbrechen Then
                _Canceled = True
            End If

            Me.Close()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region
#Region "Berechnung"
    Private Sub Event_radnumMitarbeiterDauer_ValueChanged(sender As Object, e As Telerik.Windows.Controls.RadRangeBaseValueChangedEventArgs) Handles radnumMitarbeiter.ValueChanged, radnumDauer.ValueChanged
        Try
            If _bolFormLoaded Then
                CalcAufwand()
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub CalcAufwand()
        Try
            If Not IsNothing(radnumMitarbeiter) AndAlso Not IsNothing(radnumDauer) Then
                radnumAufwandBerrechnet.Value = radnumMitarbeiter.Value * radnumDauer.Value
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region
End Class
