' Holds the state a message-box dialog binds to: caption, text, optional details with their own
' caption, a button set, an image, an optional list of choices, and the result the dialog writes
' back. Each stored property normalises and compares the new value, then raises PropertyChanged
' through OnPropertyChanged for itself and for each read-only property derived from it. Button
' visibility follows MsgBoxButton, the icon follows MsgBoxImage, and whether the user may abort or
' confirm follows Options and SelectedOption. Derived values are recomputed on every read, so the
' input properties can be set in any order.
Imports System.Windows
Imports System.ComponentModel
Imports System.Drawing

Namespace Common.VB.Dialogs

    Public Class CdMsgBoxViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Each constant must match its property's name exactly, because listeners use the raised
        ''' name to decide which binding to refresh.
        ''' </summary>
        Public Const CanUserAbortPropertyName As String = "CanUserAbort"
        Public Const CaptionPropertyName As String = "Caption"
        Public Const DetailsPropertyName As String = "Details"
        Public Const DetailsCaptionPropertyName As String = "DetailsCaption"
        Public Const OptionsPropertyName As String = "Options"
        Public Const HasDetailsPropertyName As String = "HasDetails"
        Public Const HasDetailsCaptionPropertyName As String = "HasDetailsCaption"
        Public Const HasOptionsPropertyName As String = "HasOptions"
        Public Const IsCancelButtonVisiblePropertyName As String = "IsCancelButtonVisible"
        Public Const IsNoButtonVisiblePropertyName As String = "IsNoButtonVisible"
        Public Const IsOKButtonEnabledPropertyName As String = "IsOKButtonEnabled"
        Public Const IsOKButtonVisiblePropertyName As String = "IsOKButtonVisible"
        Public Const IsYesButtonVisiblePropertyName As String = "IsYesButtonVisible"
        Public Const MsgBoxButtonPropertyName As String = "MsgBoxButton"
        Public Const MsgBoxImagePropertyName As String = "MsgBoxImage"
        Public Const IconPropertyName As String = "Icon"
        Public Const MsgBoxResultPropertyName As String = "MsgBoxResult"
        Public Const SelectedOptionPropertyName As String = "SelectedOption"
        Public Const TextPropertyName As String = "Text"


        ''' <summary>
        ''' The event is raised synchronously from OnPropertyChanged, on whichever thread runs the
        ''' setter.
        ''' </summary>
        Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

