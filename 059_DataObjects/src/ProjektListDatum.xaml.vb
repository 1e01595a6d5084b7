' Shows the dates on which one project, identified by project number and Reparatur flag, has a day
' plan, and closes as soon as the user picks one. The chosen date is left in DatumSelected for the
' caller. The value 2000-01-01 serves as the no-date marker: it is set before the list loads and
' is also the Tag of the placeholder row shown when there are no dates.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Common.VB.Classes

Public Class ProjektListDatum

    Private _strPrjNr As String
    Private _bolReparatur As Boolean
    ''' <summary>
    ''' Backing field for DatumSelected. A caller that cancels or picks the placeholder gets back
    ''' 2000-01-01.
    ''' </summary>
    Public _DatumSelected As Date

    Public Property DatumSelected As Date
        Get
            Return _DatumSelected
        End Get
        Set(value As Date)
            _DatumSelected = value
        End Set
    End Property

#Region "   Event Handler"
    Private Sub Event_ProjektListDatum_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' The default date must be set before the list is filled, so that closing without a
            ' pick still returns the marker.
            InitControls()
            SetDataProjektDatum()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#Region "   Functions"
    Private Sub InitControls()
        Try
            DatumSelected = New DateTime(2000, 1, 1)

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub SetDataProjektDatum()
        Try
            Dim strError As String = String.Empty
            Me.Cursor = Cursors.Wait
            Dim dsProjektDatum As DataSet = PlanData.ProjektData. _
                                        GetDataProjektListDatum(strError, _strPrjNr, _bolReparatur)
            Me.Cursor = Nothing
            ' A non-empty error text from the data call is turned into an exception, so the Catch
            ' shows it and the list stays unfilled.
            If Not String.IsNullOrEmpty(strError) Then Throw New Exception(strError)

            ' Clearing first means each load rebuilds the list from scratch.
            radlstProjektListDatum.Items.Clear()

            If dsProjektDatum.Tables(0).Rows.Count > 0 Then

                For Each row As System.Data.DataRow In dsProjektDatum.Tables(0).Rows

                    Dim dtmDatum As Date = row("Datum")
                    Dim strWochentag As String = DateTimeFunctions.GetWochentag(dtmDatum, False)
                    ' The row shows the weekday name and the date as dd.MM.yy, while Tag keeps the
                    ' full Date that the selection handler hands back.
                    radlstProjektListDatum.Items.Add(New Telerik.Windows.Controls.RadListBoxItem With {.Content = strWochentag & " - " & dtmDatum.ToString("dd.MM.yy"), .Tag = dtmDatum})
                Next

            Else
                ' The placeholder carries the same marker date as the default, so picking it looks
                ' to the caller exactly like a cancel.
                radlstProjektListDatum.Items.Add(New Telerik.Windows.Controls.RadListBoxItem With {.Content = "keine Tagesplanung", .Tag = New Date(2000, 1, 1)})

            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

#Region "   Constructors"
    Sub New(ByVal pstrPrjNr As String, ByVal pbolReparatur As Boolean)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _strPrjNr = pstrPrjNr
        _bolReparatur = pbolReparatur
    End Sub

#End Region

    Private Sub Event_radlstProjektListDatum_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles radlstProjektListDatum.SelectionChanged
        Try
            ' Only newly added items count, so removals such as the Clear during loading do
            ' nothing here. The window closes on the first pick, which reads the date from the
            ' item's Tag.
            If e.AddedItems.Count > 0 Then
                Dim listboxitem As Telerik.Windows.Controls.RadListBoxItem = e.AddedItems(0)
                DatumSelected = listboxitem.Tag
                Me.Close()
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Closing without a pick leaves DatumSelected at the marker set by InitControls.
    ''' </summary>
    Private Sub Event_radbtnAbbrechen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnAbbrechen.Click
        Try
            Me.Close()

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
End Class
