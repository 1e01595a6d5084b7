' Reports messages by writing each one to the console and to the logger, at a trace level taken
' from its icon, and then showing it in a WPF message box if boxes are enabled. One instance,
' created on first use, is reached through Instance. Its ShowMsgBoxes flag is set to True by the
' constructor and decides whether a box appears. ShowErr puts optional extra text before the
' formatted exception message and passes the result to ShowMsg.
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Interfaces

Public Class DialogService
	Implements IDialogServiceBase

#Region "Properties"

	Private Shared _Instance As DialogService

	''' <summary>
	''' Created on the first read, and every later read returns the same object, so a ShowMsgBoxes
	''' setting made through it persists.
	''' </summary>
	Public Shared ReadOnly Property Instance As DialogService
		Get
			If IsNothing(_Instance) Then
				_Instance = New DialogService
			End If

			Return _Instance
		End Get
	End Property

	''' <summary>
	''' When False, ShowMsg still writes to the console and the log but returns MsgResult.None
	''' without showing anything.
	''' </summary>
	Public Property ShowMsgBoxes As Boolean

#End Region

#Region "Constructors"


	''' <summary>
	''' Private Constructor
	''' </summary>
	Private Sub New()
		ShowMsgBoxes = True
	End Sub
#End Region

#Region "Public Methods"


	''' <summary>
	''' Error-MessageBox
	''' </summary>
	''' <param name="pEx">Exception-instance</param>
	''' <param name="pstrExtraInfo">Extra information to be displayed</param>
	Public Function ShowErr(pEx As System.Exception, Optional pstrExtraInfo As String = "", Optional penuButton As MsgButton = MsgButton.OK) As MsgResult Implements IDialogServiceBase.ShowErr

		Dim strMsg As String = ""

		If Not String.IsNullOrEmpty(pstrExtraInfo) Then
			' Two line breaks leave a blank line between the extra text and the exception message.
			strMsg += pstrExtraInfo & vbCrLf & vbCrLf
		End If

		strMsg += ErrorHelper.GetErrMsg(pEx, True)

		Return ShowMsg(strMsg, "Fehlermeldung", penuButton, MsgImage.Error)

	End Function

	Public Function ShowMsg(pstrMessageBoxText As String,
							pstrCaption As String,
							Optional penuButton As MsgButton = MsgButton.OK,
							Optional penuIcon As MsgImage = MsgImage.None,
							Optional penuDefaultResult As MsgResult = MsgResult.None) As MsgResult Implements IDialogServiceBase.ShowMsg
		Dim enuEventType As System.Diagnostics.TraceEventType
		' Error maps to Error, Exclamation to Warning, and every other icon, None included, to
		' Information.
		Select Case penuIcon
			Case MsgImage.Error
				enuEventType = System.Diagnostics.TraceEventType.Error
			Case MsgImage.Exclamation
				enuEventType = System.Diagnostics.TraceEventType.Warning
			Case Else
				enuEventType = System.Diagnostics.TraceEventType.Information
		End Select

		Console.WriteLine($"{enuEventType}: CodexPdfTool: {pstrMessageBoxText}")

		Common.VB.Classes.Logging.Logger.WriteEntry(pstrMessageBoxText, enuEventType, "")

		Dim enuRetVal As MsgResult

		If ShowMsgBoxes Then
			' Caption renderen
			Dim strCaption As String = pstrCaption
			If String.IsNullOrEmpty(strCaption) Then
				strCaption = "CodexPdfTool"
			End If
			' An empty caption becomes the bare program name, and it is not prefixed again. Any
			' other caption, such as "Export", becomes "<program name> - Export".
			If Not strCaption.StartsWith("CodexPdfTool") Then
				strCaption = $"CodexPdfTool - {strCaption}"
			End If

			' CType converts enums by their underlying value, so each Msg value must equal the WPF
			' value it is cast to.
			enuRetVal = CType(MessageBox.Show(pstrMessageBoxText, strCaption, CType(penuButton, MessageBoxButton), CType(penuIcon, MessageBoxImage), CType(penuDefaultResult, MessageBoxResult)), MsgResult)
		Else
			enuRetVal = MsgResult.None
		End If

		Return enuRetVal

	End Function

	Public Function ShowMsg(pstrMessageBoxText As String, pstrCaption As String, pstrDetails As String, pstrDetailsCaption As String, Optional penuButton As MsgButton = MsgButton.OK, Optional penuIcon As MsgImage = MsgImage.None, Optional penuDefaultResult As MsgResult = MsgResult.None) As MsgResult Implements IDialogServiceBase.ShowMsg
		Throw New NotImplementedException()
	End Function

	Public Function ShowOpt(pstrMessageBoxText As String, pstrCaption As String, plisOptions As IEnumerable(Of String), pintDefaultOption As Integer, Optional penuIcon As MsgImage = MsgImage.None) As Integer Implements IDialogServiceBase.ShowOpt
		Throw New NotImplementedException()
	End Function

#End Region

End Class
