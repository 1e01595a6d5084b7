' Shows a modal message box whose text, caption, optional details, buttons, icon and optional list
' of choices come from a CdMsgBoxViewModel set as the window's DataContext. The shared ShowMsg,
' ShowErr and ShowOpt calls all lead into ShowDlg, which fills the view model, opens the window
' and reads the outcome back from it. The view model's MsgBoxResult is shared state for the
' window's whole life. It carries the caller's default result into Loaded, where it picks the
' focused button and is then reset to None. A button click or the Enter key sets it again, and
' Closing treats a result that is still None as a close without a chosen button. Every handler
' catches its own exceptions and reports them in a plain system message box.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Common.Classes

''' <summary>
''' Window code-behind whose handlers read all state through VM, so a CdMsgBoxViewModel must be the
''' DataContext before the window loads, as ShowDlg arranges.
''' </summary>
Public Class CdMsgBox

   '-----------------------------------------------------------------------------
   Public Sub New()
      InitializeComponent()
   End Sub

   '-----------------------------------------------------------------------------
   Private Sub Evt_Button_Click(sender As Object, e As RoutedEventArgs) Handles cmdYes.Click _
                                                                              , cmdNo.Click _
                                                                              , cmdOK.Click _
                                                                              , cmdCancel.Click
      Dim bnt As Button

      Try
         bnt = DirectCast(sender, Button)
         ' The pressed button is identified by comparing its Name with each named button; any
         ' other sender yields None, which Closing then handles like a close without a choice.
         Select Case bnt.Name
            Case cmdCancel.Name
               VM.MsgBoxResult = MessageBoxResult.Cancel
            Case cmdNo.Name
               VM.MsgBoxResult = MessageBoxResult.No
            Case cmdOK.Name
               VM.MsgBoxResult = MessageBoxResult.OK
            Case cmdYes.Name
               VM.MsgBoxResult = MessageBoxResult.Yes
            Case Else
               VM.MsgBoxResult = MessageBoxResult.None
         End Select
         ' Close runs Evt_CdMsgBox_Closing; because the result is no longer None, the close is let
         ' through there.
         Close()
      Catch ex As Exception
         MessageBox.Show("Fehler: " & ex.Message & " in Modul:CdMsgBox.Evt_Button_Click()", "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
      End Try
   End Sub

   '-----------------------------------------------------------------------------
   Private Sub Evt_CdMsgBox_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
      Try
         ' None here means no button and no Enter key set a result after Loaded reset it, for
         ' example the title-bar close button or Escape.
         If VM.MsgBoxResult = MessageBoxResult.None Then
            ' Without abort (YesNo buttons or a non-empty choice list) the window stays open until
            ' a button is pressed.
            If Not VM.CanUserAbort Then
               ' Return nur akzeptieren, falls dieses erlaubt ist und vom Anwender gedrückt wurde.
               e.Cancel = True
               Return
            End If
            ' An allowed abort is turned into a result so the caller still gets a value: OK-only
            ' boxes report OK, boxes with a Cancel button report Cancel; for example, an OKCancel
            ' box closed with Escape returns Cancel.
            Select Case VM.MsgBoxButton
               Case MessageBoxButton.OK
                  VM.MsgBoxResult = MessageBoxResult.OK
               Case MessageBoxButton.OKCancel, MessageBoxButton.YesNoCancel
                  VM.MsgBoxResult = MessageBoxResult.Cancel
               Case Else
                  ' Closing cancel, da MsgBoxResult = MessageBoxResult.None:
                  e.Cancel = True
            End Select
         End If

      Catch ex As Exception
         MessageBox.Show("Fehler: " & ex.Message & " in Modul:CdMsgBox.Evt_CdMsgBox_Closing()", "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
      End Try
   End Sub

   '-----------------------------------------------------------------------------
   Private Sub Evt_CdMsgBox_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
      Try
         ' Close-Button deaktivieren:
         If Not VM.CanUserAbort Then
            ' Disables the title-bar close button in exactly the cases in which Closing refuses to
            ' close without a result.
            WindowHelper.DisableCloseButton(Me)
         End If

         ' Focus setzen:
         If VM.HasOptions Then
            ' With a choice list the list gets keyboard focus instead of any button.
            Input.Keyboard.Focus(lstOptions)

         Else
            ' MsgBoxResult still holds the caller's default here, and its button is focused only
            ' if the button set shows it; for example, YesNoCancel with default No focuses cmdNo,
            ' while OK with default Yes focuses nothing at this step.
            Select Case VM.MsgBoxResult
               Case MessageBoxResult.Cancel
                  If VM.IsCancelButtonVisible Then
                     Input.Keyboard.Focus(cmdCancel)
                  End If
               Case MessageBoxResult.No
                  If VM.IsNoButtonVisible Then
                     Input.Keyboard.Focus(cmdNo)
                  End If
               Case MessageBoxResult.OK
                  If VM.IsOKButtonVisible Then
                     Input.Keyboard.Focus(cmdOK)
                  End If
               Case MessageBoxResult.Yes
                  If VM.IsYesButtonVisible Then
                     Input.Keyboard.Focus(cmdYes)
                  End If
            End Select
         End If

         ' Fallback when the default named no visible button, such as default None: OK and
         ' OKCancel boxes focus OK, YesNo and YesNoCancel boxes focus Yes.
         If IsNothing(Input.Keyboard.FocusedElement) Then
            Select Case VM.MsgBoxButton
               Case MessageBoxButton.OK, MessageBoxButton.OKCancel
                  Input.Keyboard.Focus(cmdOK)
               Case MessageBoxButton.YesNo, MessageBoxButton.YesNoCancel
                  Input.Keyboard.Focus(cmdYes)
            End Select
         End If

         ' Result zurücksetzen:
         VM.MsgBoxResult = MessageBoxResult.None
      Catch ex As Exception
         MessageBox.Show("Fehler: " & ex.Message & " in Modul:CdMsgBox.Evt_CdMsgBox_Loaded()", "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
      End Try
   End Sub

   '-----------------------------------------------------------------------------
   Private Sub Evt_CdMsgBox_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
      Try
         Select Case e.Key
            Case Key.Escape
               ' Marking Escape handled before Close keeps it from reaching the focused control;
               ' Closing then decides whether the window may close and which result it reports.
               e.Handled = True
               Close()
            Case Key.Enter
               ' Enter closes only an OK-only box whose OK button is enabled, meaning there are no
               ' options or one is selected; for every other button set the key passes on to the
               ' focused control.
               If VM.MsgBoxButton = MessageBoxButton.OK And VM.IsOKButtonEnabled Then
                  VM.MsgBoxResult = MessageBoxResult.OK
                  e.Handled = True
                  Close()
               End If
         End Select

      Catch ex As Exception
         MessageBox.Show("Fehler: " & ex.Message & " in Modul:CdMsgBox.Evt_CdMsgBox_PreviewKeyDown()", "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
      End Try
   End Sub

   '-----------------------------------------------------------------------------
   Private Shared Function ShowDlg( _
      pstrMessageBoxText As String, _
      pstrCaption As String, _
      pstrDetails As String, _
      pstrDetailsCaption As String, _
      penuButton As MessageBoxButton, _
      penuIcon As MessageBoxImage, _
      penuDefaultResult As MessageBoxResult, _
      plisOptions As IEnumerable(Of String), _
      pintDefaultOption As Integer) As Integer

      ' This is the value returned if anything below fails: 0, which casts to
      ' MessageBoxResult.None, for plain boxes, and -1, meaning no choice, when a choice list was
      ' passed.
      Dim intResult As Integer = If(IsNothing(plisOptions), 0, -1)
      Dim dlgWnd As CdMsgBox
      Dim objVM As CdMsgBoxViewModel
      Dim strAool As String
      Dim strOption As String

      Try
         objVM = New CdMsgBoxViewModel
         With objVM
            ' Caption rules by example with an entry assembly named App: an empty caption gives
            ' "App", "Save" gives "App - Save", and "Other - Save" is kept unchanged because it
            ' already contains " - ".
            strAool = Assembly.GetEntryAssembly.GetName.Name
            If String.IsNullOrEmpty(pstrCaption) Then
               .Caption = strAool
            ElseIf pstrCaption.IndexOf(" - ") < 0 Then
               .Caption = strAool & " - " & pstrCaption
            Else
               .Caption = pstrCaption
            End If
            .Text = pstrMessageBoxText
            .Details = pstrDetails
            .DetailsCaption = pstrDetailsCaption
            .MsgBoxButton = penuButton
            .MsgBoxImage = penuIcon
            ' Stored only so Loaded can focus the matching button; Loaded resets it to None before
            ' the user can act.
            .MsgBoxResult = penuDefaultResult
            If Not IsNothing(plisOptions) Then
               ' The options are copied into a new list, so the caller's sequence is enumerated
               ' once here; an empty sequence leaves HasOptions False and the box behaves like a
               ' plain OK box.
               .Options = New List(Of String)
               For Each strOption In plisOptions
                  .Options.Add(strOption)
               Next
            End If
            ' Plain boxes pass -1; with options this is the preselected index.
            .SelectedOption = pintDefaultOption
         End With

         dlgWnd = New CdMsgBox
         With dlgWnd
            ' Every property is filled before the view model becomes the DataContext, so bindings
            ' read the final values, including the option list, which raises no notification when
            ' items are added to it.
            .DataContext = objVM
            If Not IsNothing(Application.Current) Then
               ' The owner is whichever application window is active; with none active the owner
               ' stays Nothing.
               .Owner = Application.Current.Windows.OfType(Of Window)().FirstOrDefault(Function(w) w.IsActive)
            End If
            .ShowInTaskbar = False
            .WindowStartupLocation = WindowStartupLocation.CenterOwner
         End With
         dlgWnd.ShowDialog()
         ' ShowDialog blocks until Closing lets the window close; plain boxes return their
         ' MessageBoxResult as an integer, choice boxes return SelectedOption as the view model
         ' holds it afterwards.
         intResult = If(IsNothing(plisOptions), CInt(objVM.MsgBoxResult), objVM.SelectedOption)

      Catch ex As Exception
         MessageBox.Show("Fehler: " & ex.Message & " in Modul:CdMsgBox.ShowDlg()", "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
      End Try

      Return intResult
   End Function

   '-----------------------------------------------------------------------------
   ''' <summary>
   ''' Shows an error: the message up to its first blank line as text, the whole message as details,
   ''' each after the extra info.
   ''' </summary>
   Public Shared Function ShowErr(pEx As System.Exception, Optional pstrExtraInfo As String = "", Optional penuButton As MessageBoxButton = MessageBoxButton.OK) As MessageBoxResult
      Dim enuRes As MessageBoxResult = MessageBoxResult.None

      Try
         Dim strErrMsg As String = Common.VB.Classes.ErrorHelper.GetErrMsg(pEx, False)
         Dim strExtra As String = If(String.IsNullOrEmpty(pstrExtraInfo), "", pstrExtraInfo & vbCrLf & vbCrLf)
         Dim intPos As Integer = strErrMsg.IndexOf(vbCrLf & vbCrLf)
         ' Example: extra info "Save failed" with message "A", blank line, "B" shows "Save
         ' failed", blank line, "A" as text and that plus a blank line and "B" as details; default
         ' None lets Loaded's fallback focus OK for an OK box.
         enuRes = ShowMsg(strExtra & If(intPos >= 0, strErrMsg.Substring(0, intPos), strErrMsg), "Fehlermeldung", strExtra & strErrMsg, "Details",
                          penuButton, MessageBoxImage.Error, MessageBoxResult.None)
      Catch ex As Exception
         ' If the dialog cannot be shown, the error falls back to a system message box using
         ' GetErrMsg with True, and None is returned.
         MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(pEx, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
      End Try

      Return enuRes
   End Function

   '-----------------------------------------------------------------------------
   Public Shared Function ShowMsg( _
      pstrMessageBoxText As String, _
      pstrCaption As String, _
      Optional penuButton As MessageBoxButton = MessageBoxButton.OK, _
      Optional penuIcon As MessageBoxImage = MessageBoxImage.None, _
      Optional penuDefaultResult As MessageBoxResult = MessageBoxResult.None) As MessageBoxResult

      Dim msgbResult As MessageBoxResult = MessageBoxResult.None

      Try
         ' Empty details keep HasDetails False; with no options ShowDlg returns the
         ' MessageBoxResult as an integer, cast back here, and on failure the result stays None.
         msgbResult = CType(ShowDlg(pstrMessageBoxText:=pstrMessageBoxText, pstrCaption:=pstrCaption, pstrDetails:="", pstrDetailsCaption:="", _
                                    penuButton:=penuButton, penuIcon:=penuIcon, penuDefaultResult:=penuDefaultResult, plisOptions:=Nothing, pintDefaultOption:=-1), MessageBoxResult)
      Catch ex As Exception
         MessageBox.Show("Fehler: " & ex.Message & " in Modul:CdMsgBox.ShowMsg__1()", "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
      End Try

      Return msgbResult
   End Function

   '-----------------------------------------------------------------------------
   Public Shared Function ShowMsg( _
      pstrMessageBoxText As String, _
      pstrCaption As String, _
      pstrDetails As String, _
      pstrDetailsCaption As String, _
      Optional penuButton As MessageBoxButton = MessageBoxButton.OK, _
      Optional penuIcon As MessageBoxImage = MessageBoxImage.None, _
      Optional penuDefaultResult As MessageBoxResult = MessageBoxResult.None) As MessageBoxResult

      Dim msgbResult As MessageBoxResult = MessageBoxResult.None

      Try
         ' Same path as the short overload, but the details text and its caption reach the view
         ' model and set HasDetails and HasDetailsCaption.
         msgbResult = CType(ShowDlg(pstrMessageBoxText:=pstrMessageBoxText, pstrCaption:=pstrCaption, pstrDetails:=pstrDetails, pstrDetailsCaption:=pstrDetailsCaption, _
                                    penuButton:=penuButton, penuIcon:=penuIcon, penuDefaultResult:=penuDefaultResult, plisOptions:=Nothing, pintDefaultOption:=-1), MessageBoxResult)
      Catch ex As Exception
         MessageBox.Show("Fehler: " & ex.Message & " in Modul:CdMsgBox.ShowMsg__2()", "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
      End Try

      Return msgbResult
   End Function

   '-----------------------------------------------------------------------------
   Public Shared Function ShowOpt( _
      pstrMessageBoxText As String, _
      pstrCaption As String, _
      plisOptions As IEnumerable(Of String), _
      pintDefaultOption As Integer, _
      Optional penuIcon As MessageBoxImage = MessageBoxImage.None) As Integer

      Dim intResult As Integer = -1

      Try
         ' Fixed OK button with default OK; with a non-empty list CanUserAbort is False, so the
         ' window only closes through OK, and the value returned is the selected index, or -1 if
         ' showing failed.
         intResult = CInt(ShowDlg(pstrMessageBoxText:=pstrMessageBoxText, pstrCaption:=pstrCaption, pstrDetails:="", pstrDetailsCaption:="", _
                                  penuButton:=MessageBoxButton.OK, penuIcon:=penuIcon, penuDefaultResult:=MessageBoxResult.OK, _
                                  plisOptions:=plisOptions, pintDefaultOption:=pintDefaultOption))
      Catch ex As Exception
         MessageBox.Show("Fehler: " & ex.Message & " in Modul:CdMsgBox.ShowOpt()", "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
      End Try

      Return intResult
   End Function

   '-----------------------------------------------------------------------------
   ''' <summary>
   ''' Liefert die ViewModel der Dialogbox zurück.
   ''' </summary>
   Private Function VM() As CdMsgBoxViewModel
      ' Every handler goes through this cast; with DataContext Nothing it returns Nothing, and the
      ' handler's next member access fails into its catch block.
      Return DirectCast(DataContext, CdMsgBoxViewModel)
   End Function

End Class
