' A WPF dialog that lists project building blocks from the BZP database so one can be taken over
' or deleted. The constructor loads the master list at once, and expanding a row loads that
' block's entries into a nested grid. Taking a block over sets ImportData to True and leaves its
' entries in ProjektBausteine, which the caller reads after the window closes. Both the row-detail
' loader and the take-over button write the same _ProjektBausteine field, so the take-over can
' reuse the entries of the block that was expanded last. Database failures are reported as a null
' list together with a non-empty message.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Telerik.Windows.Controls

Public Class ProjektBausteineEinfügen
    ''' <summary>
    ''' Stays False unless a block was successfully taken over, so the caller can tell take-over
    ''' apart from a plain close.
    ''' </summary>
    Private _ImportData As Boolean
    Public Property ImportData() As Boolean
        Set(ByVal value As Boolean)
            _ImportData = value
        End Set
        Get
            Return _ImportData
        End Get
    End Property

    Private _ProjektBausteine As List(Of DataObjects.ProjektBaustein) = Nothing
    Public Property ProjektBausteine() As List(Of DataObjects.ProjektBaustein)
        Set(ByVal value As List(Of DataObjects.ProjektBaustein))
            _ProjektBausteine = value
        End Set
        Get
            Return _ProjektBausteine
        End Get
    End Property

    Private Sub Event_radbtnLöschen_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The button's Tag carries the block name; the confirmation, the database delete and the
        ' list removal all use it.
        Dim BausteinName As String = DirectCast(sender, RadButton).Tag
        Try
            If MessageBox.Show("Baustein: " & BausteinName & " löschen?", "Baustein entfernen...", MessageBoxButton.YesNo, MessageBoxImage.Question) = Windows.MessageBoxResult.Yes Then
                'Löschen in BZP ausführen
                BZPData.ProjektData.DeleteBaustein(BausteinName)
                'Löschen in Collection ausführen
                Dim BausteinListe As List(Of DataObjects.ProjektBaustein) = (radgrdProjektBausteineMaster.ItemsSource)
                ' Only the first entry with a matching name is removed, and Exit For right after
                ' Remove stops the loop before the enumerator moves over the changed list.
                For Each Eintrag As DataObjects.ProjektBaustein In BausteinListe
                    If Eintrag.Name = BausteinName Then
                        BausteinListe.Remove(Eintrag)
                        Exit For
                    End If
                Next
                ' List(Of T) sends no change notifications, so the list is assigned again and
                ' Rebind refreshes the grid.
                radgrdProjektBausteineMaster.ItemsSource = BausteinListe
                radgrdProjektBausteineMaster.Rebind()
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radbtnÜbernehmen_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim Baustein As String = DirectCast(sender, RadButton).Tag
        Dim ErrMsg = ""
        Try
            ' The cached entries are reused only when they belong to this block, judged by the
            ' first entry's Name; any other block, or no cache at all, triggers a fresh load.
            If IsNothing(_ProjektBausteine) Then
                'wenn Zikat2 nicht vorangegangen wurde
                _ProjektBausteine = BZPData.ProjektData.GetDataProjektBausteine(ErrMsg, True, Baustein)
            Else
                'wenn letzter Bausteinname nicht dem aktuellen Baustein entspricht
                If Baustein <> _ProjektBausteine(0).Name Then
                    _ProjektBausteine = BZPData.ProjektData.GetDataProjektBausteine(ErrMsg, True, Baustein)
                Else
                    'wenn alle neusten Positionen bereits geladen sind
                End If
            End If
            ' Failure is recognized only when the list is null and a message exists; every other
            ' outcome counts as a successful take-over and closes the dialog.
            If IsNothing(_ProjektBausteine) And ErrMsg.Length > 0 Then
                MessageBox.Show("Es ist ein Fehler beim Zugriff auf die Datenbank 'BZP' aufgetreten." & vbCrLf &
                                "Bitte überprüfen Sie die Einstellungen 'ConnectionString_SQLCLIENT' in der Konfiguratonsdatei: APP.CONFIG." & vbCrLf &
                                "Beschreibung: " & ErrMsg, "kein Zugiff auf die BZP-Datenbank möglich", MessageBoxButton.OK)
            Else
                _ImportData = True
                Me.Close()
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radgrdProjektBausteine_LoadingRowDetails(ByVal sender As Object, ByVal e As Telerik.Windows.Controls.GridView.GridViewRowDetailsEventArgs) Handles radgrdProjektBausteineMaster.LoadingRowDetails
        Try
            'aufrufenden grid: determine the relevant master record
            Dim parentObj As DataObjects.ProjektBaustein = e.DetailsElement.DataContext

            'aufgerufener grid: get the nested grid
            Dim details As StackPanel = e.DetailsElement
            Dim nestedgrid As RadGridView = Nothing
            ' The nested grid is found as the first RadGridView among the direct children of the
            ' details StackPanel.
            For Each kinderUIElement As UIElement In details.Children
                If TypeOf (kinderUIElement) Is RadGridView Then
                    nestedgrid = kinderUIElement
                    Exit For
                End If
            Next
            ' IsBusy shows the grid's busy indicator during the synchronous load and is cleared on
            ' both success and error.
            nestedgrid.IsBusy = True
            With nestedgrid
                Dim ErrMsg As String = ""
                ' This overwrites the cache used by the take-over button, so the most recently
                ' expanded block is the one that can skip a reload.
                _ProjektBausteine = BZPData.ProjektData.GetDataProjektBausteine(ErrMsg, True, parentObj.Name)
                If IsNothing(_ProjektBausteine) And ErrMsg.Length > 0 Then
                    nestedgrid.IsBusy = False
                    MessageBox.Show("Es ist ein Fehler beim Zugriff auf die Datenbank 'BZP' aufgetreten." & vbCrLf &
                                    "Bitte überprüfen Sie die Einstellungen 'ConnectionString' in der Konfiguratonsdatei: APP.CONFIG." & vbCrLf &
                                    "Beschreibung: " & ErrMsg, "kein Zugiff auf die BZP-Datenbank möglich", MessageBoxButton.OK)
                Else
                    .ItemsSource = _ProjektBausteine
                    nestedgrid.IsBusy = False
                End If
            End With

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub GetProjektBausteine()
        Try
            Dim ErrMsg As String = ""
            ' The wait cursor covers only the database call and is restored from
            ' AppSettings.curDefault before any message appears.
            Me.Cursor = Cursors.Wait
            ' Passing False and an empty name asks for the unfiltered master list, unlike the
            ' per-block calls that pass True and a name.
            Dim ProjektBausteine As List(Of DataObjects.ProjektBaustein) = BZPData.ProjektData.GetDataProjektBausteine(ErrMsg, False, "")
            Me.Cursor = AppSettings.curDefault
            If IsNothing(ProjektBausteine) And ErrMsg.Length > 0 Then
                MessageBox.Show("Es ist ein Fehler beim Zugriff auf die Datenbank 'BZP' aufgetreten." & vbCrLf &
                                "Bitte überprüfen Sie die Einstellungen 'ConnectionString_SQLCLIENT' in der Konfiguratonsdatei: APP.CONFIG." & vbCrLf &
                                "Beschreibung: " & ErrMsg, "kein Zugiff auf die BZP-Datenbank möglich", MessageBoxButton.OK)
                ' Without a master list the dialog has nothing to offer, so it closes right after
                ' the error message.
                Close()
            Else
                radgrdProjektBausteineMaster.ItemsSource = ProjektBausteine
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub InitControls()
        Try
            ' Runs from the constructor, so the master grid is filled before the window is first
            ' shown.
            GetProjektBausteine()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Public Sub New()
        InitializeComponent()

        'Init Controls
        InitControls()

    End Sub

    Private Sub Event_radcboMitarbeiter_SelectionChanged(ByVal sender As Object, ByVal e As Controls.SelectionChangedEventArgs)
        Try
            ' Clears the text of the combo box whenever its selection changes, while the selection
            ' itself is kept.
            CType(sender, RadComboBox).Text = ""
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
