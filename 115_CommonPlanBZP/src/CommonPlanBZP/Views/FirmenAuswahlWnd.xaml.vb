' Shows the given companies as a drop-down list, opens that list once the window loads, and closes
' the window as soon as an entry is picked, leaving the pick in SelectedFirma. The ContentRendered
' flag gates the selection handler, so only selection changes after the content is first shown
' close the window.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports Common.VB
Imports Common.VB.Data.Entities
Imports CommonPlanBZP.ViewModels

Namespace CommonPlanBZP.Views

    Public Class FirmenAuswahlWnd

        Private _ContentIsRendered As Boolean = False

        Public Property SelectedFirma As VelvelorFirma

        Private Sub Evt_FirmenAuswahlWnd_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
            _ContentIsRendered = True
        End Sub

        Private Sub Evt_FirmenAuswahlWnd_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
            InitControls()
        End Sub

        Private Sub Evt_radcboFirma_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles radcboFirma.SelectionChanged
            Try
                If _ContentIsRendered Then
                    ' If no item is selected, the null-conditional leaves SelectedFirma as
                    ' Nothing.
                    SelectedFirma = CType(radcboFirma.SelectedItem, FirmenAuswahlViewModel)?.Firma
                    ' Clearing the flag makes any selection event raised while closing skip this
                    ' branch.
                    _ContentIsRendered = False
                    Me.Close()
                End If
            Catch ex As Exception
                Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub

        Public Sub New(pFirmen As IEnumerable(Of VelvelorFirma))
            ' Dieser Aufruf ist für den Designer erforderlich.
            InitializeComponent()

            ' Binding
            Dim viewModels As New ObservableCollection(Of FirmenAuswahlViewModel)
            ' Each company is wrapped in its own view model, in input order.
            pFirmen.ToList.ForEach(Sub(f) viewModels.Add(New FirmenAuswahlViewModel(f)))
            radcboFirma.ItemsSource = viewModels

        End Sub

        Private Sub InitControls()

            Try
                radcboFirma.IsDropDownOpen = True
            Catch ex As Exception
                Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try

        End Sub

    End Class

End Namespace
