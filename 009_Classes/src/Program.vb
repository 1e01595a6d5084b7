' Starts a Datanorm or Datpreis import from the command line. Main first calls GetAppSettings,
' which parses "Key=Value" arguments into the shared AppSettings object and its DataAccess
' instance, and stops on the first missing or invalid required value. Main then uses the path and
' mode to collect numbered source files. It passes them, with a new DatanormImporter, to the main
' window's view model and shows that window as a modal dialog. Whichever way Main leaves, its
' Finally block ends the process with End.
#Region "Imports"
Imports Classes
#End Region

Module Program

#Region "Methods"

    ''' <summary>
    ''' Übernimmt die übergebenen Startparameter
    ''' </summary>
    ''' <param name="pCmdLineArgs">Kommandozeilen-Startparameter</param>
    ''' <returns>True/False für Erfolg oder nicht</returns>
    Private Function GetAppSettings(pCmdLineArgs() As String) As Boolean

        ' The result starts as False. Only the assignment after every check sets it to True, so
        ' each GoTo Fehler and each caught exception returns False.
        GetAppSettings = False

        Try

            Dim strValue As String = ""
            Dim intValue As Integer = 0

            ' Keys are compared case-insensitively, so "pfad=..." and "Pfad=..." address the same
            ' entry. Add throws on a repeated key, even one that differs only in case, and the
            ' Catch block then reports it, so the function returns False.
            Dim AppSettingsDict = New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
            For i As Integer = 0 To pCmdLineArgs.Length - 1
                Dim Arg As String = pCmdLineArgs(i)
                ' The argument is split at the first '=' only, so "Pfad=C:\a=b" gives the key
                ' "Pfad" and the value "C:\a=b". An argument without '=' becomes a key with an
                ' empty value, which the checks below treat like a missing key.
                Dim Teile As Integer = Arg.IndexOf("=")
                Dim Key As String = If(Teile < 0, Arg, Arg.Substring(0, Teile))
                Dim Wert As String = If(Teile < 0, "", Arg.Substring(Teile + 1))
                AppSettingsDict.Add(Key, Wert)
            Next

            ' *** Pfad
            AppSettings.Pfad = ""
            ' Each setting is reset to "" before the lookup, so an absent key and an empty value
            ' both reach the same error message and abort.
            If AppSettingsDict.TryGetValue("Pfad", strValue) = True Then AppSettings.Pfad = strValue
            If String.IsNullOrEmpty(AppSettings.Pfad) = True Then
                ' Kein Pfad vorhanden
                Common.VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'Pfad' fehlt.",
                                                   "Parameter-Prüfung",
                                                   Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error, Windows.MessageBoxResult.None)
                ' Jumps past the success assignment to the label at the end, so the function
                ' returns False.
                GoTo Fehler
            End If

            ' *** Modus
            AppSettings.Modus = ""
            If AppSettingsDict.TryGetValue("Modus", strValue) = True Then AppSettings.Modus = strValue
            If String.IsNullOrEmpty(AppSettings.Modus) = True Then
                ' Kein Modus vorhanden
                Common.VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'Modus' fehlt.",
                                                   "Parameter-Prüfung",
                                                   Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error, Windows.MessageBoxResult.None)
                GoTo Fehler
            End If

            ' *** LieferantNr
            AppSettings.LieferantNr = ""
            If AppSettingsDict.TryGetValue("LieferantNr", strValue) = True Then AppSettings.LieferantNr = strValue
            If String.IsNullOrEmpty(AppSettings.LieferantNr) = True Then
                ' Keine LieferantNr vorhanden
                Common.VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'LieferantNr' fehlt.",
                                                   "Parameter-Prüfung",
                                                   Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error, Windows.MessageBoxResult.None)
                GoTo Fehler
            End If

            ' *** LieferantName
            AppSettings.LieferantName = ""
            If AppSettingsDict.TryGetValue("LieferantName", strValue) = True Then AppSettings.LieferantName = strValue
            If String.IsNullOrEmpty(AppSettings.LieferantName) = True Then
                ' Kein LieferantName vorhanden
                Common.VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'LieferantName' fehlt.",
                                                   "Parameter-Prüfung",
                                                   Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error, Windows.MessageBoxResult.None)
                GoTo Fehler
            End If

            ' *** DatanormKz
            AppSettings.DatanormKz = ""
            ' DatanormKz is optional and has no check; it stays "" when the key is absent.
            If AppSettingsDict.TryGetValue("DatanormKz", strValue) = True Then AppSettings.DatanormKz = strValue


            ' *** FirmenNr
            AppSettings.DataAccess = New Common.VB.Classes.DataAccess
            With AppSettings.DataAccess
                .FirmenNr = 0
                ' A failed TryParse leaves FirmenNr at 0. Together with the <= 0 check,
                ' "FirmenNr=abc", "FirmenNr=0" and "FirmenNr=-3" are all reported as missing.
                If AppSettingsDict.TryGetValue("FirmenNr", strValue) = True AndAlso
                   Integer.TryParse(strValue, intValue) = True Then .FirmenNr = intValue
                If .FirmenNr <= 0 Then
                    ' Keine FirmenNr vorhanden
                    Common.VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'FirmenNr' fehlt.",
                                                       "Parameter-Prüfung",
                                                       Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error, Windows.MessageBoxResult.None)
                    GoTo Fehler
                End If

                ' *** DB-Typ
                .DBType = Common.VB.Classes.DataAccess.EnumDBType.Undefined
                If AppSettingsDict.TryGetValue("DBType", strValue) = True Then
                    ' The value is compared in lower case, so "SQL", "Sql" and "JET" are all
                    ' accepted. Any other value leaves DBType Undefined, and the next check
                    ' reports it as missing.
                    Select Case strValue.ToLower()
                        Case "sql"
                            .DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL
                        Case "jet"
                            .DBType = Common.VB.Classes.DataAccess.EnumDBType.JET
                    End Select
                End If
                If .DBType = Common.VB.Classes.DataAccess.EnumDBType.Undefined Then
                    ' Kein DBType vorhanden
                    Common.VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'DBType' fehlt.",
                                                       "Parameter-Prüfung",
                                                       Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error, Windows.MessageBoxResult.None)
                    GoTo Fehler
                End If

                ' Only the chosen database type is validated further: JET needs VelvelorDataDir as
                ' DatabasePath, while SQL needs SQLServer and SQLUser.
                If .DBType = Common.VB.Classes.DataAccess.EnumDBType.JET Then
                    ' *** VelvelorDataDir
                    .DatabasePath = ""
                    If AppSettingsDict.TryGetValue("VelvelorDataDir", strValue) = True Then .DatabasePath = strValue
                    If String.IsNullOrEmpty(.DatabasePath) = True Then
                        ' Kein VelvelorDataDir vorhanden
                        Common.VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'VelvelorDataDir' fehlt.",
                                                           "Parameter-Prüfung",
                                                           Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error, Windows.MessageBoxResult.None)
                        GoTo Fehler
                    End If

                ElseIf .DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL Then
                    ' *** SQLServer
                    .Server = ""
                    If AppSettingsDict.TryGetValue("SQLServer", strValue) = True Then .Server = strValue
                    If String.IsNullOrEmpty(.Server) = True Then
                        ' Kein Server vorhanden
                        Common.VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'SQLServer' fehlt.",
                                                           "Parameter-Prüfung",
                                                           Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error, Windows.MessageBoxResult.None)
                        GoTo Fehler
                    End If

                    .User = ""
                    If AppSettingsDict.TryGetValue("SQLUser", strValue) = True Then .User = strValue
                    If String.IsNullOrEmpty(.User) = True Then
                        ' Kein SQLUser vorhanden
                        Common.VB.Dialogs.CdMsgBox.ShowMsg("Parameter 'SQLUser' fehlt.",
                                                           "Parameter-Prüfung",
                                                           Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error, Windows.MessageBoxResult.None)
                        GoTo Fehler
                    End If

                    .Password = ""
                    ' SQLPassword is optional, so an absent or empty password is accepted as "".
                    If AppSettingsDict.TryGetValue("SQLPassword", strValue) = True Then .Password = strValue

                End If


            End With

            ' Erfolg
            GetAppSettings = True

        Catch ex As Exception
            ' After the message is shown, execution falls through to Fehler with the result still
            ' False.
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", Windows.MessageBoxButton.OK)
        End Try

Fehler:

    End Function

    ''' <summary>
    ''' Hauptprogramm
    ''' </summary>
    ''' <param name="args"></param>
    Sub Main(args As String())

        ' The Finally block calls End on every exit, including the early Exit Sub and a caught
        ' exception, so the whole process stops when Main finishes.
        Try

            ' If any parameter check failed, its message has already been shown, so Main just
            ' stops here.
            If GetAppSettings(args) = False Then Exit Sub

            Dim Dateien As New List(Of String)
            ' *** Nach Dateien suchen
            Dim spath = If(AppSettings.Pfad, "").TrimEnd(New Char() {"\"c}) & "\"
            ' Only the modes DATANORM and DATPREIS collect files. Any other mode leaves Dateien
            ' empty, but the window is still opened.
            Select Case AppSettings.Modus
                Case "DATANORM"
                    Dim dirInfo = New IO.DirectoryInfo(spath)
                    For Each fInfo In dirInfo.GetFiles("Datanorm*.*")
                        ' Only files whose extension, without the dot, is numeric are kept. For
                        ' example, "Datanorm.001" is added, but "Datanorm.txt" and "Datanorm.bak"
                        ' are skipped.
                        If IsNumeric(fInfo.Extension.TrimStart(New Char() {"."c})) = True Then
                            Dim SourceFilePath As String = spath & fInfo.Name
                            Dateien.Add(SourceFilePath)
                        End If
                    Next

                Case "DATPREIS"
                    Dim dirInfo = New IO.DirectoryInfo(spath)
                    For Each fInfo In dirInfo.GetFiles("datpreis*.*")
                        ' Applies the same numeric-extension rule to files matching the datpreis
                        ' pattern.
                        If IsNumeric(fInfo.Extension.TrimStart(New Char() {"."c})) = True Then
                            Dim SourceFilePath As String = spath & fInfo.Name
                            Dateien.Add(SourceFilePath)
                        End If
                    Next

                ' An unknown mode shows no message; processing continues with the empty file list.
                Case Else

                    ' Modus unbekannt

            End Select


            Dim DatanormImporter = New DatanormImporter
            If IsNothing(DatanormImporter) = False Then

                ' The view model receives the importer, the collected file paths, the normalized
                ' path with its trailing backslash and the mode.
                Dim x = New Views.MainWindow With {
                    .DataContext = New ViewModels.MainWindowViewModel(DatanormImporter, Dateien, spath, AppSettings.Modus)
                }

                ' ShowDialog blocks until the window is closed; after that the Finally block ends
                ' the process.
                x.ShowDialog()

            End If

        Catch ex As Exception
            ' Shows the full exception text, including the stack trace, for any error that escapes
            ' Main.
            System.Windows.MessageBox.Show(ex.ToString, "Fehlermeldung",
                            Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error)
        Finally
            End
        End Try

    End Sub


#End Region

End Module
