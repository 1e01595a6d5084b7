' A menu bar control whose code only initializes its XAML components.
Imports System.Windows
Imports System.Windows.Controls
Imports Telerik.Windows.Controls

Public Class StammMenubar

    Public Sub New()

        InitializeComponent()

    End Sub

    Private Sub StammMenubar_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

    End Sub
End Class
