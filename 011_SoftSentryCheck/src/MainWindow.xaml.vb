' Shows a window whose buttons each check one product's SoftSentry licence. A click creates a new
' SoftSentry, reads that product's licence number and tests it against the product's own rule for
' what counts as activated. It then passes the number and the result to ShowMsg, which reports
' both in a message box. Any exception in a handler is caught there and shown as an error box
' built by ErrorHelper.GetErrMsg, and no state is shared between clicks.
Imports System.Windows
Imports SoftSentryCheck.Common
Imports SoftSentryCheck.Common.Classes

Class MainWindow
    ''' <summary>
    ''' Shows the licence number whether or not it counts as activated. The icon is Information when
    ''' activated and Error otherwise.
    ''' </summary>
    Private Sub ShowMsg(pintLicenseNumber As Integer, pbolIsActivated As Boolean)
        Dim lstrMsg As String
        Dim lmsgIco As MessageBoxImage

        ' The two CrLf pairs leave an empty line between the status line and the number, so an
        ' activated 103 reads "SoftSentry-Lizenz aktiviert.", a blank line, then "Lizenz-Nr.:
        ' 103".
        lstrMsg = If(pbolIsActivated, "SoftSentry-Lizenz aktiviert.", "Keine SoftSentry-Lizenz!") & ControlChars.CrLf & ControlChars.CrLf
        lstrMsg = lstrMsg & "Lizenz-Nr.: " & pintLicenseNumber.ToString
        ' The icon uses the same flag as the text, so the two cannot disagree.
        lmsgIco = If(pbolIsActivated, MessageBoxImage.Information, MessageBoxImage.Error)
        ' The box is modal with only an OK button, so the handler that called ShowMsg returns only
        ' after the user closes it.
        MessageBox.Show(lstrMsg, "SoftSenty-Lizenz", MessageBoxButton.OK, lmsgIco)

    End Sub


    ''' <summary>
    ''' Every handler below follows this pattern and differs only in the SoftSentry getter it calls
    ''' and the test it applies to the number.
    ''' </summary>
    Private Sub btnOP_Click(sender As Object, e As RoutedEventArgs) Handles btnOP.Click
        Try
            Dim lintLicenseNumber As Integer
            Dim lbolIsActive As Boolean

            ' Each click uses a fresh SoftSentry instance, so nothing is kept between checks.
            With New SoftSentry
                ' The SoftSentry instance is referenced only inside the With block, and the number
                ' is all that is kept.
                lintLicenseNumber = .GetWinOposLicense()
            End With
            ' WinOPOS counts as activated only for 101 to 104. Both bounds are exclusive, so 100
            ' and 105 fail.
            lbolIsActive = lintLicenseNumber > 100 And lintLicenseNumber < 105
            ShowMsg(lintLicenseNumber, lbolIsActive)

        Catch ex As System.Exception
            Dim lstrMsg As String

            ' The named argument pbolLimitMsg is set to True in every handler, and the returned
            ' text is shown unchanged.
            lstrMsg = ErrorHelper.GetErrMsg(ex, pbolLimitMsg:=True)
            System.Windows.MessageBox.Show(lstrMsg, "SoftSentryCheck - Fehlermeldung", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the VelveLor licence and applies the same 101 to 104 test as btnOP_Click.
    ''' </summary>
    Private Sub btnVelvelor_Click(sender As Object, e As RoutedEventArgs) Handles btnVelvelor.Click
        Try
            Dim lintLicenseNumber As Integer
            Dim lbolIsActive As Boolean

            With New SoftSentry
                lintLicenseNumber = .GetVelveLorLicense()
            End With
            ' VelveLor accepts the same range as WinOPOS, 101 to 104.
            lbolIsActive = lintLicenseNumber > 100 And lintLicenseNumber < 105
            ShowMsg(lintLicenseNumber, lbolIsActive)

        Catch ex As System.Exception
            Dim lstrMsg As String

            lstrMsg = ErrorHelper.GetErrMsg(ex, pbolLimitMsg:=True)
            System.Windows.MessageBox.Show(lstrMsg, "SoftSentryCheck - Fehlermeldung", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reads its number with GetWinJournalLicense and applies a lower bound only.
    ''' </summary>
    Private Sub btnVelvelorJournal_Click(sender As Object, e As RoutedEventArgs) Handles btnVelvelorJournal.Click
        Try
            Dim lintLicenseNumber As Integer
            Dim lbolIsActive As Boolean

            With New SoftSentry
                lintLicenseNumber = .GetWinJournalLicense()
            End With
            ' VelveLor Journal has no upper bound: every number above 100 counts as activated.
            lbolIsActive = lintLicenseNumber > 100
            ShowMsg(lintLicenseNumber, lbolIsActive)

        Catch ex As System.Exception
            Dim lstrMsg As String

            lstrMsg = ErrorHelper.GetErrMsg(ex, pbolLimitMsg:=True)
            System.Windows.MessageBox.Show(lstrMsg, "SoftSentryCheck - Fehlermeldung", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the WinFotoPlus licence and accepts a single value only.
    ''' </summary>
    Private Sub btnWinFotoPlus_Click(sender As Object, e As RoutedEventArgs) Handles btnWinFotoPlus.Click
        Try
            Dim lintLicenseNumber As Integer
            Dim lbolIsActive As Boolean

            With New SoftSentry
                lintLicenseNumber = .GetWinFotoPlusLicense()
            End With
            ' WinFotoPlus counts as activated only for exactly 102.
            lbolIsActive = lintLicenseNumber = 102
            ShowMsg(lintLicenseNumber, lbolIsActive)

        Catch ex As System.Exception
            Dim lstrMsg As String

            lstrMsg = ErrorHelper.GetErrMsg(ex, pbolLimitMsg:=True)
            System.Windows.MessageBox.Show(lstrMsg, "SoftSentryCheck - Fehlermeldung", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the WinMemo licence and applies a lower bound only.
    ''' </summary>
    Private Sub btnWinMemo_Click(sender As Object, e As RoutedEventArgs) Handles btnWinMemo.Click
        Try
            Dim lintLicenseNumber As Integer
            Dim lbolIsActive As Boolean

            With New SoftSentry
                lintLicenseNumber = .GetWinMemoLicense()
            End With
            ' As with VelveLor Journal, any number above 100 counts as activated.
            lbolIsActive = lintLicenseNumber > 100
            ShowMsg(lintLicenseNumber, lbolIsActive)

        Catch ex As System.Exception
            Dim lstrMsg As String

            lstrMsg = ErrorHelper.GetErrMsg(ex, pbolLimitMsg:=True)
            System.Windows.MessageBox.Show(lstrMsg, "SoftSentryCheck - Fehlermeldung", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the WordMakro licence and accepts a narrower range than WinOPOS.
    ''' </summary>
    Private Sub btnWordMakro_Click(sender As Object, e As RoutedEventArgs) Handles btnWordMakro.Click
        Try
            Dim lintLicenseNumber As Integer
            Dim lbolIsActive As Boolean

            With New SoftSentry
                lintLicenseNumber = .GetWordMakroLicense()
            End With
            ' WordMakro accepts only 101 and 102.
            lbolIsActive = lintLicenseNumber > 100 And lintLicenseNumber < 103
            ShowMsg(lintLicenseNumber, lbolIsActive)

        Catch ex As System.Exception
            Dim lstrMsg As String

            lstrMsg = ErrorHelper.GetErrMsg(ex, pbolLimitMsg:=True)
            System.Windows.MessageBox.Show(lstrMsg, "SoftSentryCheck - Fehlermeldung", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
        End Try
    End Sub
End Class
