' Code-behind for the main window, which builds its view model on Loaded and lets the session go
' on only if a chain of checks passes. After upgrading stored user settings, it creates
' MainWindowViewModel with data access, user settings and two barcode readers. It then checks, in
' order, valid settings, the licence check, licence read errors, the customer data record and,
' when licensed, the document management interface, and it closes the window or shuts down on the
' first failure. VM simply casts DataContext, so it works only after Loaded has assigned it.
' Closing refuses while busy, and otherwise saves settings, stores view state and disposes the
' database connections.
Imports System.Collections.Generic
Imports System.IO
Imports Windows
Imports Classes
Imports Classes.BarcodeReader
Imports Common.VB.Classes.ViewStateManager
Imports System.Windows
Imports Common.VB.Interfaces
Imports System.ComponentModel
Imports Dokumentenmanagement.API
Imports LIC_Check_Interfaces
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories

Public Class MainWindow
    Inherits Window


#Region "Private"

    ''' <summary>
    ''' Holds the view states registered in InitViewStateManager. The same instance restores them on
    ''' Loaded and stores them on Closing.
    ''' </summary>
    Private ReadOnly Property ViewStateManager As New ViewStateManager

    ''' <summary>
    ''' Returns DataContext, which is Nothing until Loaded assigns the view model, so member access
    ''' through VM throws before then.
    ''' </summary>
    Private ReadOnly Property VM As ViewModels.MainWindowViewModel
        Get
            Return Me.DataContext
        End Get
    End Property

#End Region

