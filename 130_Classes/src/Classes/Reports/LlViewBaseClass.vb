' Handles reports whose files are already rendered preview files: it shows them in an external
' viewer program or exports them by copying or converting to PDF. Print first removes files older
' than one day from an LLView temp folder. When several report files are given, it merges them
' into one temporary file, points ReportFile at it and calls itself once before restoring
' ReportFile. The Finally block disposes every opened PreviewFile and deletes the merged temp
' file, so cleanup runs on success, on error and on early exit.
Imports Classes
Imports evrilix.Reporting
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports System.IO

Namespace Classes.Reports
    Public MustInherit Class LLViewBaseClass
        Inherits ReportBaseClass

#Region "Declarations"

        'Definition der Membervariablen und -constanten
        Public Const LLVIEWEXE As String = "llview28.exe"
        ''' <summary>
        ''' Cache for SupportedModes, filled on first read and reused afterwards.
        ''' </summary>
        Private _SupportedModes As String() = Nothing

#End Region

#Region "Constructor & Destructor"
        Protected Sub New()
        End Sub

#End Region

#Region "Properties"
        Public Overrides ReadOnly Property SupportedModes() As String()
            Get
                ' Only Export, GetFormulaEntries, PrintPreview and UpdateFormula are accepted.
                ' Design and Print are not listed, so those modes fall through to the
                ' unsupported-mode message in Print.
                If IsNothing(_SupportedModes) Then
                    _SupportedModes = New String() {ModusCollection.ModusExport, ModusCollection.ModusGetFormulaEntries, ModusCollection.ModusPrintPreview,
                                                    ModusCollection.ModusUpdateFormula}
                End If
                Return _SupportedModes
            End Get
        End Property
#End Region

#Region "Methods"
        ''' <summary>
        ''' Gibt den Ergebnisstring zurück, der als Parameter an die Exe übertragen wird
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetDefaultXML() As String
            ' These reports produce no default XML content, so the result is always an empty
            ' string.
            Return ""
        End Function

        ''' <summary>
        ''' Initialisiert die benötigten Report-Parameter
        ''' </summary>
        ''' <param name="pParamsDict">Dictionary mit allen Parameternamen und -Werten</param>
        ''' <remarks></remarks>
        Protected Overrides Sub Init(ByVal pParamsDict As Dictionary(Of String, String))
            ' Errors from base initialization are shown and swallowed, as in the other report base
            ' class.
            Try
                MyBase.Init(pParamsDict)
            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub
        ''' <summary>
        ''' Druckt den Report aus
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>Wird direkt über die Report-XML aufgerufen</remarks>
        Protected Overrides Function Print() As EnumActionResult

            ' strExportFileName stays empty unless files are merged. Finally deletes it only when
            ' it names an existing file, so a run without merging deletes nothing.
            Dim strExportFileName As String = ""
            Dim PreviewFile As PreviewFile = Nothing, filesToPrint As List(Of PreviewFile) = Nothing

            'Funktionsrückgabewert (Vorbelegung: Error)
            Dim functionReturnValue As EnumActionResult = EnumActionResult.Error

            Try
                'Temp-Verzeichnis anlegen und veraltete Dateien darin löschen
                Dim strLLViewTempDir As String = IO.Path.Combine(PathHelper.GetTempPath(), "LLView")
                ' CreateDirectory is harmless when the folder already exists. Files older than the
                ' one-day TimeSpan are then removed from it.
                Directory.CreateDirectory(strLLViewTempDir)
                Dim strError As String = ""
                FileHelper.DeleteObsoleteFilesInDir(strLLViewTempDir, New TimeSpan(1, 0, 0, 0), "*.*", strError)
                ' A cleanup failure is only reported, and Print carries on with the report.
                If Not String.IsNullOrEmpty(strError) Then
                    Dim strMsg As String = "Fehler beim Löschen temporärer Dateien in Modul LLViewBaseClass.Print"
                    CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbCrLf & vbCrLf & strError, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                End If

                '-------------------------------------------------------------------------------
                'LL-Dateien einer Modulgruppe mischen
                If GetReportFiles().Length > 1 Then
                    'Temp-Datei erzeugen
                    Dim strReportFile As String = GetReportFiles()(0)
                    ' The first report file is copied under a unique name in the temp folder, so
                    ' appending never touches the source. Example: C:\Reports\Rechnung.ll becomes
                    ' <temp>\LLView\Rechnung_LLMerge.ll, or a unique variant if that name is
                    ' taken.
                    strExportFileName = IO.Path.Combine(strLLViewTempDir, IO.Path.GetFileNameWithoutExtension(strReportFile) & "_LLMerge.ll")
                    strExportFileName = PathHelper.CreateUniqueFilePath(strExportFileName)
                    File.Copy(strReportFile, strExportFileName)

                    PreviewFile = New PreviewFile(strExportFileName, False)

                    'Anhängen der Reports
                    filesToPrint = New List(Of PreviewFile)
                    ' The second to last report files are opened and appended to the copy in their
                    ' given order. Close is called before the merged file is handed on.
                    For i = 1 To GetReportFiles().Length - 1
                        filesToPrint.Add(New PreviewFile(GetReportFiles()(i), True))
                    Next
                    For Each fileToPrint In filesToPrint
                        PreviewFile.Append(fileToPrint)
                    Next
                    PreviewFile.Close()

                    'Temp-Datei übergeben und aufruf eigene print()
                    Dim tmpReportFile As String = ReportFile
                    ReportFile = strExportFileName

                    ' The nested call runs the Modus branches below with ReportFile pointing at
                    ' the merged file. Its own strExportFileName is empty, so only this outer
                    ' call's Finally deletes the merged file, after the nested run has finished.
                    functionReturnValue = Print()

                    'Zurücksetzen ReportFile - wichtig, damit check Obsolete aufräumen kann
                    ReportFile = tmpReportFile
                    'nichts mehr tun
                    Exit Try
                End If


                Select Case Modus
                    Case ModusCollection.ModusPrintPreview
                        'Aufruf llview28.exe
                        Dim strExe As String
                        Dim strCmd As String
                        Dim intExitCode As Integer

                        ' The viewer program is expected beside the application executable. The
                        ' report path is quoted so that a path with spaces stays one argument.
                        strExe = IO.Path.Combine(Global.My.Application.Info.DirectoryPath, LLVIEWEXE)
                        strCmd = """" & ReportFile & """"
                        ProcessHelper.StartProcess(strExe, strCmd, True, intExitCode, strError, ProcessWindowStyle.Normal, 0, False)
                        ' Only a non-empty error string from StartProcess counts as failure; the
                        ' result then stays Error.
                        If Not String.IsNullOrEmpty(strError) Then
                            MessageBox.Show(strError, "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
                            Exit Try
                        End If
                        functionReturnValue = EnumActionResult.Ok

                    Case ModusCollection.ModusExport
                        'Export

                        'Verzeichnis überprüfen bzw. anlegen
                        Dim strDir As String = IO.Path.GetDirectoryName(ExportFile)
                        ' A bare file name gives an empty directory, which is taken to mean the
                        ' current directory. A failed CreateDirectory is swallowed and decided by
                        ' the second Exists check.
                        If strDir IsNot Nothing AndAlso strDir.Length = 0 Then strDir = Directory.GetCurrentDirectory()
                        If Not Directory.Exists(strDir) Then
                            Try : Directory.CreateDirectory(strDir) : Catch : End Try
                        End If
                        If Not Directory.Exists(strDir) Then
                            MessageBox.Show("Parameter 'ExportFile':" & vbCrLf & "Das folgende Dateiverzeichnis konnte nicht angelegt werden:" & vbCrLf & vbCrLf & strDir, "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Exit Try
                        End If

                        ' Format comparison ignores case. An empty format or "preview" copies the
                        ' preview file unchanged. File.Copy does not overwrite, so an existing
                        ' ExportFile throws and ends in the outer Catch with the result Error.
                        If String.IsNullOrEmpty(ExportFileFormat) Or String.Equals(ExportFileFormat, "preview", StringComparison.InvariantCultureIgnoreCase) Then
                            'Default: LL_FORMAT_PVW = LL-Vorschauformat, fertig
                            File.Copy(ReportFile, ExportFile)
                        ElseIf String.Equals(ExportFileFormat, "pdf", StringComparison.InvariantCultureIgnoreCase) Then
                            'LL_FORMAT_PVW in PDF konvertieren
                            PreviewFile = New PreviewFile(ReportFile)
                            ' This PreviewFile is disposed in Finally, like the merge file.
                            PreviewFile.ConvertTo(ExportFile)
                        Else
                            ' Any other format, such as "xlsx", is rejected here rather than in
                            ' ValidateParams, and the result stays Error.
                            MessageBox.Show("Parameter 'ExportFileFormat':" & vbCrLf & "Unzulässiger Wert: " & ExportFileFormat, "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Exit Try
                        End If

                        functionReturnValue = EnumActionResult.Ok

                    Case Else
                        'Andere nicht unterstützte Modi
                        MessageBox.Show("Der Modus """ & Modus & """ wird nicht unterstützt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                End Select

            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Finally
                ' This cleanup runs after every path, including the nested Print call and each
                ' early Exit Try. It releases all opened preview files before the merged temp file
                ' is deleted.
                If Not IsNothing(PreviewFile) Then PreviewFile.Dispose()
                If Not IsNothing(filesToPrint) Then
                    For Each fileToPrint In filesToPrint
                        fileToPrint.Dispose()
                    Next
                End If
                If File.Exists(strExportFileName) Then
                    File.Delete(strExportFileName)
                End If
            End Try
            Return functionReturnValue
        End Function

        ''' <summary>
        ''' No checks are added beyond the base class. Export format values are checked in Print
        ''' instead.
        ''' </summary>
        Public Overrides Function ValidateParams() As String
            Dim strError As String = ""

            Try
                strError = MyBase.ValidateParams()
                If Not String.IsNullOrEmpty(strError) Then Exit Try

            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
            Return strError
        End Function
#End Region

    End Class

End Namespace
