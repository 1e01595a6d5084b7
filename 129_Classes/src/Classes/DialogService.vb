Imports System.Windows
Imports Classes.Interfaces
Imports Common.VB.Dialogs
Imports Common.VB.Interfaces
Imports Common.VB.Classes

Namespace Classes
    ''' <summary>
    ''' Application-wide dialog access through IDialogService. Each method catches failures of
    ''' CdMsgBox and shows a plain message box instead, so those exceptions do not reach the caller.
    ''' </summary>
    Public Class DialogService
        Implements IDialogService

        Private Shared _Instance As IDialogService
        ''' <summary>
        ''' Created on first read. The Friend setter lets code in this assembly substitute another
        ''' IDialogService; assigning Nothing makes the next read create a new DialogService.
        ''' </summary>
        Public Shared Property Instance As IDialogService
            Get
                If IsNothing(_Instance) Then
                    _Instance = New DialogService
                End If

                Return _Instance
            End Get
            Friend Set(value As IDialogService)
                _Instance = value
            End Set
        End Property

        ''' <summary>
        ''' Private, so instances come only from Instance.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Show an exception object in a thrown exception
        ''' </summary>
        ''' <param name="pEx">Thrown exception</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ShowErr(
            pEx As Exception,
            Optional pstrExtraInfo As String = "",
            Optional penuButton As MsgButton = MsgButton.OK
        ) As MsgResult Implements IDialogService.ShowErr

            Dim enuResult As MsgResult = MsgResult.None
            Try
                ' The casts between MsgButton and MessageBoxButton and between the result enums
                ' convert by numeric value. The paired enums must keep the same values.
                enuResult = CType(CdMsgBox.ShowErr(pEx, pstrExtraInfo, CType(penuButton, MessageBoxButton)), MsgResult)
            Catch ex As Exception
                ' Shows the error raised by the dialog itself, not pEx. The result then stays
                ' None.
                MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try

            Return enuResult
        End Function

        ''' <summary>
        ''' Show a message to the user
        ''' </summary>
        ''' <param name="pstrMessageBoxText">Question text</param>
        ''' <param name="pstrCaption">Message box heading</param>
        ''' <param name="penuButton">Button to display</param>
        ''' <param name="penuIcon">Icon to display</param>
        ''' <returns>Flag to indicate the answer</returns>
        ''' <remarks></remarks>
        Public Function ShowMsg(
            pstrMessageBoxText As String,
            pstrCaption As String,
            Optional penuButton As MsgButton = MsgButton.OK,
            Optional penuIcon As MsgImage = MsgImage.None,
            Optional penuDefaultResult As MsgResult = MsgResult.None
        ) As MsgResult Implements IDialogService.ShowMsg

            Dim enuResult As MsgResult = MsgResult.None
            Try
                ' On failure the result is None, whatever buttons were requested.
                enuResult = CType(CdMsgBox.ShowMsg(pstrMessageBoxText, pstrCaption, CType(penuButton, MessageBoxButton), CType(penuIcon, MessageBoxImage), CType(penuDefaultResult, MessageBoxResult)), MsgResult)
            Catch ex As Exception
                MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try

            Return enuResult
        End Function

        ''' <summary>
        ''' Show a message to the user
        ''' </summary>
        ''' <param name="pstrMessageBoxText">Question text</param>
        ''' <param name="pstrCaption">Message box heading</param>
        ''' <param name="pstrDetails">Detail information</param>
        ''' <param name="pstrDetailsCaption">Detail caption</param>
        ''' <param name="penuButton">Button to display</param>
        ''' <param name="penuIcon">Icon to display</param>
        ''' <param name="penuDefaultResult">Default option</param>
        ''' <returns>Flag to indicate the answer</returns>
        ''' <remarks></remarks>
        Public Function ShowMsg(
            pstrMessageBoxText As String,
            pstrCaption As String,
            pstrDetails As String,
            pstrDetailsCaption As String,
            Optional penuButton As MsgButton = MsgButton.OK,
            Optional penuIcon As MsgImage = MsgImage.None,
            Optional penuDefaultResult As MsgResult = MsgResult.None
        ) As MsgResult Implements IDialogService.ShowMsg
            Dim enuResult As MsgResult = MsgResult.None
            Try
                enuResult = CType(CdMsgBox.ShowMsg(pstrMessageBoxText, pstrCaption, pstrDetails, pstrDetailsCaption, CType(penuButton, MessageBoxButton), CType(penuIcon, MessageBoxImage), CType(penuDefaultResult, MessageBoxResult)), MsgResult)
            Catch ex As Exception
                MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try

            Return enuResult
        End Function

        ''' <summary>
        ''' Show a dialog with options to the user
        ''' </summary>
        ''' <param name="pstrMessageBoxText">Question text</param>
        ''' <param name="pstrCaption">Message box heading</param>
        ''' <param name="plisOptions">Friendly names to display</param>
        ''' <param name="pintDefaultOption">Default option</param>
        ''' <param name="penuIcon">Icon to display</param>
        ''' <returns></returns>
        ''' <remarks>
        ''' The return value is equivalent to the array index of the plisOptions parameter
        ''' </remarks>
        Public Function ShowOpt(
            pstrMessageBoxText As String,
            pstrCaption As String,
            plisOptions As IEnumerable(Of String),
            pintDefaultOption As Integer,
            Optional penuIcon As MsgImage = MsgImage.None
        ) As Integer Implements IDialogService.ShowOpt

            ' Returns -1 when the dialog fails; otherwise the value is the index into plisOptions.
            Dim intResult As Integer = -1
            Try
                intResult = CdMsgBox.ShowOpt(pstrMessageBoxText, pstrCaption, plisOptions, pintDefaultOption, CType(penuIcon, MessageBoxImage))
            Catch ex As Exception
                MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try

            Return intResult
        End Function

    End Class
End Namespace
