' Shows a modal WPF message dialog whose text, buttons, icon, default choice and optional list of
' choices live in a CdMsgBoxViewModel set as the window's DataContext. The shared ShowErr, ShowMsg
' and ShowOpt entry points all go through ShowDlg, which moves to an STA thread if needed, fills
' the view model, opens the window and reads the result back afterwards. Inside the window,
' MsgBoxResult first carries the caller's default result for choosing initial focus. It is reset
' to None on load and then set only by a button or the Return key, so the closing handler can tell
' a deliberate choice from a plain close.
Namespace Dialogs

  Partial Public Class CdMsgBox

#Region "Private functions"

    ''' <summary>
    ''' Maps the clicked button to its result by comparing control names, then closes; the Closing
    ''' handler sees a non-None result and lets the window close.
    ''' </summary>
    Private Sub Evt_Button_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles cmdYes.Click, cmdNo.Click, cmdOK.Click, cmdCancel.Click
      Try
        Dim cmd As System.Windows.Controls.Button = CType(sender, System.Windows.Controls.Button)

        Select Case cmd.Name
          Case cmdCancel.Name
            VM.MsgBoxResult = System.Windows.MessageBoxResult.Cancel
          Case cmdNo.Name
            VM.MsgBoxResult = System.Windows.MessageBoxResult.No
          Case cmdOK.Name
            VM.MsgBoxResult = System.Windows.MessageBoxResult.OK
          Case cmdYes.Name
            VM.MsgBoxResult = System.Windows.MessageBoxResult.Yes
          ' A None result here makes Closing treat the click like a close through the title bar or
          ' Escape.
          Case Else
            VM.MsgBoxResult = System.Windows.MessageBoxResult.None
        End Select

        Me.Close()
      Catch ex As System.Exception
        System.Windows.MessageBox.Show(Common.Classes.ErrorHelper.GetErrMsg(ex, True), "Fehler", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
      End Try
    End Sub

    ''' <summary>
    ''' Runs for every close path, including button clicks, Escape and the title-bar close. When no
    ''' button has set a result, the close is either refused or turned into an implicit answer.
    ''' </summary>
    Private Sub Evt_CdMsgBox_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
      Try
        If VM.MsgBoxResult = System.Windows.MessageBoxResult.None Then
          ' Without abort permission the window can only be closed by a button that sets a result.
          If Not VM.CanUserAbort Then
            e.Cancel = True
          Else
            ' Closing counts as OK for a lone OK button and as Cancel when a Cancel button exists;
            ' YesNo has no neutral answer, so the close is refused and the user must choose.
            Select Case VM.MsgBoxButton
              Case System.Windows.MessageBoxButton.OK
                VM.MsgBoxResult = System.Windows.MessageBoxResult.OK
              Case System.Windows.MessageBoxButton.OKCancel, System.Windows.MessageBoxButton.YesNoCancel
                VM.MsgBoxResult = System.Windows.MessageBoxResult.Cancel
              Case Else
                e.Cancel = True
            End Select
          End If
        End If
      Catch ex As System.Exception
        System.Windows.MessageBox.Show(Common.Classes.ErrorHelper.GetErrMsg(ex, True), "Fehler", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
      End Try
    End Sub

    ''' <summary>
    ''' Picks the initial keyboard focus from the default result handed in by ShowDlg, which still
    ''' sits in MsgBoxResult at this point.
    ''' </summary>
    Private Sub Evt_CdMsgBox_Loaded(sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
      Try
        ' Pairs with the Closing handler, which refuses a close without a result when aborting is
        ' not allowed.
        If Not VM.CanUserAbort Then VB.Classes.WindowHelper.DisableCloseButton(Me)

        ' With a list of options the list gets focus and the default result plays no part in
        ' focus.
        If VM.HasOptions Then
          System.Windows.Input.Keyboard.Focus(lstOptions)
        Else
          ' The default button only gets focus if it is visible; e.g. a default of No with an
          ' OK-only layout leaves nothing focused, so the next step applies.
          Select Case VM.MsgBoxResult
            Case System.Windows.MessageBoxResult.Cancel
              If VM.IsCancelButtonVisible Then
                System.Windows.Input.Keyboard.Focus(cmdCancel)
              End If
            Case System.Windows.MessageBoxResult.No
              If VM.IsNoButtonVisible Then
                System.Windows.Input.Keyboard.Focus(cmdNo)
              End If
            Case System.Windows.MessageBoxResult.OK
              If VM.IsOKButtonVisible Then
                System.Windows.Input.Keyboard.Focus(cmdOK)
              End If
            Case System.Windows.MessageBoxResult.Yes
              If VM.IsYesButtonVisible Then
                System.Windows.Input.Keyboard.Focus(cmdYes)
              End If
          End Select
        End If
        ' Fallback when no default applied: OK for OK and OKCancel, Yes for YesNo and YesNoCancel.
        If IsNothing(System.Windows.Input.Keyboard.FocusedElement) Then
          Select Case VM.MsgBoxButton
            Case System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxButton.OKCancel
              System.Windows.Input.Keyboard.Focus(cmdOK)
            Case System.Windows.MessageBoxButton.YesNoCancel, System.Windows.MessageBoxButton.YesNo
              System.Windows.Input.Keyboard.Focus(cmdYes)
          End Select
        End If
        ' Must come after the focus logic; clearing the default makes a later None in Closing mean
        ' that no button was pressed.
        VM.MsgBoxResult = System.Windows.MessageBoxResult.None
        VB.Classes.WindowHelper.BringToFront(Me)
      Catch ex As System.Exception
        ' Uses the local GetErrMsg so the dialog's own text and details still reach the user.
        System.Windows.MessageBox.Show(GetErrMsg(ex, VM.Text, VM.Details), "Fehler", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
      End Try
    End Sub

    ''' <summary>
    ''' Escape closes like the title bar, so Closing decides whether that becomes OK, Cancel or a
    ''' refused close. Return only confirms a dialog with a single OK button whose OK is enabled;
    ''' otherwise the key is left unhandled.
    ''' </summary>
    Private Sub Evt_CdMsgBox_PreviewKeyDown(sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
      Try
        Select Case e.Key
          Case System.Windows.Input.Key.Escape
            e.Handled = True
            Me.Close()
          Case System.Windows.Input.Key.Return
            If VM.MsgBoxButton = System.Windows.MessageBoxButton.OK And VM.IsOKButtonEnabled Then
              VM.MsgBoxResult = System.Windows.MessageBoxResult.OK
              e.Handled = True
              Me.Close()
            End If
        End Select
      Catch ex As System.Exception
        System.Windows.MessageBox.Show(Common.Classes.ErrorHelper.GetErrMsg(ex, True), "Fehler", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
      End Try
    End Sub

    ''' <summary>
    ''' Builds the text for a fallback error box: the exception message from ErrorHelper, followed
    ''' by the dialog's original content so what was meant to be shown is not lost.
    ''' </summary>
    Private Shared Function GetErrMsg(ByVal pEx As System.Exception, pstrMsg As String, pstrDetails As String) As String
      Dim strRes As String
      Dim strExMsg As String = ""
      Dim llngLines As List(Of String)

      ' Details take precedence over the main text; a Nothing text becomes empty so the string
      ' calls below cannot fail.
      strExMsg = If(Not String.IsNullOrEmpty(pstrDetails), pstrDetails, If(pstrMsg IsNot Nothing, pstrMsg, ""))
      ' CRLF and lone LF are both turned into CR so one split handles every line-ending style.
      strExMsg = strExMsg.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
      llngLines = strExMsg.Split(vbCr).ToList
      ' At most 15 lines are kept; e.g. a 20-line text becomes its first 15 lines plus a "[...]"
      ' line, 16 in all.
      If llngLines.Count > 15 Then
        llngLines = llngLines.Take(15).ToList
        llngLines.Add("[...]")
      End If
      strExMsg = String.Join(vbCrLf, llngLines)
      strRes = Common.Classes.ErrorHelper.GetErrMsg(pEx, True)
      ' An empty text splits into one empty line and joins back to empty, so the separator and
      ' heading are added only when there is content.
      If Not String.IsNullOrEmpty(strExMsg) Then strRes = strRes & vbCrLf & "---------------------------------------------------" & vbCrLf & "Ursprüngliche Meldung:" & vbCrLf & strExMsg
      Return strRes
    End Function

    ''' <summary>
    ''' Returns the chosen option index when plisOptions is given, otherwise the MessageBoxResult as
    ''' an Integer. Errors are shown in a plain MessageBox and the initial value is returned.
    ''' </summary>
    Private Shared Function ShowDlg(pstrMessageBoxText As String, pstrCaption As String, pstrDetails As String, pstrDetailsCaption As String,
                                    penuButton As System.Windows.MessageBoxButton, penuIcon As System.Windows.MessageBoxImage,
                                    penuDefaultResult As System.Windows.MessageBoxResult, plisOptions As IEnumerable(Of String), pintDefaultOption As Integer) As Integer

      ' This value is what the caller gets on failure: 0, which is MessageBoxResult.None, for
      ' button dialogs, and -1, no option, for option lists.
      Dim intRes As Integer = If(IsNothing(plisOptions), 0, -1)

      Try
        Dim objDlg As CdMsgBox
        Dim objVM As CdMsgBoxViewModel

        ' WPF windows need an STA thread, so on any other thread the same call is repeated on a
        ' new STA thread.
        If System.Threading.Thread.CurrentThread.GetApartmentState() <> Threading.ApartmentState.STA Then
          ' Shell Dialogs must be called within a new STA thread
          Dim lThread As New System.Threading.Thread(Sub() intRes = ShowDlg(pstrMessageBoxText, pstrCaption, pstrDetails, pstrDetailsCaption, penuButton, penuIcon, penuDefaultResult, plisOptions, pintDefaultOption))
          lThread.SetApartmentState(System.Threading.ApartmentState.STA)
          lThread.Start()
          ' Join blocks until the dialog closes, so the lambda has written intRes before it is
          ' returned; exceptions on that thread are handled by the inner call's own Try.
          lThread.Join()
        Else
          Dim asmx As System.Reflection.Assembly
          Dim strAsmxName As String

          objVM = New CdMsgBoxViewModel
          With objVM
            asmx = System.Reflection.Assembly.GetEntryAssembly
            ' GetEntryAssembly can return Nothing, for example when called from unmanaged code,
            ' hence the fallback.
            If IsNothing(asmx) Then asmx = System.Reflection.Assembly.GetExecutingAssembly
            strAsmxName = If(Not IsNothing(asmx), asmx.GetName.Name, "")
            ' Empty caption gives just the assembly name; a caption without " - " becomes "<name>
            ' - <caption>"; a caption already containing " - ", or a missing name, leaves it
            ' unchanged.
            If String.IsNullOrEmpty(pstrCaption) Then
              .Caption = strAsmxName
            ElseIf pstrCaption.IndexOf(" - ") < 0 And Not String.IsNullOrEmpty(strAsmxName) Then
              .Caption = strAsmxName & " - " & pstrCaption
            Else
              .Caption = pstrCaption
            End If
            .Text = pstrMessageBoxText
            .Details = pstrDetails
            .DetailsCaption = pstrDetailsCaption
            .MsgBoxButton = penuButton
            .MsgBoxImage = penuIcon
            ' Holds the default only until Loaded has used it for focus.
            .MsgBoxResult = penuDefaultResult
            If Not IsNothing(plisOptions) Then
              ' Options are copied into a new list, so the source enumerable is read once here.
              objVM.Options = New List(Of String)
              For Each strItem As String In plisOptions
                objVM.Options.Add(strItem)
              Next
            End If
            ' Set even without options; the -1 passed by the button variants then goes unused,
            ' since their result comes from MsgBoxResult.
            objVM.SelectedOption = pintDefaultOption
          End With

          objDlg = New CdMsgBox
          With objDlg
            .DataContext = objVM
            If Not IsNothing(System.Windows.Application.Current) Then
              Try
                ' The application's first active window becomes the owner; failures here are
                ' ignored and leave the dialog without an owner.
                .Owner = System.Windows.Application.Current.Windows.OfType(Of System.Windows.Window).
                            FirstOrDefault(Function(w) w.IsActive)
              Catch ex As System.Exception
              End Try
            End If
            .ShowInTaskbar = False
            .WindowStartupLocation = System.Windows.WindowStartupLocation.CenterOwner
          End With
          objDlg.ShowDialog()
          ' After ShowDialog returns, the view model holds what the window handlers and bindings
          ' left in it.
          intRes = If(Not IsNothing(plisOptions), CInt(objVM.SelectedOption), CInt(objVM.MsgBoxResult))
        End If
      Catch ex As System.Exception
        System.Windows.MessageBox.Show(GetErrMsg(ex, pstrMessageBoxText, pstrDetails), "Fehler", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
      End Try

      Return intRes
    End Function

    ''' <summary>
    ''' Every handler reads its state through this cast, so the DataContext must be a
    ''' CdMsgBoxViewModel before the window loads, as ShowDlg ensures.
    ''' </summary>
    Private Function VM() As CdMsgBoxViewModel
      Return DirectCast(Me.DataContext, CdMsgBoxViewModel)
    End Function

#End Region

#Region "Shared methods"

    ''' <summary>
    ''' Shows an exception as an error dialog: the short text is the optional extra info plus the
    ''' error message up to its first blank line, while the details show the extra info plus the
    ''' full message. If that fails, a plain MessageBox with the full ErrorHelper text appears and
    ''' None is returned.
    ''' </summary>
    Public Shared Function ShowErr(pEx As System.Exception, Optional pstrExtraInfo As String = "", Optional penuButton As System.Windows.MessageBoxButton = System.Windows.MessageBoxButton.OK) As System.Windows.MessageBoxResult
      Dim enuRes As System.Windows.MessageBoxResult = System.Windows.MessageBoxResult.None

      Try
        Dim strCaption As String = "Fehlermeldung"
        Dim strMessageBoxText As String
        Dim strDetailsCaption As String = "Details"
        Dim strDetails As String
        Dim strErrMsg As String
        Dim intPos As Integer

        strErrMsg = Common.Classes.ErrorHelper.GetErrMsg(pEx, False)
        strMessageBoxText = If(String.IsNullOrEmpty(pstrExtraInfo), "", pstrExtraInfo & vbCrLf & vbCrLf)
        ' E.g. a message "A" + blank line + further text gives "A" as short text; without a blank
        ' line the whole message is used.
        intPos = strErrMsg.IndexOf(vbCrLf & vbCrLf)
        strMessageBoxText = strMessageBoxText & If(intPos >= 0, strErrMsg.Substring(0, intPos), strErrMsg)
        strDetails = If(String.IsNullOrEmpty(pstrExtraInfo), "", pstrExtraInfo & vbCrLf & vbCrLf)
        strDetails = strDetails & Common.Classes.ErrorHelper.GetErrMsg(pEx, False)
        enuRes = ShowMsg(strMessageBoxText, strCaption, strDetails, strDetailsCaption, penuButton, System.Windows.MessageBoxImage.Error, System.Windows.MessageBoxResult.None)
      Catch ex2 As System.Exception
        System.Windows.MessageBox.Show(Common.Classes.ErrorHelper.GetErrMsg(pEx, True), "Fehlermeldung", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
      End Try

      Return enuRes
    End Function

    ''' <summary>
    ''' Button dialog without details; passing Nothing for the options makes ShowDlg return a
    ''' MessageBoxResult value, which is cast back here.
    ''' </summary>
    Public Shared Function ShowMsg(pstrMessageBoxText As String, pstrCaption As String, Optional penuButton As System.Windows.MessageBoxButton = System.Windows.MessageBoxButton.OK,
                                   Optional penuIcon As System.Windows.MessageBoxImage = System.Windows.MessageBoxImage.None,
                                   Optional penuDefaultResult As System.Windows.MessageBoxResult = System.Windows.MessageBoxResult.None) As System.Windows.MessageBoxResult
      Dim enuRes As System.Windows.MessageBoxResult = System.Windows.MessageBoxResult.None

      Try
        Dim intRes As Integer = ShowDlg(pstrMessageBoxText, pstrCaption, "", "", penuButton, penuIcon, penuDefaultResult, Nothing, -1)

        enuRes = CType(intRes, System.Windows.MessageBoxResult)
      Catch ex As System.Exception
        System.Windows.MessageBox.Show(GetErrMsg(ex, pstrMessageBoxText, ""), "Fehler", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
      End Try

      Return enuRes
    End Function

    ''' <summary>
    ''' Same as the overload above, but with a details section and its own caption.
    ''' </summary>
    Public Shared Function ShowMsg(pstrMessageBoxText As String, pstrCaption As String, pstrDetails As String, pstrDetailsCaption As String,
                                   Optional penuButton As System.Windows.MessageBoxButton = System.Windows.MessageBoxButton.OK,
                                   Optional penuIcon As System.Windows.MessageBoxImage = System.Windows.MessageBoxImage.None,
                                   Optional penuDefaultResult As System.Windows.MessageBoxResult = System.Windows.MessageBoxResult.None) As System.Windows.MessageBoxResult
      Dim enuRes As System.Windows.MessageBoxResult = System.Windows.MessageBoxResult.None

      Try
        Dim intRes As Integer = ShowDlg(pstrMessageBoxText, pstrCaption, pstrDetails, pstrDetailsCaption, penuButton, penuIcon, penuDefaultResult, Nothing, -1)

        enuRes = CType(intRes, System.Windows.MessageBoxResult)
      Catch ex As System.Exception
        System.Windows.MessageBox.Show(GetErrMsg(ex, pstrMessageBoxText, pstrDetails), "Fehler", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
      End Try

      Return enuRes
    End Function

    ''' <summary>
    ''' Shows a list of strings with a single OK button and returns the selected option when the
    ''' dialog closes, or -1 if the dialog could not be shown.
    ''' </summary>
    Public Shared Function ShowOpt(pstrMessageBoxText As String, pstrCaption As String, plisOptions As IEnumerable(Of String),
                                   pintDefaultOption As Integer, Optional penuIcon As System.Windows.MessageBoxImage = System.Windows.MessageBoxImage.None) As Integer
      Dim intRes As Integer = -1

      Try
        Dim intOpt As Integer = ShowDlg(pstrMessageBoxText, pstrCaption, "", "", System.Windows.MessageBoxButton.OK, penuIcon, System.Windows.MessageBoxResult.OK, plisOptions, pintDefaultOption)

        intRes = intOpt
      Catch ex As System.Exception
        System.Windows.MessageBox.Show(GetErrMsg(ex, pstrMessageBoxText, ""), "Fehler", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
      End Try

      Return intRes
    End Function
#End Region

  End Class

End Namespace
