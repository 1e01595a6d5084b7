Option Strict On

Imports System.ComponentModel
Imports System.Windows

Namespace Common.VB.Dialogs
	''' <summary>
	''' Represents the view-model for the dialog window.
	''' </summary>
	Public Class CdMsgBoxViewModel
		Implements INotifyPropertyChanged

#Region "INotifyPropertyChanged"

		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region ' "INotifyPropertyChanged"

#Region "Properties"

		Public Const CanUserAbortPropertyName As String = "CanUserAbort"

		Public ReadOnly Property CanUserAbort() As Boolean
			Get
				' False when the buttons are YesNo or when options are offered. Not applies to the
				' whole comparison, so this reads as (button is not YesNo) and (no options). Both
				' MsgBoxButton and Options raise this name when they change.
				Return Not MsgBoxButton = MessageBoxButton.YesNo And Not HasOptions
			End Get
		End Property

		''' <summary>
		''' Gets or sets the dialog caption.
		''' </summary>
		Public Const CaptionPropertyName As String = "Caption"

		Private _Caption As String = ""

		Public Property Caption() As String
			Get
				Return _Caption
			End Get
			Set(ByVal value As String)
				' Nothing is stored as an empty string, so the getter never returns Nothing. An
				' unchanged value raises no event.
				Dim strVal = If(value, "")
				If Not String.Equals(strVal, _Caption) Then
					_Caption = strVal
					OnPropertyChanged(CaptionPropertyName)
				End If
			End Set
		End Property

		''' <summary>
		''' Gets or sets the details text value.
		''' </summary>
		Public Const DetailsPropertyName As String = "Details"

		Private _Details As String = ""

		Public Property Details() As String
			Get
				Return _Details
			End Get
			Set(ByVal value As String)
				Dim strVal = If(value, "")
				If Not String.Equals(strVal, _Details) Then
					_Details = strVal
					OnPropertyChanged(DetailsPropertyName)
					' HasDetails is derived from Details and must be raised with it, or a binding
					' to it keeps the old value.
					OnPropertyChanged(HasDetailsPropertyName)
				End If
			End Set
		End Property

		''' <summary>
		''' Gets or sets the custom details caption.
		''' </summary>
		Public Const DetailsCaptionPropertyName As String = "DetailsCaption"

		Private _DetailsCaption As String = ""

		Public Property DetailsCaption() As String
			Get
				Return _DetailsCaption
			End Get
			Set(ByVal value As String)
				Dim strVal = If(value, "")
				If Not String.Equals(strVal, _DetailsCaption) Then
					_DetailsCaption = strVal
					OnPropertyChanged(DetailsCaptionPropertyName)
					OnPropertyChanged(HasDetailsCaptionPropertyName)
				End If
			End Set
		End Property

		''' <summary>
		''' Gets a value indicating whether the message contains details.
		''' </summary>
		Public Const HasDetailsPropertyName As String = "HasDetails"

		''' <summary>
		''' Gets a value indicating whether the message contained custom details caption.
		''' </summary>
		Public Const HasDetailsCaptionPropertyName As String = "HasDetailsCaption"

		Public ReadOnly Property HasDetails() As Boolean
			Get
				Return Not String.IsNullOrEmpty(Details)
			End Get
		End Property

		Public ReadOnly Property HasDetailsCaption() As Boolean
			Get
				Return Not String.IsNullOrEmpty(DetailsCaption)
			End Get
		End Property

		''' <summary>
		''' Gets a value indicating whether availables options to be selected has been set.
		''' </summary>
		Public Const HasOptionsPropertyName As String = "HasOptions"

		Public ReadOnly Property HasOptions() As Boolean
			Get
				' A Nothing list and an empty list both count as no options.
				Return Not IsNothing(Options) AndAlso Options.Count > 0
			End Get
		End Property

		''' <summary>
		''' Gets the associated icon with the current message image type.
		''' </summary>
		Public Const IconPropertyName As String = "Icon"

		Public ReadOnly Property Icon() As System.Drawing.Icon
			Get
				' WPF enum aliases share these values: Hand and Stop match Error, Warning matches
				' Exclamation, and Information matches Asterisk. None falls through to Nothing.
				Select Case MsgBoxImage
					Case MessageBoxImage.[Error]
						Return System.Drawing.SystemIcons.[Error]

					Case MessageBoxImage.Question
						Return System.Drawing.SystemIcons.Question

					Case MessageBoxImage.Exclamation
						Return System.Drawing.SystemIcons.Exclamation

					Case MessageBoxImage.Asterisk
						Return System.Drawing.SystemIcons.Asterisk

					Case Else
						Return Nothing
				End Select
			End Get

		End Property

		''' <summary>
		''' Gets a value indicating whether the cancel button is visible.
		''' </summary>
		Public Const IsCancelButtonVisiblePropertyName As String = "IsCancelButtonVisible"

		Public ReadOnly Property IsCancelButtonVisible() As Boolean
			Get
				Return MsgBoxButton = MessageBoxButton.OKCancel Or MsgBoxButton = MessageBoxButton.YesNoCancel
			End Get
		End Property

		''' <summary>
		''' Gets a value indicating whether the no button is visible.
		''' </summary>
		Public Const IsNoButtonVisiblePropertyName As String = "IsNoButtonVisible"

		Public ReadOnly Property IsNoButtonVisible() As Boolean
			Get
				Return MsgBoxButton = MessageBoxButton.YesNo Or MsgBoxButton = MessageBoxButton.YesNoCancel
			End Get
		End Property

		''' <summary>
		''' Gets a value indicating whether the ok button is enabled.
		''' </summary>
		Public Const IsOKButtonEnabledPropertyName As String = "IsOKButtonEnabled"

		Public ReadOnly Property IsOKButtonEnabled() As Boolean
			Get
				' With options set, OK stays disabled until an index is selected, and -1 means no
				' selection. Without options it is always enabled.
				Return Not HasOptions Or SelectedOption >= 0
			End Get
		End Property

		''' <summary>
		''' Gets a value indicating whether the ok button is visible.
		''' </summary>
		Public Const IsOKButtonVisiblePropertyName As String = "IsOKButtonVisible"

		Public ReadOnly Property IsOKButtonVisible() As Boolean
			Get
				' YesNo and YesNoCancel show no OK button, so IsOKButtonEnabled matters only for
				' OK and OKCancel.
				Return MsgBoxButton = MessageBoxButton.OK Or MsgBoxButton = MessageBoxButton.OKCancel
			End Get
		End Property

		''' <summary>
		''' Gets a value indicating whether the yes button is visible.
		''' </summary>
		Public Const IsYesButtonVisiblePropertyName As String = "IsYesButtonVisible"

		Public ReadOnly Property IsYesButtonVisible() As Boolean
			Get
				Return MsgBoxButton = MessageBoxButton.YesNo Or MsgBoxButton = MessageBoxButton.YesNoCancel
			End Get
		End Property

		''' <summary>
		''' Gets or sets the MsgBoxButton. 
		''' </summary>
		Public Const MsgBoxButtonPropertyName As String = "MsgBoxButton"

		Private _MsgBoxButton As MessageBoxButton = MessageBoxButton.OK

		Public Property MsgBoxButton() As MessageBoxButton
			Get
				Return _MsgBoxButton
			End Get
			Set(ByVal value As MessageBoxButton)
				' Every property derived from the button set is raised here. A new derived
				' property needs its name added to this list.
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

		''' <summary>
		''' Gets or sets the MsgBoxImage. 
		''' </summary>
		Public Const MsgBoxImagePropertyName As String = "MsgBoxImage"

		Private _MsgBoxImage As MessageBoxImage = MessageBoxImage.None

		Public Property MsgBoxImage() As MessageBoxImage
			Get
				Return _MsgBoxImage
			End Get
			Set(ByVal value As MessageBoxImage)
				If value <> _MsgBoxImage Then
					_MsgBoxImage = value
					OnPropertyChanged(MsgBoxImagePropertyName)
					OnPropertyChanged(IconPropertyName)
				End If
			End Set
		End Property

		''' <summary>
		''' Gets or sets the MsgBoxResult. 
		''' </summary>
		Public Const MsgBoxResultPropertyName As String = "MsgBoxResult"

		Private _MsgBoxResult As MessageBoxResult = MessageBoxResult.None

		Public Property MsgBoxResult() As MessageBoxResult
			Get
				Return _MsgBoxResult
			End Get
			Set(ByVal value As MessageBoxResult)
				If value <> _MsgBoxResult Then
					_MsgBoxResult = value
					OnPropertyChanged(MsgBoxResultPropertyName)
					OnPropertyChanged(IsOKButtonEnabledPropertyName)
				End If
			End Set
		End Property

		''' <summary>
		''' Gets a list containing the available options to be selected.
		''' </summary>
		Public Const OptionsPropertyName As String = "Options"

		Private _Options As List(Of String) = Nothing

		Public Property Options() As List(Of String)
			Get
				Return _Options
			End Get
			Set(ByVal value As List(Of String))
				' There is no equality check, so assigning the same list again raises all
				' dependents. That is the way to refresh after changing its contents, since
				' List(Of String) raises nothing itself.
				_Options = value
				OnPropertyChanged(OptionsPropertyName)
				OnPropertyChanged(HasOptionsPropertyName)
				OnPropertyChanged(CanUserAbortPropertyName)
				OnPropertyChanged(IsOKButtonEnabledPropertyName)
			End Set
		End Property

		''' <summary>
		''' Gets the index of the selected option.
		''' </summary>
		Public Const SelectedOptionPropertyName As String = "SelectedOption"

		''' <summary>
		''' Setting Options does not reset this index.
		''' </summary>
		Private _SelectedOption As Integer = -1

		Public Property SelectedOption() As Integer
			Get
				Return _SelectedOption
			End Get
			Set(ByVal value As Integer)
				If value <> _SelectedOption Then
					_SelectedOption = value
					OnPropertyChanged(SelectedOptionPropertyName)
					OnPropertyChanged(IsOKButtonEnabledPropertyName)
				End If
			End Set
		End Property

		''' <summary>
		''' Gets or sets the message text.
		''' </summary>
		Public Const TextPropertyName As String = "Text"

		Private _Text As String = ""

		Public Property Text() As String
			Get
				Return _Text
			End Get
			Set(ByVal value As String)
				Dim strVal = If(value, "")
				If Not String.Equals(strVal, _Text) Then
					_Text = strVal
					OnPropertyChanged(TextPropertyName)
				End If
			End Set
		End Property

#End Region ' "Properties"

		''' <summary>
		''' Names passed here must match the public property names, which the PropertyName constants
		''' hold.
		''' </summary>
		Private Sub OnPropertyChanged(ByVal pstrPropertyName As String)
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
		End Sub

	End Class
End Namespace
