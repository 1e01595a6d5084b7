' Shows the search masks' message, error and option dialogs through one shared IDialogService
' instance. Every message overload builds its text and then passes it to ShowMsgIntern.
' ShowMsgIntern casts the Msg* enums to the WPF MessageBox enums and hands them to CdMsgBox.
' ShowOpt calls CdMsgBox directly.
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Common.VB.Interfaces

Namespace SuchMasken.Classes
Public Class DialogService
	Implements IDialogService

	'Private field to hold the user-assigned instance of the IDialogService interface
	Private Shared _Instance As IDialogService

	''' <summary>
	''' The getter creates the built-in implementation on first access. Because the setter is
	''' Friend, only this assembly can substitute another implementation.
	''' </summary>
	Public Shared Property Instance() As IDialogService
		'Accessor used by programs to obtain the IDialogService reference
		Get
			If IsNothing(_Instance) Then
				_Instance = New DialogService
			End If

			Return _Instance
		End Get
		Friend Set(ByVal value As IDialogService)
			_Instance = value
		End Set
	End Property

	'Default constructor - use built-in implementation
	Private Sub New()
	End Sub


	Public Function ShowErr(ByVal pEx As Exception, Optional ByVal pstrExtraInfo As String = "", Optional ByVal penuButton As MsgButton = MsgButton.OK) As MsgResult Implements IDialogService.ShowErr
		Dim strErrMsg As String

		' Any extra info comes before the exception text, separated by a blank line. For example,
		' "Save failed" plus an exception gives "Save failed", an empty line, then the exception
		' message. Empty or Nothing extra info gives the exception text alone.
		strErrMsg = pstrExtraInfo

		If Not String.IsNullOrEmpty(strErrMsg) Then
			strErrMsg &= vbCrLf & vbCrLf
		End If

		strErrMsg &= ErrorHelper.GetErrMsg(pEx, True)

		' The caption is fixed, the icon is always Error and there is no preset default result;
		' only the buttons can vary.
		Return ShowMsgIntern(strErrMsg, "Fehlermeldung", penuButton, MsgImage.Error, MsgResult.None)
	End Function

	''' <summary>
	''' Dienstmethode zum anzeigen von Standard-Mitteilungsdialogfenstern + zur Serienmäßigen Speicherung der 
	''' Antwort des Bedieners
	''' -> Im Standardfall wird mittels WPFMessageBox ein Informationsbox dargestellt
	''' </summary>
	''' <param name="pstrMessageBoxText"></param>
	''' <param name="pstrCaption"></param>
	''' <param name="penuButton"></param>
	''' <param name="penuIcon"></param>
	''' <param name="penuDefaultResult"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function ShowMsg(ByVal pstrMessageBoxText As String, ByVal pstrCaption As String, _
		   Optional ByVal penuButton As MsgButton = MsgButton.OK, _
		   Optional ByVal penuIcon As MsgImage = MsgImage.None, _
		   Optional ByVal penuDefaultResult As MsgResult = MsgResult.None) As MsgResult Implements IDialogService.ShowMsg
		Return ShowMsgIntern(pstrMessageBoxText, pstrCaption, penuButton, penuIcon, penuDefaultResult)
	End Function

	Public Function ShowMsg(pstrMessageBoxText As String, pstrCaption As String, pstrDetails As String, pstrDetailsCaption As String,
							Optional penuButton As MsgButton = MsgButton.OK,
							Optional penuIcon As MsgImage = MsgImage.None, Optional penuDefaultResult As MsgResult = MsgResult.None) As MsgResult Implements IDialogService.ShowMsg
		Dim strMessageBoxText As String

		' The details go after a blank line, with their caption on its own line. For example, "X",
		' "Details", "y" gives "X", an empty line, "Details", then "y".
		strMessageBoxText = pstrMessageBoxText & vbCrLf & vbCrLf & pstrDetailsCaption & vbCrLf & pstrDetails

		Return ShowMsgIntern(strMessageBoxText, pstrCaption, penuButton, penuIcon, penuDefaultResult)
	End Function

	Public Function ShowMsgIntern(ByVal pstrMessageBoxText As String, ByVal pstrCaption As String,
								  ByVal penuButton As MsgButton, ByVal penuIcon As MsgImage, ByVal penuDefaultResult As MsgResult) As MsgResult Implements IDialogService.ShowMsgIntern
		' CType between enums keeps the numeric value, so each Msg* member must have the same
		' number as its MessageBox counterpart.
		Return CType(CdMsgBox.ShowMsg(pstrMessageBoxText, pstrCaption, CType(penuButton, MessageBoxButton), CType(penuIcon, MessageBoxImage), CType(penuDefaultResult, MessageBoxResult)), MsgResult)
	End Function

	Public Function ShowOpt(ByVal pstrMessageBoxText As String, ByVal pstrCaption As String,
							ByVal plisOptions As IEnumerable(Of String), ByVal pintDefaultOption As Integer,
							Optional ByVal penuIcon As MsgImage = MsgImage.None) As Integer Implements IDialogService.ShowOpt
		Return CdMsgBox.ShowOpt(pstrMessageBoxText, pstrCaption, plisOptions, pintDefaultOption, CType(penuIcon, MessageBoxImage))
	End Function
End Class
End Namespace
