Imports Common.VB.Data.Entities
Imports CommonPlanBZP.ViewModels
Imports CommonPlanBZP.Views

Namespace CommonPlanBZP.Services
Public Class FirmenAuswahlService
    ''' <summary>
    ''' Lässt den Benutzer eine Firma auswählen.
    ''' Falls nur eine Firma übergeben wird oder nur eine einzige Firma enthalten ist, wird keine Auswahl angezeigt.
    ''' Wird im Dialog keine Firma ausgewählt, wird die zuletzt verwendete Firma (Parameter) zurückgegeben, sonst die erste.
    ''' </summary>
    ''' <param name="plisFirmen"></param>
    ''' <param name="pintLetzteFirma"></param>
    ''' <param name="pPreShowDlgAction">Ein optionaler Callback, der aufgerufen wird, bevor der ShowDialog ausgeführt wird</param>
    ''' <param name="pPostShowDlgAction">Ein optionaler Callback, der aufgerufen wird, nachdem der ShowDialog ausgeführt wird</param>
    ''' <returns></returns>
    Public Function FirmaAuswaehlen(plisFirmen As IEnumerable(Of VelvelorFirma), pintLetzteFirma As Integer, Optional pPreShowDlgAction As Action = Nothing, Optional pPostShowDlgAction As Action = Nothing) As VelvelorFirma

        ' Nothing or an empty list returns Nothing and shows no dialog, so callers must handle
        ' Nothing.
        If IsNothing(plisFirmen) OrElse plisFirmen.Count = 0 Then Return Nothing
        ' A single company is returned directly, so the dialog only opens for two or more.
        If plisFirmen.Count = 1 Then Return plisFirmen.First

        Dim objDlg As New FirmenAuswahlWnd(plisFirmen)
        ' ShowDialog is modal, so the first callback runs before the window opens and the second
        ' after it closes.
        If pPreShowDlgAction IsNot Nothing Then pPreShowDlgAction.Invoke()
        objDlg.ShowDialog()
        If pPostShowDlgAction IsNot Nothing Then pPostShowDlgAction.Invoke()

        Dim objFirma As VelvelorFirma

        'Die im Dialog ausgewählte Firma verwenden
        objFirma = objDlg.SelectedFirma
        If Not IsNothing(objFirma) Then Return objFirma

        'Zu versuchen die Firma auszuwählen, mit der der Benutzer zuletzt gearbeitet hat
        objFirma = plisFirmen.FirstOrDefault(Function(x) x.RecordNr = pintLetzteFirma)
        If Not IsNothing(objFirma) Then Return objFirma

        'Falls die vorherigen Selektion gescheitert ist, die erste Firma anzeigen
        objFirma = plisFirmen.OrderBy(Function(x) x.RecordNr).First
        Return objFirma

    End Function


End Class
End Namespace
