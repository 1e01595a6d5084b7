Imports System.Data.Common
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media


Namespace Common.VB.Dialogs

    Class VersionInfo

        Private _DbConnection As DbConnection

#Region "Properties"

        Public Property DbConnection() As DbConnection
            Get
                Return _DbConnection
            End Get
            Set(ByVal value As DbConnection)
                _DbConnection = value
            End Set
        End Property

#End Region


#Region "Event methods"

        Private Sub Event_radbtnVerInfoClose_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles radbtnVerInfoClose.Click

            Me.Close()

        End Sub


        Private Sub Event_VersionInfo_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

            Dim lngCount As Integer = 1

            Try

                'Minimieren-Button deaktivieren
                Call Classes.WindowHelper.DisableMinimizeButton(Me)

                'ListBox
                With lsbVersion

                    'Liste löschen
                    .Items.Clear()


                    'Version
                    .Items.Add(New ListBoxItem With {.Content = "Version: " & My.Application.Info.Version.ToString, .Foreground = New SolidColorBrush(Media.Colors.Red), .FontSize = 14})
                    .Items.Add(New ListBoxItem With {.Content = "Produktname: " & My.Application.Info.ProductName})
                    .Items.Add(New ListBoxItem With {.Content = "Beschreibung: " & My.Application.Info.Description})
                    .Items.Add(New ListBoxItem With {.Content = "Copyright: " & My.Application.Info.Copyright})
                    .Items.Add(New ListBoxItem With {.Content = "Verzeichnis: " & My.Application.Info.DirectoryPath})

                    'Datenbank
                    If Not IsNothing(DbConnection) Then

                        Dim ConnectionSS As SqlClient.SqlConnection = TryCast(DbConnection, SqlClient.SqlConnection)

                        .Items.Add(New ListBoxItem With {.Content = "Infos zur Datenbank:", .Foreground = New SolidColorBrush(Media.Colors.Red)})

                        If Not String.IsNullOrEmpty(DbConnection.Database) Then .Items.Add(New ListBoxItem With {.Content = "   Datenbank: " & DbConnection.Database})
                        .Items.Add(New ListBoxItem With {.Content = "   Datenquelle: " & DbConnection.DataSource})
                        .Items.Add(New ListBoxItem With {.Content = "   Server-Version: " & DbConnection.ServerVersion})
                        If Not IsNothing(ConnectionSS) Then
                            .Items.Add(New ListBoxItem With {.Content = "   Workstation: " & ConnectionSS.WorkstationId})
                        End If
                    End If

                    'Geladene Assemblies
                    .Items.Add(New ListBoxItem With {.Content = "geladene Assemblies: ", .Foreground = New SolidColorBrush(Media.Colors.Red)})
                    For Each lodAssembly As System.Reflection.Assembly In My.Application.Info.LoadedAssemblies
                        Try
                            .Items.Add(New ListBoxItem With {.Content = lngCount.ToString & ". " & lodAssembly.Location})
                            lngCount += 1
                        Catch ex As NotSupportedException
                            'nichts machen, wird nur von "System.Reflection.Emit.AssemblyBuilder" ausgelöst.
                        End Try
                    Next lodAssembly

                End With

            Catch ex As Exception
                Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try

        End Sub

#End Region

    End Class

End Namespace
