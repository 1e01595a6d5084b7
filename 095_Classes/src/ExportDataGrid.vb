' Exports a Telerik RadGridView to an xlsx file the user picks in a save dialog. Any existing file
' at that path is deleted first. If asked, each column's header is swapped for its UniqueName or
' Tag while writing. The saved headers are put back in a Finally block, so the grid looks the same
' even when the export throws. The method returns True only after the file is written; cancel, a
' locked file or any exception returns False, and the last two show a message.
Imports Microsoft.Win32
Imports System.IO
Imports System.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Common.VB.Dialogs

' ReSharper disable once CheckNamespace
Public Class ExportDataGrid
    Public Shared Function Export(pradgrdExportDataGrid As RadGridView, pbolShowColumnFooters As Boolean, pbolShowColumnHeaders As Boolean, pbolShowGroupFooters As Boolean, pbolRestoreColumnHeaders As Boolean) As Boolean
        Dim lstColumnHeaderTexts As New List(Of Object)
        Try

            Dim strExportExtension As String = "xlsx"
            ' {0} is the extension and {1} the label, so the filter reads "Excel files
            ' (*.xlsx)|*.xlsx|All files (*.*)|*.*", and FilterIndex 1 selects the Excel pair.
            Dim dlgSaveFile As New SaveFileDialog With {.DefaultExt = strExportExtension, .Filter = String.Format("{1} files (*.{0})|*.{0}|All files (*.*)|*.*", strExportExtension, "Excel"), .FilterIndex = 1}
            Dim bolResultOK As Boolean? = dlgSaveFile.ShowDialog()

            ' ShowDialog returns a nullable Boolean, and this test is false for both False and
            ' Nothing, so a cancelled dialog ends at Return False.
            If bolResultOK = True Then
                Try
                    ' A file held open by another process raises IOException here, which gives the
                    ' specific message and returns False before any header is touched.
                    If File.Exists(dlgSaveFile.FileName) Then File.Delete(dlgSaveFile.FileName)
                Catch eFileAccess As IOException
                    CdMsgBox.ShowMsg("Die Datei: " + dlgSaveFile.FileName + " konnte nicht überschrieben werden da diese von einem anderen Prozeß verwendet wird." + vbNewLine + "Bitte schließen Sie die Datei und probieren es erneut. ", "Zugriffsfehler...", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    Return False
                End Try


                If pbolRestoreColumnHeaders Then
                    ' Headers are saved in column enumeration order, and the restore loop pairs
                    ' them back by that same position.
                    For Each objActColumn As GridViewDataColumn In pradgrdExportDataGrid.Columns
                        lstColumnHeaderTexts.Add(objActColumn.Header)
                    Next
                    ' Nun müssen wir die Spaltenheader (zumindest bei den Messdaten) mit den uniqueNames belegen da sonst beim Export die "Header-Texte" der Spalten geschrieben werden.
                    ' In einem gemergten export sind aber z.B. die Messdaten Datums & Uhrzeit Spalten wegen der verschieden übergeordneten Kategorien nicht eindeutig 
                    ' und die Template Datei kann damit Probleme bekommen. 
                    For Each objActColumn As GridViewDataColumn In pradgrdExportDataGrid.Columns
                        If Not IsNothing(objActColumn.UniqueName) Then
                            objActColumn.Header = objActColumn.UniqueName.ToString
                        End If
                        ' Tag is applied after UniqueName, so it wins when both are set.
                        If Not IsNothing(objActColumn.Tag) Then
                            objActColumn.Header = objActColumn.Tag.ToString
                        End If
                    Next

                End If


                Try
                    Using stream As Stream = dlgSaveFile.OpenFile()

                        pradgrdExportDataGrid.ExportToXlsx(stream, New GridViewDocumentExportOptions With {
                                                           .AutoFitColumnsWidth = True,
                                                           .ShowColumnFooters = pbolShowColumnFooters,
                                                           .ShowColumnHeaders = pbolShowColumnHeaders,
                                                           .ShowGroupFooters = pbolShowGroupFooters
                                                               })

                    End Using
                Finally
                    ' This runs even when ExportToXlsx throws, so the original headers come back
                    ' before the outer Catch reports the error.
                    If pbolRestoreColumnHeaders Then
                        ' Die Spaltenheader wieder auf den Original Text zurücksetzen
                        Dim fc As Integer = 0
                        For Each objActColumn As GridViewDataColumn In pradgrdExportDataGrid.Columns
                            objActColumn.Header = lstColumnHeaderTexts(fc)
                            fc += 1
                        Next
                    End If
                End Try
                Return True
            End If
            Return False
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return False
        End Try
    End Function

End Class
