' Holds the state of a message-box dialog for data binding: caption, text, optional details, icon
' choice, button set, an optional list of choices with a selected index, and the result. Stored
' values live in private fields, and their setters raise PropertyChanged only when the value
' really changes. The derived read-only properties (button visibility, HasDetails, HasOptions,
' CanUserAbort, IsOKButtonEnabled, Icon) keep no state and are recomputed on every read. For that
' reason each setter also raises change notifications for the derived names that read it, so bound
' controls re-query them.
Imports System.Windows
Imports System.ComponentModel
Imports Common.VB.Classes
Imports System.Drawing

Namespace Common.VB.Dialogs
Public Class CdMsgBoxViewModel
	Implements INotifyPropertyChanged

#Region "Constants"

	''' <summary>
	''' Each constant is the exact text passed to PropertyChanged, so it must match its property's
	''' name; renaming a property without its constant leaves bindings unrefreshed.
	''' </summary>
	Public Const CanUserAbortPropertyName As String = "CanUserAbort"
	Public Const CaptionPropertyName As String = "Caption"
	Public Const DetailsPropertyName As String = "Details"
	Public Const DetailsCaptionPropertyName As String = "DetailsCaption"
	Public Const HasDetailsPropertyName As String = "HasDetails"
	Public Const HasDetailsCaptionPropertyName As String = "HasDetailsCaption"
	Public Const HasOptionsPropertyName As String = "HasOptions"
	Public Const IconPropertyName As String = "Icon"
	Public Const IsCancelButtonVisiblePropertyName As String = "IsCancelButtonVisible"
	Public Const IsNoButtonVisiblePropertyName As String = "IsNoButtonVisible"
	Public Const IsOKButtonEnabledPropertyName As String = "IsOKButtonEnabled"
	Public Const IsOKButtonVisiblePropertyName As String = "IsOKButtonVisible"
	Public Const IsYesButtonVisiblePropertyName As String = "IsYesButtonVisible"
	Public Const MsgBoxButtonPropertyName As String = "MsgBoxButton"
	Public Const MsgBoxImagePropertyName As String = "MsgBoxImage"
	Public Const MsgBoxResultPropertyName As String = "MsgBoxResult"
	Public Const OptionsPropertyName As String = "Options"
	Public Const SelectedOptionPropertyName As String = "SelectedOption"
	Public Const TextPropertyName As String = "Text"

#End Region

#Region "Member variables"

	Private _Caption As String = ""

	Private _Details As String = ""

	Private _DetailsCaption As String = ""

	Private _MsgBoxButton As MessageBoxButton = MessageBoxButton.OK

	Private _MsgBoxImage As MessageBoxImage = MessageBoxImage.None

	Private _MsgBoxResult As MessageBoxResult = MessageBoxResult.None

	''' <summary>
	''' Nothing and an empty list both mean "no options", since HasOptions treats them the same.
	''' </summary>
	Private _Options As List(Of String) = Nothing

	''' <summary>
	''' -1 means no option is chosen; IsOKButtonEnabled treats any value of 0 or more as a choice.
	''' </summary>
	Private _SelectedOption As Integer = -1

	Private _Text As String = ""

#End Region

