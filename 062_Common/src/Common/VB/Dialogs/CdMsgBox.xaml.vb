' Shows a modal message, error or option-picking dialog and returns the user's choice to the
' caller. The public Show* functions all funnel into ShowDlg. ShowDlg fills a CdMsgBoxViewModel,
' makes it the window's DataContext, shows the window modally, then reads the result back from
' that view model. While the window is open, the event handlers share the view model's
' MsgBoxResult. Loaded uses it to pick the focused button and then clears it to None. A button
' click sets it before closing. Closing treats None as "no button was pressed" and either maps it
' to a result or blocks the close.
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace Common.VB.Dialogs

    Public Class CdMsgBox

        Public Sub New()
            InitializeComponent()
        End Sub

        ''' <summary>
        ''' Handles all four buttons. It records which button was pressed in the view model before
        ''' closing, so Evt_CdMsgBox_Closing sees a result other than None and lets the window close
        ''' unchanged.
        ''' </summary>
        Private Sub Evt_Button_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdYes.Click, cmdNo.Click, cmdOK.Click, cmdCancel.Click
            Try
                Dim btn As Button
                btn = CType(sender, Button)
                ' Matches on the control name rather than the object reference, comparing the
                ' sender's Name with each named button.
                Select Case btn.Name
                    Case cmdCancel.Name
                        VM.MsgBoxResult = MessageBoxResult.Cancel
                    Case cmdNo.Name
                        VM.MsgBoxResult = MessageBoxResult.No
                    Case cmdOK.Name
                        VM.MsgBoxResult = MessageBoxResult.OK
                    Case cmdYes.Name
                        VM.MsgBoxResult = MessageBoxResult.Yes
                    ' Any other sender leaves the result at None, so the close goes through the
                    ' same abort logic as the window's close button.
                    Case Else
                        VM.MsgBoxResult = System.Windows.MessageBoxResult.None
                End Select
                Me.Close()
            Catch ex As Exception
                MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True), "Fehler", System.Windows.MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Decides whether a close that came without a button click is allowed. That covers the
        ''' title-bar close button, Escape, or a Case Else click.
        ''' </summary>
        Private Sub Evt_CdMsgBox_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
            Try
                If VM.MsgBoxResult = System.Windows.MessageBoxResult.None Then
                    If VM.CanUserAbort = True Then
                        ' Abort maps to the least committal result of the button set: OK for OK,
                        ' Cancel for OKCancel and YesNoCancel.
                        Select Case VM.MsgBoxButton
                            Case MessageBoxButton.OK
                                VM.MsgBoxResult = MessageBoxResult.OK
                            Case MessageBoxButton.OKCancel
                                VM.MsgBoxResult = MessageBoxResult.Cancel
                            Case MessageBoxButton.YesNoCancel
                                VM.MsgBoxResult = MessageBoxResult.Cancel
                            ' Button sets without a neutral answer, such as YesNo, have no abort
                            ' result, so the window stays open until Yes or No is clicked.
                            Case Else
                                e.Cancel = True
                        End Select
                    Else
                        ' With CanUserAbort off, only a button click can close the dialog.
                        e.Cancel = True
                    End If
                Else
                    'Result war gesetzt, also Action wurde ausgeführt => Close ohne weitere Aktion erlauben
                End If
            Catch ex As Exception
                MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True), "Fehler", System.Windows.MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Sub

        ''' <summary>
        ''' On entry, MsgBoxResult still holds the default result that ShowDlg copied into the view
        ''' model. It is used here only to choose the initial focus.
        ''' </summary>
        Private Sub Evt_CdMsgBox_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
            Try
                Dim frm As CdMsgBox

                frm = Me
                ' With CanUserAbort off, the close button is disabled as well, matching the
                ' Closing handler, which refuses such closes anyway.
                If VM.CanUserAbort = False Then Common.VB.Classes.WindowHelper.DisableCloseButton(frm)

                ' With options shown, the list takes focus so the arrow keys pick an option, and
                ' the default result is ignored for focus.
                If VM.HasOptions = True Then
                    Keyboard.Focus(Me.lstOptions)
                Else
                    ' The default button only gets focus if it is visible. For example, a default
                    ' of Cancel with the Cancel button hidden gives no focus here, and the
                    ' fallback below applies.
                    Select Case VM.MsgBoxResult
                        Case MessageBoxResult.Cancel
                            If VM.IsCancelButtonVisible = True Then Keyboard.Focus(Me.cmdCancel)
                        Case MessageBoxResult.No
                            If VM.IsNoButtonVisible = True Then Keyboard.Focus(Me.cmdNo)
                        Case MessageBoxResult.OK
                            If VM.IsOKButtonVisible = True Then Keyboard.Focus(Me.cmdOK)
                        Case MessageBoxResult.Yes
                            If VM.IsYesButtonVisible = True Then Keyboard.Focus(Me.cmdYes)
                    End Select

                End If
                ' Fallback for a None default, a hidden default button, or a list that did not
                ' take focus: the first affirmative button of the button set gets focus.
                If IsNothing(Keyboard.FocusedElement) = True Then
                    Select Case VM.MsgBoxButton
                        Case MessageBoxButton.OK
                            Keyboard.Focus(Me.cmdOK)
                        Case MessageBoxButton.OKCancel
                            Keyboard.Focus(Me.cmdOK)
                        Case MessageBoxButton.YesNoCancel
                            Keyboard.Focus(Me.cmdYes)
                        Case MessageBoxButton.YesNo
                            Keyboard.Focus(Me.cmdYes)
                    End Select
                End If
                ' Must stay after the focus logic. Closing reads None as "closed without a
                ' button"; if the default were kept, closing via the title bar would silently
                ' return the default result.
                VM.MsgBoxResult = MessageBoxResult.None 'Reset
                Common.VB.Classes.WindowHelper.BringToFront(frm)
            Catch ex As Exception
                MessageBox.Show(GetErrMsg(ex, VM.Text, VM.Details), "Fehler", System.Windows.MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Sub

        ''' <summary>
        ''' PreviewKeyDown runs before the focused control sees the key, so Escape and Enter are
        ''' handled here for the whole window.
        ''' </summary>
        Private Sub Evt_CdMsgBox_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
            Try
                Select Case e.Key
                    ' Escape just closes the window, so the Closing handler decides whether that
                    ' is allowed and which result it gives.
                    Case Key.Escape
                        e.Handled = True
                        Me.Close()
                    Case Key.Enter
                        ' Enter is a shortcut only for a pure OK dialog with an enabled OK button,
                        ' which includes ShowOpt. In other button sets Enter goes on to the
                        ' focused control.
                        If VM.MsgBoxButton = MessageBoxButton.OK And VM.IsOKButtonEnabled = True Then
                            VM.MsgBoxResult = MessageBoxResult.OK
                            e.Handled = True
                            Me.Close()
                        End If
                End Select
            Catch ex As Exception
                MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True), "Fehler", System.Windows.MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Builds the text for the fallback error box: the error's own message followed by the
        ''' dialog's original content, shortened so the box stays readable.
        ''' </summary>
        Private Shared Function GetErrMsg(ByVal pEx As System.Exception, ByVal pstrMsg As String, ByVal pstrDetails As String) As String

            Dim strDetails As String
            Dim strMsg As String
            Dim strErrMsg As String
            Dim lis As List(Of String)

            ' Details win over the main text. The main text is used only when the details are null
            ' or empty, and a null text becomes an empty string.
            If String.IsNullOrEmpty(pstrDetails) = True Then
                strDetails = If(pstrMsg, "")
            Else
                strDetails = pstrDetails
            End If

            strMsg = strDetails
            ' All line-break styles are normalised to CR so that one split handles CRLF, LF and CR
            ' input alike.
            strMsg = strMsg.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
            lis = strMsg.Split(CChar(vbCr)).ToList()

            ' Keeps at most 15 lines. For example, 20 lines of details become the first 15 lines
            ' plus a "[...]" line, 16 in total, joined again with CRLF.
            If lis.Count > 15 Then
                lis = lis.Take(15).ToList()
                lis.Add("[...]")
            End If
            strMsg = String.Join(vbCrLf, lis)

            strErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(pEx, True)
            ' Empty input splits into one empty line, and joining it gives "", so no separator or
            ' "Ursprüngliche Meldung" section is appended.
            If String.IsNullOrEmpty(strMsg) = False Then
                strErrMsg = strErrMsg & vbCrLf & "---------------------------------------------------" & vbCrLf & "Ursprüngliche Meldung:" & vbCrLf & strMsg
            End If
            GetErrMsg = strErrMsg

        End Function

        ''' <summary>
        ''' Shared core of all Show* functions. It returns an Integer because it serves two kinds of
        ''' caller: with an option list it returns the selected option index, and without one it
        ''' returns a MessageBoxResult value.
        ''' </summary>
        Private Shared Function ShowDlg(ByVal pstrMessageBoxText As String, ByVal pstrCaption As String, ByVal pstrDetails As String, ByVal pstrDetailsCaption As String, ByVal penuButton As MessageBoxButton, ByVal penuIcon As MessageBoxImage, ByVal penuDefaultResult As MessageBoxResult, ByVal plisOptions As IEnumerable(Of String), ByVal pintDefaultOption As Integer) As Integer

            Dim frm As CdMsgBox
            Dim intResult As Integer
            Dim VM As CdMsgBoxViewModel

            ' Preset result used if anything fails: -1 (no option) when options are given,
            ' otherwise 0, which is MessageBoxResult.None.
            intResult = If(IsNothing(plisOptions) = False, -1, 0)

            Try

                ' WPF windows need an STA thread. From any other apartment, the function calls
                ' itself on a new STA thread and blocks in Join until the dialog is closed, then
                ' passes that thread's result back.
                If Thread.CurrentThread.GetApartmentState <> ApartmentState.STA Then

                    Dim intThreadResult As Integer = 0
                    ' The lambda writes the result into a local captured by the closure. It can be
                    ' read safely after Join returns.
                    Dim uiThread As Thread = New Thread(Sub() intThreadResult = ShowDlg(pstrMessageBoxText, pstrCaption, pstrDetails, pstrDetailsCaption, penuButton, penuIcon, penuDefaultResult, plisOptions, pintDefaultOption))
                    uiThread.SetApartmentState(ApartmentState.STA)
                    uiThread.Start()
                    uiThread.Join()
                    intResult = intThreadResult

                Else

                    VM = New CdMsgBoxViewModel()
                    With VM
                        Dim strAssemblyName As String
                        Dim assemblyMain As Reflection.Assembly
                        ' GetEntryAssembly can be Nothing, for example when called from an
                        ' unmanaged host, so the executing assembly is used instead for the
                        ' caption prefix.
                        assemblyMain = Reflection.Assembly.GetEntryAssembly()
                        If IsNothing(assemblyMain) Then
                            assemblyMain = Reflection.Assembly.GetExecutingAssembly()
                        End If
                        strAssemblyName = If(IsNothing(assemblyMain) = False, assemblyMain.GetName().Name, "")
                        ' Caption rules: empty gives the assembly name alone. A caption without "
                        ' - " is prefixed, so "Save" in assembly "Tool" becomes "Tool - Save". A
                        ' caption already containing " - " is kept as given.
                        If String.IsNullOrEmpty(pstrCaption) Then
                            .Caption = strAssemblyName
                        ElseIf pstrCaption.IndexOf(" - ") < 0 And String.IsNullOrEmpty(strAssemblyName) = False Then
                            .Caption = strAssemblyName & " - " & pstrCaption
                        Else
                            .Caption = pstrCaption
                        End If
                        .Text = pstrMessageBoxText
                        .Details = pstrDetails
                        .DetailsCaption = pstrDetailsCaption
                        .MsgBoxButton = penuButton
                        .MsgBoxImage = penuIcon
                        .MsgBoxResult = penuDefaultResult
                        If IsNothing(plisOptions) = False Then
                            ' The options are copied into a new list, so the view model does not
                            ' keep the caller's sequence. The list stays Nothing when no options
                            ' are passed.
                            .Options = New List(Of String)
                            For Each strItem As String In plisOptions
                                .Options.Add(strItem)
                            Next
                        End If
                        .SelectedOption = pintDefaultOption
                    End With

                    frm = New CdMsgBox()
                    With frm
                        .DataContext = VM
                        If IsNothing(Application.Current) = False Then
                            Try
                                ' The window becomes the owner, which CenterOwner positions
                                ' against. The owner is the active window of the current
                                ' application, or none if no window is active; a failure here only
                                ' loses the owner and does not stop the dialog.
                                .Owner = Application.Current.Windows.OfType(Of Window).FirstOrDefault(Function(w) w.IsActive)
                            Catch ex As Exception
                                'Fehler absichtlich ignorieren
                            End Try
                        End If
                        .ShowInTaskbar = False
                        .WindowStartupLocation = System.Windows.WindowStartupLocation.CenterOwner
                    End With

                    frm.ShowDialog()
                    ' The result is read from the view model after ShowDlg returns. MsgBoxResult
                    ' was set by a button click, by Closing, or by Enter; SelectedOption is
                    ' expected to follow the list selection through binding.
                    intResult = If(IsNothing(plisOptions) = False, VM.SelectedOption, VM.MsgBoxResult)

                End If

            Catch ex As Exception
                ' On failure, the dialog's own text is shown in a plain MessageBox, and intResult
                ' keeps its preset value.
                MessageBox.Show(GetErrMsg(ex, pstrMessageBoxText, pstrDetails), "Fehler", System.Windows.MessageBoxButton.OK, MessageBoxImage.Error)
            End Try

            ShowDlg = intResult
        End Function

        ''' <summary>
        ''' Shows an exception with a short main text and the full error text as details. It returns
        ''' the button pressed, or None if displaying failed.
        ''' </summary>
        Public Shared Function ShowErr(ByVal pEx As System.Exception, Optional ByVal pstrExtraInfo As String = "", Optional ByVal penuButton As Windows.MessageBoxButton = Windows.MessageBoxButton.OK) As MessageBoxResult

            Dim result As MessageBoxResult
            Dim intPos As Integer
            Dim strCaption As String
            Dim strDetailsCaption As String
            Dim strMessage As String
            Dim strMessageExt As String
            Dim strDetails As String

            result = MessageBoxResult.None

            Try

                strCaption = "Fehlermeldung"
                strDetailsCaption = "Details"

                strMessage = Common.VB.Classes.ErrorHelper.GetErrMsg(pEx, False)
                strMessageExt = pstrExtraInfo
                If String.IsNullOrEmpty(strMessageExt) = False Then strMessageExt = strMessageExt & vbCrLf & vbCrLf
                ' Only the part of the error text before the first blank line goes into the main
                ' text. For example, extra info "Import" and error text "A", blank line, "B" give
                ' the main text "Import", blank line, "A".
                intPos = strMessage.IndexOf(vbCrLf & vbCrLf)
                strMessageExt = strMessageExt & If(intPos >= 0, strMessage.Substring(0, intPos), strMessage)

                ' The details repeat the extra info followed by the complete, untruncated error
                ' text.
                strDetails = pstrExtraInfo
                If String.IsNullOrEmpty(strDetails) = False Then strDetails = strDetails & vbCrLf & vbCrLf
                strDetails = strDetails & Common.VB.Classes.ErrorHelper.GetErrMsg(pEx, False)

                result = ShowMsg(strMessageExt, strCaption, strDetails, strDetailsCaption, penuButton, MessageBoxImage.Error, MessageBoxResult.None)

            Catch ex As Exception
                ' The fallback box shows the original exception pEx, not the one raised while
                ' displaying it.
                MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(pEx, True), "Fehlermeldung", System.Windows.MessageBoxButton.OK, MessageBoxImage.Error)
            End Try

            Return result

        End Function

        ''' <summary>
        ''' Plain message without details and options. Nothing is passed as the option list, so
        ''' ShowDlg returns a MessageBoxResult value, which is cast back here.
        ''' </summary>
        Public Shared Function ShowMsg(ByVal pstrMessageBoxText As String, ByVal pstrCaption As String, Optional ByVal penuButton As System.Windows.MessageBoxButton = Windows.MessageBoxButton.OK, Optional ByVal penuIcon As System.Windows.MessageBoxImage = Windows.MessageBoxImage.None, Optional ByVal penuDefaultResult As System.Windows.MessageBoxResult = Windows.MessageBoxResult.None) As MessageBoxResult

            Dim intResult As Integer
            Dim result As MessageBoxResult

            result = MessageBoxResult.None

            Try

                intResult = CdMsgBox.ShowDlg(pstrMessageBoxText, pstrCaption, "", "", penuButton, penuIcon, penuDefaultResult, Nothing, -1)
                result = CType(intResult, MessageBoxResult)

            Catch ex As Exception
                MessageBox.Show(GetErrMsg(ex, pstrMessageBoxText, ""), "Fehler", System.Windows.MessageBoxButton.OK, MessageBoxImage.Error)
            End Try

            Return result

        End Function

        ''' <summary>
        ''' Same as the shorter overload, but it passes details and their caption through to the
        ''' view model.
        ''' </summary>
        Public Shared Function ShowMsg(ByVal pstrMessageBoxText As String, ByVal pstrCaption As String, ByVal pstrDetails As String, ByVal pstrDetailsCaption As String, Optional ByVal penuButton As System.Windows.MessageBoxButton = Windows.MessageBoxButton.OK, Optional ByVal penuIcon As System.Windows.MessageBoxImage = Windows.MessageBoxImage.None, Optional ByVal penuDefaultResult As System.Windows.MessageBoxResult = Windows.MessageBoxResult.None) As MessageBoxResult

            Dim intResult As Integer
            Dim result As MessageBoxResult

            result = MessageBoxResult.None

            Try

                intResult = CdMsgBox.ShowDlg(pstrMessageBoxText, pstrCaption, pstrDetails, pstrDetailsCaption, penuButton, penuIcon, penuDefaultResult, Nothing, -1)
                result = CType(intResult, MessageBoxResult)

            Catch ex As Exception
                MessageBox.Show(GetErrMsg(ex, pstrMessageBoxText, pstrDetails), "Fehler", System.Windows.MessageBoxButton.OK, MessageBoxImage.Error)
            End Try

            Return result

        End Function

        ''' <summary>
        ''' Lets the user pick one entry from plpisOptions and returns its index as reported by the
        ''' view model's SelectedOption, or -1 when showing failed.
        ''' </summary>
        Public Shared Function ShowOpt(ByVal pstrMessageBoxText As String, ByVal pstrCaption As String, ByVal plisOptions As IEnumerable(Of String), ByVal pintDefaultOption As Integer, Optional ByVal penuIcon As System.Windows.MessageBoxImage = Windows.MessageBoxImage.None) As Integer

            Dim intResult As Integer
            Dim result As Integer

            result = -1

            Try

                ' The dialog is forced to a single OK button with default result OK. Enter then
                ' confirms the selection, and an abortable close also counts as OK.
                intResult = CdMsgBox.ShowDlg(pstrMessageBoxText, pstrCaption, "", "", MessageBoxButton.OK, penuIcon, MessageBoxResult.OK, plisOptions, pintDefaultOption)
                result = intResult

            Catch ex As Exception
                MessageBox.Show(GetErrMsg(ex, pstrMessageBoxText, ""), "Fehler", System.Windows.MessageBoxButton.OK, MessageBoxImage.Error)
            End Try

            Return result

        End Function

        ''' <summary>
        ''' Every handler reads the dialog state through this function. It relies on DataContext
        ''' being the CdMsgBoxViewModel that ShowDlg assigns before ShowDialog.
        ''' </summary>
        Private Function VM() As CdMsgBoxViewModel
            Return Me.DataContext
        End Function

    End Class

End Namespace