#Region "Public"

    ''' <summary>
    ''' Runtime type name, used as the key under which view states are stored.
    ''' </summary>
    Public ReadOnly Property WindowName As String
        Get
            Return Me.GetType().Name
        End Get
    End Property

#End Region

#Region "Ereignisse/Eventhandler"

    Private Sub Evt_btnEinstellungen_Click(sender As Object, e As RoutedEventArgs) Handles btnEinstellungen.Click

        ' Einstellungen aufrufen
        VM.Einstellungen()

    End Sub

    ''' <summary>
    ''' Exceptions from UebertragenAsync are not caught here. Because this is an async Sub, they
    ''' surface through the dispatcher handler in Application.
    ''' </summary>
    Private Async Sub Evt_btnUebertragen_Click(sender As Object, e As RoutedEventArgs) Handles btnUebertragen.Click

        Await VM.UebertragenAsync()

    End Sub

    Private Sub Evt_btnSchliessen_Click(sender As Object, e As RoutedEventArgs) Handles btnSchliessen.Click

        Try
            Me.Close()
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
        ' ende try

    End Sub

    Private Sub Evt_MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

        ' Exceptions in these steps are shown but do not cancel the close, since e.Cancel stays
        ' False.
        Try
            If VM.IsBusy Then
                DialogService.Instance.ShowMsg("Bitte warten Sie, bis der Vorgang abgeschlossen ist.", "Schließen derzeit nicht möglich", MsgButton.OK, MsgImage.Asterisk, MsgResult.None)
                ' Cancel keeps the window open. Return also skips saving and connection disposal
                ' while an operation is still running.
                e.Cancel = True : Return

            End If ' busy

            ' Settings are written only after they passed validation, so a rejected configuration
            ' does not overwrite the stored values.
            If VM.SettingsValid Then

                ' Einstellungen abspeichern
                VM.SaveSettings()

            End If ' Einstellungen gültig

            ViewStateManager.StoreViewState(Me)

            VM.DA.DisposeAllJETDBConnections()

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
        ' ende try

    End Sub

    Private Sub Evt_MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Becomes True only once licence and customer checks pass. The catch uses it to decide
        ' whether an exception ends the application.
        Dim features As Boolean = False

        Try
            ' Runs before the view model is built, so UserConfigSettings wraps settings that are
            ' already upgraded.
            CheckUpgrade()

            Dim brList As New List(Of IBarcodeReader)
            brList.Add(New BarcodeRHelper)
            brList.Add(New ZXingBarcodeReader)

            ' Every later step reads through VM, so this assignment must come first.
            DataContext = New ViewModels.MainWindowViewModel(New Common.VB.Classes.DataAccess, New Common.VB.Classes.UserConfigSettings(My.Settings), brList)

            ' hole Einstellungen aus den App.Config und der Datenbank
            VM.GetAppSettings()

            ' Einstellungen gültig?
            If Not VM.SettingsValid Then
                ' Closing here still runs the Closing handler, which skips saving because
                ' SettingsValid is False.
                Me.Close() : Return
            End If ' Einstellungen gültig

            ' wnidach gefunden!
            ' Lizbereich programmdata
            ' Prüf-Datei im Programmpfad

            Dim FeatureKontrolle As ILizenzierung = Nothing

            ' Only a True result continues. FeatureKontrolle is used right after, so this call
            ' must have supplied it. A failure shuts down the whole application, not just this
            ' window.
            If Not Common.VB.Classes.Lizenzierung.LizenzPruefung(Me, Common.VB.Classes.PathHelper.GetProgramDataDirectory & "\Calvario\Client\WinLizenzierung", Path.Combine(VM.VelvelorDir, "Daten"), VM.DA.Server, VM.DA.Password, VM.DA.User, 1300, FeatureKontrolle) Then Application.Current.Shutdown() : Return

            FeatureKontrolle.LizenzenEinlesen()

            ' Licence read problems arrive as text in LastError rather than as exceptions, and an
            ' empty value means success.
            If Not String.IsNullOrEmpty(FeatureKontrolle.LastError) Then
                Dim midder As String = "Fehler beim Einlesen der Lizenz-Informationen"
                DialogService.Instance.ShowMsg(midder, "Fehlermeldung", midder & vbNewLine & vbNewLine & FeatureKontrolle.LastError, "Details", MsgButton.OK, MsgImage.Error, MsgResult.None)
                Application.Current.Shutdown() : Return
            End If ' feature

            VM.Lizenzierung = FeatureKontrolle

            Dim trp As New VelvelorTransmitRepository(VM.DA)
            Dim dat As String = ""
            ' Get reports problems through dat. A non-empty dat is fatal even when a record came
            ' back.
            Dim data As VelvelorTransmit = trp.Get(dat)

            If Not String.IsNullOrEmpty(dat) Then
                Dim midder As String = "Fehler beim Einlesen der Calvario-Kundendaten"
                DialogService.Instance.ShowMsg(midder, "Fehlermeldung", midder & vbNewLine & vbNewLine & dat, "Details", MsgButton.OK, MsgImage.Error, MsgResult.None)
                Application.Current.Shutdown() : Return
            End If ' DATA

            ' A missing record and an empty customer number are treated alike and stop the
            ' application.
            If IsNothing(data) OrElse String.IsNullOrEmpty(data.Kunde) Then
                DialogService.Instance.ShowMsg("Sie haben keine Berechtigung WinBarcode zu starten, bitte führen Sie das Setup aus" & vbNewLine & "oder wenden Sie sich an den Calvario-Support", "KundenNr nicht vorhanden", MsgButton.OK, MsgImage.Exclamation, MsgResult.None)
                Application.Current.Shutdown() : Return
            End If ' kundennr

            ' From here on, exceptions leave the window open after the error message instead of
            ' shutting down.
            features = True

            ' The document management interface is created only when the licence activates this
            ' module. Otherwise VM.DokuMan is never assigned here.
            If VM.Lizenzierung.IstModulAktiviert(1500) Then

                Dim ingdok As IDokumentenmanagement = DokumentenmanagementFactory.Create
                ingdok.Init(VM.DA.Server, VM.DA.User, VM.DA.Password, "WinBarcode", 0, "WinBarcode")

                If Not String.IsNullOrEmpty(ingdok.LastError) Then
                    Dim fmldg As String = "Die Schnittstelle zu WinArchivDMS konnte nicht initialisiert werden."
                    DialogService.Instance.ShowMsg(fmldg, "Fehlermeldung", fmldg & vbNewLine & vbNewLine & ingdok.LastError, "Details", MsgButton.OK, MsgImage.Exclamation, MsgResult.None)
                    Application.Current.Shutdown() : Return
                End If ' error

                VM.DokuMan = ingdok

            End If ' Modul Archiv

            ' Kategorien einlesen
            VM.ArchivKategorienEinlesen()

            ' View states are registered only after every check has passed, so a window closed
            ' earlier has no states registered when Closing stores them.
            InitViewStateManager()
            ViewStateManager.RestoreViewState(Me)

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            ' An exception before features was set ends the application. A later one only shows
            ' the message.
            If features = False Then
                Application.Current.Shutdown()
            End If ' feature
        End Try
        ' ende try


    End Sub

#End Region

#Region "Methoden"

    ''' <summary>
    ''' Upgrade carries values over from the previous settings version. Clearing UpgradeNewRelease
    ''' and saving stops the migration from repeating on every start.
    ''' </summary>
    Private Sub CheckUpgrade()

        Try
            With My.Settings

                If .UpgradeNewRelease Then

                    .Upgrade()
                    .UpgradeNewRelease = False
                    .Save()
                End If ' upgrade

            End With ' mysetting

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
        ' ende try

    End Sub

    ''' <summary>
    ''' Registers a window state and a state for the radgrdDokumente grid, both keyed by WindowName
    ''' and kept in VM.UserSettings, so VM must already be set.
    ''' </summary>
    Private Sub InitViewStateManager()

        Try
            With ViewStateManager.ViewStates

                .Add(New WindowViewState(WindowName, VM.UserSettings))
                .Add(New RadGridViewViewState(WindowName, radgrdDokumente.Name, VM.UserSettings))
            End With ' states

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
        ' ende try

    End Sub

#End Region

End Class
