' Fills a WPF dialog's list box with the application's version and assembly details when the
' window loads. It also adds an optional block describing the database connection and a numbered
' list of the loaded assemblies' file locations. The caller sets DbConnection before the window is
' shown, the Loaded handler reads it once, and the close button only closes the window. Section
' headers are red rows, and any unexpected exception while building the list goes to
' CdMsgBox.ShowErr.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace Common.VB.Dialogs

    Public Class VersionInfo

    ''' <summary>
    ''' Optional; when it is left Nothing, the whole database section is left out.
    ''' </summary>
    Property DbConnection As DbConnection

    Private Sub Event_radbtnVerInfoClose_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles radbtnVerInfoClose.Click

        Me.Close()

    End Sub

    Private Sub Event_VersionInfo_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Try
            Common.VB.Classes.WindowHelper.DisableMinimizeButton(Me)

            With lsbVersion

                ' Counts only the assemblies whose location could be read, so the numbering has no
                ' gaps when one is skipped.
                Dim intCounter As Integer = 1

                ' Starts from an empty list so that rows are not added twice if Loaded is raised
                ' again.
                .Items.Clear()

                .Items.Add(New ListBoxItem() With {.Content = ("Version: " & My.Application.Info.Version.ToString),
                                                   .Foreground = New SolidColorBrush(Colors.Red),
                                                   .FontSize = 14})
                .Items.Add(New ListBoxItem With {.Content = ("Produktname: " & My.Application.Info.ProductName)})
                .Items.Add(New ListBoxItem With {.Content = ("Beschreibung: " & My.Application.Info.Description)})
                .Items.Add(New ListBoxItem With {.Content = ("Copyright: " & My.Application.Info.Copyright)})
                .Items.Add(New ListBoxItem With {.Content = ("Verzeichnis: " & My.Application.Info.DirectoryPath)})

                If Not IsNothing(DbConnection) Then
                    ' Nothing for any other provider, and then the workstation row is left out;
                    ' the other database rows use only base DbConnection members.
                    Dim SqlConn As SqlClient.SqlConnection = TryCast(DbConnection, SqlClient.SqlConnection)
                    .Items.Add(New ListBoxItem With {.Content = "Infos zur Datenbank:",
                                                     .Foreground = New SolidColorBrush(Colors.Red)})

                    If Not String.IsNullOrEmpty(DbConnection.Database) Then .Items.Add(New ListBoxItem With {.Content = "   Datenbank: " & DbConnection.Database})

                    .Items.Add(New ListBoxItem With {.Content = "   Datenquelle: " & DbConnection.DataSource})
                    .Items.Add(New ListBoxItem With {.Content = "   Server-Version: " & DbConnection.ServerVersion})
                    If Not IsNothing(SqlConn) Then .Items.Add(New ListBoxItem With {.Content = "   Workstation: " & SqlConn.WorkstationId})
                End If

                .Items.Add(New ListBoxItem With {.Content = "geladene Assemblies: ",
                                                 .Foreground = New SolidColorBrush(Colors.Red)})

                For Each item In My.Application.Info.LoadedAssemblies
                    ' Reading Location throws NotSupportedException for dynamic in-memory
                    ' assemblies; such entries are skipped and the loop goes on.
                    Try
                        .Items.Add(New ListBoxItem With {.Content = (intCounter.ToString & ". " & item.Location)})
                        intCounter += 1
                    Catch ex As NotSupportedException

                    End Try
                Next

            End With

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

End Class

End Namespace
