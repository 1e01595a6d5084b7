' Shows messages and errors to the user through one lazily created shared instance. Each message
' goes first to the console and the logger, at a trace level taken from its icon. Only when
' ShowMsgBoxes is True is it then shown as a WPF message box. In the silent case the result is
' MsgResult.None, so callers must read None as "no user decision".
Imports System.Diagnostics
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Interfaces

Public Class DialogService
    Implements IDialogServiceBase

#Region "Properties"

    ''' <summary>
    ''' Created on first access. The private constructor makes this the only way to get an instance,
    ''' so all callers share one ShowMsgBoxes setting.
    ''' </summary>
    Public Shared ReadOnly Property Instance As DialogService
        Get
            If IsNothing(_Instance) Then
                _Instance = New DialogService()
            End If

            Return _Instance
        End Get
    End Property
    Private Shared _Instance As DialogService

    Public Property ShowMsgBoxes As Boolean

#End Region

#Region "Ctor"

    Private Sub New()
        ' Message boxes appear unless a caller sets ShowMsgBoxes to False.
        Me.ShowMsgBoxes = True
    End Sub

#End Region

#Region "Methods"

    Public Function ShowErr(pEx As Exception, Optional pstrExtraInfo As String = "", Optional penuButton As MsgButton = MsgButton.OK) As MsgResult Implements IDialogServiceBase.ShowErr

        Dim strErrorMsg As String = ""
        If Not String.IsNullOrEmpty(pstrExtraInfo) Then
            ' The extra info comes first, separated from the exception text by a blank line.
            strErrorMsg &= pstrExtraInfo & vbNewLine & vbNewLine
        End If
        strErrorMsg &= ErrorHelper.GetErrMsg(pEx, True)

        Return ShowMsg(strErrorMsg, "Fehlermeldung", penuButton, MsgImage.[Error])

    End Function

    Public Function ShowMsg(pstrMessageBoxText As String, pstrCaption As String, Optional penuButton As MsgButton = MsgButton.OK, Optional penuIcon As MsgImage = MsgImage.None, Optional penuDefaultResult As MsgResult = MsgResult.None) As MsgResult Implements IDialogServiceBase.ShowMsg

        Dim enuEventType As TraceEventType
        ' Error maps to Error and Exclamation to Warning. Every other icon, including None, maps
        ' to Information.
        Select Case penuIcon
            Case MsgImage.Error
                enuEventType = TraceEventType.[Error]

            Case MsgImage.Exclamation
                enuEventType = TraceEventType.Warning

            Case Else
                enuEventType = TraceEventType.Information
        End Select

        Console.WriteLine($"{enuEventType}: CodexZUGFeRDTool: {pstrMessageBoxText}")
        Logger.WriteEntry(pstrMessageBoxText, enuEventType, "")

        If Me.ShowMsgBoxes Then
            Dim strAppCaption As String = pstrCaption
            If String.IsNullOrEmpty(strAppCaption) Then strAppCaption = "CodexZUGFeRDTool"
            ' Puts the application name at the start of the caption. For example, "Fehlermeldung"
            ' becomes the name, a hyphen, then "Fehlermeldung"; an empty caption becomes the name
            ' alone.
            If Not strAppCaption.StartsWith("CodexZUGFeRDTool") Then strAppCaption = $"CodexZUGFeRDTool - {strAppCaption}"

            ' The casts pass enum values straight through, so MsgButton, MsgImage and MsgResult
            ' must share numeric values with their WPF counterparts.
            Return CType(MessageBox.Show(pstrMessageBoxText, strAppCaption, CType(penuButton, MessageBoxButton), CType(penuIcon, MessageBoxImage), CType(penuDefaultResult, MessageBoxResult)), MsgResult)
        End If

        Return MsgResult.None

    End Function

    Public Function ShowMsg(
           pstrMessageBoxText As String,
           pstrCaption As String,
           pstrDetails As String,
           pstrDetailsCaption As String,
           Optional penuButton As MsgButton = MsgButton.OK,
           Optional penuIcon As MsgImage = MsgImage.None,
           Optional penuDefaultResult As MsgResult = MsgResult.None
           ) As MsgResult Implements IDialogServiceBase.ShowMsg
        Throw New NotImplementedException()
    End Function

    Public Function ShowOpt(pstrMessageBoxText As String, pstrCaption As String, plisOptions As IEnumerable(Of String), pintDefaultOption As Integer, Optional penuIcon As MsgImage = MsgImage.None) As Integer Implements IDialogServiceBase.ShowOpt
        Throw New NotImplementedException()
    End Function

#End Region

End Class
