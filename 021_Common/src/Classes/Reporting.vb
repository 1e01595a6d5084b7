' Sends device lists, scan lists and protocol entries to an external print program. Each print
' method follows the same steps. It first checks that the program file exists, then makes sure the
' temp folder exists and writes the data to a uniquely named XML file there. Finally it starts the
' program with a command string that names the report module, the XML path and the company number.
' Any exception along the way is shown in an error dialog and does not reach the caller.
Imports System.IO
Imports System.Windows
Imports Common.VB
Imports DataObjects

Namespace Classes
Public Class Reporting
    ''' <summary>
    ''' Writes the device list together with the date, employee, project and order texts into the
    ''' XML file, then opens report module 4001 on it.
    ''' </summary>
    Public Shared Sub PrintEntnahmeschein(ByVal pGeräteListe As List(Of Gerät), ByVal pstrDatum As String, ByVal pstrMitarbeiter As String, ByVal pstrProjekt As String, ByVal pstrAuftrag As String)
        Dim strLastReportPath As String = String.Empty
        Try
            ' This check comes first, so nothing is written to the temp folder when the print
            ' program is missing. The user only sees an information box, and the method returns.
            If File.Exists(Common.VB.Classes.Reporting.WinReportHelper.WinReportFilePath) = False Then
                MessageBox.Show("Das Druckprogramm (WinReport.exe) liegt nicht im Ordner: " & vbNewLine & IO.Path.GetDirectoryName(Common.VB.Classes.Reporting.WinReportHelper.WinReportFilePath) & " vor.", "", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
            Dim strWorkPath As String = Common.VB.Classes.Reporting.WinReportHelper.TempPath
            ' The folder must exist before the XML writer creates the file in it. The file must
            ' also be fully written before StartWinReport runs, because the program reads it by
            ' path.
            If IO.Directory.Exists(strWorkPath) = False Then IO.Directory.CreateDirectory(strWorkPath)
            ' The name starts with a timestamp (yyMMddHHmmss) and ends with a unique suffix, so two
            ' prints started within the same second get different file names.
            Dim strXMLFileName As String = strWorkPath & "\" & Date.Now.ToString("yyMMddHHmmss") & "_" & Guid.NewGuid().ToString("N") & ".xml"
            XML.WriteXMLFile_Entnahmeschein(strXMLFileName, pGeräteListe, pstrDatum, pstrMitarbeiter, pstrProjekt, pstrAuftrag)
            ' The XML path is wrapped in escaped quotes so that a path containing spaces stays one
            ' argument. FirmenNr is taken from the current company's number at the time of the
            ' call.
            Common.VB.Classes.Reporting.WinReportHelper.StartWinReport("Modul=""4001"" XML=""" & strXMLFileName & """ FirmenNr=" & ApplicationWinControl.Firma.Nr.ToString & " Modus=""P"" WinTitle=""Barcode-Geräteliste""", False)

        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same flow as PrintEntnahmeschein, but takes scan records and only a date. It
    ''' uses the separate Pro writer and ends up in the same module 4001.
    ''' </summary>
    Public Shared Sub PrintEntnahmescheinPro(ByVal pGeräteListe As List(Of ScanData), ByVal pstrDatum As String)
        Dim strLastReportPath As String = String.Empty
        Try
            If File.Exists(Common.VB.Classes.Reporting.WinReportHelper.WinReportFilePath) = False Then
                MessageBox.Show("Das Druckprogramm (WinReport.exe) liegt nicht im Ordner: " & vbNewLine & IO.Path.GetDirectoryName(Common.VB.Classes.Reporting.WinReportHelper.WinReportFilePath) & " vor.", "", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
            Dim strWorkPath As String = Common.VB.Classes.Reporting.WinReportHelper.TempPath
            If IO.Directory.Exists(strWorkPath) = False Then IO.Directory.CreateDirectory(strWorkPath)
            Dim strXMLFileName As String = strWorkPath & "\" & Date.Now.ToString("yyMMddHHmmss") & "_" & Guid.NewGuid().ToString("N") & ".xml"
            XML.WriteXMLFile_EntnahmescheinPro(strXMLFileName, pGeräteListe, pstrDatum)
            Common.VB.Classes.Reporting.WinReportHelper.StartWinReport("Modul=""4001"" XML=""" & strXMLFileName & """ FirmenNr=" & ApplicationWinControl.Firma.Nr.ToString & " Modus=""P"" WinTitle=""Barcode-Geräteliste""", False)

        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same flow, with only the device list written to XML. It opens report module
    ''' 4002.
    ''' </summary>
    Public Shared Sub PrintGeräteListe(ByVal pGeräteListe As List(Of Gerät))
        Dim strLastReportPath As String = String.Empty
        Try
            If File.Exists(Common.VB.Classes.Reporting.WinReportHelper.WinReportFilePath) = False Then
                MessageBox.Show("Das Druckprogramm (WinReport.exe) liegt nicht im Ordner: " & vbNewLine & IO.Path.GetDirectoryName(Common.VB.Classes.Reporting.WinReportHelper.WinReportFilePath) & " vor.", "", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
            Dim strWorkPath As String = Common.VB.Classes.Reporting.WinReportHelper.TempPath
            If IO.Directory.Exists(strWorkPath) = False Then IO.Directory.CreateDirectory(strWorkPath)
            Dim strXMLFileName As String = strWorkPath & "\" & Date.Now.ToString("yyMMddHHmmss") & "_" & Guid.NewGuid().ToString("N") & ".xml"
            XML.WriteXMLFile_Geräteliste(strXMLFileName, pGeräteListe)
            Common.VB.Classes.Reporting.WinReportHelper.StartWinReport("Modul=""4002"" XML=""" & strXMLFileName & """ FirmenNr=" & ApplicationWinControl.Firma.Nr.ToString & " Modus=""P"" WinTitle=""Entnahmeschein""", False)

        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same flow and opens report module 4003. The time criterion and the optional from
    ''' and to dates are passed to the XML writer unchanged, so an empty date bound reaches it as
    ''' Nothing.
    ''' </summary>
    Public Shared Sub PrintProtokoll(ByVal plisProtokollEinträge As List(Of ProtokollEintrag), ByVal penuZeitKriterium As EnumProtokollZeitKriterium, ByVal pdatDatumVon As Date?, ByVal pdatDataumBis As Date?)
        Try
            If File.Exists(Common.VB.Classes.Reporting.WinReportHelper.WinReportFilePath) = False Then
                MessageBox.Show("Das Druckprogramm (WinReport.exe) liegt nicht im Ordner: " & vbNewLine & IO.Path.GetDirectoryName(Common.VB.Classes.Reporting.WinReportHelper.WinReportFilePath) & " vor.", "", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
            Dim strWorkPath As String = Common.VB.Classes.Reporting.WinReportHelper.TempPath
            If IO.Directory.Exists(strWorkPath) = False Then IO.Directory.CreateDirectory(strWorkPath)
            Dim strXMLFileName As String = strWorkPath & "\" & Date.Now.ToString("yyMMddHHmmss") & "_" & Guid.NewGuid().ToString("N") & ".xml"
            XML.WriteXMLFile_Protokoll(strXMLFileName, plisProtokollEinträge, penuZeitKriterium, pdatDatumVon, pdatDataumBis)
            Common.VB.Classes.Reporting.WinReportHelper.StartWinReport("Modul=""4003"" XML=""" & strXMLFileName & """ FirmenNr=" & ApplicationWinControl.Firma.Nr.ToString & " Modus=""P"" WinTitle=""Protokoll""", False)

        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
End Namespace
