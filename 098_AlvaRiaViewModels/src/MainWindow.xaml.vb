' Runs a WPF window around a PelsariaViewModel, which is created before InitializeComponent and
' then set as the DataContext. Button, checkbox and key handlers forward to that view model.
' Folder dialogs fill its file and folder paths, and the import/export button starts the async
' import or export chosen by the mode, showing any exception in an error box. initWindow runs once
' the window has loaded.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports Classes
Imports Common.VB.Dialogs
Imports Syncfusion.Windows.Shared

Public Class MainWindow
    ''' <summary>
    ''' Shared by every handler, which read and write its PelsariaArguments.
    ''' </summary>
    Public MainWindowPelsariaViewModel As PelsariaViewModel

    Public Sub New()

        ' This call is required by the designer.
        MainWindowPelsariaViewModel = New PelsariaViewModel()
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        DataContext = MainWindowPelsariaViewModel
    End Sub

    Private Sub CloseButton_Click(sender As Object, e As RoutedEventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub

    Private Sub FilepathButton_Click(sender As Object, e As RoutedEventArgs) Handles FilepathButton.Click
        Dim directoryDialog As New System.Windows.Forms.FolderBrowserDialog()
        directoryDialog.SelectedPath = MainWindowPelsariaViewModel.PelsariaArguments.DateiPfad
        Dim result = directoryDialog.ShowDialog()
        If result = Forms.DialogResult.OK Then
            ' Joins the chosen folder, a separator and a default name generated from FirmenNr and
            ' Modus, then normalizes the result; choosing C:\Out gives C:\Out\ followed by that
            ' name.
            MainWindowPelsariaViewModel.PelsariaArguments.DateiPfad = Path.GetFullPath(directoryDialog.SelectedPath & Path.DirectorySeparatorChar &
                             MainWindowPelsariaViewModel.GenerateDefaultFileName(MainWindowPelsariaViewModel.PelsariaArguments.FirmenNr.ToString, MainWindowPelsariaViewModel.PelsariaArguments.Modus))
            MainWindowPelsariaViewModel.NotLoading = True
        End If
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        MainWindowPelsariaViewModel.initWindow()
    End Sub

    Private Sub FilepathButton1_Click(sender As Object, e As RoutedEventArgs) Handles FilepathButton1.Click
        Dim directoryDialog As New System.Windows.Forms.FolderBrowserDialog()
        directoryDialog.Description = "Bitte das Ablageverzeichnis von Pelsaria auswählen, in dem sich die Dateien für den Import befinden. Normalerweise heißt dieser Ordner ""Ablage"":"
        directoryDialog.RootFolder = Environment.SpecialFolder.MyComputer
        directoryDialog.SelectedPath = MainWindowPelsariaViewModel.PelsariaArguments.OrdnerPfad

        ' The first check uses the stored OrdnerPfad, so the dialog only opens if that path fails.
        ' The loop then repeats until a path passes the check or the user picks Cancel. Closing
        ' the dialog without a choice leaves the old path, so the warning appears again.
        While Not MainWindowPelsariaViewModel.checkAblageDirectory(directoryDialog.SelectedPath)
            Dim msgBoxResult As MessageBoxResult = MessageBox.Show("Ordner hat nicht die geforderte Pelsaria-Ordner-Struktur!", "Hinweis", MessageBoxButton.OKCancel)
            Select Case msgBoxResult
                Case MessageBoxResult.OK
                    directoryDialog.ShowDialog()
                Case MessageBoxResult.Cancel
                    GoTo AblageCheckEnded
            End Select
        End While
AblageCheckEnded:
        ' Checks again so that leaving through Cancel never stores a path that failed the check.
        If MainWindowPelsariaViewModel.checkAblageDirectory(directoryDialog.SelectedPath) Then MainWindowPelsariaViewModel.PelsariaArguments.OrdnerPfad = directoryDialog.SelectedPath
    End Sub

    Private Sub ImportMitBelegenCheckbox_Click(sender As Object, e As RoutedEventArgs) Handles ImportMitBelegenCheckbox.Click
        MainWindowPelsariaViewModel.CheckMitBelegeVisibility()
    End Sub

    Private Sub SelectNoneCheckboxButton_Click(sender As Object, e As RoutedEventArgs) Handles SelectNoneCheckboxButton.Click
        ToggleSelectBuchungen(False)
    End Sub

    Private Sub SelectAllCheckboxButton_Click(sender As Object, e As RoutedEventArgs) Handles SelectAllCheckboxButton.Click
        ToggleSelectBuchungen(True)
    End Sub
    ''' <summary>
    ''' Sets Selected on every row in the view model's PelsariaCSVRow collection.
    ''' </summary>
    Private Sub ToggleSelectBuchungen(pSelected As Boolean)
        For Each row As PelsariaCSVRow In MainWindowPelsariaViewModel.PelsariaCSVRow
            row.Selected = pSelected
        Next
    End Sub

    Private Async Sub ImportExportButton_Click(sender As Object, e As RoutedEventArgs) Handles ImportExportButton.Click
        Try
            ' UCase makes the mode match case-insensitive; any mode other than import or export
            ' does nothing.
            Select Case UCase(MainWindowPelsariaViewModel.PelsariaArguments.Modus)
                Case "IMPORT"
                    Await Me.MainWindowPelsariaViewModel.ExecuteImportAsync()
                Case "EXPORT"
                    Await Me.MainWindowPelsariaViewModel.ExecuteExportAsync()
            End Select
        Catch ex As Exception
            ' Nothing awaits an Async Sub, so this catch is the only place import or export errors
            ' are reported.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Escape closes the window just like the Close button.
    ''' </summary>
    Private Sub Window_KeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Escape Then
            Me.Close()
        End If
    End Sub

End Class
