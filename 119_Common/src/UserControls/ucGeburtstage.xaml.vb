' A user control that lists birthdays in a grid, saves that grid's layout through a view state
' manager built on first use, and opens the selected entry's customer through ProgramCaller. The
' customer is identified by its Art and KundeNr, together with the firm number from AppSettings.
Imports Common.VB.Classes.ViewStateManager
Imports Common.VB.Interfaces
Imports System.Windows
Imports System.Windows.Controls
Imports Classes
Imports Common.VB.Dialogs

Namespace UserControls
Public Class ucGeburtstage
    Implements IViewStateManagerClient

#Region "Eigenschaften"

    Private _VSM As ViewStateManager
    Private ReadOnly Property VSM As ViewStateManager Implements IViewStateManagerClient.VSM
        Get
            ' Created on first access and then cached, so the single grid view state is registered
            ' only once however often VSM is read.
            If IsNothing(_VSM) Then
                _VSM = New ViewStateManager
                _VSM.ViewStates.Add(New RadGridViewViewState(Me.StorageKey, radgrdGeburtstage.Name, AppSettings.ComputerUserSettings))
            End If

            Return _VSM
        End Get
    End Property

    Public ReadOnly Property StorageKey As String
        Get
            ' Gives "InfoCenter_ucGeburtstage", which is the key the saved grid layout is stored
            ' under.
            Return "InfoCenter_" & Me.GetType.Name
        End Get
    End Property

#End Region

#Region "Ereignisse"

    Private Sub Event_AdresseAufrufen(ByVal sender As Object, ByVal e As Telerik.Windows.RadRoutedEventArgs)
        Try
            ' With nothing selected the user gets a hint, and no call is made without a customer.
            If IsNothing(radgrdGeburtstage.SelectedItem) Then
                System.Windows.Forms.MessageBox.Show("Bitte wählen Sie zuerst einen Eintrag aus der Liste aus.", "Adresse aufrufen")
            Else
                Dim CurGeburtstag As Geburtstag = CType(radgrdGeburtstage.SelectedItem, Geburtstag)
                ProgramCaller.CallVelvelor("", "", CurGeburtstag.Kunde.Art, CurGeburtstag.Kunde.KundeNr, AppSettings.DataAccess.FirmenNr)

            End If
        Catch ex As Exception
            ' Any failure, including a selected item that is not a Geburtstag, is shown in an
            ' error box and does not propagate.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

#End Region

    Public Sub New()
        InitializeComponent()
    End Sub


End Class
End Namespace
