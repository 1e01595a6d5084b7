' A WPF editor window for RTF text, built around a TX Text Control and Telerik menus and pickers.
' After the first render, it reads name=value command-line arguments into AppSettings and picks a
' mode from RTF_Id: picture notes held in a database through DataAccess, or an RTF file on disk.
' Start loads the text for that mode, and the accept menu item saves the edited RTF back to the
' same place. The WPF clipboard and undo command handlers forward to the text control, and its
' Changed, GotFocus and InputPositionChanged events force WPF to re-query whether those commands
' can run.
Imports System.Windows

Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Shapes
Imports System.IO
Imports System.Drawing

Imports System.Windows.Controls.Primitives
Imports Telerik.Windows.Controls
Imports TXTextControl.Windows


Partial Public Class Main

    Inherits System.Windows.Window

    ''' <summary>
    ''' Set by InitControls when the command-line check fails, so that the ContentRendered handler
    ''' stops before sizing the window and loading text while the requested shutdown is still
    ''' pending.
    ''' </summary>
    Private _startAbgebrochen As Boolean = False

#Region "Fenster-Anweisungen, Windows-Commands und Public-Funktionen"

    Public Sub New()
        InitializeComponent()

    End Sub

#Region "Windows UND Rechtschreibecommands"

    Private Sub UndoCommand_Executed(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
        Try
            ' Undo
            TXControlMain.Undo()

            ' Marking the event handled stops the routed command from bubbling up to other
            ' handlers of the same command.
            e.Handled = True
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.UndoCommand_Executed()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' If the text control does not exist yet, the handler returns with CanExecute left at its
    ''' default of false and the event left unhandled.
    ''' </summary>
    Sub UndoCommand_CanExecute(sender As Object, e As System.Windows.Input.CanExecuteRoutedEventArgs)
        Try
            ' is the document object initialized?' allow undo command
            If TXControlMain Is Nothing Then Return

            e.CanExecute = TXControlMain.CanUndo
            e.Handled = True
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.UndoCommand_CanExecute()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub RedoCommand_Executed(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
        Try
            ' Redo
            TXControlMain.Redo()

            e.Handled = True
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.RedoCommand_Executed()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Sub RedoCommand_CanExecute(sender As Object, e As System.Windows.Input.CanExecuteRoutedEventArgs)
        Try
            ' is the document object initialized?
            If TXControlMain Is Nothing Then Return

            e.CanExecute = TXControlMain.CanRedo
            e.Handled = True
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.RedoCommand_CanExecute()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub CutCommand_Executed(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
        Try
            ' Cut
            TXControlMain.Cut()

            e.Handled = True
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.CutCommand_Executed()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Cut is enabled by the control's CanCopy state, the same test the Copy handler uses below.
    ''' </summary>
    Public Sub CutCommand_CanExecute(sender As Object, e As System.Windows.Input.CanExecuteRoutedEventArgs)
        Try
            ' is the document object initialized?
            If TXControlMain Is Nothing Then Return

            e.CanExecute = TXControlMain.CanCopy
            e.Handled = True
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.CutCommand_CanExecute()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub CopyCommand_Executed(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
        Try
            ' Copy
            TXControlMain.Copy()

            e.Handled = True
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.CopyCommand_Executed()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Public Sub CopyCommand_CanExecute(sender As Object, e As System.Windows.Input.CanExecuteRoutedEventArgs)
        Try
            ' is the document object initialized?
            If TXControlMain Is Nothing Then Return

            e.CanExecute = TXControlMain.CanCopy
            e.Handled = True
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.CopyCommand_CanExecute()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    Private Sub PasteCommand_Executed(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
        Try
            ' Paste
            TXControlMain.Paste()

            e.Handled = True
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.PasteCommand_Executed()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Public Sub PasteCommand_CanExecute(sender As Object, e As System.Windows.Input.CanExecuteRoutedEventArgs)
        Try
            ' is the document object initialized?
            If TXControlMain Is Nothing Then Return

            e.CanExecute = TXControlMain.CanPaste
            e.Handled = True
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.PasteCommand_CanExecute()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Handles both Checked and Unchecked. The dictionary is loaded lazily the first time, while
    ''' the control's SpellChecker name is still empty; later toggles only switch
    ''' IsSpellCheckingEnabled.
    ''' </summary>
    Private Sub Event_chkRechtschreibung_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkRechtschreibung.Checked, chkRechtschreibung.Unchecked
        Dim _oldCursor As System.Windows.Input.Cursor = Me.Cursor

        Try
            Me.Cursor = Cursors.Wait

            If String.IsNullOrEmpty(TXControlMain.SpellChecker) Then
                LoadSpellCheckerDictionary()
            End If

            ' IsChecked is a nullable Boolean, so comparing with True maps both False and Nothing
            ' to False.
            TXControlMain.IsSpellCheckingEnabled = If(CType(sender, CheckBox).IsChecked = True, True, False)

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_chkRechtschreibung_Checked()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            Me.Cursor = _oldCursor
        End Try
    End Sub


    ''' <summary>
    ''' ContentRendered is used so that ResizeScreen can read real ActualWidth and ActualHeight
    ''' values. The order matters: arguments are parsed first, because Start reads the AppSettings
    ''' values that parsing sets.
    ''' </summary>
    Private Sub Event_Main_ContentRendered(sender As Object, e As System.EventArgs) Handles Me.ContentRendered
        Try
            '' Alle Controls auf dem Main-Window initialisieren
            InitControls()
            If _startAbgebrochen Then Return
            '' Das Window auf feste Breite und 90% der Screen-Höhe bringen und im Mittelpunkt (bezogen auf den Screen) positionieren
            ResizeScreen()
            '' Logic starten
            Start()

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_Main_ContentRendered()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub Event_radcboLineSpacing_DropDownClosed(sender As Object, e As System.EventArgs) Handles radcboLineSpacing.DropDownClosed
        Try
            '' Kein Eintrag gewählt
            If IsNothing(radcboLineSpacing.SelectedItem) Then Exit Sub

            ' The item's Tag must hold a value that CType can convert to Integer, such as 2 or the
            ' string "2"; otherwise the conversion throws and the message box below is shown.
            Dim _lineSpacing As Integer = CType(CType(radcboLineSpacing.SelectedItem, RadComboBoxItem).Tag, Integer)

            '' Kein Text-Control
            If IsNothing(TXControlMain) Then Exit Sub

            TXControlMain.InputFormat.LineSpacing = _lineSpacing

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Main.Event_radcboLineSpacing_DropDownClosed", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both colour pickers and decides by sender. The font picker sets the
    ''' selection's ForeColor, the background picker sets TextBackColor, and any other sender does
    ''' nothing.
    ''' </summary>
    Private Sub Event_radcpiFarbeSchrift_SelectedColorChanged(sender As System.Object, e As System.EventArgs)
        Try
            '' ForeColor or TextBackColor
            If (sender Is radcpiFarbeSchrift) Then
                TXControlMain.Selection.ForeColor = ColorUtils.FromWindowsMediaColor(radcpiFarbeSchrift.SelectedColor)

            ElseIf (sender Is radcpiFarbeHintergrund) Then
                TXControlMain.Selection.TextBackColor = ColorUtils.FromWindowsMediaColor(radcpiFarbeHintergrund.SelectedColor)

            End If
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_radcpiFarbe_SelectedColorChanged()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub Event_radmnuitmRechtschreibprüfung_Click(sender As System.Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmRechtschreibprüfung.Click
        Dim _oldCursor As System.Windows.Input.Cursor = Me.Cursor

        Try
            Me.Cursor = Cursors.Wait

            ' Setting the box to checked raises its Checked event, which loads the dictionary and
            ' turns spell checking on before the dialog opens.
            If Not chkRechtschreibung.IsChecked Then
                chkRechtschreibung.IsChecked = True
            End If

            TXControlMain.SpellCheckDialog()

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_radmnuitmBildEinfügen_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            Me.Cursor = _oldCursor
        End Try
    End Sub

    Private Sub Event_radmnuitmTabelleNeu_Click(sender As System.Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmTabelleNeu.Click
        Try
            Dim _insertTable As New InsertTable

            _insertTable.ShowDialog()

            ' DialogResult is a nullable Boolean; if the dialog is closed without setting it, the
            ' value is Nothing and no table is added.
            If _insertTable.DialogResult Then
                TXControlMain.Tables.Add(CInt(_insertTable.radnumZeilen.Value), CInt(_insertTable.radnumSpalten.Value))
            End If

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_radmnuitmTabelleNeu_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by the accept and cancel menu items. Both close the window, but only accept saves. If
    ''' saving throws, the Catch block shows the message and Close is skipped, so the window stays
    ''' open with the edits intact.
    ''' </summary>
    Private Sub radmnuitmÜbernehmen_Click(sender As System.Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmÜbernehmen.Click, radmnuitmAbbrechen.Click
        Try
            If sender Is radmnuitmÜbernehmen Then

                Dim _Text As String = String.Empty

                ' Get RTF
                TXControlMain.Save(_Text, TXTextControl.StringStreamType.RichTextFormat)

                ' RTF_Id has already been uppercased and checked against these two values by
                ' GetCommandLineArgs, so no Case Else is needed here.
                Select Case AppSettings.RTF_Id
                    Case AppSettings.RTF_Ids.WinPlanerBildDoku          ' Bildnotizen RTF in die Datenbank speichern
                        DataAccess.SetDataRTFNotizenBildDoku(_Text)
                    Case AppSettings.RTF_Ids.DateiSpeichern             ' Eine RTF-Datei auf Datenträger speichern
                        Directory.CreateDirectory(System.IO.Path.GetDirectoryName(AppSettings.DateiPfad))   ' Verzeichnisstruktur erstellen, falls nicht vorhanden
                        File.WriteAllText(AppSettings.DateiPfad, _Text)                                     ' RTF-Datei abspeichern
                End Select


            End If

            Me.Close()
            Return

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.radmnuitmÜbernehmen_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' InvalidateRequerySuggested makes WPF run the CanExecute handlers above again, so Undo, Redo,
    ''' Cut, Copy and Paste are re-enabled or disabled after each edit, focus change or caret move.
    ''' </summary>
    Private Sub Event_TXControlMain_Changed(sender As Object, e As System.EventArgs) Handles TXControlMain.Changed
        CommandManager.InvalidateRequerySuggested()
    End Sub

    Private Sub Event_TXControlMain_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles TXControlMain.GotFocus
        CommandManager.InvalidateRequerySuggested()
    End Sub

    Private Sub Event_TXControlMain_InputPositionChanged(sender As Object, e As System.EventArgs) Handles TXControlMain.InputPositionChanged
        CommandManager.InvalidateRequerySuggested()
    End Sub

#End Region

#Region "Private Funktionen"

    ''' <summary>
    ''' Accepts a number whose first character is p, P, r or R and which has more than one character
    ''' after trimming. The type flag comes from the prefix and is stripped off. Example: "R4711"
    ''' sets Reparatur to True and PrjRepNr to "4711", while "P" alone fails the length test and
    ''' returns False, leaving the value unchanged.
    ''' </summary>
    Private Function CheckPrjRepNr() As Boolean

        Dim _NewPrjRepNr As String = String.Empty

        Dim prefix() As String = {"p", "P", "r", "R"}
        Dim ok As Boolean = False

        ' The length test uses the trimmed value, but the prefix is taken from the untrimmed one,
        ' so a leading space makes the check fail.
        If (AppSettings.PrjRepNr.Trim.Length > 1) AndAlso (Array.IndexOf(prefix, AppSettings.PrjRepNr.Substring(0, 1)) >= 0) Then

            ok = True

            If AppSettings.PrjRepNr.Substring(0, 1).ToUpper = "R" Then
                AppSettings.Reparatur = True
            Else
                AppSettings.Reparatur = False
            End If

            AppSettings.PrjRepNr = AppSettings.PrjRepNr.Substring(1)

        End If

        Return ok

    End Function

    ''' <summary>
    ''' Parses every argument as key=value, with keys compared case-insensitively, then checks the
    ''' parameters that the selected RTF_Id requires. Returns False after showing a message on the
    ''' first missing or invalid value.
    ''' </summary>
    Private Function GetCommandLineArgs(pCmdLineArgs() As String) As Boolean

        Try
            '' Parameter-Name=Wert in einem Dictionary schreiben
            Dim _dict As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)

            For Each _arg As String In pCmdLineArgs
                ' The split happens at the first "=" only, so "ConnectionString=Data Source=srv"
                ' gives the key "ConnectionString" and the value "Data Source=srv". An argument
                ' without "=", such as the executable path in the first element, becomes a key
                ' with an empty value.
                Dim _index As Integer = _arg.IndexOf("=")
                Dim _key As String = If(_index < 0, _arg, _arg.Substring(0, _index))
                Dim _value As String = If(_index < 0, "", _arg.Substring(_index + 1))
                ' Add throws on a repeated key, even one that differs only in case; the Catch
                ' block then reports the error and returns False.
                _dict.Add(_key, _value)
            Next

            Dim _s As String = ""

            '--------------------------------------------
            '' RTF_Id holen
            '--------------------------------------------
            AppSettings.RTF_Id = ""
            If (_dict.TryGetValue("RTF_Id", _s)) Then
                ' Uppercased so the later Select Case comparisons do not depend on how the caller
                ' spelled the mode.
                AppSettings.RTF_Id = UCase(_s)
            End If

            '' RTF_Id fehlt?
            If (String.IsNullOrEmpty(AppSettings.RTF_Id)) Then
                MessageBox.Show(("Parameter 'RTF_Id' fehlt."), "WinRTFLight - Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                Return False
            End If

            '' Arbeitsweise nach RTF_Id
            Select Case AppSettings.RTF_Id
                Case AppSettings.RTF_Ids.WinPlanerBildDoku

                    '--------------------------------------------
                    '' Pflichtparameter: PrjRepNr
                    '--------------------------------------------
                    AppSettings.PrjRepNr = ""
                    If (_dict.TryGetValue("PrjRepNr", _s)) Then
                        AppSettings.PrjRepNr = _s
                    End If

                    '' PrjNr/Reputz fehlt
                    If (String.IsNullOrEmpty(AppSettings.PrjRepNr)) Then
                        MessageBox.Show(("Parameter 'PrjRepNr' fehlt."), "WinRTFLight - Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                        Return False
                    End If

                    '' PrjNr usw. prüfen/konvertieren. Hiefür 'PrjNr'
                    If (Not CheckPrjRepNr()) Then
                        MessageBox.Show(("Parameter 'PrjRepNr' hat unzulässigen Wert: " & AppSettings.CommandLineArgs.PrjRepNr & "."), "WinRTFLight - Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return False
                    End If

                    '--------------------------------------------
                    '' Pflichtparameter: ConnectionString
                    '--------------------------------------------
                    AppSettings.ConnectionString = ""
                    If (_dict.TryGetValue("ConnectionString", _s)) Then
                        AppSettings.ConnectionString = _s
                    End If

                    '' ConnectionString fehlt
                    If (String.IsNullOrEmpty(AppSettings.ConnectionString)) Then
                        MessageBox.Show(("Parameter 'ConnectionString' fehlt."), "WinRTFLight - Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                        Return False
                    End If

                Case AppSettings.RTF_Ids.DateiSpeichern

                    '--------------------------------------------
                    '' Pflichtparameter: DateiPfad
                    '--------------------------------------------
                    AppSettings.DateiPfad = ""
                    If (_dict.TryGetValue("DateiPfad", _s)) Then
                        AppSettings.DateiPfad = _s
                    End If

                    '' DateiPfad fehlt
                    If (String.IsNullOrEmpty(AppSettings.DateiPfad)) Then
                        MessageBox.Show(("Parameter 'DateiPfad' fehlt."), "WinRTFLight - Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                        Return False
                    End If

                Case Else
                    MessageBox.Show(("Parameter 'RTF_Id' hat unzulässigen Wert: " + AppSettings.RTF_Id), "WinRTFLight - Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return False
            End Select
            ''--------------------------------------------

            Return True

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.GetCommandLineArgs()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        End Try

    End Function

    Private Sub InitControls()
        '' Alle Controls auf dem Main-Window initialisieren
        Try

            ' Environment.GetCommandLineArgs includes the program path as its first element; it
            ' simply becomes an extra key in the dictionary.
            If (Not GetCommandLineArgs(System.Environment.GetCommandLineArgs)) Then ' Holen / Prüfen der Command-Line-Args
                _startAbgebrochen = True
                ' Shutdown does not stop the current handler, so the flag is what keeps the
                ' ContentRendered handler from going on to ResizeScreen and Start.
                My.Application.Shutdown(-1) ' Fehler
            End If

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.InitControls()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' PageUnit is set to millimetres before the margins and width are assigned, so the values 5
    ''' and 180 are read as millimetres. If loading fails, a fixed fallback RTF document is loaded,
    ''' so the editor still holds a valid document.
    ''' </summary>
    Private Sub LoadRTFText(pRTFText As RTFText)
        '' 
        Try
            Me.Cursor = Cursors.Wait

            With TXControlMain
                '' RTF laden
                .Load(pRTFText.RTFText, TXTextControl.StringStreamType.RichTextFormat)

                '' Einheit override
                .PageUnit = TXTextControl.MeasuringUnit.Millimeter

                '' Ränder generieren
                .PageMargins.Left = 5
                .PageMargins.Right = 5

                '' Seitenbreite wie Control
                .PageSize.Width = 180

                '' Focus setzen
                .Focus()
            End With

        Catch ex As Exception

            ' RTF
            TXControlMain.Load("{\rtf1\ansi\ansicpg1252\uc1\deff0{\fonttbl{\f0\fnil\fcharset0\fprq2 Arial;}{\f1\fswiss\fcharset0\fprq2 Arial;}{\f2\froman\fcharset2\fprq2 Symbol;}}{\colortbl;}{\stylesheet{\s0\itap0\nowidctlpar\f0\fs24 [Normal];}{\*\cs10\additive Default Paragraph Font;}}{\*\generator TX_RTF32 18.0.541.501;}\paperw10206\paperh15840\margl283\margt1440\margr283\margb1440\deftab1134\widowctrl\lytexcttp\formshade\sectd\headery720\footery720\pgwsxn12240\pghsxn15840\marglsxn150\margtsxn1440\margrsxn2700\margbsxn1440\pgbrdropt32\pard\itap0\nowidctlpar\plain\f1\fs20\par }", TXTextControl.StringStreamType.RichTextFormat)

        Finally
            ' Setting the cursor to Nothing restores the default cursor instead of whatever cursor
            ' was active before the call.
            Me.Cursor = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Assigning the SpellChecker name is the step that triggers the slow dictionary load. The hint
    ''' panel is shown first, and the Finally block hides it again even if the assignment throws.
    ''' </summary>
    Private Sub LoadSpellCheckerDictionary()
        '' Das SpellChecker-Dictionary laden (hier: Deutsch)
        Try

            '' während dem Laden das entsprechende StackPanel zeigen
            ShowHideSpellCheckDictLoadHint(True)

            '' Der erste Aufruf, lässt das Spellchecking-Dictionary laden
            TXControlMain.SpellChecker = "TXSpellCheckerMain"

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.LoadSpellCheckerDictionary()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            '' Nach dem Laden die Anzeige verstecken
            ShowHideSpellCheckDictLoadHint(False)

        End Try

    End Sub

    Private Sub RefreshHyperlinks()
        '' StackPanel aktualisieren
        stpHyperlinks.UpdateLayout()

    End Sub

    ''' <summary>
    ''' The window is maximised briefly to measure the usable screen area. The height is computed
    ''' while it is still maximised. Example: for a 1920 by 1040 area, the result is Width 950,
    ''' Height 936, Left 485 and Top 52.
    ''' </summary>
    Private Sub ResizeScreen()
        ' Calculate ... and Resize Window

        Dim originalActualHeight As Double
        Dim originalActualWidth As Double

        Try
            Me.WindowState = Windows.WindowState.Maximized

            originalActualHeight = Me.ActualHeight ' Max Screen
            originalActualWidth = Me.ActualWidth

            ' first set width to 950
            Me.Width = 950
            ' height 90 % of the screen height
            Me.Height = Me.ActualHeight * 0.9

            ' Returning to Normal is needed before Left and Top take effect, since a maximised
            ' window ignores its own position.
            Me.WindowState = Windows.WindowState.Normal

            ' position window center of screen ( or desktop ) 
            Me.Left = (originalActualWidth - Me.Width) / 2
            Me.Top = (originalActualHeight - Me.Height) / 2

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.ResizeScreen()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' The two panels always have opposite visibility: the hyperlink panel is hidden while the
    ''' loading hint is shown, and the other way round.
    ''' </summary>
    Private Sub ShowHideSpellCheckDictLoadHint(pbolShow As Boolean)
        '' Hinweis 'Wörterbuch laden' zeigen bzw. verstecken
        Try

            With stpHyperlinks
                .Visibility = If(pbolShow, Windows.Visibility.Collapsed, Windows.Visibility.Visible)
                ' Invoke at Background priority on the UI thread first processes queued work of
                ' higher priority, such as layout and rendering, so the visibility change appears
                ' before the blocking dictionary load begins.
                .Dispatcher.Invoke(Sub() RefreshHyperlinks(),
                         System.Windows.Threading.DispatcherPriority.Background)
            End With

            With stpWörterbuchLaden
                .Visibility = If(pbolShow, Windows.Visibility.Visible, Windows.Visibility.Collapsed)
                .Dispatcher.Invoke(Sub() RefreshHyperlinks(),
                         System.Windows.Threading.DispatcherPriority.Background)
            End With

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.ShowHideSpellCheckDictLoadHint()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Relies on GetCommandLineArgs having validated RTF_Id and the parameters that mode needs. In
    ''' the database mode, the text comes from DataAccess; in the file mode, it is read from
    ''' DateiPfad.
    ''' </summary>
    Private Sub Start()
        '' Start-Logic
        Try
            '' RTF_Id auswerten
            Select Case AppSettings.RTF_Id
                Case AppSettings.RTF_Ids.WinPlanerBildDoku                      ' Bildnotizen aus Datenbank laden

                    Dim _RTFText As New RTFText With {.RTFText = DataAccess.GetDataRTFNotizenBildDoku()}
                    LoadRTFText(_RTFText)

                Case AppSettings.RTF_Ids.DateiSpeichern                         ' RTF-Datei aus Datenträger laden
                    ' A missing file is not an error: the editor starts empty, and the accept
                    ' handler creates the file and its folders when saving.
                    If (Not File.Exists(AppSettings.DateiPfad)) Then Exit Sub   ' noch keine RTF-Datei auf Datenträger

                    Dim _input As String = File.ReadAllText(AppSettings.DateiPfad)

                    Dim _RTFText As New RTFText With {.RTFText = _input}
                    LoadRTFText(_RTFText)
            End Select

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Start()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

#End Region

End Class
