' Provides one shared dialog service behind IDialogService: a themed modal window for view models
' and wrappers around the CdMsgBox message boxes. Callers reach it through Instance, which builds
' it on first read because the constructor is private; code in the same assembly can assign
' another implementation through the Friend setter. ShowDlg themes a DialogView, shows the view
' model in it and closes the window when the view model reports a new DialogResult. The message
' wrappers forward to CdMsgBox and, if that throws, show the exception text in a plain MessageBox
' and return a fallback result.
Imports ProjektAssistent.Interfaces
Imports Common.Interfaces
Imports Common.Dialogs
Imports System.Windows

Namespace Classes
Public Class DialogService
    Implements IDialogService

    Private Shared _Instance As IDialogService
    ''' <summary>
    ''' Built on first read while no value is stored, so assigning Nothing makes the next read
    ''' create a fresh DialogService.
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
    ''' Adds five theme dictionaries to the window's merged resources, one per themed assembly; a
    ''' null or empty theme name leaves the window's resources unchanged.
    ''' </summary>
    Public Sub SetTelerikTheme(pDlg As Window, pstrTelerikTheme As String) Implements IDialogService.SetTelerikTheme
        If Not String.IsNullOrEmpty(pstrTelerikTheme) Then
            With pDlg.Resources.MergedDictionaries
                .Add(Common.Classes.TelerikThemeHelper.CreateThemeResourceDictionary(pstrTelerikTheme, "System.Windows"))
                .Add(Common.Classes.TelerikThemeHelper.CreateThemeResourceDictionary(pstrTelerikTheme, "Telerik.Windows.Controls"))
                .Add(Common.Classes.TelerikThemeHelper.CreateThemeResourceDictionary(pstrTelerikTheme, "Telerik.Windows.Controls.Input"))
                .Add(Common.Classes.TelerikThemeHelper.CreateThemeResourceDictionary(pstrTelerikTheme, "Telerik.Windows.Controls.GridView"))
                .Add(Common.Classes.TelerikThemeHelper.CreateThemeResourceDictionary(pstrTelerikTheme, "Telerik.Windows.Controls.Navigation"))
            End With
        End If
    End Sub

    ''' <summary>
    ''' Shows the view of pDataContext (DialogView's templates) modally; the view model closes it by setting its DialogResult.
    ''' </summary>
    Public Function ShowDlg(pDataContext As Object, pstrTitle As String, Optional pbolShowInTaskbar As Boolean = False) As Boolean Implements IDialogService.ShowDlg
        Dim dlg As New Views.DialogView With {.Title = pstrTitle, .ShowInTaskbar = pbolShowInTaskbar, .DataContext = pDataContext, .Content = pDataContext}
        SetTelerikTheme(dlg, AppSettings.Instance.TelerikTheme)
        ' pDataContext must implement INotifyPropertyChanged, or this cast throws before the
        ' window opens. The handler reads DialogResult late-bound, so the view model needs a
        ' property of that name. The IsVisible check ignores changes made after the window has
        ' closed, since setting DialogResult then would throw.
        AddHandler CType(pDataContext, ComponentModel.INotifyPropertyChanged).PropertyChanged,
            Sub(sender, e) If e.PropertyName = "DialogResult" AndAlso dlg.IsVisible Then dlg.DialogResult = pDataContext.DialogResult
        ' ShowDialog returns a nullable Boolean; closing without a result gives Nothing, which
        ' becomes False here.
        Return dlg.ShowDialog().GetValueOrDefault()
    End Function

    ''' <summary>
    ''' Private so that instances only come from the Instance getter.
    ''' </summary>
    Private Sub New()

    End Sub

    Public Function ShowErr(pEx As Exception, Optional pstrExtraInfo As String = "", Optional penuButton As MsgButton = MsgButton.OK) As MsgResult Implements IDialogService.ShowErr
        ' False converts to the enum value 0; the caller gets this value when CdMsgBox throws.
        Dim enuResult As MsgResult = False
        Try
            Dim res As MessageBoxResult = CdMsgBox.ShowErr(pEx, pstrExtraInfo, penuButton)
            ' The assignment keeps the numeric value, so MsgResult members have to match
            ' MessageBoxResult values.
            enuResult = res
        Catch ex As Exception
            MessageBox.Show(Common.Classes.ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        Return enuResult
    End Function


    Function ShowMsg(pstrMessageBoxText As String, pstrCaption As String, Optional penuButton As MsgButton = MsgButton.OK, Optional penuIcon As MsgImage = MsgImage.None, Optional penuDefaultResult As MsgResult = MsgResult.None) As MsgResult Implements IDialogService.ShowMsg
        Dim enuResult As MsgResult = False
        Try
            ' Button, icon and default result are cast to the WPF enums by numeric value, so the
            ' values of both enum sets must line up.
            Dim res As MessageBoxResult = CdMsgBox.ShowMsg(pstrMessageBoxText, pstrCaption, CType(penuButton, MessageBoxButton), CType(penuIcon, MessageBoxImage), CType(penuDefaultResult, MessageBoxResult))
            enuResult = res
        Catch ex As Exception
            MessageBox.Show(Common.Classes.ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        Return enuResult
    End Function

    Public Function ShowMsg(pstrMessageBoxText As String, pstrCaption As String, pstrDetails As String, pstrDetailsCaption As String, Optional penuButton As MsgButton = MsgButton.OK, Optional penuIcon As MsgImage = MsgImage.None, Optional penuDefaultResult As MsgResult = MsgResult.None) As MsgResult Implements IDialogService.ShowMsg
        Dim enuResult As MsgResult = False
        Try
            Dim res As MessageBoxResult = CdMsgBox.ShowMsg(pstrMessageBoxText, pstrCaption, pstrDetails, pstrDetailsCaption, penuButton, penuIcon, penuDefaultResult)
            enuResult = res
        Catch ex As Exception
            MessageBox.Show(Common.Classes.ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        Return enuResult
    End Function

    Public Function ShowOpt(pstrMessageBoxText As String, pstrCaption As String, plisOptions As IEnumerable(Of String), pintDefaultOption As Integer, Optional penuIcon As MsgImage = MsgImage.None) As Integer Implements IDialogService.ShowOpt
        ' The caller gets -1 if CdMsgBox throws; otherwise it gets whatever CdMsgBox.ShowOpt
        ' returns.
        Dim intRes As Integer = -1
        Try
            intRes = CdMsgBox.ShowOpt(pstrMessageBoxText, pstrCaption, plisOptions, pintDefaultOption, penuIcon)
        Catch ex As Exception
            MessageBox.Show(Common.Classes.ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        Return intRes
    End Function
End Class
End Namespace
