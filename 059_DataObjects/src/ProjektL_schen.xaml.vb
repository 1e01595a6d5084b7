' Shows a project-deletion dialog that lists projects with a count of their assignments and lets
' the user tick which ones to delete. The two radio buttons pick the source: the day-planning
' choice reads AppSettings.Projekte, and the complete choice reads AppSettings.ProjektList. Each
' time a radio button is checked, the grid is rebuilt. Row check boxes and the select-all box keep
' the OK button enabled only while some row is ticked. OK or Cancel then sets HasChanges and
' closes the window, so the caller reads HasChanges and the grid's selected rows afterwards.
Imports System.Windows
Imports System.Windows.Controls
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports DataObjects

Partial Public Class ProjektLöschen
#Region "Property Change"
''' <summary>
''' Set to True only by OK and to False only by Cancel; nothing else in this class writes it.
''' </summary>
Private _HasChanges As Boolean
Public Property HasChanges As Boolean
    Get
        Return _HasChanges
    End Get
    Set(ByVal value As Boolean)
        _HasChanges = value
    End Set
End Property
#End Region

#Region "UserControl_Loaded() "
''' <summary>
''' InitControls disables OK before the first fill, since no row starts selected.
''' </summary>
Private Sub Event_ProjektLöschen_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    Try
        Call InitControls()
    Catch ex As System.Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
End Sub
#End Region

#Region "GetProjekteItemsSource()"
Private Sub GetProjekteItemsSource()
    Try
        If Not IsNothing(radgrdProjekte) Then

            ' Rows are new objects, so IsSelected marks set in the grid land on these copies and
            ' not on the AppSettings entries.
            Dim ProjektList As List(Of DataObjectProjekt) = New List(Of DataObjectProjekt)

            ' If neither radio button is checked, the list stays empty and the grid is bound to an
            ' empty list.
            If radLöschenTagesplanung.IsChecked Then

                For Each prj As DataObjectProjekt In AppSettings.Projekte

                    If Not prj.PrjNr = "99999999" Then

                        Dim hits As Integer = PlanData.ProjektData.GetProjektBezüge(prj.PrjNr, prj.Reparatur)

                        ' With 3 hits Notiz becomes "3 Zuordnungen"; with 0 hits it becomes "keine
                        ' Zuordnungen".
                        Dim Notiz As String = CStr(IIf(hits = 0, "keine Zuordnungen", hits.ToString & " Zuordnungen"))
                        ProjektList.Add(New DataObjectProjekt With {.PrjNr = prj.PrjNr, .Reparatur = prj.Reparatur, .Suchbegriff = prj.Suchbegriff, .IsSelected = False, .Notizen = Notiz, .ItemsSource = prj.ItemsSource, .Arbeitsauftrag = prj.Arbeitsauftrag})

                    End If

                Next

            ElseIf radLöschenKomplett.IsChecked Then

                For Each prj As DataObjectProjekt In AppSettings.ProjektList

                    Dim hits As Integer = PlanData.ProjektData.GetProjektBezüge(prj.PrjNr, prj.Reparatur)

                    Dim Notiz As String = CStr(IIf(hits = 0, "keine Zuordnungen", hits.ToString & " Zuordnungen"))
                    ProjektList.Add(New DataObjectProjekt With {.PrjNr = prj.PrjNr, .Reparatur = prj.Reparatur, .Suchbegriff = prj.Suchbegriff, .IsSelected = False, .Notizen = Notiz, .ItemsSource = prj.ItemsSource, .Arbeitsauftrag = prj.Arbeitsauftrag})

                Next

            End If

            ' Sorting runs before filtering, so the bound list keeps PrjNr order with
            ' Arbeitsauftrag rows removed.
            ProjektList.Sort(AddressOf DataObjectProjekt.SortProjekteByPrjNr)
            radgrdProjekte.ItemsSource = ProjektList.FindAll(Function(x) x.Arbeitsauftrag = False)

        End If
    Catch ex As System.Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
End Sub


#End Region

#Region "Init Controls()"
Private Sub InitControls()
    Try
        radbtnOK.IsEnabled = False
        Call GetProjekteItemsSource()
    Catch ex As System.Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
End Sub
#End Region

#Region "Events"

Private Sub Event_radLöschen_Checked(sender As Object, e As RoutedEventArgs) Handles radLöschenTagesplanung.Checked, radLöschenKomplett.Checked
    Try
        GetProjekteItemsSource()
    Catch ex As System.Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

End Sub

Private Sub Event_btnCancelOK_Click(sender As Object, e As RoutedEventArgs) Handles radbtnAbbrechen.Click, radbtnOK.Click
    Try
        ' The sender decides the result, and the window closes for both buttons.
        If sender Is radbtnOK Then
            _HasChanges = True
        ElseIf sender Is radbtnAbbrechen Then
            _HasChanges = False
        End If
        Me.Close()
    Catch ex As System.Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
End Sub

Private Sub Event_chkProjekt_Click(sender As Object, e As RoutedEventArgs)
    Try
        ' The cast expects the List that GetProjekteItemsSource bound to the grid.
        Dim ProjektList As List(Of DataObjectProjekt) = radgrdProjekte.ItemsSource

        If IsNothing(ProjektList.Find(Function(x) x.IsSelected = True)) Then
            radbtnOK.IsEnabled = False
        Else
            radbtnOK.IsEnabled = True
        End If

    Catch ex As System.Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
End Sub

Private Sub Event_chkSelectAll_Click(sender As Object, e As RoutedEventArgs) Handles chkSelectAll.Click
    Try

        ' All rows take this one value, so the same value decides whether OK is enabled.
        Dim Selected As Boolean = CType(sender, CheckBox).IsChecked.Value

        For Each prj As DataObjectProjekt In radgrdProjekte.ItemsSource
            prj.IsSelected = Selected
        Next

        ' Rebind makes the grid show the IsSelected values changed in the loop above.
        radgrdProjekte.Rebind()
        radbtnOK.IsEnabled = Selected

    Catch ex As System.Exception
        Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
End Sub

#End Region

End Class