#Region "Properties"

	Public ReadOnly Property CanUserAbort As Boolean
		Get
			' False for YesNo or whenever options are shown, e.g. OKCancel with no options gives
			' True, OK with a two-item list gives False; And evaluates both sides, which is
			' harmless here because neither side has side effects.
			Return ((MsgBoxButton <> MessageBoxButton.YesNo) And Not HasOptions)
		End Get
	End Property

	Public Property Caption As String
		Get
			Return _Caption
		End Get
		Set(value As String)
			' Nothing is turned into "" before comparing, so the getter never returns Nothing and
			' switching between Nothing and "" raises no event.
			value = If(value, "")
			If Not String.Equals(value, _Caption) Then
				_Caption = value
				OnPropertyChanged(CaptionPropertyName)
			End If
		End Set
	End Property

	Public Property Details As String
		Get
			Return _Details
		End Get
		Set(value As String)
			value = If(value, "")
			If Not String.Equals(value, _Details) Then
				_Details = value
				OnPropertyChanged(DetailsPropertyName)
				' HasDetails is computed from Details, so it is announced here or bound visibility
				' would not update.
				OnPropertyChanged(HasDetailsPropertyName)
			End If
		End Set
	End Property

	Public Property DetailsCaption As String
		Get
			Return _DetailsCaption
		End Get
		Set(value As String)
			value = If(value, "")
			If Not String.Equals(value, _DetailsCaption) Then
				_DetailsCaption = value
				OnPropertyChanged(DetailsCaptionPropertyName)
				OnPropertyChanged(HasDetailsCaptionPropertyName)
			End If
		End Set
	End Property

	Public ReadOnly Property HasDetails As Boolean
		Get
			Return Not String.IsNullOrEmpty(Details)
		End Get
	End Property

	Public ReadOnly Property HasDetailsCaption As Boolean
		Get
			Return Not String.IsNullOrEmpty(DetailsCaption)
		End Get
	End Property

	Public ReadOnly Property HasOptions As Boolean
		Get
			' AndAlso stops before Count when Options is Nothing, avoiding a null dereference.
			Return (Not IsNothing(Options) AndAlso (Options.Count > 0))
		End Get
	End Property

	Public ReadOnly Property Icon As Icon
		Get
			' Maps the WPF image choice to a System.Drawing system icon; because
			' MessageBoxImage.Error and Stop share Hand's value, Information shares Asterisk's,
			' and Warning shares Exclamation's, those aliases hit the same cases, while None falls
			' to Nothing.
			Select Case MsgBoxImage
				Case MessageBoxImage.Asterisk
					Return SystemIcons.Asterisk
				Case MessageBoxImage.Hand
					Return SystemIcons.Error
				Case MessageBoxImage.Exclamation
					Return SystemIcons.Exclamation
				Case MessageBoxImage.Question
					Return SystemIcons.Question
				Case Else
					Return Nothing
			End Select
		End Get
	End Property

	Public ReadOnly Property IsCancelButtonVisible As Boolean
		Get
			' Example: YesNoCancel shows Yes, No and Cancel; OK shows only OK; YesNo shows no
			' Cancel button.
			Return ((MsgBoxButton = MessageBoxButton.OKCancel) Or (MsgBoxButton = MessageBoxButton.YesNoCancel))
		End Get
	End Property

	Public ReadOnly Property IsNoButtonVisible As Boolean
		Get
			Return ((MsgBoxButton = MessageBoxButton.YesNo) Or (MsgBoxButton = MessageBoxButton.YesNoCancel))
		End Get
	End Property

	Public ReadOnly Property IsOKButtonEnabled As Boolean
		Get
			' Not binds tighter than Or, so this reads (no options) or (a selection made): with
			' three options and SelectedOption -1 it is False, after selecting index 0 it is True.
			Return (Not HasOptions Or (SelectedOption >= 0))
		End Get
	End Property

	Public ReadOnly Property IsOKButtonVisible As Boolean
		Get
			Return ((MsgBoxButton = MessageBoxButton.OK) Or (MsgBoxButton = MessageBoxButton.OKCancel))
		End Get
	End Property

	Public ReadOnly Property IsYesButtonVisible As Boolean
		Get
			Return ((MsgBoxButton = MessageBoxButton.YesNo) Or (MsgBoxButton = MessageBoxButton.YesNoCancel))
		End Get
	End Property

	Public Property MsgBoxButton As MessageBoxButton
		Get
			Return _MsgBoxButton
		End Get
		Set(value As MessageBoxButton)
			' Every derived property that reads MsgBoxButton must be announced in this block; a
			' new one added without its name here would go stale in the view.
			If value <> _MsgBoxButton Then
				_MsgBoxButton = value
				OnPropertyChanged(MsgBoxButtonPropertyName)
				OnPropertyChanged(IsCancelButtonVisiblePropertyName)
				OnPropertyChanged(IsNoButtonVisiblePropertyName)
				OnPropertyChanged(IsOKButtonVisiblePropertyName)
				OnPropertyChanged(CanUserAbortPropertyName)
				OnPropertyChanged(IsYesButtonVisiblePropertyName)
				OnPropertyChanged(IsOKButtonEnabledPropertyName)
			End If
		End Set
	End Property

	Public Property MsgBoxImage As MessageBoxImage
		Get
			Return _MsgBoxImage
		End Get
		Set(value As MessageBoxImage)
			If value <> _MsgBoxImage Then
				_MsgBoxImage = value
				OnPropertyChanged(MsgBoxImagePropertyName)
				OnPropertyChanged(IconPropertyName)
			End If
		End Set
	End Property

	Public Property MsgBoxResult As MessageBoxResult
		Get
			Return _MsgBoxResult
		End Get
		Set(value As MessageBoxResult)
			If value <> _MsgBoxResult Then
				_MsgBoxResult = value
				OnPropertyChanged(MsgBoxResultPropertyName)
				OnPropertyChanged(IsOKButtonEnabledPropertyName)
			End If
		End Set
	End Property

	Public Property Options As List(Of String)
		Get
			Return _Options
		End Get
		Set(value As List(Of String))
			' No equality check, so assigning even the same list always notifies; a List does not
			' announce in-place edits, so callers must reassign the list to refresh HasOptions and
			' the button state, and SelectedOption is left as it was.
			_Options = value
			OnPropertyChanged(OptionsPropertyName)
			OnPropertyChanged(HasOptionsPropertyName)
			OnPropertyChanged(CanUserAbortPropertyName)
			OnPropertyChanged(IsOKButtonEnabledPropertyName)
		End Set
	End Property

	Public Property SelectedOption As Integer
		Get
			Return _SelectedOption
		End Get
		Set(value As Integer)
			' The index is not checked against Options.Count, so any value of 0 or more enables
			' OK.
			If value <> _SelectedOption Then
				_SelectedOption = value
				OnPropertyChanged(SelectedOptionPropertyName)
				OnPropertyChanged(IsOKButtonEnabledPropertyName)
			End If
		End Set
	End Property

	Public Property Text As String
		Get
			Return _Text
		End Get
		Set(value As String)
			value = If(value, "")
			If Not String.Equals(value, _Text) Then
				_Text = value
				OnPropertyChanged(TextPropertyName)
			End If
		End Set
	End Property

#End Region

#Region "Eventhandler"

	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	''' <summary>
	''' RaiseEvent does nothing when no handler is attached, so setters can call this before any
	''' view binds.
	''' </summary>
	Private Sub OnPropertyChanged(pstrPropertyName As String)
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
	End Sub

#End Region

End Class
End Namespace
