' Starts the program from its command-line arguments. Startup parses name=value pairs into the
' shared AppSettings instance and its DataAccess, checking each mandatory value, and opens
' MainWindow as a modal dialog only if all of them are present. However Startup ends, the
' application then shuts down, so closing the main window or failing a check ends the program. Any
' exception that later reaches the WPF dispatcher is shown in CdMsgBox, where OK continues and
' Cancel quits.
Option Explicit On 
Option Strict On

Imports Common.VB.Classes
Imports Common.VB.Dialogs

Imports System.Windows
Imports System.Windows.Threading

Partial Public Class Application

    ''' <summary>
    ''' The exception is marked handled in every case, which keeps WPF from ending the process. Only
    ''' a Cancel in the error box ends the program, through Shutdown; OK lets the application carry
    ''' on after the failed operation.
    ''' </summary>
    Private Sub Application_DispatcherUnhandledException(sender As Object, e As DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        If CdMsgBox.ShowErr(e.Exception, "Unbehandelte Ausnahme", MessageBoxButton.OKCancel) = MessageBoxResult.Cancel Then
            Shutdown()
        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' ShowDialog blocks until the main window closes, so this handler runs for the program's whole
    ''' life. Even the Exit Sub after a failed parameter check passes through Finally and its
    ''' Shutdown.
    ''' </summary>
    Private Sub Application_Startup(sender As Object,
                                    e As StartupEventArgs) Handles Me.Startup

        Try
            If Not GetAppSettings(e.Args) Then
                Exit Sub
            End If

            Dim wndMainwindow As New MainWindow
            wndMainwindow.ShowDialog()

            'Beenden, wenn MainWindow geschlossen wird
        Catch ex As Exception
            Application.Current.Shutdown()
        Finally
            Shutdown()
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when every mandatory value was found. Each failing check shows its own
    ''' message box and leaves through Exit Function with the False set first. Values assigned to
    ''' AppSettings before the failing check stay set. Checks run in a fixed order, so only the
    ''' first missing parameter is reported.
    ''' </summary>
    Private Function GetAppSettings(pCmdLineArgs As String()) As Boolean

        GetAppSettings = False

        Try
            Dim strValue As String = ""
            Dim pos As Integer = 0

            ' Names are matched ignoring case, so bestellnr=4711 fills BestellNr. Two arguments
            ' with the same name, even in different case, make Add throw; the Catch at the end
            ' reports it and the function returns False.
            Dim dctParam As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
            For i As Integer = 0 To pCmdLineArgs.Length - 1
                Dim parts As String = pCmdLineArgs(i)
                ' Splits at the first '='. 'BestellNr=4711' gives name 'BestellNr' and value
                ' '4711', and 'a=b=c' gives 'a' and 'b=c'. An argument without '=' becomes a name
                ' with an empty value, which the mandatory checks treat as missing.
                Dim pos2 As Integer = parts.IndexOf("=")
                Dim strName As String = If(pos2 < 0, parts, parts.Substring(0, pos2))
                Dim strWert As String = If(pos2 < 0, "", parts.Substring(pos2 + 1))
                dctParam.Add(strName, strWert)
            Next

            With Classes.AppSettings.Instance

                'Kundennummer: pflicht
                .LANNOVELKundenNr = ""
                If dctParam.TryGetValue("LANNOVELKundenNr", strValue) Then
                    .LANNOVELKundenNr = strValue
                End If
                If String.IsNullOrEmpty(.LANNOVELKundenNr) Then
                    MessageBox.Show("Parameter 'LANNOVELKundenNr' fehlt.", "LANNOVELSchnittstelle", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Function
                End If

                'Benutzerkennung: pflicht
                .LANNOVELBenutzerkennung = ""
                If dctParam.TryGetValue("LANNOVELBenutzer", strValue) Then
                    .LANNOVELBenutzerkennung = strValue
                End If
                If String.IsNullOrEmpty(.LANNOVELBenutzerkennung) Then
                    MessageBox.Show("Parameter 'LANNOVELBenutzer' fehlt.", "LANNOVELSchnittstelle", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Function
                End If

                'Passwort: pflicht
                .LANNOVELPasswort = ""
                If dctParam.TryGetValue("LANNOVELPasswort", strValue) Then
                    .LANNOVELPasswort = strValue
                End If
                If String.IsNullOrEmpty(.LANNOVELPasswort) Then
                    MessageBox.Show("Parameter 'LANNOVELPasswort' fehlt.", "LANNOVELSchnittstelle", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Function
                End If

                'Bestell-Nummer: pflicht
                .BestellNr = ""
                If dctParam.TryGetValue("BestellNr", strValue) Then
                    .BestellNr = strValue
                End If
                If String.IsNullOrEmpty(.BestellNr) Then
                    MessageBox.Show("Parameter 'BestellNr' fehlt.", "LANNOVELSchnittstelle", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Function
                End If

                'Lieferanten-Nummer: pflicht
                .LieferantNr = ""
                If dctParam.TryGetValue("LieferantNr", strValue) Then
                    .LieferantNr = strValue
                End If
                If String.IsNullOrEmpty(.LieferantNr) Then
                    MessageBox.Show("Parameter 'LieferantNr' fehlt.", "LANNOVELSchnittstelle", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Function
                End If


                'DataAccess-Objekt füllen
                .DataAccess = New DataAccess
                ' Inside this nested With, members such as .FirmenNr refer to the new DataAccess,
                ' not to AppSettings. The company number therefore lands on DataAccess, and
                ' AppSettings.FirmenNr is not touched. Each call replaces any earlier DataAccess.
                With .DataAccess
                    'Firmennummer
                    .FirmenNr = 0
                    ' pos is reused as the parse target. Text that is not an integer, zero and
                    ' negative numbers all leave FirmenNr at or below 0 and give the same message:
                    ' 'abc' and '-3' both fail, while '12' passes.
                    If dctParam.TryGetValue("FirmenNr", strValue) AndAlso Integer.TryParse(strValue, pos) Then
                        .FirmenNr = pos
                    End If
                    If .FirmenNr <= 0 Then
                        MessageBox.Show("Parameter 'FirmenNr' fehlt.", "LANNOVELSchnittstelle", MessageBoxButton.OK, MessageBoxImage.Error)
                        Exit Function
                    End If

                    'DB-Type: Pflicht
                    .DBType = Common.VB.Classes.DataAccess.EnumDBType.Undefined
                    If dctParam.TryGetValue("DBType", strValue) Then
                        ' Compared in lower case, so 'SQL' and 'Sql' both select SQL. Any other
                        ' text keeps Undefined and fails the next check.
                        Select Case strValue.ToLower
                            Case "sql"
                                .DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL
                            Case "jet"
                                .DBType = Common.VB.Classes.DataAccess.EnumDBType.JET
                        End Select
                    End If
                    If .DBType = Common.VB.Classes.DataAccess.EnumDBType.Undefined Then
                        MessageBox.Show("Parameter 'DBTyp' fehlt.", "LANNOVELSchnittstelle", MessageBoxButton.OK, MessageBoxImage.Error)
                        Exit Function
                    End If

                    'DB-Pfad: pflicht, wenn Access
                    If .DBType = Common.VB.Classes.DataAccess.EnumDBType.JET Then
                        .DatabasePath = ""
                        If dctParam.TryGetValue("VelvelorDataDir", strValue) Then
                            .DatabasePath = strValue
                        End If
                        If String.IsNullOrEmpty(.DatabasePath) Then
                            MessageBox.Show("Parameter 'VelvelorDataDir' fehlt.", "LANNOVELSchnittstelle", MessageBoxButton.OK, MessageBoxImage.Error)
                            Exit Function
                        End If

                        'SQLServer: Pflicht, wenn SQL
                    ElseIf .DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL Then
                        .Server = ""
                        If dctParam.TryGetValue("SQLServer", strValue) Then
                            .Server = strValue
                        End If
                        If String.IsNullOrEmpty(.Server) Then
                            MessageBox.Show("Parameter 'SQLServer' fehlt.", "LANNOVELSchnittstelle", MessageBoxButton.OK, MessageBoxImage.Error)
                            Exit Function
                        End If

                        'SQLBenutzer: Pflicht, wenn SQL
                        .User = ""
                        If dctParam.TryGetValue("SQLUser", strValue) Then
                            .User = strValue
                        End If
                        If String.IsNullOrEmpty(.User) Then
                            MessageBox.Show("Parameter 'SQLUser' fehlt.", "LANNOVELSchnittstelle", MessageBoxButton.OK, MessageBoxImage.Error)
                            Exit Function
                        End If

                        .Password = ""
                        If dctParam.TryGetValue("SQLPassword", strValue) Then
                            .Password = strValue
                        End If
                        If String.IsNullOrEmpty(.Password) Then
                            MessageBox.Show("Parameter 'SQLPassword' fehlt.", "LANNOVELSchnittstelle", MessageBoxButton.OK, MessageBoxImage.Error)
                            Exit Function
                        End If

                    End If

                End With

            End With

            ' Reached only after every check for the chosen database type has passed.
            GetAppSettings = True
        Catch ex As Exception
            ' Any exception, including a duplicate argument name, is shown and logged. The
            ' function then returns False, so Startup ends without opening the main window.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try

    End Function

End Class
