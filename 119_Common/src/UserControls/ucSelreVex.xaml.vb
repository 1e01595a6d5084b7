' A tabbed user control in which each app tab maps to an AppFilter value. Switching tabs records
' that filter in StartApp and asks the main window to refresh for it. The layouts of four grids
' are saved under one storage key through a view state manager built on first use. Double-clicking
' an image row opens its file through Explorer. A hyperlink whose Tag holds a path loads that file
' into the document viewer.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup
Imports Common.VB.Classes.ViewStateManager
Imports Common.VB.Interfaces
Imports Common.VB.TelerikBase.Classes.RadFilter
Imports Classes
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Common.VB.Classes
Imports Common.VB.Dialogs

Namespace UserControls
Partial Public Class ucSelreVex
    Implements IViewStateManagerClient

#Region "Eigenschaften"

    ''' <summary>
    ''' None is 0 and every app filter is negative, so any non-zero value means a specific app tab
    ''' was chosen.
    ''' </summary>
    Public Enum AppFilter
        None
        Photo = -1
        Zeit = -2
        Dach = -3
        Doku = -4
    End Enum

    Public Property StartApp As AppFilter = AppFilter.None

    Private _VSM As ViewStateManager
    Private ReadOnly Property VSM As ViewStateManager Implements IViewStateManagerClient.VSM
        Get
            ' Built once on first access. All four grids share StorageKey and are told apart by
            ' their control names.
            If IsNothing(_VSM) Then
                _VSM = New ViewStateManager
                With _VSM.ViewStates
                    .Add(New RadGridViewViewState(Me.StorageKey, radgrdAppsBilder.Name, AppSettings.ComputerUserSettings))
                    .Add(New RadGridViewViewState(Me.StorageKey, radgrdAppsZeiten.Name, AppSettings.ComputerUserSettings))
                    .Add(New RadGridViewViewState(Me.StorageKey, radgrdAppsDach.Name, AppSettings.ComputerUserSettings))
                    .Add(New RadGridViewViewState(Me.StorageKey, radgrdAppsDoku.Name, AppSettings.ComputerUserSettings))
                End With
            End If

            Return _VSM
        End Get
    End Property

    Public ReadOnly Property StorageKey As String
        Get
            ' Gives "InfoCenter_ucSelreVex". Renaming the class changes the key and loses the
            ' saved grid layouts.
            Return "InfoCenter_" & Me.GetType.Name
        End Get
    End Property

#End Region

#Region "Ereignisse"

#Region "DataGrid Bilder"

    Private Sub Event_radgrdAppsBilder_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        Try
            Dim CurCell As GridViewCell = radgrdAppsBilder.CurrentCell
            If Not IsNothing(radgrdAppsBilder.SelectedItem) Then
                Dim strFileName As String = CType(radgrdAppsBilder.SelectedItem, ImportBild).FileName
                ' A missing file is ignored without a message. Only an existing path is passed to
                ' Explorer, which opens it with its associated program.
                If IO.File.Exists(strFileName) Then
                    Process.Start("explorer", strFileName)
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

    Private Sub Event_radtabSelreVex_SelectionChanged(ByVal sender As Object, ByVal e As Telerik.Windows.Controls.RadSelectionChangedEventArgs) Handles radtabSelreVex.SelectionChanged
        Try
            ' When the event carries no added item, SelTab is Nothing, which falls to Case Else
            ' and resets StartApp to None.
            Dim SelTab As Object = If(e.AddedItems.Count > 0, e.AddedItems(0), Nothing)
            ' Select Case True with Is compares object references, so the first tab that is the
            ' selected object decides the filter.
            Select Case True
                Case SelTab Is radtabAppPhoto
                    Me.StartApp = AppFilter.Photo
                Case SelTab Is radtabAppZeit
                    Me.StartApp = AppFilter.Zeit
                Case SelTab Is radtabAppDach
                    Me.StartApp = AppFilter.Dach
                Case SelTab Is radtabAppDoku
                    Me.StartApp = AppFilter.Doku
                Case Else
                    Me.StartApp = AppFilter.None
            End Select
            ' The cast requires the application's main window to be a Windows.MainWindow.
            ' Otherwise it throws and the error box is shown.
            CType(My.Application.MainWindow, Windows.MainWindow).AppAktualisierenAsync(Me.StartApp, True)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    Private Sub Event_hypPhotoApp_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            If TypeOf sender Is Documents.Hyperlink Then
                ' A hyperlink with no Tag throws here, which ends in the error box rather than the
                ' not-opened message.
                Dim strFilePath As String = CType(sender, Documents.Hyperlink).Tag.ToString
                Dim success As Boolean = False
                ' success stays False both for an empty path and for a file that does not exist,
                ' and both cases show the same information message.
                If Not String.IsNullOrEmpty(strFilePath) Then
                    If IO.File.Exists(strFilePath) Then
                        success = True
                        Me.docvwDocViewer.Document = strFilePath
                        Me.lblFileName.Content = strFilePath
                    End If
                End If
                If Not success Then
                    System.Windows.Forms.MessageBox.Show("Dokument konnte nicht geöffnet werden.", "Dokument anzeigen...", Forms.MessageBoxButtons.OK, Forms.MessageBoxIcon.Information)
                End If

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


#End Region

#Region "Konstruktor"

    Public Sub New()
        InitializeComponent()
        ' WPF uses en-US for formatting by default. Setting Language to the current culture makes
        ' bindings format dates and numbers by the user's locale.
        Language = XmlLanguage.GetLanguage(CultureInfo.CurrentCulture.IetfLanguageTag)
        ' The control starts with no app selected until a tab is chosen.
        Me.StartApp = AppFilter.None
    End Sub

#End Region

End Class
End Namespace
