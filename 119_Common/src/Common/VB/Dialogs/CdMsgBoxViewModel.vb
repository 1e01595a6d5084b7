' Backs a WPF-style message box with bindable state: callers set the caption, text, optional
' details, a button set, an image and an optional list of choices, and the view reads derived
' flags for which buttons show, whether OK is enabled and which system icon to draw. Every setter
' stores its value and then raises PropertyChanged for itself and for each derived read-only
' property that depends on it, because those derived properties have no fields and would otherwise
' never refresh in the view. SelectedOption and MsgBoxResult carry the user's answer back to the
' caller.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows

Namespace Common.VB.Dialogs

    Public Class CdMsgBoxViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' These names are passed to PropertyChanged, so each must match its property's name
        ''' exactly, or bindings to that property stop updating.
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

        ''' <summary>
        ''' Text fields start as empty strings and their setters turn Nothing into "", so the
        ''' getters never return Nothing.
        ''' </summary>
        Private _Caption As String = ""
        Private _Details As String = ""
        Private _DetailsCaption As String = ""
        Private _MsgBoxButton As MessageBoxButton = MessageBoxButton.OK
        Private _MsgBoxImage As MessageBoxImage = MessageBoxImage.None
        Private _MsgBoxResult As MessageBoxResult = MessageBoxResult.None
        ''' <summary>
        ''' Options Nothing and SelectedOption -1 together mean no choice list is shown and nothing
        ''' is selected.
        ''' </summary>
        Private _Options As List(Of String) = Nothing
        Private _SelectedOption As Integer = -1
        Private _Text As String = ""

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public ReadOnly Property CanUserAbort() As Boolean
            Get
                ' Only OK, OKCancel and YesNoCancel without options count as abortable; YesNo or
                ' any non-empty option list forces a real answer.
                Return (Not (Me.MsgBoxButton = MessageBoxButton.YesNo)) And (Not Me.HasOptions)
            End Get
        End Property

        Public Property Caption() As String
            Get
                Return _Caption
            End Get
            Set(value As String)
                ' A Nothing value is stored as "", and an equal value raises no event.
                Dim strValue As String = If(value, "")

                If Not String.Equals(strValue, _Caption) Then
                    _Caption = strValue
                    OnPropertyChanged(CaptionPropertyName)
                End If

            End Set
        End Property

        Public Property Details() As String
            Get
                Return _Details
            End Get
            Set(value As String)
                Dim strValue As String = If(value, "")

                If Not String.Equals(strValue, _Details) Then
                    _Details = strValue
                    OnPropertyChanged(DetailsPropertyName)
                    ' HasDetails is computed from Details, so it is announced here for the view to
                    ' re-read it.
                    OnPropertyChanged(HasDetailsPropertyName)
                End If

            End Set
        End Property

        Public Property DetailsCaption() As String
            Get
                Return _DetailsCaption
            End Get
            Set(value As String)
                Dim strValue As String = If(value, "")

                If Not String.Equals(strValue, _DetailsCaption) Then
                    _DetailsCaption = strValue
                    OnPropertyChanged(DetailsCaptionPropertyName)
                    OnPropertyChanged(HasDetailsCaptionPropertyName)
                End If

            End Set
        End Property

        Public ReadOnly Property HasDetails() As Boolean
            Get
                Return Not String.IsNullOrEmpty(Me.Details)
            End Get
        End Property

        Public ReadOnly Property HasDetailsCaption() As Boolean
            Get
                Return Not String.IsNullOrEmpty(Me.DetailsCaption)
            End Get
        End Property

        Public ReadOnly Property HasOptions() As Boolean
            Get
                ' A list that is set but holds zero items counts as no options.
                Return ((Not IsNothing(Me.Options)) AndAlso Me.Options.Count > 0)
            End Get
        End Property

        Public ReadOnly Property Icon() As Drawing.Icon
            Get
                ' WPF gives Information the same value as Asterisk, Warning the same as
                ' Exclamation and Hand and Stop the same as Error, so those aliases land in these
                ' cases too; None falls to Else and yields no icon.
                Select Case Me.MsgBoxImage
                    Case MessageBoxImage.Asterisk
                        Return SystemIcons.Asterisk
                    Case MessageBoxImage.Error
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

        Public ReadOnly Property IsCancelButtonVisible() As Boolean
            Get
                ' Button sets map as follows: OK shows only OK, OKCancel shows OK and Cancel,
                ' YesNo shows Yes and No, and YesNoCancel shows Yes, No and Cancel.
                Return (Me.MsgBoxButton = MessageBoxButton.OKCancel) Or (Me.MsgBoxButton = MessageBoxButton.YesNoCancel)
            End Get
        End Property

        Public ReadOnly Property IsNoButtonVisible() As Boolean
            Get
                Return (Me.MsgBoxButton = MessageBoxButton.YesNo) Or (Me.MsgBoxButton = MessageBoxButton.YesNoCancel)
            End Get
        End Property

        Public ReadOnly Property IsOKButtonEnabled() As Boolean
            Get
                ' With three options and SelectedOption -1 this is False; setting SelectedOption
                ' to 0 makes it True. Without options it is always True.
                Return (Not Me.HasOptions) Or (Me.SelectedOption >= 0)
            End Get
        End Property

        Public ReadOnly Property IsOKButtonVisible() As Boolean
            Get
                Return (Me.MsgBoxButton = MessageBoxButton.OK) Or (Me.MsgBoxButton = MessageBoxButton.OKCancel)
            End Get
        End Property

        Public ReadOnly Property IsYesButtonVisible() As Boolean
            Get
                Return (Me.MsgBoxButton = MessageBoxButton.YesNo) Or (Me.MsgBoxButton = MessageBoxButton.YesNoCancel)
            End Get
        End Property

        Public Property MsgBoxButton() As MessageBoxButton
            Get
                Return Me._MsgBoxButton
            End Get
            Set(value As MessageBoxButton)

                ' Each flag below is derived from MsgBoxButton, so all of them are raised after
                ' the button set changes.
                If Not value = _MsgBoxButton Then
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

        Public Property MsgBoxImage() As MessageBoxImage
            Get
                Return _MsgBoxImage
            End Get
            Set(value As MessageBoxImage)
                If Not value = _MsgBoxImage Then
                    _MsgBoxImage = value
                    OnPropertyChanged(MsgBoxImagePropertyName)
                    OnPropertyChanged(IconPropertyName)
                End If
            End Set
        End Property

        Public Property MsgBoxResult() As MessageBoxResult
            Get
                Return Me._MsgBoxResult
            End Get
            Set(value As MessageBoxResult)
                If Not value = _MsgBoxResult Then
                    _MsgBoxResult = value
                    OnPropertyChanged(MsgBoxResultPropertyName)
                    OnPropertyChanged(IsOKButtonEnabledPropertyName)
                End If
            End Set
        End Property

        Public Property Options() As List(Of String)
            Get
                Return Me._Options
            End Get
            Set(value As List(Of String))
                ' The list is stored without an equality check, so every assignment raises all
                ' four events. Adding or removing items in the same list instance later raises
                ' nothing, and HasOptions and its dependents are not re-read.
                Me._Options = value

                OnPropertyChanged(OptionsPropertyName)
                OnPropertyChanged(HasOptionsPropertyName)
                OnPropertyChanged(CanUserAbortPropertyName)
                OnPropertyChanged(IsOKButtonEnabledPropertyName)
            End Set
        End Property

        Public Property SelectedOption() As Integer
            Get
                Return Me._SelectedOption
            End Get
            Set(value As Integer)
                ' Any value of 0 or more enables OK; the value is not compared with the number of
                ' Options.
                If Not value = Me._SelectedOption Then
                    Me._SelectedOption = value
                    OnPropertyChanged(SelectedOptionPropertyName)
                    OnPropertyChanged(IsOKButtonEnabledPropertyName)
                End If

            End Set
        End Property

        Public Property Text() As String
            Get
                Return _Text
            End Get
            Set(value As String)
                Dim strValue As String = If(value, "")

                If Not String.Equals(strValue, _Text) Then
                    _Text = strValue
                    OnPropertyChanged(TextPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Shared by every setter to raise the interface event with this instance as sender.
        ''' </summary>
        Private Sub OnPropertyChanged(ByVal pstrPropertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
        End Sub

    End Class

End Namespace
