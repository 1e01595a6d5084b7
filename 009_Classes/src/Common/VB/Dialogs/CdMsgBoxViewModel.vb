' Backs a WPF message-box dialog: settable state such as caption, text, details, button set,
' image, result and an option list is held in fields, and read-only properties derive button
' visibility, OK enablement, the icon and abort ability from it. Each setter raises
' PropertyChanged for its own name and for the derived properties it affects, so a bound view
' refreshes them together. String setters turn Nothing into an empty string and raise nothing when
' the value is unchanged. The name constants hold the exact property names used in those
' notifications.
Imports System.ComponentModel
Imports System.Windows

Namespace Common.VB.Dialogs
    Public Class CdMsgBoxViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' These texts must match the property names; renaming a property without its constant
        ''' sends notifications a binding will not recognise.
        ''' </summary>
        Public Const CanUserAbortPropertyName As String = "CanUserAbort"
        Public Const CaptionPropertyName As String = "Caption"
        Public Const DetailsCaptionPropertyName As String = "DetailsCaption"
        Public Const DetailsPropertyName As String = "Details"
        Public Const HasDetailsCaptionPropertyName As String = "HasDetailsCaption"
        Public Const HasDetailsPropertyName As String = "HasDetails"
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

        Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

        Public ReadOnly Property CanUserAbort As Boolean
            Get
                ' False for Yes/No dialogs and whenever options are present; e.g. OKCancel without
                ' options gives True, OK with two options gives False.
                Return (MsgBoxButton <> MessageBoxButton.YesNo) And Not HasOptions
            End Get
        End Property

        Private _Caption As String = ""
        Public Property Caption As String
            Get
                Return _Caption
            End Get
            Set(value As String)
                ' Nothing is stored as "", so the getter never returns Nothing and clearing twice
                ' raises one notification.
                Dim strValue = If(value, "")
                If Not String.Equals(strValue, _Caption) Then
                    _Caption = strValue
                    OnPropertyChanged(CaptionPropertyName)
                End If
            End Set
        End Property

        Private _Details As String = ""
        Public Property Details As String
            Get
                Return _Details
            End Get
            Set(value As String)
                Dim strValue = If(value, "")
                If Not String.Equals(strValue, _Details) Then
                    _Details = strValue
                    OnPropertyChanged(DetailsPropertyName)
                    ' HasDetails is derived from Details, so it is announced together with it.
                    OnPropertyChanged(HasDetailsPropertyName)
                End If
            End Set
        End Property

        Private _DetailsCaption As String = ""
        Public Property DetailsCaption As String
            Get
                Return _DetailsCaption
            End Get
            Set(value As String)
                Dim strValue = If(value, "")
                If Not String.Equals(strValue, _DetailsCaption) Then
                    _DetailsCaption = strValue
                    OnPropertyChanged(DetailsCaptionPropertyName)
                    ' HasDetailsCaption depends on DetailsCaption and is announced with it.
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
                ' A Nothing list and an empty list both count as having no options.
                Return Not IsNothing(Options) AndAlso Options.Count > 0
            End Get
        End Property

        Public ReadOnly Property Icon As System.Drawing.Icon
            Get
                ' MessageBoxImage has aliases with the same values (Information = Asterisk,
                ' Warning = Exclamation, Hand and Stop = Error), so those also get an icon; None
                ' and any other value give Nothing.
                Select Case MsgBoxImage
                    Case MessageBoxImage.Asterisk
                        Return System.Drawing.SystemIcons.Asterisk
                    Case MessageBoxImage.Error
                        Return System.Drawing.SystemIcons.Error
                    Case MessageBoxImage.Exclamation
                        Return System.Drawing.SystemIcons.Exclamation
                    Case MessageBoxImage.Question
                        Return System.Drawing.SystemIcons.Question
                    Case Else
                        Return Nothing
                End Select
            End Get

        End Property

        Public ReadOnly Property IsCancelButtonVisible As Boolean
            Get
                ' Cancel appears only for OKCancel and YesNoCancel.
                Return MsgBoxButton = MessageBoxButton.OKCancel Or MsgBoxButton = MessageBoxButton.YesNoCancel
            End Get
        End Property

        Public ReadOnly Property IsNoButtonVisible As Boolean
            Get
                Return MsgBoxButton = MessageBoxButton.YesNo Or MsgBoxButton = MessageBoxButton.YesNoCancel
            End Get
        End Property

        Public ReadOnly Property IsOKButtonEnabled As Boolean
            Get
                ' With options, OK is enabled only once one is chosen; e.g. two options and
                ' SelectedOption -1 give False, selecting index 0 gives True. Without options it
                ' is always enabled.
                Return Not HasOptions Or SelectedOption >= 0
            End Get
        End Property

        Public ReadOnly Property IsOKButtonVisible As Boolean
            Get
                ' OK shows only for OK and OKCancel, so a YesNoCancel dialog has no OK button.
                Return MsgBoxButton = MessageBoxButton.OK Or MsgBoxButton = MessageBoxButton.OKCancel
            End Get
        End Property

        Public ReadOnly Property IsYesButtonVisible As Boolean
            Get
                Return MsgBoxButton = MessageBoxButton.YesNo Or MsgBoxButton = MessageBoxButton.YesNoCancel
            End Get
        End Property

        Private _MsgBoxButton As MessageBoxButton = MessageBoxButton.OK
        Public Property MsgBoxButton As MessageBoxButton
            Get
                Return _MsgBoxButton
            End Get
            Set(value As MessageBoxButton)
                ' Every derived property that reads the button set is announced after the change.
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

        Private _MsgBoxImage As MessageBoxImage = MessageBoxImage.None
        Public Property MsgBoxImage As MessageBoxImage
            Get
                Return _MsgBoxImage
            End Get
            Set(value As MessageBoxImage)
                If value <> _MsgBoxImage Then
                    _MsgBoxImage = value
                    OnPropertyChanged(MsgBoxImagePropertyName)
                    ' Icon is derived from the image, so it is announced with it.
                    OnPropertyChanged(IconPropertyName)
                End If
            End Set
        End Property

        Private _MsgBoxResult As MessageBoxResult = MessageBoxResult.None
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

        Private _Options As List(Of String) = Nothing
        Public Property Options As List(Of String)
            Get
                Return _Options
            End Get
            Set(value As List(Of String))
                ' No equality check: assigning always notifies, even with the same list. Adding to
                ' or removing from the current list raises nothing, and SelectedOption is not
                ' reset here.
                _Options = value
                OnPropertyChanged(OptionsPropertyName)
                OnPropertyChanged(HasOptionsPropertyName)
                OnPropertyChanged(CanUserAbortPropertyName)
                OnPropertyChanged(IsOKButtonEnabledPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' -1 means no option chosen, which keeps OK disabled while options are shown.
        ''' </summary>
        Private _SelectedOption As Integer = -1
        Public Property SelectedOption As Integer
            Get
                Return _SelectedOption
            End Get
            Set(value As Integer)
                If value <> _SelectedOption Then
                    _SelectedOption = value
                    OnPropertyChanged(SelectedOptionPropertyName)
                    OnPropertyChanged(IsOKButtonEnabledPropertyName)
                End If
            End Set
        End Property

        Private _Text As String = ""
        Public Property Text As String
            Get
                Return _Text
            End Get
            Set(value As String)
                Dim strValue = If(value, "")
                If Not String.Equals(strValue, _Text) Then
                    _Text = strValue
                    OnPropertyChanged(TextPropertyName)
                End If
            End Set
        End Property

        Private Sub OnPropertyChanged(pstrPropertyName As String)
            ' The event is raised synchronously on the caller's thread with this instance as
            ' sender.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
        End Sub

    End Class

End Namespace
