' Runs the statements that PlanBZPData.CheckNachkalkulationProjektdaten builds for a window from
' three months ago to ten days ahead through SQLCommandBatchWorker. It returns how many of them
' succeeded. Errors are shown in a message box instead of being thrown.
Imports System.Windows
Imports CommonPlanBZP.Classes

Namespace CommonPlanBZP.Classes
Public Class FusionManager

    Public Shared Function SynchroVelvelorNachkalkulation() As Integer
        Dim returnValue As Integer = 0

        Try
            Dim lisSQLMessages As New List(Of String)

            ' 23996
            Dim lisSQLExecutes As List(Of String) = PlanBZPData.CheckNachkalkulationProjektdaten(DateAdd(DateInterval.Month, -3, Date.Today), DateAdd(DateInterval.Day, 10, Date.Today), lisSQLMessages, Nothing, Nothing, False)

            ' Nothing means there is nothing to run, and the result stays 0. Failed statements are
            ' not counted.
            If Not IsNothing(lisSQLExecutes) Then
                Dim result1 As SQLCommandBatchWorkerResult = SQLCommandBatchWorker.ExecuteSQLCommands(lisSQLExecutes)
                returnValue = result1.SuccessfulSQLCommands.Count
            End If

            Return returnValue

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return returnValue
        End Try
    End Function

End Class
End Namespace
