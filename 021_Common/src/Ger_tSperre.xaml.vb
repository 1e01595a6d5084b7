' Dialog for blocking one device for a period with a reason. The caller assigns Gerät, may supply
' its own reason list through Gründe, shows the window, and then reads Cancel. ContentRendered
' binds the device and sets Cancel to True. Only OK with data that passes CheckData resets Cancel
' to False before closing. A right-click in the notes box cycles through the reasons. When the
' start date loses focus, the end date is pulled forward to it if needed.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports Microsoft.VisualBasic.DateInterval

Partial Public Class GerätSperre

  ''' <summary>
  ''' Starts at -1 so the first right-click shows the reason at index 0.
  ''' </summary>
  Private _GrundIndex As Integer = -1
  Private _Gründe As List(Of String)
  Private _Gerät As DataObjects.Gerät
  Private _Cancel As Boolean

  Public Sub New()
    InitializeComponent()
  End Sub

  Public Property Gründe As List(Of String)
    Get
      Return _Gründe
    End Get
    Set(value As List(Of String))
      _Gründe = value
    End Set
  End Property

  Public WriteOnly Property Gerät As DataObjects.Gerät
    Set(value As DataObjects.Gerät)
      _Gerät = value
    End Set
  End Property

  Public Property Cancel As Boolean
    Get
      Return _Cancel
    End Get
    Set(value As Boolean)
      _Cancel = value
    End Set
  End Property

  Private Sub Event_radbtnOKCancel_Click(sender As Object, e As RoutedEventArgs)

    Try
      If sender Is radbtnOK Then

        Dim strInfoText As String = String.Empty

        ' If validation fails, the window stays open and Cancel keeps its True value set in
        ' InitControls.
        If Not (CheckData(strInfoText)) Then
          MessageBox.Show(strInfoText,
                          "prüfe Eingaben...",
                          MessageBoxButton.OK, MessageBoxImage.Information)
          Exit Sub
        End If
        _Cancel = False
      End If
      Me.Close()

    Catch ex As Exception
      Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

  ''' <summary>
  ''' Returns False on the first failed rule, places the message in pstrInfoText, and focuses the
  ''' offending control. Because the result starts as False, an exception also counts as invalid.
  ''' </summary>
  Private Function CheckData(ByRef pstrInfoText As String) As Boolean

    CheckData = False
    Try
      If String.IsNullOrEmpty(txtNotizen.Text.Trim()) Then
        pstrInfoText = "Bitte geben Sie einen Grund ein."
        txtNotizen.Focus()
        CheckData = False
        Exit Function
      End If

      If (raddtpZeitraumVon.SelectedValue > raddtpZeitraumBis.SelectedValue) Then
        pstrInfoText = "Bitte geben Sie einen gültigen Zeitraum ein."
        raddtpZeitraumVon.Focus()
        CheckData = False
        Exit Function
      End If

      ' DateDiff by month counts calendar-month boundaries, not elapsed days. Jan 31 to May 1
      ' gives 4 and is rejected, while Jan 1 to Apr 30 gives 3 and is accepted.
      If (DateDiff(DateInterval.Month, raddtpZeitraumVon.SelectedValue.Value, raddtpZeitraumBis.SelectedValue.Value) > 3) Then
        pstrInfoText = "der max. Zeitraum beträgt 3 Monate."
        raddtpZeitraumVon.Focus()
        CheckData = False
        Exit Function
      End If

      CheckData = True

    Catch ex As Exception
      Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

    End Try

  End Function

  Private Sub Event_GerätSperre_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered

    Try

      Call InitControls()

    Catch ex As Exception
      Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

  Private Sub InitControls()
    Try

      _Cancel = True

      Me.LayoutRoot.DataContext = _Gerät

      ' With no picture path, the fallback image path is written into the device object itself,
      ' not only into the image shown.
      If String.IsNullOrEmpty(_Gerät.BildPfad) Then
        _Gerät.BildPfad = Classes.ApplicationWinControl.EXEPath &
                          "\BilderGeräte\NoImage.jpg"
      End If

      Me.imgGerät.Source = New BitmapImage(New Uri(_Gerät.BildPfad, UriKind.Absolute))

      ' The defaults give a one-day period from today to tomorrow, which passes both date checks.
      raddtpZeitraumVon.SelectedValue = DateTime.Today
      raddtpZeitraumBis.SelectedValue = (Microsoft.VisualBasic.DateAdd(DateInterval.Day, 1, DateTime.Today))
      Me.txtNotizen.Focus()

    Catch ex As Exception
      Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

  Private Sub Event_chkAlarm_Unchecked(sender As Object, e As RoutedEventArgs) Handles chkAlarm.Unchecked
    Try

      ' Turning the alarm off also resets its value, so an alarm amount is not kept while the box
      ' is unchecked.
      If (radnumAlarm.Value > 0) Then
        radnumAlarm.Value = 0
      End If

    Catch ex As Exception
      Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

  Private Sub txtNotizen_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs) Handles txtNotizen.MouseRightButtonUp
    ' The built-in reasons are used only when the caller has not assigned Gründe.
    If IsNothing(_Gründe) Then
      _Gründe = New List(Of String)
      _Gründe.Add("Inspektion")
      _Gründe.Add("Reservierung")
      _Gründe.Add("TÜV")
      _Gründe.Add("Reparartur")
    End If

    _GrundIndex += 1
    ' Wraps back to the first reason, so with four reasons the fifth right-click shows
    ' "Inspektion" again.
    If _GrundIndex >= _Gründe.Count Then
      _GrundIndex = 0
    End If

    Me.txtNotizen.Text = _Gründe(_GrundIndex)
  End Sub

  Private Sub raddtpZeitraumVon_LostFocus(sender As Object, e As RoutedEventArgs) Handles raddtpZeitraumVon.LostFocus
    ' Keeps the range valid while editing. If Von is moved past Bis, Bis is set to the same day.
    If (raddtpZeitraumVon.SelectedValue > raddtpZeitraumBis.SelectedValue) Then
      raddtpZeitraumBis.SelectedValue = raddtpZeitraumVon.SelectedValue
    End If
  End Sub

End Class
