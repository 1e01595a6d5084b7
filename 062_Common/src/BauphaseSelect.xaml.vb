' Dialog whose OK button clears Cancel and whose other button sets it; both close the window, so
' the caller reads Cancel afterwards.
Option Explicit On

Imports System.Windows
Imports Telerik.Windows.Controls
Imports Common.VB.Dialogs

Public Class BauphaseSelect

  ''' <summary>
  ''' Starts True, so closing the window without either button counts as cancelled.
  ''' </summary>
  Private _Cancel As Boolean = True
  Public Property Cancel() As Boolean
    Get
      Return _Cancel
    End Get
    Set(ByVal value As Boolean)
      _Cancel = value
    End Set
  End Property


  Private Sub Event_btnCancelOK_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click

    Try

      If sender Is Me.radbtnOK Then
        _Cancel = False
      Else
        _Cancel = True
      End If

      Me.Close()

    Catch ex As Exception

      Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

    End Try

  End Sub

End Class
