' Holds the state of a custom message box for WPF binding: its caption, text, optional details,
' button set, image, optional list of choices and chosen result. Stored properties normalise and
' compare the incoming value, then raise PropertyChanged for themselves and for every calculated
' property derived from them. A view bound to button visibility, the icon or the OK-enabled state
' therefore refreshes even though those properties have no setters. All notifications go through
' OnPropertyChanged, using the name constants declared below.
Imports System.Windows

Namespace Common.VB.Dialogs

    Public Class CdMsgBoxViewModel
        Implements System.ComponentModel.INotifyPropertyChanged

#Region "Implementation of INotifyPropertyChanged"
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Private Members"
        ''' <summary>
        ''' Name constants let a setter announce a calculated property by name; the calculated ones
        ''' (CanUserAbort, HasDetails, HasOptions, Icon and the button flags) have only a constant
        ''' and no backing field.
        ''' </summary>
        Public Const CanUserAbortPropertyName As String = "CanUserAbort"

        Public Const CaptionPropertyName As String = "Caption"
        Private _Caption As String = ""

        Public Const DetailsPropertyName As String = "Details"
        Private _Details As String = ""

        Public Const DetailsCaptionPropertyName As String = "DetailsCaption"
        Private _DetailsCaption As String = ""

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
        Private _MsgBoxButton As MessageBoxButton = MessageBoxButton.OK

        Public Const MsgBoxImagePropertyName As String = "MsgBoxImage"
        Private _MsgBoxImage As MessageBoxImage = MessageBoxImage.None

        Public Const MsgBoxResultPropertyName As String = "MsgBoxResult"
        Private _MsgBoxResult As MessageBoxResult = MessageBoxResult.None

        Public Const OptionsPropertyName As String = "Options"
        Private _Options As List(Of String) = Nothing

        Public Const SelectedOptionPropertyName As String = "SelectedOption"
        ''' <summary>
        ''' -1 means no option is chosen; while options exist, this keeps IsOKButtonEnabled False
        ''' until a choice is made.
        ''' </summary>
        Private _SelectedOption As Integer = -1

        Public Const TextPropertyName As String = "Text"
        Private _Text As String = ""
#End Region

#Region "Properties"
        Public Property Caption As String
            Get
                Return _Caption
            End Get
            Set(value As String)
                ' Nothing is stored as an empty string, so the getter never returns Nothing, and
                ' the ordinal comparison below suppresses notifications when nothing effectively
                ' changed; e.g. setting Nothing over an empty caption raises no event.
                Dim lstrValue As String = If(value, "")
                If Not String.Equals(lstrValue, _Caption) Then
                    _Caption = lstrValue
                    Call Me.OnPropertyChanged(CaptionPropertyName)
                End If
            End Set
        End Property

        Public Property Details As String
            Get
                Return _Details
            End Get
            Set(value As String)
                Dim lstrValue As String = If(value, "")
                If Not String.Equals(lstrValue, _Details) Then
                    _Details = lstrValue
                    Call Me.OnPropertyChanged(DetailsPropertyName)
                    ' HasDetails is computed from Details, so its binding is refreshed here too.
                    Call Me.OnPropertyChanged(HasDetailsPropertyName)
                End If
            End Set
        End Property

        Public Property DetailsCaption As String
            Get
                Return _DetailsCaption
            End Get
            Set(value As String)
                Dim lstrValue As String = If(value, "")
                If Not String.Equals(lstrValue, _DetailsCaption) Then
                    _DetailsCaption = lstrValue
                    Call Me.OnPropertyChanged(DetailsCaptionPropertyName)
                    ' HasDetailsCaption is computed from DetailsCaption and needs the same
                    ' refresh.
                    Call Me.OnPropertyChanged(HasDetailsCaptionPropertyName)
                End If
            End Set
        End Property

        Public Property MsgBoxButton As MessageBoxButton
            Get
                Return _MsgBoxButton
            End Get
            Set(value As MessageBoxButton)
                ' Every button-derived property is re-announced, since each visibility flag,
                ' CanUserAbort and the OK state are read from MsgBoxButton.
                If value <> _MsgBoxButton Then
                    _MsgBoxButton = value
                    Call Me.OnPropertyChanged(MsgBoxButtonPropertyName)
                    Call Me.OnPropertyChanged(IsCancelButtonVisiblePropertyName)
                    Call Me.OnPropertyChanged(IsNoButtonVisiblePropertyName)
                    Call Me.OnPropertyChanged(IsOKButtonVisiblePropertyName)
                    Call Me.OnPropertyChanged(CanUserAbortPropertyName)
                    Call Me.OnPropertyChanged(IsYesButtonVisiblePropertyName)
                    Call Me.OnPropertyChanged(IsOKButtonEnabledPropertyName)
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
                    Call Me.OnPropertyChanged(MsgBoxImagePropertyName)
                    ' Icon is computed from MsgBoxImage and has no setter of its own to raise
                    ' this.
                    Call Me.OnPropertyChanged(IconPropertyName)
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
                    Call Me.OnPropertyChanged(MsgBoxResultPropertyName)
                    Call Me.OnPropertyChanged(IsOKButtonEnabledPropertyName)
                End If
            End Set
        End Property

        Public Property Options As List(Of String)
            Get
                Return _Options
            End Get
            Set(value As List(Of String))
                ' There is no equality check, so assigning the same list again still raises every
                ' notification. Changes made inside the list raise nothing, so bindings to
                ' HasOptions, CanUserAbort and IsOKButtonEnabled update only when the property
                ' itself is assigned.
                _Options = value
                Call Me.OnPropertyChanged(OptionsPropertyName)
                Call Me.OnPropertyChanged(HasOptionsPropertyName)
                Call Me.OnPropertyChanged(CanUserAbortPropertyName)
                Call Me.OnPropertyChanged(IsOKButtonEnabledPropertyName)
            End Set
        End Property

        Public Property SelectedOption As Integer
            Get
                Return _SelectedOption
            End Get
            Set(value As Integer)
                If value <> _SelectedOption Then
                    _SelectedOption = value
                    Call Me.OnPropertyChanged(SelectedOptionPropertyName)
                    Call Me.OnPropertyChanged(IsOKButtonEnabledPropertyName)
                End If
            End Set
        End Property

        Public Property Text As String
            Get
                Return _Text
            End Get
            Set(value As String)
                Dim lstrValue As String = If(value, "")
                If Not String.Equals(lstrValue, _Text) Then
                    _Text = lstrValue
                    Call Me.OnPropertyChanged(TextPropertyName)
                End If
            End Set
        End Property
#End Region

#Region "Calculated Properties"
        Public ReadOnly Property CanUserAbort As Boolean
            Get
                ' Not binds after the comparison, so this is True only when the buttons are not
                ' YesNo and no options exist; e.g. YesNoCancel without options gives True, YesNo
                ' gives False, and any non-empty option list gives False.
                Return Not Me.MsgBoxButton = MessageBoxButton.YesNo And Not Me.HasOptions
            End Get
        End Property

        Public ReadOnly Property HasDetails As Boolean
            Get
                Return Not String.IsNullOrEmpty(Me.Details)
            End Get
        End Property

        Public ReadOnly Property HasDetailsCaption As Boolean
            Get
                Return Not String.IsNullOrEmpty(Me.DetailsCaption)
            End Get
        End Property

        Public ReadOnly Property HasOptions As Boolean
            Get
                ' Nothing and an empty list both count as having no options.
                Return Not IsNothing(Me.Options) AndAlso (Me.Options.Count > 0)
            End Get
        End Property

        Public ReadOnly Property Icon As System.Drawing.Icon
            Get
                ' WPF's MessageBoxImage aliases share values (Information with Asterisk, Hand and
                ' Stop with Error, Warning with Exclamation), so each alias maps to the same
                ' system icon; None falls through to Nothing.
                Select Case Me.MsgBoxImage
                    Case MessageBoxImage.Asterisk
                        Return System.Drawing.SystemIcons.Asterisk
                    Case MessageBoxImage.Error
                        Return System.Drawing.SystemIcons.Error
                    Case MessageBoxImage.Exclamation
                        Return System.Drawing.SystemIcons.Exclamation
                    Case MessageBoxImage.Question
                        Return System.Drawing.SystemIcons.Question
                    Case Else
                End Select

                Return Nothing
            End Get
        End Property

        Public ReadOnly Property IsCancelButtonVisible As Boolean
            Get
                ' Each button flag tests the two MessageBoxButton values that contain that button;
                ' e.g. YesNoCancel shows Yes, No and Cancel but not OK, while plain OK shows only
                ' the OK button.
                Return (Me.MsgBoxButton = MessageBoxButton.OKCancel) Or (Me.MsgBoxButton = MessageBoxButton.YesNoCancel)
            End Get
        End Property

        Public ReadOnly Property IsNoButtonVisible As Boolean
            Get
                Return (Me.MsgBoxButton = MessageBoxButton.YesNo) Or (Me.MsgBoxButton = MessageBoxButton.YesNoCancel)
            End Get
        End Property

        Public ReadOnly Property IsOKButtonEnabled As Boolean
            Get
                ' True when there are no options or an option index is set; e.g. three options
                ' with SelectedOption -1 gives False, and SelectedOption 0 gives True. The index
                ' is not checked against the list length.
                Return Not Me.HasOptions() Or (Me.SelectedOption >= 0)
            End Get
        End Property

        Public ReadOnly Property IsOKButtonVisible As Boolean
            Get
                Return (Me.MsgBoxButton = MessageBoxButton.OK) Or (Me.MsgBoxButton = MessageBoxButton.OKCancel)
            End Get
        End Property

        Public ReadOnly Property IsYesButtonVisible As Boolean
            Get
                Return (Me.MsgBoxButton = MessageBoxButton.YesNo) Or (Me.MsgBoxButton = MessageBoxButton.YesNoCancel)
            End Get
        End Property
#End Region

#Region "INotifyPropertyChanged"
        ''' <summary>
        ''' Raises with this instance as sender; RaiseEvent does nothing when no handler is
        ''' attached.
        ''' </summary>
        Private Sub OnPropertyChanged(pstrPropertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(pstrPropertyName))
        End Sub
#End Region
    End Class
End Namespace
