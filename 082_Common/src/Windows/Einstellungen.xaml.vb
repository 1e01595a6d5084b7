' Code-behind for the settings dialog, where the user picks three folders and the dialog keeps its
' own window view state. Its DataContext is a MainWindowViewModel, and chosen folders are written
' straight into that view model's properties. One handler serves all three browse buttons: it
' reads the current folder by button name, opens a folder browser, checks the result and writes it
' back. Loaded registers and restores the window view state, and Closing stores it.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports Classes
Imports Common.VB.Classes.ViewStateManager
Imports Common.VB.Interfaces

Namespace Windows
''' <summary>
''' Interaktionslogik für Einstellungen.xaml
''' </summary>
Public Class Einstellungen
    Inherits Window


#Region "Private"

    ''' <summary>
    ''' One instance keeps the states registered on Loaded, so Closing stores that same set.
    ''' </summary>
    Private ReadOnly Property ViewStateManager As New ViewStateManager

    ''' <summary>
    ''' DataContext must be set before Loaded or any button runs, because every handler reads the
    ''' view model through this.
    ''' </summary>
    Private ReadOnly Property VM As ViewModels.MainWindowViewModel
        Get
            Return Me.DataContext
        End Get
    End Property

#End Region

#Region "Public"

    Public ReadOnly Property WindowName As String
        Get
            Return Me.GetType().Name
        End Get
    End Property

#End Region

#Region "Ereignisse/Eventhandler"

#Region "Model Ereignisse"

#Region "ButtonClick"

    Private Sub Evt_btnClose_Click(sender As Object, e As RoutedEventArgs) Handles btnClose.Click

        Try
            Me.Close()

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
        ' ende try

    End Sub

    ''' <summary>
    ''' For example, btnScanDir opens the browser at VM.ScanDir and, if a folder comes back, stores
    ''' it in VM.ScanDir.
    ''' </summary>
    Private Sub Evt_btnDir_Click(sender As Object, e As RoutedEventArgs) Handles btnVelvelorDir.Click, btnDocDir.Click, btnScanDir.Click

        Try
            Dim btn As Button = sender
            Dim mess As String = ""

            ' Dispatches on the button's Name, so the three buttons need distinct names. Any other
            ' sender returns without opening a dialog.
            Select Case btn.Name
                Case btnVelvelorDir.Name

                    mess = VM.VelvelorDir

                Case btnDocDir.Name

                    mess = VM.DocumentsDir

                Case btnScanDir.Name

                    mess = VM.ScanDir

                Case Else
                    Return
            End Select

            ' The button's tooltip becomes the dialog prompt when it is a non-empty string.
            ' Otherwise a fixed prompt is used.
            mess = Common.VB.Classes.PathHelper.OpenFolderBrowser(mess, True, If(TypeOf btn.ToolTip Is String AndAlso Not String.IsNullOrEmpty(btn.ToolTip), btn.ToolTip.ToString, "Bitte wählen Sie das Verzeichnis aus."))

            ' An empty result leaves the current folder unchanged.
            If String.IsNullOrEmpty(mess) Then Return

            ' Only the Velvelor folder is checked: it must contain calsavex.ini, or it is rejected. The
            ' other two folders are taken unchecked.
            If btn.Name = btnVelvelorDir.Name Then

                Dim dateiname As String = Path.Combine(mess, "calsavex.ini")

                If Not File.Exists(dateiname) Then
                    DialogService.Instance.ShowMsg($"Fehler: Ungültiger Velvelor-Pfad.{vbCrLf}Die folgende Datei wurde nicht gefunden:{vbCrLf}" & dateiname, "Fehler", MsgButton.OK, MsgImage.Error, MsgResult.None)
                    Return
                End If ' Datei

            End If ' VelvelorDir

            ' The chosen path is written back only after the check above, so a rejected Velvelor
            ' folder never reaches the view model.
            Select Case btn.Name

                Case btnVelvelorDir.Name
                    VM.VelvelorDir = mess

                Case btnDocDir.Name
                    VM.DocumentsDir = mess

                Case btnScanDir.Name
                    VM.ScanDir = mess

            End Select ' Text

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
        ' ende try

    End Sub

#End Region

#Region "WindowEvent"

    Private Sub Evt_Einstellungen_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

        Try
            ' An exception here is shown but never cancels closing.
            ViewStateManager.StoreViewState(Me)
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
        ' ende try


    End Sub

    Private Sub Evt_Einstellungen_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Try
            ' Registration must precede RestoreViewState, or there would be no state to restore.
            InitViewStateManager()

            ViewStateManager.RestoreViewState(Me)
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
        ' ende try

    End Sub

#End Region

#End Region

#End Region

#Region "Methoden"

    ''' <summary>
    ''' Only the window state is registered here, while the main window also keeps a grid state.
    ''' </summary>
    Private Sub InitViewStateManager()

        Try
            ViewStateManager.ViewStates.Add(New WindowViewState(WindowName, VM.UserSettings))

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
        ' ende try

    End Sub

#End Region

End Class
End Namespace
