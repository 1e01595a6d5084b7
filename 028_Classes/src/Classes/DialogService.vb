' Shows error, message and option dialogs on the UI thread for code that may run on any thread.
' Each public method passes a lambda to Application.UISyncContext.Send, which waits until the
' lambda has run. The lambda calls a private Intern method and stores its result in a local, which
' the public method then returns. The Intern methods call the shared CdMsgBox dialogs or the WPF
' MessageBox and convert between the interface enums and the WPF ones. One shared instance serves
' all callers, and code in the same assembly can replace it through the Friend setter.
Namespace Classes
Public Class DialogService
  Implements Interfaces.IDialogService
#Region "Fields"
  Private Shared _Instance As Interfaces.IDialogService
#End Region

#Region "Constructors"
  Private Sub New()
  End Sub
#End Region

#Region "Properties"
  Public Shared Property Instance As Interfaces.IDialogService
    Get
      ' Creates a DialogService on the first read only if nothing has been assigned. An object
      ' assigned through the Friend setter is returned instead, so code in this assembly can put
      ' another IDialogService implementation in its place.
      If IsNothing(_Instance) Then
        _Instance = New DialogService()
      End If
      Return _Instance
    End Get
    Friend Set(value As Interfaces.IDialogService)
      _Instance = value
    End Set
  End Property
#End Region

