' Shows a hint text in a window and, when the window closes, records whether the user left the
' don't-show-again box unchecked, so the caller can read ShowHintAgain afterwards.
Option Explicit On
Option Strict On
Option Infer Off
Option Compare Binary

Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports Telerik 
Imports Telerik.Windows
Imports Telerik.Windows.Controls

Namespace Window
  Partial Public Class HintWindow

#Region "Constructor"

    Public Sub New()
      InitializeComponent()
    End Sub

#End Region

#Region " Properties "

    Public Property Hint As String

    Private _ShowHintAgain As Boolean
    Public ReadOnly Property ShowHintAgain As Boolean
      Get
        Return _ShowHintAgain
      End Get
    End Property

#End Region

#Region "Event Handler"

    Private Sub HintWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
      Try
        ' Nullable.Equals treats unchecked and indeterminate (Nothing) alike, so only an explicit
        ' True turns the hint off.
        _ShowHintAgain = (Not Nullable.Equals(Of Boolean)(Me.chkDontShowHintAgain.IsChecked, True))
      Catch ex As Exception
        MessageBox.Show("Fehler: " & ex.Message, "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
      End Try
    End Sub

    Private Sub HintWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
      Try
        ' Hint is copied once on load, so it must be set before showing the window.
        txbHint.Text = Hint
      Catch ex As Exception
        MessageBox.Show("Fehler: " & ex.Message & " in Modul:HintWindow.HintWindow_Loaded()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
      End Try
    End Sub

    Private Sub radbtnOK_Click(sender As Object, e As RoutedEventArgs)
      ' Close raises Closing, where the checkbox state is captured.
      Me.Close()
    End Sub

#End Region

  End Class
End Namespace
