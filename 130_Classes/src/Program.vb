Imports System.Windows
Imports Classes.Reports

Namespace WinReport
    ''' <summary>
    ''' Start of WinReport.exe, as the suite calls it (Common.VB.Classes.Reporting.WinReportHelper): Name=Value arguments
    ''' (Modul, Modus, FirmenNr, XML, XMLOut, ReportFile, ExportFile/PDF, ExportFileFormat, WinTitle and the report's own ones)
    ''' into the dictionary that CreateReport reads; a parameter error of ValidateParams is shown and ends the run. Modul "Alle"
    ''' runs every module one after the other (the form lists of Modus G go into one XMLOut). The exit code is Action's result.
    ''' </summary>
    Module Program

        <STAThread>
        Function Main(args As String()) As Integer
            Dim dicParams As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
            For Each strArg In args
                Dim n = strArg.IndexOf("="c)
                If n > 0 Then dicParams(strArg.Substring(0, n).Trim()) = strArg.Substring(n + 1).Trim(""""c)
            Next

            Dim strModul As String = ""
            If Not dicParams.TryGetValue(ReportBaseClass.ParaModul, strModul) Then Return ShowParamError("Parameter 'Modul' fehlt." & vbCrLf)
            Dim lstModule As New List(Of String) From {strModul}
            If String.Equals(strModul, ReportBaseClass.ParaValAlle, StringComparison.InvariantCultureIgnoreCase) Then lstModule = ReportBaseClass.GetModulCollectionList()

            Dim enmResult As ReportBaseClass.EnumActionResult = ReportBaseClass.EnumActionResult.Ok
            For n = 0 To lstModule.Count - 1
                dicParams(ReportBaseClass.ParaModul) = lstModule(n)
                Dim objReport As ReportBaseClass = ReportBaseClass.CreateReport(dicParams)
                If IsNothing(objReport) Then Return ShowParamError("Ungüliger Wert für Parameter 'Modul': " & lstModule(n) & vbCrLf)
                Dim strError As String = objReport.ValidateParams()
                If Not String.IsNullOrEmpty(strError) Then Return ShowParamError(strError)
                Dim enmAction = objReport.Action(n, lstModule.Count)
                If enmResult <> ReportBaseClass.EnumActionResult.Error Then enmResult = enmAction
            Next
            Return enmResult
        End Function

        Private Function ShowParamError(pstrError As String) As Integer
            MessageBox.Show(pstrError, "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
            Return ReportBaseClass.EnumActionResult.Error
        End Function

    End Module
End Namespace