#Region "Properties"

        Public ReadOnly Property CanUserAbort As Boolean
            Get
                ' Evaluates as (MsgBoxButton <> YesNo) And (Not HasOptions). For example,
                ' YesNoCancel with no options gives True, while YesNo gives False, and so does any
                ' button set once Options holds at least one entry.
                Return Not MsgBoxButton = Windows.MessageBoxButton.YesNo And Not HasOptions
            End Get
        End Property

        Private _Caption As String = ""
        Public Property Caption As String
            Get
                Return _Caption
            End Get
            Set(ByVal strValue As String)
                ' A Nothing value is stored as an empty string, so the getter never returns
                ' Nothing.
                Dim strNewValue = If(strValue, "")

                ' String.Equals compares ordinally and case-sensitively, so setting an identical
                ' value raises no event.
                If Not String.Equals(strNewValue, _Caption) Then
                    _Caption = strNewValue

                    OnPropertyChanged(CaptionPropertyName)
                End If
            End Set
        End Property

        Private _Details As String = ""
        Public Property Details As String
            Get
                Return _Details
            End Get
            Set(ByVal strValue As String)
                Dim strNewValue = If(strValue, "")

                If Not String.Equals(strNewValue, _Details) Then
                    _Details = strNewValue

                    OnPropertyChanged(DetailsPropertyName)
                    ' HasDetails is computed from Details, so it has to be announced here as well.
                    OnPropertyChanged(HasDetailsPropertyName)
                End If
            End Set
        End Property

        Private _DetailsCaption As String = ""
        Public Property DetailsCaption As String
            Get
                Return _DetailsCaption
            End Get
            Set(ByVal strValue As String)
                Dim strNewValue = If(strValue, "")

                If Not String.Equals(strNewValue, _DetailsCaption) Then
                    _DetailsCaption = strNewValue

                    OnPropertyChanged(DetailsCaptionPropertyName)
                    ' HasDetailsCaption is computed from DetailsCaption, so it is announced
                    ' alongside it.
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

        ''' <summary>
        ''' Nothing here means there is no choice list. Nothing and an empty list are treated the
        ''' same by HasOptions.
        ''' </summary>
        Private _Options As List(Of String) = Nothing
        Public Property Options As List(Of String)
            Get
                Return _Options
            End Get
            Set(value As List(Of String))
                ' The list is stored as given, with no equality check, so every assignment raises
                ' all four notifications. Adding to or removing from the list afterwards raises
                ' nothing.
                _Options = value

                OnPropertyChanged(OptionsPropertyName)
                ' CanUserAbort and IsOKButtonEnabled both read HasOptions, so all three are
                ' announced together.
                OnPropertyChanged(HasOptionsPropertyName)
                OnPropertyChanged(CanUserAbortPropertyName)
                OnPropertyChanged(IsOKButtonEnabledPropertyName)
            End Set
        End Property

        Public ReadOnly Property HasOptions As Boolean
            Get
                ' Nothing and an empty list both give False.
                Return Options IsNot Nothing AndAlso Options.Count > 0
            End Get
        End Property

        Public ReadOnly Property Icon() As Icon
            Get
                ' MessageBoxImage defines aliases with the same values, so Information maps to
                ' Asterisk, Hand and Stop map to Error, and Warning maps to Exclamation.
                Select Case MsgBoxImage
                    Case Windows.MessageBoxImage.Asterisk
                        Return (SystemIcons.Asterisk)
                    Case Windows.MessageBoxImage.Error
                        Return (SystemIcons.Error)
                    Case Windows.MessageBoxImage.Exclamation
                        Return (SystemIcons.Exclamation)
                    Case Windows.MessageBoxImage.Question
                        Return (SystemIcons.Question)
                    Case Else
                        ' None, and any other value not listed above, yields Nothing, which means
                        ' no icon is shown.
                        Return (Nothing)
                End Select
            End Get
        End Property

        Public ReadOnly Property IsCancelButtonVisible As Boolean
            Get
                ' Cancel shows only for button sets that include it. With YesNo, the user has no
                ' Cancel and CanUserAbort is also False.
                Return (MsgBoxButton = Windows.MessageBoxButton.OKCancel Or MsgBoxButton = Windows.MessageBoxButton.YesNoCancel)
            End Get
        End Property

        Public ReadOnly Property IsNoButtonVisible As Boolean
            Get
                Return (MsgBoxButton = Windows.MessageBoxButton.YesNo Or MsgBoxButton = Windows.MessageBoxButton.YesNoCancel)
            End Get
        End Property


        Public ReadOnly Property IsOKButtonEnabled As Boolean
            Get
                ' Evaluates as (Not HasOptions) Or (SelectedOption >= 0). With options present and
                ' SelectedOption still at its default of -1, OK stays disabled until a choice is
                ' picked.
                Return Not HasOptions Or SelectedOption >= 0
            End Get
        End Property

        Public ReadOnly Property IsOKButtonVisible As Boolean
            Get
                Return (MsgBoxButton = Windows.MessageBoxButton.OK Or MsgBoxButton = Windows.MessageBoxButton.OKCancel)
            End Get
        End Property

        Public ReadOnly Property IsYesButtonVisible As Boolean
            Get
                Return (MsgBoxButton = Windows.MessageBoxButton.YesNo Or MsgBoxButton = Windows.MessageBoxButton.YesNoCancel)
            End Get
        End Property

        ''' <summary>
        ''' Defaults to a single OK button. The setter only notifies on a real change, so assigning
        ''' OK first raises nothing.
        ''' </summary>
        Private _MsgBoxButton As MessageBoxButton = Windows.MessageBoxButton.OK
        Public Property MsgBoxButton As MessageBoxButton
            Get
                Return _MsgBoxButton
            End Get
            Set(ByVal enuValue As MessageBoxButton)
                If enuValue <> _MsgBoxButton Then
                    _MsgBoxButton = enuValue

                    OnPropertyChanged(MsgBoxButtonPropertyName)
                    OnPropertyChanged(IsCancelButtonVisiblePropertyName)
                    OnPropertyChanged(IsNoButtonVisiblePropertyName)
                    OnPropertyChanged(IsOKButtonVisiblePropertyName)
                    ' CanUserAbort depends on MsgBoxButton and is notified here along with each
                    ' visibility flag.
                    OnPropertyChanged(CanUserAbortPropertyName)
                    OnPropertyChanged(IsYesButtonVisiblePropertyName)
                    OnPropertyChanged(IsOKButtonEnabledPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' With the default None, Icon returns Nothing until an image is assigned.
        ''' </summary>
        Private _MsgBoxImage As MessageBoxImage = Windows.MessageBoxImage.None
        Public Property MsgBoxImage As MessageBoxImage
            Get
                Return _MsgBoxImage
            End Get
            Set(ByVal enuValue As MessageBoxImage)
                If enuValue <> _MsgBoxImage Then
                    _MsgBoxImage = enuValue

                    OnPropertyChanged(MsgBoxImagePropertyName)
                    ' Icon is derived from MsgBoxImage, so it is refreshed whenever the image
                    ' changes.
                    OnPropertyChanged(IconPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' None means no button has set a result yet.
        ''' </summary>
        Private _MsgBoxResult As MessageBoxResult = Windows.MessageBoxResult.None
        Public Property MsgBoxResult As MessageBoxResult
            Get
                Return _MsgBoxResult
            End Get
            Set(ByVal enuValue As MessageBoxResult)
                If enuValue <> _MsgBoxResult Then
                    _MsgBoxResult = enuValue

                    OnPropertyChanged(MsgBoxResultPropertyName)
                    OnPropertyChanged(IsOKButtonEnabledPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' A value of -1 means nothing is selected. Any value of 0 or above counts as a selection
        ''' for IsOKButtonEnabled, whether or not it indexes into Options.
        ''' </summary>
        Private _SelectedOption As Integer = -1
        Public Property SelectedOption As Integer
            Get
                Return _SelectedOption
            End Get
            Set(intValue As Integer)
                If intValue <> _SelectedOption Then
                    _SelectedOption = intValue

                    OnPropertyChanged(SelectedOptionPropertyName)
                    ' Changing the selection can flip IsOKButtonEnabled, for example from -1 to 0
                    ' when options are present.
                    OnPropertyChanged(IsOKButtonEnabledPropertyName)
                End If
            End Set
        End Property

        Private _Text As String = ""
        Public Property Text As String
            Get
                Return _Text
            End Get
            Set(ByVal strValue As String)
                Dim strNewValue = If(strValue, "")

                ' Like the other string properties, an unchanged value raises no notification.
                If Not String.Equals(strNewValue, _Text) Then
                    _Text = strNewValue

                    OnPropertyChanged(TextPropertyName)
                End If
            End Set
        End Property

#End Region

#Region "private-Methods"


        ''' <summary>
        ''' This is the single place PropertyChanged is raised. Setters call it once per affected
        ''' name, including derived properties that have no setter of their own.
        ''' </summary>
        Private Sub OnPropertyChanged(pstrPropertyName As String)

            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(pstrPropertyName))
        End Sub

#End Region

    End Class

End Namespace
