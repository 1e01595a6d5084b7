' A project selection dialog. The constructor keeps the caller's list, the Loaded handler binds
' that list to the grid and disables OK, and a check handler enables OK while at least one project
' has IsSelected set. Cancel starts as True and only the OK button sets it False, so closing the
' window any other way counts as cancelled. Callers read Cancel after the window has closed.
Imports Telerik.Windows.Controls
Imports System.Windows.Controls
Imports System.Windows

Public Class ProjektAuswahl

#Region "Declarations"
    Public Property Cancel As Boolean = True
    Public Property PrjList As List(Of DataObjects.DataObjectProjekt)

#End Region   ' Declarations

#Region "Event-Handler"

    Private Sub Event_ProjektAuswahl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            InitControls()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub InitControls()
        Try
            radgrdProjekte.ItemsSource = PrjList
            radbtnOK.IsEnabled = False
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radbtnOKAbbrechen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
        Try
            Select Case True
                Case sender Is radbtnOK
                    Cancel = False
                Case sender Is radbtnAbbrechen
                    Cancel = True
            End Select
            Me.Close()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region   ' Event-Handler

#Region "Methods"

    Public Sub New(ByVal pPrjList As List(Of DataObjects.DataObjectProjekt))
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.PrjList = pPrjList

    End Sub

#End Region   ' Methods

#Region "Private Event Handling"

    ''' <summary>
    ''' This handler has no Handles clause, so it runs only where it is attached as an event
    ''' handler. It counts the selected projects again on each change instead of keeping a running
    ''' total.
    ''' </summary>
    Private Sub Evt_chkProjekt_CheckedOrUnChecked(sender As Object, e As RoutedEventArgs)
        Try

            ' DirectCast throws if ItemsSource is not this list type, and the catch below shows
            ' that error.
            Dim lstPrjs As List(Of DataObjects.DataObjectProjekt) =
                DirectCast(radgrdProjekte.ItemsSource, List(Of DataObjects.DataObjectProjekt))


            Dim cntSelectedPrjs As Integer = lstPrjs.FindAll(Function(f) f.IsSelected = True).Count


            ' For example, two checked projects give a count of 2 and enable OK, and unchecking
            ' both gives 0 and disables it.
            radbtnOK.IsEnabled = If(cntSelectedPrjs = 0, False, True)
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region   ' Private Event Handling

End Class
