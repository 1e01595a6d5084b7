' View model behind a message box dialog that a WPF view binds to through INotifyPropertyChanged.
' Callers set the inputs (caption, text, details, button set, image, options), and the getters of
' the derived properties compute button visibility, OK enabling, icon and abort permission from
' them on each read. Each setter raises PropertyChanged for its own property and for every derived
' property that reads it, so bindings stay in step. The string setters turn Nothing into an empty
' string and stay silent when the value is unchanged.
Imports System.ComponentModel
Imports System.Windows

Namespace Common.VB.Dialogs
    Public Class CdMsgBoxViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' The constants are the exact strings passed to OnPropertyChanged, so they must match the
        ''' property names; renaming a property without changing its constant leaves its bindings
        ''' stale.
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

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' By default the dialog shows a single OK button with no icon, no result and no selected
        ''' option; the strings start empty, not Nothing.
        ''' </summary>
        Private _Caption As String = ""
        Private _Details As String = ""
        Private _DetailsCaption As String = ""
        Private _MsgBoxButton As MessageBoxButton = MessageBoxButton.OK
        Private _MsgBoxImage As MessageBoxImage = MessageBoxImage.None
        Private _MsgBoxResult As MessageBoxResult = MessageBoxResult.None
        Private _Options As List(Of String) = Nothing
        Private _SelectedOption As Integer = -1
        Private _Text As String = ""

        Public ReadOnly Property CanUserAbort As Boolean
            Get
                ' Abort is allowed unless the choice is forced: YesNo gives False, OKCancel with
                ' no options gives True, and OK with a two-item option list gives False.
                Return Not MsgBoxButton = MessageBoxButton.YesNo And
                       Not HasOptions
            End Get
        End Property

        Public Property Caption As String
            Get
                Return _Caption
            End Get
            Set(ByVal value As String)
                ' Nothing is stored as an empty string, so assigning Nothing to an empty caption
                ' raises no event.
                Dim strValue As String = If(value, "")
                If Not String.Equals(strValue, _Caption) Then
                    _Caption = strValue
                    OnPropertyChanged(CaptionPropertyName)
                End If
            End Set
        End Property

        Public Property Details As String
            Get
                Return _Details
            End Get
            Set(ByVal value As String)
                Dim strValue As String = If(value, "")
                If Not String.Equals(strValue, _Details) Then
                    _Details = strValue
                    OnPropertyChanged(DetailsPropertyName)
                    ' HasDetails is derived from Details, so it is re-announced here;
                    ' DetailsCaption pairs with HasDetailsCaption the same way.
                    OnPropertyChanged(HasDetailsPropertyName)
                End If
            End Set
        End Property

        Public Property DetailsCaption As String
            Get
                Return _DetailsCaption
            End Get
            Set(ByVal value As String)
                Dim strValue As String = If(value, "")
                If Not String.Equals(strValue, _DetailsCaption) Then
                    _DetailsCaption = strValue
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
                ' An empty list counts the same as Nothing. Adding items to the list after it is
                ' assigned raises no notification.
                Return Not IsNothing(Options) AndAlso (Options.Count > 0)
            End Get
        End Property

        Public ReadOnly Property Icon As Drawing.Icon
            Get

                Dim mIcon As Drawing.Icon

                ' The WPF enum has aliases sharing these values: Information matches Asterisk,
                ' Hand and Stop match Error, and Warning matches Exclamation, so those cases also
                ' land here.
                Select Case MsgBoxImage
                    Case MessageBoxImage.Asterisk      'Info in Win-10
                        mIcon = Drawing.SystemIcons.Asterisk

                    Case MessageBoxImage.Error         'Fehler
                        mIcon = Drawing.SystemIcons.Error

                    Case MessageBoxImage.Exclamation   'Warnung
                        mIcon = Drawing.SystemIcons.Exclamation

                    Case MessageBoxImage.Question
                        mIcon = Drawing.SystemIcons.Question

                    Case Else
                        ' Only None or an undefined value reaches this branch, and the dialog then
                        ' has no icon.
                        mIcon = Nothing
                End Select

                Return mIcon
            End Get
        End Property

        ''' <summary>
        ''' Together with the three visibility properties below, each button set gives a fixed
        ''' layout: OK shows OK; OKCancel shows OK and Cancel; YesNo shows Yes and No; YesNoCancel
        ''' shows Yes, No and Cancel.
        ''' </summary>
        Public ReadOnly Property IsCancelButtonVisible As Boolean
            Get
                Return (MsgBoxButton = MessageBoxButton.OKCancel) Or
                       (MsgBoxButton = MessageBoxButton.YesNoCancel)
            End Get
        End Property

        Public ReadOnly Property IsNoButtonVisible As Boolean
            Get
                Return (MsgBoxButton = MessageBoxButton.YesNo) Or
                       (MsgBoxButton = MessageBoxButton.YesNoCancel)
            End Get
        End Property

        Public ReadOnly Property IsOKButtonEnabled As Boolean
            Get
                ' With no options OK is always enabled; with three options and SelectedOption = -1
                ' it is disabled, and at 0 it is enabled. Any value of 0 or above counts, and the
                ' index is not compared with the option count.
                Return Not HasOptions() Or (SelectedOption >= 0)
            End Get
        End Property

        Public ReadOnly Property IsOKButtonVisible As Boolean
            Get
                Return (MsgBoxButton = MessageBoxButton.OK) Or
                       (MsgBoxButton = MessageBoxButton.OKCancel)
            End Get
        End Property

        Public ReadOnly Property IsYesButtonVisible As Boolean
            Get
                Return (MsgBoxButton = MessageBoxButton.YesNo) Or
                       (MsgBoxButton = MessageBoxButton.YesNoCancel)
            End Get
        End Property

        Public Property MsgBoxButton As MessageBoxButton
            Get
                Return _MsgBoxButton
            End Get
            Set(value As MessageBoxButton)
                ' Every button-dependent property is re-announced here because each of those
                ' getters reads MsgBoxButton; leaving one out would keep a stale binding.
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

        Public Property MsgBoxImage As MessageBoxImage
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

        Public Property MsgBoxResult As MessageBoxResult
            Get
                Return _MsgBoxResult
            End Get
            Set(value As MessageBoxResult)
                If Not value = _MsgBoxResult Then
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
            Set(ByVal value As List(Of String))
                ' This setter has no equality check, so assigning the same list again, for example
                ' after editing it in place, still refreshes all four dependent properties.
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
            Set(ByVal value As Integer)
                ' -1 means no choice; when options exist, moving from -1 to 0 or above enables OK.
                If Not value = _SelectedOption Then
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
            Set(ByVal value As String)
                Dim strValue As String = If(value, "")
                If Not String.Equals(strValue, _Text) Then
                    _Text = strValue
                    OnPropertyChanged(TextPropertyName)
                End If
            End Set
        End Property

        Private Sub OnPropertyChanged(ByVal pstrPropertyName As String)
            ' The event is raised synchronously, so handlers run before the calling setter
            ' returns; with no subscribers nothing happens.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(pstrPropertyName))
        End Sub
    End Class
End Namespace
