' Defines the contract for how the tool reports errors, messages and option choices, together with
' the button, icon and result enumerations its methods take and return. Callers choose buttons and
' icons by these enums and compare the returned MsgResult against its members.
Namespace Interfaces

	Public Interface IDialogServiceBase

		Function ShowErr(pEx As Exception, Optional pstrExtraInfo As String = "", Optional penuButton As MsgButton = MsgButton.OK) As MsgResult

		Function ShowMsg(pstrMessageBoxText As String, pstrCaption As String, Optional penuButton As MsgButton = MsgButton.OK, Optional penuIcon As MsgImage = MsgImage.None, Optional penuDefaultResult As MsgResult = MsgResult.None) As MsgResult

		Function ShowMsg(pstrMessageBoxText As String, pstrCaption As String, pstrDetails As String, pstrDetailsCaption As String, Optional penuButton As MsgButton = MsgButton.OK, Optional penuIcon As MsgImage = MsgImage.None, Optional penuDefaultResult As MsgResult = MsgResult.None) As MsgResult

		Function ShowOpt(pstrMessageBoxText As String, pstrCaption As String, plisOptions As IEnumerable(Of String), pintDefaultOption As Integer, Optional penuIcon As MsgImage = MsgImage.None) As Integer

	End Interface

	Public Enum MsgButton
		OK = 0
		OKCancel = 1
		YesNo = 4
		YesNoCancel = 3
	End Enum

	''' <summary>
	''' Several names share one value: Error, Hand and Stop are 16, Exclamation and Warning are 48,
	''' and Asterisk and Information are 64. They are interchangeable, and turning such a value back
	''' into text yields only one of its aliases.
	''' </summary>
	Public Enum MsgImage
		Asterisk = 64
		[Error] = 16
		Exclamation = 48
		Hand = 16
		Information = 64
		None = 0
		Question = 32
		[Stop] = 16
		Warning = 48
	End Enum

	Public Enum MsgResult
		Cancel = 2
		No = 7
		None = 0
		OK = 1
		Yes = 6
	End Enum

End Namespace
