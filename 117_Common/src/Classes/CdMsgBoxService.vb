' Shows error, message and option dialogs for callers of IMsgBoxService. Each public method hands
' a lambda to Application.UISyncContext.Send. The lambda stores the result of a private Intern
' method in a local, and the public method returns that local after Send has returned. The Intern
' methods call CdMsgBox, except the plain ShowMsg overload, which calls MessageBox.Show directly.
' When CdMsgBox throws, a plain error box is shown instead and a neutral result is returned.
Imports Common.VB.Dialogs
Imports Dokumentenmanagement.Interfaces
Imports System.Windows

Namespace Classes
  
  Public Class CdMsgBoxService
    Implements IMsgBoxService

    #Region "'Public Methods'"
    ''' <summary>
    ''' Für Anwendungsfehler
    ''' </summary>
    Public Function ShowErr(pEx As System.Exception, Optional pstrExtraInfo As String = "",
                            Optional ByVal penuButton As MsgButton = MsgButton.OK) As MsgResult _
      Implements IMsgBoxService.ShowErr
      ' Assigned only inside the lambda; if the lambda did not run before Send returned, the
      ' default MsgResult value would be returned.
      Dim lenuMsgResult As MsgResult
      Application.UISyncContext.Send(Sub() lenuMsgResult = ShowErrIntern(pEx, pstrExtraInfo, penuButton), Nothing)
      Return lenuMsgResult
    End Function


    Public Function ShowMsg(pstrMessageBoxText As String, pstrCaption As String,
                            Optional ByVal penuButton As MsgButton = MsgButton.OK,
                            Optional ByVal penuIcon As MsgImage = MsgImage.None,
                            Optional ByVal penuDefaultResult As MsgResult = MsgResult.None) As MsgResult _
      Implements IMsgBoxService.ShowMsg
      Dim lenuMsgResult As MsgResult
      Application.UISyncContext.Send(
        Sub() lenuMsgResult = ShowMsgIntern(pstrMessageBoxText, pstrCaption, penuButton, penuIcon, penuDefaultResult),
        Nothing)
      Return lenuMsgResult
    End Function


    ''' <summary>
    ''' Overload with a details text and caption. Unlike the overload above, it goes through
    ''' CdMsgBox rather than MessageBox.Show, so an exception is caught and reported in a fallback
    ''' box.
    ''' </summary>
    Public Function ShowMsg(pstrMessageBoxText As String, pstrCaption As String, pstrDetails As String,
                            pstrDetailsCaption As String, Optional ByVal penuButton As MsgButton = MsgButton.OK,
                            Optional ByVal penuIcon As MsgImage = MsgImage.None,
                            Optional ByVal penuDefaultResult As MsgResult = MsgResult.None) As MsgResult _
      Implements IMsgBoxService.ShowMsg
      Dim lenuMsgResult As MsgResult
      Application.UISyncContext.Send(
        Sub() _
          lenuMsgResult =
            ShowMsgIntern(pstrMessageBoxText, pstrCaption, pstrDetails, pstrDetailsCaption, penuButton, penuIcon,
                          penuDefaultResult), Nothing)
      Return lenuMsgResult
    End Function

    
    ''' <summary>
    ''' Returns CdMsgBox.ShowOpt's Integer, not a MsgResult, or -1 when that call throws; the
    ''' options, default option and icon are passed on unchanged.
    ''' </summary>
    Public Function ShowOpt(pstrMessageBoxText As String, pstrCaption As String, plisOptions As IEnumerable(Of String),
                            Optional pintDefaultOption As Integer = 0, Optional ByVal penuIcon As MsgImage = MsgImage.None) _
      As Integer Implements IMsgBoxService.ShowOpt
      Dim lenuMsgResult As Integer
      Application.UISyncContext.Send(
        Sub() lenuMsgResult = ShowOptIntern(pstrMessageBoxText, pstrCaption, plisOptions, pintDefaultOption, penuIcon),
        Nothing)
      Return lenuMsgResult
    End Function

    #End Region
    
    #Region "'Private Methods'"
    Private Function ShowErrIntern(pEx As System.Exception, pstrExtraInfo As String,
                                   penuButton As MsgButton) As MsgResult
      ' Stays None if CdMsgBox.ShowErr throws, so the caller then gets None rather than the button
      ' picked in the fallback box.
      Dim lenuMsgResult As MsgResult = MsgResult.None
      Try
        lenuMsgResult = CdMsgBox.ShowErr(pEx, pstrExtraInfo, penuButton)
      Catch eExc As Exception
        'Wenn es eigentlich schon einmal einen Fehler gab...
        MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(eExc, True), "Fehlermeldung", MessageBoxButton.OK,
                        MessageBoxImage.Error)
      End Try

      Return lenuMsgResult
    End Function


    Private Function ShowMsgIntern(pstrMessageBoxText As String, pstrCaption As String, penuButton As MsgButton,
                                   penuIcon As MsgImage, penuDefaultResult As MsgResult) As MsgResult

      ' There is no Try here, so an exception from MessageBox.Show is not caught anywhere in this
      ' class.
      Return MessageBox.Show(pstrMessageBoxText, pstrCaption, penuButton, penuIcon, penuDefaultResult)
      
    End Function


    Private Function ShowMsgIntern(pstrMessageBoxText As String, pstrCaption As String, pstrDetails As String,
                                   pstrDetailsCaption As String, penuButton As MsgButton, penuIcon As MsgImage,
                                   penuDefaultResult As MsgResult) As MsgResult
      ' None is the result handed back when CdMsgBox.ShowMsg throws and only the fallback error
      ' box has been shown.
      Dim lenuMsgResult As MsgResult = MsgResult.None
      Try
        lenuMsgResult = CdMsgBox.ShowMsg(pstrMessageBoxText, pstrCaption, pstrDetails, pstrDetailsCaption, penuButton,
                                         penuIcon,
                                         penuDefaultResult)
      Catch eExc As Exception
        'Wenn es eigentlich schon einmal einen Fehler gab...
        MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(eExc, True), "Fehlermeldung", MessageBoxButton.OK,
                        MessageBoxImage.Error)
      End Try
      Return lenuMsgResult
    End Function


    Private Function ShowOptIntern(pstrMessageBoxText As String, pstrCaption As String,
                                   plisOptions As IEnumerable(Of String), pintDefaultOption As Integer,
                                   penuIcon As MsgImage) As Integer
      ' -1 is kept when CdMsgBox.ShowOpt throws, so a negative result marks the failure case; the
      ' button of the fallback box is not passed back.
      Dim lintMsgResult As Integer = -1
      Try
        lintMsgResult = CdMsgBox.ShowOpt(pstrMessageBoxText, pstrCaption, plisOptions, pintDefaultOption, penuIcon)
      Catch eExc As Exception
        'Wenn es eigentlich schon einmal einen Fehler gab...
        MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(eExc, True), "Fehlermeldung", MessageBoxButton.OK,
                        MessageBoxImage.Error)
      End Try
      Return lintMsgResult
    End Function
		
    #End Region

  End Class
End Namespace
