' Lets the user pick a wage type for each standard project valid for employees, then either
' commits or discards those edits. On first render it copies every standard project into detached
' backup objects and binds the grid to the live objects, so grid edits change
' AppSettings.ProjektListStandard at once. OK hands the bound list to PlanData.ProjektData, and
' Cancel swaps the shared list for the backup.
Imports Telerik.Windows.Controls
Imports Telerik.Windows
Imports DataObjects
Imports Telerik.Windows.Controls.GridView
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports Common
Imports System.Windows

Public Class StdProjektLohnart

   ''' <summary>
   ''' Enthält eine Backup-Kopie der Initialen Planwerte, für den Fall dass abzubrechen ist
   ''' </summary>
   Private _StdProjekteBackUp As List(Of DataObjectProjektStandard)

   Private Sub Event_StdProjektLohnart_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
      Try
         InitControls()

      Catch ex As Exception
         Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub

   Private Sub InitControls()
      Try
         ' The backup must be taken before binding, so it holds the values from before any grid
         ' edit.
         Me.CreateCopyWithoutReference()

         ' FindAll builds a new list but holds the same objects, so grid edits write straight into
         ' the shared project list.
         Me.radgrdStdProjektLohnart.ItemsSource = AppSettings.ProjektListStandard.FindAll(Function(fc As DataObjectProjektStandard) fc.GültigMitarbeiter)

      Catch ex As Exception
         Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub

   Private Sub CreateCopyWithoutReference()
      Try
         ' Each copy is a new object filled field by field, so grid edits to the originals do not
         ' reach the backup.
         Me._StdProjekteBackUp = New List(Of DataObjectProjektStandard)
         For Each DBObj As DataObjectProjektStandard In AppSettings.ProjektListStandard
            Dim DBObjCopy As New DataObjectProjektStandard With {.Bezeichnung = DBObj.Bezeichnung, .Fix = DBObj.Fix, .GültigFahrzeugGerät = DBObj.GültigFahrzeugGerät, .GültigMitarbeiter = DBObj.GültigMitarbeiter,
                                                                 .KurzBezeichnung = DBObj.KurzBezeichnung, .Lohnarten = DBObj.Lohnarten, .LohnartSelectedIndex = DBObj.LohnartSelectedIndex, .StdPrjIndex = DBObj.StdPrjIndex, .LA_Nummer = DBObj.LA_Nummer}
            Me._StdProjekteBackUp.Add(DBObjCopy)
         Next

      Catch ex As Exception
         Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub

   Private Sub RestoreFromBackUp()
      Try
         ' The whole shared list, including projects the grid filter hides, is replaced by the
         ' backup objects, and the edited originals are dropped.
         AppSettings.ProjektListStandard = New List(Of DataObjectProjektStandard)
         For Each DBObj As DataObjectProjektStandard In Me._StdProjekteBackUp
            AppSettings.ProjektListStandard.Add(DBObj)
         Next

      Catch ex As Exception
         Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub

   Private Sub Event_radbtnOKCancel_Click(ByVal sender As Object, ByVal e As Windows.RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
      Try
         If sender Is Me.radbtnOK Then
            ' Only the filtered list shown in the grid is handed over.
            PlanData.ProjektData.SetDataStandardProjekteLohnarten(Me.radgrdStdProjektLohnart.ItemsSource)

         ElseIf sender Is Me.radbtnAbbrechen Then
            Me.RestoreFromBackUp()
         End If

         ' If saving or restoring throws, the catch skips this call and the window stays open.
         Me.Close()

      Catch ex As Exception
         Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub

   Private Sub Event_btnLohnartReset_Click(sender As Object, e As RoutedEventArgs)
      Try
         If TypeOf sender Is Button Then
            ' Tag must hold a StdPrjIndex that converts to Integer; if no project matches, nothing
            ' changes, but the grid is still rebound.
            Dim StdPrjIdxTmp As Integer = CInt(DirectCast(sender, Button).Tag)
            Dim DBStdProjektTmp As DataObjectProjektStandard = AppSettings.ProjektListStandard.Find(Function(ByVal StdPrjTmp As DataObjectProjektStandard) StdPrjTmp.StdPrjIndex = StdPrjIdxTmp)
            If Not IsNothing(DBStdProjektTmp) Then
               DBStdProjektTmp.LohnartSelectedIndex = -1
            End If

            Me.radgrdStdProjektLohnart.Rebind()
         End If

      Catch ex As Exception
         Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
   End Sub

End Class
