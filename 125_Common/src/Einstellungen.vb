''' <summary>
''' Shows a settings dialog for telephony options held in an AnrufInfoClass instance and saves them
''' to the current user's registry. InitialisiereEinstellungen must be called first: it adopts the
''' caller's instance, fills the controls from it and shows the form modally. While the form is
''' open, the LostFocus and Click handlers copy edits into that instance at once. The apply button
''' then writes those values to the registry and closes the form.
''' </summary>
Public Class Einstellungen


  Private MyAnrufInfo As New AnrufInfoClass


  Public Sub InitialisiereEinstellungen(ByRef pclsAnrufInfo As AnrufInfoClass)

    MyAnrufInfo = pclsAnrufInfo
    ' With no lines, the list stays empty and nothing is selected, so the apply button skips the
    ' line settings.
    If MyAnrufInfo.LineCount > 0 Then
      For Deviceidx As Integer = 0 To MyAnrufInfo.LineCount - 1
        ' AllLines grows by one slot on each pass so that index Deviceidx exists before SetValue
        ' writes to it.
        ReDim Preserve pclsAnrufInfo.AllLines(Deviceidx)
        MyAnrufInfo.AllLines.SetValue(MyAnrufInfo(Deviceidx), Deviceidx)
        lstLines.Items.Add(MyAnrufInfo.AllLines(Deviceidx).ToString())
      Next
      ' The stored default line number is used directly as the list index.
      lstLines.SelectedIndex = MyAnrufInfo.PhoneLineNumber
    End If

    msktxtTimer.Text = MyAnrufInfo.TimerClose.ToString
    msktxtAmt.Text = MyAnrufInfo.AmtsKennziffer.ToString

    ' The checkbox is inverted: checked means automatic closing is off, which matches
    ' chkAutoClose_Click.
    chkAutoClose.Checked = Not MyAnrufInfo.AutoClose
    Me.ShowDialog()
  End Sub


  Private Sub btnUebernehmen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUebernehmen.Click

    Dim strNumber As String
    If lstLines.SelectedIndex >= 0 Then
      strNumber = MyAnrufInfo(lstLines.SelectedIndex)

      ' The index is kept so that it is saved as DefaultPhoneLine below.
      MyAnrufInfo.PhoneLineNumber = lstLines.SelectedIndex
      MyAnrufInfo.Bezeichnung = lstLines.SelectedItem.ToString
    End If

    Dim bln As Boolean = False
    ' Values come from MyAnrufInfo as updated by the LostFocus and Click handlers, not from the
    ' controls. bln combines all four writes, so the message reflects whether every write
    ' succeeded.
    bln = MyAnrufInfo.RegistrySchreibenCU("Software\Codex\WinTelefonie", "AutoClose", MyAnrufInfo.AutoClose.ToString)
    bln = MyAnrufInfo.RegistrySchreibenCU("Software\Codex\WinTelefonie", "TimerClose", MyAnrufInfo.TimerClose.ToString) And bln
    bln = MyAnrufInfo.RegistrySchreibenCU("Software\Codex\WinTelefonie", "DefaultPhoneLine", CStr(MyAnrufInfo.PhoneLineNumber)) And bln
    bln = MyAnrufInfo.RegistrySchreibenCU("Software\Codex\WinTelefonie", "Amtskennziffer", MyAnrufInfo.AmtsKennziffer.ToString) And bln

    If bln Then
      MsgBox("Einstellungen wurden erfolgreich übernommen")
    Else
      MsgBox("Einstellungen konnten nicht übernommen werden")
    End If

    Me.Close()

  End Sub

  Private Sub Einstellungen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

  End Sub


  Private Sub btnKonfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnKonfig.Click

    Dim strError As String = "SUCCESS"
    Dim Result As Int32
    Result = ttDLL.TapiLineConfigDialog(lstLines.SelectedIndex)
    ' A negative result is turned into an error text through ttDLL; otherwise the label shows
    ' SUCCESS.
    If Result < 0 Then
      strError = ttDLL.getStrFromPtr(ttDLL.getStrFromValue(99, Result))
    End If
    lblErrorInfo.Text = strError
  End Sub

  Private Sub msktxtTimer_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles msktxtTimer.KeyDown


  End Sub

  Private Sub msktxtTimer_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles msktxtTimer.KeyPress

  End Sub

  Private Sub msktxtTimer_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles msktxtTimer.LostFocus

    Dim msgtext As String = "10"

    msgtext = msktxtTimer.Text

    ' Only the first four characters are parsed, and Val reads their leading digits after
    ' trimming, so "  25" gives 25 and non-numeric text gives 0.
    MyAnrufInfo.TimerClose = Val(Trim(msgtext.Substring(0, 4)))


  End Sub

  Private Sub msktxtTimer_MaskInputRejected(ByVal sender As Object, ByVal e As System.Windows.Forms.MaskInputRejectedEventArgs) Handles msktxtTimer.MaskInputRejected

  End Sub

  Private Sub chkAutoClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoClose.Click

    If chkAutoClose.Checked Then
      MyAnrufInfo.AutoClose = False

    Else
      MyAnrufInfo.AutoClose = True
      ' Turning auto-close on with a zero timer falls back to 10.
      If MyAnrufInfo.TimerClose = 0 Then
        MyAnrufInfo.TimerClose = 10
      End If
    End If

  End Sub

  Private Sub msktxtAmt_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles msktxtAmt.LostFocus

    MyAnrufInfo.AmtsKennziffer = msktxtAmt.Text
  End Sub
End Class