#Region "Methods"
  Public Function ShowErr(pEx As Exception, Optional pstrExtraInfo As String = "", Optional penuButton As Common.VB.Interfaces.MsgButton = Common.VB.Interfaces.MsgButton.OK) As Common.VB.Interfaces.MsgResult Implements Interfaces.IDialogService.ShowErr
    Dim enuMsgResult = CType(Common.VB.Interfaces.MsgResult.None, Common.VB.Interfaces.MsgResult)
    ' Send runs the lambda on the UI context and returns only after it has finished, so
    ' enuMsgResult already holds the dialog's answer on the next line. The second argument is the
    ' unused state object.
    Application.UISyncContext.Send(Sub() enuMsgResult = ShowErrIntern(pEx, pstrExtraInfo, penuButton), Nothing)
    Return enuMsgResult
  End Function

  Private Function ShowErrIntern(pEx As Exception, pstrExtraInfo As String, penuButton As Common.VB.Interfaces.MsgButton) As Common.VB.Interfaces.MsgResult
    Dim enuMsgResult = Common.VB.Interfaces.MsgResult.None

    Try
      ' CType between MsgButton/MsgResult and the WPF MessageBoxButton/MessageBoxResult converts
      ' by underlying numeric value, so the members of each enum pair must keep the same numbers.
      enuMsgResult = CType(Common.VB.Dialogs.CdMsgBox.ShowErr(pEx, pstrExtraInfo, CType(penuButton, System.Windows.MessageBoxButton)), Common.VB.Interfaces.MsgResult)
    Catch ex As Exception
      ' If the custom dialog itself fails, its exception is shown in a plain WPF message box and
      ' the method returns None, so callers still get a result.
      System.Windows.MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
    End Try
    Return enuMsgResult
  End Function

  Public Function ShowMsg(pstrMessageBoxText As String, pstrCaption As String, Optional penuButton As Common.VB.Interfaces.MsgButton = Common.VB.Interfaces.MsgButton.OK, Optional penuIcon As Common.VB.Interfaces.MsgImage = Common.VB.Interfaces.MsgImage.None, Optional penuDefaultResult As Common.VB.Interfaces.MsgResult = Common.VB.Interfaces.MsgResult.None) As Common.VB.Interfaces.MsgResult Implements Interfaces.IDialogService.ShowMsg
    Dim enuMsgResult = CType(Common.VB.Interfaces.MsgResult.None, Common.VB.Interfaces.MsgResult)
    Application.UISyncContext.Send(Sub() enuMsgResult = ShowMsgIntern(pstrMessageBoxText, pstrCaption, penuButton, penuIcon, penuDefaultResult), Nothing)

    Return enuMsgResult
  End Function

  Public Function ShowMsg(pstrMessageBoxText As String, pstrCaption As String, pstrDetails As String, pstrDetailsCaption As String, Optional penuButton As Common.VB.Interfaces.MsgButton = Common.VB.Interfaces.MsgButton.OK, Optional penuIcon As Common.VB.Interfaces.MsgImage = Common.VB.Interfaces.MsgImage.None, Optional penuDefaultResult As Common.VB.Interfaces.MsgResult = Common.VB.Interfaces.MsgResult.None) As Common.VB.Interfaces.MsgResult Implements Interfaces.IDialogService.ShowMsg
    Dim enuMsgResult As Common.VB.Interfaces.MsgResult
    Application.UISyncContext.Send(Sub() enuMsgResult = ShowMsgIntern(pstrMessageBoxText, pstrCaption, pstrDetails, pstrDetailsCaption, penuButton, penuIcon, penuDefaultResult), Nothing)

    Return enuMsgResult
  End Function

  ''' <summary>
  ''' This overload has no details text and goes straight to the WPF MessageBox. There is no catch
  ''' here, so an exception from Show is not turned into a None result the way the other Intern
  ''' methods do it.
  ''' </summary>
  Private Function ShowMsgIntern(pstrMessageBoxText As String, pstrCaption As String, penuButton As Common.VB.Interfaces.MsgButton, penuIcon As Common.VB.Interfaces.MsgImage, penuDefaultResult As Common.VB.Interfaces.MsgResult) As Common.VB.Interfaces.MsgResult
    Return CType(System.Windows.MessageBox.Show(pstrMessageBoxText, pstrCaption, CType(penuButton, System.Windows.MessageBoxButton), CType(penuIcon, System.Windows.MessageBoxImage), CType(penuDefaultResult, System.Windows.MessageBoxResult)), Common.VB.Interfaces.MsgResult)
  End Function

  ''' <summary>
  ''' Used when details text is given: CdMsgBox shows the details under their own caption, and a
  ''' failure is reported the same way as in ShowErrIntern, with None returned.
  ''' </summary>
  Private Function ShowMsgIntern(pstrMessageBoxText As String, pstrCaption As String, pstrDetails As String, pstrDetailsCaption As String, penuButton As Common.VB.Interfaces.MsgButton, penuIcon As Common.VB.Interfaces.MsgImage, penuDefaultResult As Common.VB.Interfaces.MsgResult) As Common.VB.Interfaces.MsgResult
    Dim enuMsgResult = Common.VB.Interfaces.MsgResult.None

    Try
      enuMsgResult = CType(Common.VB.Dialogs.CdMsgBox.ShowMsg(pstrMessageBoxText, pstrCaption, pstrDetails, pstrDetailsCaption, CType(penuButton, System.Windows.MessageBoxButton), CType(penuIcon, System.Windows.MessageBoxImage), CType(penuDefaultResult, System.Windows.MessageBoxResult)), Common.VB.Interfaces.MsgResult)
    Catch ex As Exception
      System.Windows.MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
    End Try
    Return enuMsgResult
  End Function

  Public Function ShowOpt(pstrMessageBoxText As String, pstrCaption As String, plisOptions As IEnumerable(Of String), pintDefaultOption As Integer, Optional penuIcon As Common.VB.Interfaces.MsgImage = Common.VB.Interfaces.MsgImage.None) As Integer Implements Interfaces.IDialogService.ShowOpt
    Dim intResult As Integer
    Application.UISyncContext.Send(Sub() intResult = ShowOptIntern(pstrMessageBoxText, pstrCaption, plisOptions, pintDefaultOption, penuIcon), Nothing)

    Return intResult
  End Function

  Private Function ShowOptIntern(pstrMessageBoxText As String, pstrCaption As String, plisOptions As IEnumerable(Of String), pintDefaultOption As Integer, penuIcon As Common.VB.Interfaces.MsgImage) As Integer
    ' Stays -1 when CdMsgBox throws; otherwise the index CdMsgBox returns is passed back
    ' unchanged.
    Dim intResult = -1

    Try
      intResult = Common.VB.Dialogs.CdMsgBox.ShowOpt(pstrMessageBoxText, pstrCaption, plisOptions, pintDefaultOption, CType(penuIcon, System.Windows.MessageBoxImage))
    Catch ex As Exception
      System.Windows.MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
    End Try

    Return intResult
  End Function
#End Region
End Class
End Namespace
