' A project tile shows its positions in a grid that is both a drag source and a drop target, for
' the project given by the control's Tag together with its Reparatur flag. A drop stamps the
' dragged object with that project number and flag. It then raises a shared event, and subscribers
' do the actual move or insert. Pressing Delete on a selected row asks for confirmation and then
' raises a delete event carrying the position's GUID. When the info text box loses focus, its
' trimmed text is written both to the matching cached project and to the plan data for the
' selected date.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows
Imports Telerik.Windows.Controls.Data.DataFilter
Imports Telerik.Windows.Controls.GridView
Imports DataObjects
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading
Imports Common.VB.Dialogs
Imports PlanData

Public Class ProjektTileViewItem

    ''' <summary>
    ''' The events are Shared, so a single subscription receives raises from every tile instance;
    ''' the sender argument carries the affected object, not the tile.
    ''' </summary>
    Public Shared Event PositionAddNew As EventHandler
    Public Shared Event PositionMove As EventHandler
    Public Shared Event PositionDelete As EventHandler
    Public Shared Event ProjektDelete As EventHandler

    ''' <summary>
    ''' Together with Tag, this identifies the tile's project. It is copied onto dropped objects and
    ''' used in the project lookup when the info text is saved.
    ''' </summary>
    Dim _Reparatur As Boolean
    Public Property Reparatur As Boolean
        Get
            Return _Reparatur
        End Get
        Set(value As Boolean)
            _Reparatur = value
        End Set
    End Property

    Private Sub Event_radgrdProjekt_RowLoaded(sender As Object, e As RowLoadedEventArgs)
        ' A Static local in an instance method is kept per instance, so the drag/drop handlers are
        ' registered once per tile on its first loaded row, not once per row.
        Static blnDragDropInit As Boolean = False

        Try
            If blnDragDropInit = False Then
                Telerik.Windows.DragDrop.DragDropManager.AddDragInitializeHandler(radgrdProjekt, New Telerik.Windows.DragDrop.DragInitializeEventHandler(AddressOf Me.OnDragInitialize))
                Telerik.Windows.DragDrop.DragDropManager.AddGiveFeedbackHandler(radgrdProjekt, New Telerik.Windows.DragDrop.GiveFeedbackEventHandler(AddressOf Me.OnGiveFeedback))
                Telerik.Windows.DragDrop.DragDropManager.AddDragDropCompletedHandler(radgrdProjekt, New Telerik.Windows.DragDrop.DragDropCompletedEventHandler(AddressOf Me.OnDragCompleted))
                Telerik.Windows.DragDrop.DragDropManager.AddDropHandler(radgrdProjekt, New Telerik.Windows.DragDrop.DragEventHandler(AddressOf Me.OnDrop))
                blnDragDropInit = True
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub OnDragInitialize(sender As Object, args As Telerik.Windows.DragDrop.DragInitializeEventArgs)
        args.AllowedEffects = System.Windows.DragDropEffects.All
        ' The payload stores the DataContext of the element the drag started on under the key
        ' "DragData", which OnDrop reads back.
        Dim Payload = Telerik.Windows.DragDrop.DragDropPayloadManager.GeneratePayload(Nothing)
        Payload.SetData("DragData", CType(CType(args.OriginalSource, FrameworkElement).DataContext, Object))

        Dim txt As String = ""
        ' Only a row bound to a DataObjectProjektPosition gets a caption; any other drag source
        ' shows an empty text.
        If TypeOf args.OriginalSource Is GridViewRow AndAlso
                TypeOf CType(args.OriginalSource, GridViewRow).DataContext Is DataObjectProjektPosition Then
            'Position verschieben
            txt = "verschiebe: " & CType(CType(args.OriginalSource, FrameworkElement).DataContext, DataObjectProjektPosition).Name & "..."
        End If

        args.Data = Payload
        ' The visual uses the TemplateDragObject resource; TryCast gives Nothing if that resource
        ' is not a DataTemplate.
        args.DragVisual = New ContentControl With {
            .Content = txt,
            .ContentTemplate = TryCast(Me.LayoutRoot.Resources("TemplateDragObject"), DataTemplate)
        }
        args.AllowedEffects = DragDropEffects.All
    End Sub

    Private Sub OnGiveFeedback(sender As Object, args As Telerik.Windows.DragDrop.GiveFeedbackEventArgs)
        ' Marking the event handled keeps the arrow cursor for the whole drag instead of the
        ' default feedback cursor.
        args.SetCursor(System.Windows.Input.Cursors.Arrow)

        args.Handled = True
    End Sub

    Public Sub OnDragCompleted(sender As Object, args As Telerik.Windows.DragDrop.DragDropCompletedEventArgs)
    End Sub
    Private Sub OnDrop(sender As Object, args As Telerik.Windows.DragDrop.DragEventArgs)
        Dim objDragData As Object = Telerik.Windows.DragDrop.DragDropPayloadManager.GetDataFromObject(args.Data, "DragData")
        ' The target comes from the receiving tile. A position dragged from one tile and dropped
        ' on another is therefore reassigned to the receiving tile's project.
        Dim strPrjNr As String = CType(Me.Tag, String)
        Dim blnReparatur As Boolean = Me.Reparatur

        ' A drop whose sender is not the grid, or whose payload is of any other type, is ignored
        ' silently.
        If TypeOf sender Is RadGridView Then
            If TypeOf objDragData Is DataObjectProjektPosition Then
                Dim PP As DataObjectProjektPosition = CType(objDragData, DataObjectProjektPosition)
                PP.Projektzuordnung = strPrjNr
                PP.ProjektzuordnungReparatur = blnReparatur

                ' An existing position is reported as a move. Mitarbeiter and FahrzeugMaschine
                ' objects below are reported as new positions, already stamped with project number
                ' and flag.
                RaiseEvent PositionMove(PP, EventArgs.Empty)

            ElseIf TypeOf objDragData Is DataObjectMitarbeiter Then
                Dim ma As DataObjectMitarbeiter = CType(objDragData, DataObjectMitarbeiter)
                ma.Projektzuordnung = strPrjNr
                ma.ProjektzuordnungReparatur = blnReparatur

                RaiseEvent PositionAddNew(ma, EventArgs.Empty)

            ElseIf TypeOf objDragData Is DataObjectFahrzeugMaschine Then
                Dim FM As DataObjectFahrzeugMaschine = CType(objDragData, DataObjectFahrzeugMaschine)
                FM.Projektzuordnung = strPrjNr
                FM.ProjektzuordnungReparatur = blnReparatur

                RaiseEvent PositionAddNew(FM, EventArgs.Empty)

            End If
        End If
    End Sub

    Private Sub Event_btnArbeitszeit_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            Dim strPrjNr As String = CType(CType(sender, Button).Tag, String)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radgrdProjekt_LostFocus(sender As Object, e As RoutedEventArgs) Handles radgrdProjekt.LostFocus
        Try
            '   Focus aufheben
            Me.radgrdProjekt.SelectedItem = Nothing

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Public Sub New()
        InitializeComponent()

        '   Override FrameworkElement.Language, influences Styles formating
        Me.Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Globalization.CultureInfo.CurrentCulture.IetfLanguageTag)

    End Sub

    Private Sub Event_radgrdProjekt_KeyUp(sender As Object, e As KeyEventArgs) Handles radgrdProjekt.KeyUp
        Try
            If e.Key = Key.Delete Then
                If Not IsNothing(Me.radgrdProjekt.SelectedItem) Then
                    ' If the selected item is not a DataObjectProjektPosition, CType throws and
                    ' the Catch shows the error.
                    Dim Position As DataObjectProjektPosition = CType(Me.radgrdProjekt.SelectedItem, DataObjectProjektPosition)
                    Dim strMessage As String = String.Empty
                    ' For any Typ outside these three cases the message stays empty, but the
                    ' Yes/No box is still shown.
                    Select Case Position.Typ
                        Case ResourceTyp.Mitarbeiter
                            strMessage = "Mitarbeiter: " & Position.Name & " aus dem Projekt löschen?"
                        Case ResourceTyp.Fahrzeug
                            strMessage = "Fahrzeug: " & Position.Name & " aus dem Projekt löschen?"
                        Case ResourceTyp.Maschine
                            strMessage = "Gerät: " & Position.Name & " aus dem Projekt löschen?"
                    End Select

                    If MessageBox.Show(strMessage, "Position löschen...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                        ' The sender here is the position's GUID rather than the position object.
                        RaiseEvent PositionDelete(Position.GUID, EventArgs.Empty)
                    End If
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_txtInfotext_LostFocus(sender As Object, e As RoutedEventArgs) Handles txtInfotext.LostFocus
        Dim strPrjNr As String = CType(Me.Tag, String)

        Try
            ' Matching on both PrjNr and Reparatur keeps a repair project separate from a normal
            ' project with the same number.
            Dim PrjDo As DataObjectProjekt = AppSettings.Projekte.Find(Function(fc) String.Equals(fc.PrjNr, strPrjNr) And fc.Reparatur = Me.Reparatur)
            If Not IsNothing(PrjDo) Then
                PrjDo.ZusatzInfoboard = txtInfotext.Text.Trim
            End If
            ' This update runs even when no cached project matched, and it is keyed only by date
            ' and project number, not by Reparatur.
            ProjektData.UpatePlanZusatzInfo(AppSettings.SelectedDate, strPrjNr, Nothing, Nothing, txtInfotext.Text.Trim)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
