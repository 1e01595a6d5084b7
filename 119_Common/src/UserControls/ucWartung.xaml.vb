' Code-behind for a grid of Projekt rows whose handlers act on the selected row. One handler calls
' ProgramCaller.CallVelvelor with a mode code and the project number. Another raises
' RequestErinnerungenLoeschen so that a subscriber does the deletion. The context-menu opening
' handler decides which menu items appear. The grid's view state is managed through a lazily
' created ViewStateManager keyed by StorageKey.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Common.VB.Interfaces
Imports Common.VB.Classes
Imports Classes
Imports Events


Namespace UserControls
Public Class ucWartung
    Implements IViewStateManagerClient

#Region "Declarations/Public Events"
    ''' <summary>
    ''' This control deletes nothing itself. It only raises this event with False and leaves the
    ''' work to its subscribers.
    ''' </summary>
    Public Event RequestErinnerungenLoeschen As EventHandler(Of RequestErinnerungenLoeschenEventArgs)
#End Region


#Region "Public Properties"
    Private _VSM As ViewStateManager.ViewStateManager
    Private ReadOnly Property VSM As ViewStateManager.ViewStateManager Implements IViewStateManagerClient.VSM
        Get
            ' The manager is created on first access. One RadGridView view state is registered for
            ' radgrdWartung and stored under StorageKey in the computer/user settings.
            If IsNothing(_VSM) Then
                _VSM = New ViewStateManager.ViewStateManager
                _VSM.ViewStates.Add(New ViewStateManager.RadGridViewViewState(Me.StorageKey, radgrdWartung.Name, AppSettings.ComputerUserSettings))
            End If

            Return _VSM
        End Get
    End Property
    Public ReadOnly Property StorageKey As String
        Get
            ' This uses the runtime type name, for example "InfoCenter_ucWartung", so a derived
            ' control would store its layout under its own key.
            Return "InfoCenter_" & Me.GetType.Name
        End Get
    End Property
#End Region


    Public Sub New()
        InitializeComponent()
        Me.Language = System.Windows.Markup.XmlLanguage.GetLanguage("de-DE")
    End Sub


#Region "Event Implementations"
    Private Sub Event_ProjektAufrufen(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            ' Without a selection, the handler shows a hint and returns before any cast or call.
            If IsNothing(radgrdWartung.SelectedItem) Then
                MessageBox.Show("Bitte wählen Sie zuerst ein Projekt aus der Liste aus.", "Projekt aufrufen", MessageBoxButton.OK, MessageBoxImage.Information)
                Return
            End If
            ' A selected item that is not a Projekt throws here, and the Catch block shows the
            ' error.
            Dim Projekt As Projekt = CType(radgrdWartung.SelectedItem, Projekt)
            ' Only the Projekt kind gets "P". Every other Kennzeichen value, including Reparatur,
            ' gets "R".
            If Projekt.Kennzeichen = Projekt.PrjKennzeichen.Projekt Then
                ProgramCaller.CallVelvelor("P", Projekt.PrjNr, "", "", AppSettings.DataAccess.FirmenNr)
            Else
                ProgramCaller.CallVelvelor("R", Projekt.PrjNr, "", "", AppSettings.DataAccess.FirmenNr)
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
        End Try

    End Sub
    Private Sub Event_WartungAnlegen(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            If IsNothing(radgrdWartung.SelectedItem) Then
                System.Windows.Forms.MessageBox.Show("Bitte wählen Sie zuerst ein Projekt aus der Liste aus.", "Projekt aufrufen", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Return
            End If
            Dim Projekt As Projekt = CType(radgrdWartung.SelectedItem, Projekt)
            ' The test here is the reverse of Event_ProjektAufrufen. Only Reparatur yields "R#2",
            ' and every other kind yields "P#2".
            ProgramCaller.CallVelvelor(IIf(Projekt.Kennzeichen = Projekt.PrjKennzeichen.Reparatur, "R", "P") & "#2", Projekt.PrjNr, "", "", AppSettings.DataAccess.FirmenNr)

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Event_ErinnerungenLoeschen(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            ' Errors thrown by subscribers surface here and are shown by ShowErr.
            RaiseEvent RequestErinnerungenLoeschen(Me, New RequestErinnerungenLoeschenEventArgs(False))
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
        End Try
    End Sub
    Private Sub Event_radgrdWartung_ContextMenuOpening(sender As Object, e As ContextMenuEventArgs)
        Try
            Dim MenueVisible As Boolean = False

            ' With no selection, MenueVisible stays False, so only the Bearbeiten item is shown.
            If Not IsNothing(radgrdWartung.SelectedItem) Then
                MenueVisible = CType(radgrdWartung.SelectedItem, Projekt).WartungsProjekt
            End If

            radmnuitmWartungBearbeiten.Visibility = Visibility.Visible
            ' The Anlegen item appears only when the selected Projekt has WartungsProjekt set.
            radmnuitmWartungAnlegen.Visibility = If(MenueVisible = True, Visibility.Visible, Visibility.Collapsed)

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
        End Try
    End Sub


#End Region

End Class
End Namespace
