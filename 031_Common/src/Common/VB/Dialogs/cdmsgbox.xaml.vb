' Shows a WPF message box whose content and result live in a CdMsgBoxViewModel. The box can offer
' the standard buttons or a list of string options. ShowMsg, ShowErr and ShowOpt all pass their
' arguments into ShowDlg. ShowDlg fills the view model, picks an owner and blocks in ShowDialog.
' During the call, MsgBoxResult first carries the default result into Loaded, which uses it to
' choose the focused button. Loaded then resets it to None, so only a button click, Enter or the
' Closing handler sets the final answer. Failures are shown in a plain system message box and are
' not rethrown.
Imports System.Windows
Imports System.Windows.Input
Imports Common.VB.Classes

Namespace Common.VB.Dialogs
Public Class CdMsgBox

	''' <summary>
	''' All four buttons share this handler and are told apart by control name. The result must be
	''' set before Close, because Closing reads a None result as the window being closed without a
	''' button.
	''' </summary>
	Private Sub Evt_Button_Click(sender As Object, e As RoutedEventArgs) Handles cmdYes.Click, cmdNo.Click, cmdOK.Click, cmdCancel.Click
		Try
			Dim strName As String = DirectCast(sender, Controls.Button).Name

			If strName = cmdCancel.Name Then
				VM().MsgBoxResult = MessageBoxResult.Cancel

			ElseIf strName = cmdNo.Name Then
				VM().MsgBoxResult = MessageBoxResult.No

			ElseIf strName = cmdOK.Name Then
				VM().MsgBoxResult = MessageBoxResult.OK

			ElseIf strName = cmdYes.Name Then
				VM().MsgBoxResult = MessageBoxResult.Yes
			Else
				VM().MsgBoxResult = MessageBoxResult.None
			End If
			Close()

		Catch ex As Exception
			System.Windows.MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub

	''' <summary>
	''' A result of None here means the window was closed by the title bar, Alt+F4 or Escape. If
	''' aborting is not allowed, the close is cancelled. Otherwise a result is derived: OK for an
	''' OK-only box, and Cancel for OKCancel and YesNoCancel. A YesNo box has no neutral answer, so
	''' the close is refused.
	''' </summary>
	Private Sub Evt_CdMsgBox_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
		Try
			If VM().MsgBoxResult = MessageBoxResult.None Then
				If Not VM().CanUserAbort Then
					e.Cancel = True
				Else
					Select Case VM().MsgBoxButton
						Case MessageBoxButton.OK
							VM().MsgBoxResult = MessageBoxResult.OK
						Case MessageBoxButton.OKCancel
							VM().MsgBoxResult = MessageBoxResult.Cancel
						Case MessageBoxButton.YesNoCancel
							VM().MsgBoxResult = MessageBoxResult.Cancel
						Case Else
							e.Cancel = True
					End Select
				End If
			End If
		Catch ex As Exception
			System.Windows.MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub

	Private Sub Evt_CdMsgBox_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
		Try
			If Not VM().CanUserAbort Then
				WindowHelper.DisableCloseButton(Me)
			End If

			' With options, the list gets focus. Without options, the default result passed in
			' through MsgBoxResult selects its button, but only if that button is visible.
			If VM().HasOptions Then
				Keyboard.Focus(lstOptions)
			Else
				Select Case VM().MsgBoxResult
					Case MessageBoxResult.Cancel
						If VM().IsCancelButtonVisible Then
							Keyboard.Focus(cmdCancel)
						End If
					Case MessageBoxResult.No
						If VM().IsNoButtonVisible Then
							Keyboard.Focus(cmdNo)
						End If
					Case MessageBoxResult.OK
						If VM().IsOKButtonVisible Then
							Keyboard.Focus(cmdOK)
						End If
					Case MessageBoxResult.Yes
						If VM().IsYesButtonVisible Then
							Keyboard.Focus(cmdYes)
						End If
				End Select
			End If

			' This is the fallback when the default is None or its button is hidden. It focuses
			' the first button of the set: OK or Yes.
			If IsNothing(Keyboard.FocusedElement) Then
				Select Case VM().MsgBoxButton
					Case MessageBoxButton.OK, MessageBoxButton.OKCancel
						Keyboard.Focus(cmdOK)
					Case MessageBoxButton.YesNo, MessageBoxButton.YesNoCancel
						Keyboard.Focus(cmdYes)
				End Select
			End If
			' Clears the default so Closing cannot mistake it for a user choice. For example, with
			' default Yes in a YesNo box, closing via the title bar is still refused.
			VM().MsgBoxResult = MessageBoxResult.None

			WindowHelper.BringToFront(Me)

		Catch ex As Exception
			' Uses the local GetErrMsg so the message the dialog was meant to show is appended to
			' the error.
			System.Windows.MessageBox.Show(GetErrMsg(ex, VM().Text, VM().Details), "Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub

	Private Sub Evt_CdMsgBox_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
		Try
			Select Case e.Key
				Case Key.Enter
					' Enter only confirms an OK-only box whose OK button is enabled. In every
					' other case the key is left unhandled for the focused control.
					If VM().MsgBoxButton = MessageBoxButton.OK And VM().IsOKButtonEnabled Then
						VM().MsgBoxResult = MessageBoxResult.OK
						e.Handled = True
						Close()
					End If
				Case Key.Escape
					' Escape always tries to close, and Closing then decides the result or cancels
					' the close.
					e.Handled = True
					Close()
			End Select

		Catch ex As Exception
			System.Windows.MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub

	''' <summary>
	''' Takes the details if present, otherwise the text, normalizes line breaks to CR and keeps at
	''' most 15 lines. A 20-line details text becomes its first 15 lines plus "[...]". The trimmed
	''' text is appended below a separator to the error description.
	''' </summary>
	Private Shared Function GetErrMsg(pEx As Exception, pstrMsg As String, pstrDetails As String) As String
		Dim strMsg As String = If(String.IsNullOrEmpty(pstrDetails), If(pstrMsg, ""), pstrDetails)

		' nur 15 Zeilen anzeigen
		strMsg = strMsg.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
		Dim licZeilen = strMsg.Split(vbCr).ToList
		If licZeilen.Count > 15 Then
			licZeilen = licZeilen.Take(15).ToList
			licZeilen.Add("[...]")
		End If
		strMsg = String.Join(vbCrLf, licZeilen)

		' Fehlermeldung vorbereiten
		Dim strErrMsg As String = ErrorHelper.GetErrMsg(pEx, True)
		If Not String.IsNullOrEmpty(strMsg) Then
			strErrMsg += vbCrLf & "---------------------------------------------------" & vbCrLf & "Ursprüngliche Meldung:" & vbCrLf & strMsg
		End If

		Return strErrMsg
	End Function
	Private Shared Function ShowDlg(pstrMessageBoxText As String, pstrCaption As String, pstrDetails As String, pstrDetailsCaption As String, penuButton As MessageBoxButton, penuIcon As MessageBoxImage, penuDefaultResult As MessageBoxResult, plisOptions As IEnumerable(Of String), pintDefaultOption As Integer) As Integer
		' This fallback is returned on failure: 0 (MessageBoxResult.None) for button boxes, -1 for
		' option boxes.
		Dim intResult As Integer = If(IsNothing(plisOptions), 0, -1)

		Try
			' WPF windows require an STA thread. When called from another thread, the method
			' reruns itself on a new STA thread and blocks in Join until that thread returns its
			' value.
			If Threading.Thread.CurrentThread.GetApartmentState <> Threading.ApartmentState.STA Then
				' Dialog in eigener STA-Umgebung aufbauen
				Dim intRes As Integer = 0
				Dim objThread As New System.Threading.Thread(
					Sub()
						intRes = CdMsgBox.ShowDlg(pstrMessageBoxText, pstrCaption, pstrDetails, pstrDetailsCaption, penuButton, penuIcon, penuDefaultResult, plisOptions, pintDefaultOption)
					End Sub)
				objThread.SetApartmentState(Threading.ApartmentState.STA)
				objThread.Start()
				objThread.Join()

				Return intRes
			End If

			Dim objVM As New CdMsgBoxViewModel
			With objVM
				' The assembly name prefixes the caption. The entry assembly is preferred, with
				' the executing one as fallback. For example, caption "Speichern" in assembly
				' "App" becomes "App - Speichern"; a caption already containing " - " is kept
				' unchanged, and an empty caption becomes just the name.
				Dim objAss As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly
				If IsNothing(objAss) Then
					objAss = Reflection.Assembly.GetExecutingAssembly()
				End If
				Dim strAssName As String = If(IsNothing(objAss), "", objAss.GetName().Name)
				If String.IsNullOrEmpty(pstrCaption) Then
					.Caption = strAssName
				ElseIf pstrCaption.IndexOf(" - ") < 0 And Not String.IsNullOrEmpty(strAssName) Then
					.Caption = strAssName & " - " & pstrCaption
				Else
					.Caption = pstrCaption
				End If
				.Text = pstrMessageBoxText
				.Details = pstrDetails
				.DetailsCaption = pstrDetailsCaption
				.MsgBoxButton = penuButton
				.MsgBoxImage = penuIcon
				.MsgBoxResult = penuDefaultResult

				' Options are copied into a new list. SelectedOption is set either way, so ShowDlg
				' passes -1 for plain message boxes.
				If Not IsNothing(plisOptions) Then
					.Options = New List(Of String)()
					For Each strO As String In plisOptions
						.Options.Add(strO)
					Next
				End If
				.SelectedOption = pintDefaultOption
			End With

			Dim objDlg As New CdMsgBox()
			With objDlg
				.DataContext = objVM

				' besten Owner suchen
				If Not IsNothing(Application.Current) Then
					Try
						' The first active application window becomes the owner. Any failure here
						' is swallowed so the dialog still opens without an owner.
						.Owner = Application.Current.Windows.OfType(Of Window).FirstOrDefault(Function(w) w.IsActive)
					Catch ex As Exception
					End Try
				End If

				.ShowInTaskbar = False
				.WindowStartupLocation = WindowStartupLocation.CenterOwner
			End With

			' Blocks until the window closes. By then MsgBoxResult or SelectedOption holds the
			' user's answer.
			objDlg.ShowDialog()

			' Button boxes return the MessageBoxResult as an integer. Option boxes return the
			' selected index.
			intResult = If(IsNothing(plisOptions), CInt(objVM.MsgBoxResult), objVM.SelectedOption)
		Catch ex As Exception
			System.Windows.MessageBox.Show(GetErrMsg(ex, pstrMessageBoxText, pstrDetails), "Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try

		Return intResult
	End Function

	''' <summary>
	''' The short text is the extra info followed by the error text up to its first blank line. The
	''' details hold the extra info and the full error text, under the fixed captions
	''' "Fehlermeldung" and "Details".
	''' </summary>
	Public Shared Function ShowErr(pEx As System.Exception, Optional pstrExtraInfo As String = "", Optional penuButton As MessageBoxButton = MessageBoxButton.OK) As MessageBoxResult
		Dim objRes As MessageBoxResult = MessageBoxResult.None

		Try
			Dim strTitel As String = "Fehlermeldung"
			Dim strDetailsTitel As String = "Details"
			Dim strTemp As String = ErrorHelper.GetErrMsg(pEx, False)
			Dim strInf As String = pstrExtraInfo
			If Not String.IsNullOrEmpty(strInf) Then strInf &= vbCrLf & vbCrLf
			Dim intPos As Integer = strTemp.IndexOf(vbCrLf & vbCrLf)
			strInf &= If(intPos >= 0, strTemp.Substring(0, intPos), strTemp)

			Dim strD As String = pstrExtraInfo
			If Not String.IsNullOrEmpty(strD) Then strD &= vbCrLf & vbCrLf
			strD &= ErrorHelper.GetErrMsg(pEx, False)

			objRes = ShowMsg(strInf, strTitel, strD, strDetailsTitel, penuButton, MessageBoxImage.Error)

		Catch ex As Exception
			' The fallback shows the original exception, not the one raised while building the
			' dialog.
			System.Windows.MessageBox.Show(ErrorHelper.GetErrMsg(pEx, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try

		Return objRes
	End Function
	Public Shared Function ShowMsg(pstrMessageBoxText As String, pstrCaption As String, Optional penuButton As MessageBoxButton = MessageBoxButton.OK, Optional penuIcon As MessageBoxImage = MessageBoxImage.None, Optional penuDefaultResult As MessageBoxResult = MessageBoxResult.None) As MessageBoxResult
		Dim objRes As MessageBoxResult = MessageBoxResult.None

		Try
			' The result integer from ShowDlg is converted back to a MessageBoxResult. Passing
			' Nothing for options makes it a button box.
			objRes = ShowDlg(pstrMessageBoxText, pstrCaption, "", "", penuButton, penuIcon, penuDefaultResult, Nothing, -1)

		Catch ex As Exception
			System.Windows.MessageBox.Show(GetErrMsg(ex, pstrMessageBoxText, ""), "Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try

		Return objRes
	End Function
	Public Shared Function ShowMsg(pstrMessageBoxText As String, pstrCaption As String, pstrDetails As String, pstrDetailsCaption As String, Optional penuButton As MessageBoxButton = MessageBoxButton.OK, Optional penuIcon As MessageBoxImage = MessageBoxImage.None, Optional penuDefaultResult As MessageBoxResult = MessageBoxResult.None) As MessageBoxResult
		Dim objRes As MessageBoxResult = MessageBoxResult.None

		Try
			objRes = ShowDlg(pstrMessageBoxText, pstrCaption, pstrDetails, pstrDetailsCaption, penuButton, penuIcon, penuDefaultResult, Nothing, -1)

		Catch ex As Exception
			System.Windows.MessageBox.Show(GetErrMsg(ex, pstrMessageBoxText, pstrDetails), "Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try

		Return objRes
	End Function
	''' <summary>
	''' OK is the only button and the default result, and the options list takes focus on load. The
	''' return value is the chosen index, or -1 if building the dialog fails.
	''' </summary>
	Public Shared Function ShowOpt(pstrMessageBoxText As String, pstrCaption As String, plisOptions As IEnumerable(Of String), pintDefaultOption As Integer, Optional penuIcon As MessageBoxImage = MessageBoxImage.None) As Integer
		Dim intResult As Integer = -1

		Try
			intResult = ShowDlg(pstrMessageBoxText, pstrCaption, "", "", MessageBoxButton.OK, penuIcon, MessageBoxResult.OK, plisOptions, pintDefaultOption)

		Catch ex As Exception
			System.Windows.MessageBox.Show(GetErrMsg(ex, pstrMessageBoxText, ""), "Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try

		Return intResult
	End Function

	Private Function VM() As CdMsgBoxViewModel
		' Every handler reads and writes the shared state through this cast. It relies on ShowDlg
		' having set the view model as DataContext before the window loads.
		Return DirectCast(Me.DataContext, CdMsgBoxViewModel)
	End Function

End Class
End Namespace
