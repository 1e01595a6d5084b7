' Declares a dialog service for errors, messages with optional details, and option choices. Its
' own enums carry the same numbers as WPF's MessageBoxButton, MessageBoxImage and
' MessageBoxResult, so an implementation can convert them with a plain integer cast.
Namespace Common.VB.Interfaces

  Public Interface IDialogServiceBase
    Function ShowErr(pEx As Exception, Optional pstrExtraInfo As String = "", Optional penuButton As MsgButton = MsgButton.OK) As MsgResult
    Function ShowMsg(pstrMessageBoxText As String, pstrCaption As String, Optional penuButton As MsgButton = MsgButton.OK, Optional penuIcon As MsgImage = MsgImage.None, Optional penuDefaultResult As MsgResult = MsgResult.None) As MsgResult
    Function ShowMsg(pstrMessageBoxText As String, pstrCaption As String, pstrDetails As String, pstrDetailsCaption As String, Optional penuButton As MsgButton = MsgButton.OK, Optional penuIcon As MsgImage = MsgImage.None, Optional penuDefaultResult As MsgResult = MsgResult.None) As MsgResult
    ''' <summary>
    ''' Chooses from a list of option texts, given a default index, and returns an Integer instead
    ''' of a MsgResult.
    ''' </summary>
    Function ShowOpt(pstrMessageBoxText As String, pstrCaption As String, plisOptions As IEnumerable(Of String), pintDefaultOption As Integer, Optional penuIcon As MsgImage = MsgImage.None) As Integer
  End Interface

  ''' <summary>
  ''' The numbers match MessageBoxButton; for example YesNo is 4 in both.
  ''' </summary>
  Public Enum MsgButton As Integer
    OK = 0
    OKCancel = 1
    YesNo = 4
    YesNoCancel = 3
  End Enum

  ''' <summary>
  ''' Several names share a value (16, 48 and 64 each have aliases), so a value turned back into
  ''' text may show any of its aliases.
  ''' </summary>
  Public Enum MsgImage As Integer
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

  Public Enum MsgResult As Integer
    Cancel = 2
    No = 7
    None = 0
    OK = 1
    Yes = 6
  End Enum

End Namespace
