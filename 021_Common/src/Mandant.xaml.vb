' Lets the user pick one Firma from the list passed to the constructor and exposes the choice
' through FirmaSelected. Loading opens the combo's dropdown, and rendering hides the application's
' main window and arms a flag. The first selection change after that stores the item, shows the
' main window again and closes this window.
Imports System.Windows
Imports System.Windows.Controls
Imports Common.VB.Dialogs
Imports DataObjects

Public Class Mandant
    ''' <summary>
    ''' Set only once ContentRendered has run; SelectionChanged ignores every change while it is
    ''' False.
    ''' </summary>
    Private _bolContentIsRendered As Boolean = False
    Public Property FirmaSelected As Firma
    ''' <summary>
    ''' nach durchlaufen initialisieren ...
    ''' </summary>
    Private Sub Mandant_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        My.Application.MainWindow.Visibility = Visibility.Collapsed
        Me._bolContentIsRendered = True
    End Sub
    ''' <summary>
    ''' mandanten-auswahl anzeigen
    ''' </summary>
    Private Sub Mandant_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.InitControls()
    End Sub
    Private Sub radcboFirma_DropDownClosed(sender As Object, e As EventArgs) Handles radcboFirma.DropDownClosed
    End Sub
    ''' <summary>
    ''' init
    ''' </summary>
    Sub New(pFirmen As List(Of Firma))
        InitializeComponent()
        Me.radcboFirma.ItemsSource = pFirmen
    End Sub
    ''' <summary>
    ''' fokus auf mandanten-auswahl... 
    ''' </summary>
    Private Sub InitControls()
        Try
            Me.radcboFirma.IsDropDownOpen = True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub radcboFirma_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles radcboFirma.SelectionChanged
        Try
            ' Selections made before rendering are ignored, so the window cannot close and show
            ' the main window before ContentRendered has hidden it.
            If Me._bolContentIsRendered = True Then
                Me.FirmaSelected = CType(Me.radcboFirma.SelectedItem, Firma)
                My.Application.MainWindow.Visibility = Visibility.Visible
                ' Cleared before Close so that any further selection change cannot run this branch
                ' a second time.
                Me._bolContentIsRendered = False
                Me.Close()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
End Class
