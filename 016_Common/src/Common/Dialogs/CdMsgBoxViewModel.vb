' View model for a message box dialog showing a caption, text, optional details, a button layout
' from MessageBoxButton, an icon and an optional list of choices. Each setter stores its value and
' raises PropertyChanged for that property and for every computed property that depends on it. A
' bound view therefore refreshes button visibility, the OK button state and the icon without extra
' calls. String setters turn Nothing into an empty string and stay silent when the value is
' unchanged. MsgBoxResult and SelectedOption carry the outcome, which this class only stores.
Imports System.ComponentModel
Imports System.Windows

Namespace Common.Dialogs
    Public Class CdMsgBoxViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' These name constants are passed to OnPropertyChanged, so notifications for stored and
        ''' computed properties share one spelling. Renaming a property means changing its constant
        ''' too.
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
        ''' <summary>
        ''' Nothing means there is no choice list; HasOptions treats an empty list the same way.
        ''' </summary>
        Private _Options As List(Of String) = Nothing

        Public Const SelectedOptionPropertyName As String = "SelectedOption"
        ''' <summary>
        ''' -1 means no choice has been made yet; while a choice list is present, the OK button
        ''' stays disabled until this is 0 or more.
        ''' </summary>
        Private _SelectedOption As Integer = -1

        Public Const TextPropertyName As String = "Text"
        Private _Text As String = ""

        Public ReadOnly Property CanUserAbort As Boolean
            Get
                ' False for the YesNo layout and false whenever options are present. For example,
                ' OKCancel without options gives True, while the same layout with a two-item
                ' option list gives False.
                Return (Not (MsgBoxButton = MessageBoxButton.YesNo) And Not (HasOptions))
            End Get
        End Property

        Public Property Caption As String
            Get
                Return _Caption
            End Get

            Set(ByVal pstrCaption As String)
                Dim strTmp As String

                ' Nothing is stored as an empty string, so Caption never returns Nothing.
                strTmp = If(pstrCaption IsNot Nothing, pstrCaption, "")
                ' Assigning the same text again raises no event.
                If String.Equals(strTmp, _Caption) Then
                    Exit Property
                End If

                _Caption = strTmp

                OnPropertyChanged(CdMsgBoxViewModel.CaptionPropertyName)

            End Set
        End Property

        Public Property Details As String
            Get
                Return _Details
            End Get

            Set(ByVal pstrDetails As String)
                Dim strTmp As String

                strTmp = If(pstrDetails IsNot Nothing, pstrDetails, "")
                If String.Equals(strTmp, _Details) Then
                    Exit Property
                End If

                _Details = strTmp

                OnPropertyChanged(CdMsgBoxViewModel.DetailsPropertyName)
                ' HasDetails is derived from Details, so its listeners are notified as well.
                OnPropertyChanged(CdMsgBoxViewModel.HasDetailsPropertyName)

            End Set
        End Property

        Public Property DetailsCaption As String
            Get
                Return _DetailsCaption
            End Get

            Set(ByVal pstrDetailsCaption As String)
                Dim strTmp As String

                strTmp = If(pstrDetailsCaption IsNot Nothing, pstrDetailsCaption, "")
                If String.Equals(strTmp, _DetailsCaption) Then
                    Exit Property
                End If

                _DetailsCaption = strTmp

                OnPropertyChanged(CdMsgBoxViewModel.DetailsCaptionPropertyName)
                OnPropertyChanged(CdMsgBoxViewModel.HasDetailsCaptionPropertyName)

            End Set
        End Property

        Public ReadOnly Property HasDetails As Boolean
            Get
                ' True for any non-empty details text; Details itself is never Nothing after the
                ' setter.
                Return Not (String.IsNullOrEmpty(Details))
            End Get
        End Property

        Public ReadOnly Property HasDetailsCaption As Boolean
            Get
                Return Not (String.IsNullOrEmpty(DetailsCaption))
            End Get
        End Property

        Public ReadOnly Property HasOptions As Boolean
            Get
                ' Both Nothing and an empty list count as having no options.
                Return (Not (IsNothing(Options)) AndAlso (Options.Count > 0))
            End Get
        End Property

        Public ReadOnly Property Icon As Drawing.Icon
            Get
                ' MessageBoxImage has aliases that share these values: Error and Stop equal Hand,
                ' Information equals Asterisk, and Warning equals Exclamation. Those aliases
                ' therefore map to the same icons, while None and any other value give Nothing.
                Select Case (MsgBoxImage)
                    Case MessageBoxImage.Asterisk
                        Return (Drawing.SystemIcons.Asterisk)
                    Case MessageBoxImage.Hand
                        Return (Drawing.SystemIcons.Error)
                    Case MessageBoxImage.Exclamation
                        Return (Drawing.SystemIcons.Exclamation)
                    Case MessageBoxImage.Question
                        Return (Drawing.SystemIcons.Question)
                    Case Else
                        Return (Nothing)
                End Select
            End Get
        End Property

        Public ReadOnly Property IsCancelButtonVisible As Boolean
            Get
                ' Cancel appears only for the OKCancel and YesNoCancel layouts.
                Return (MsgBoxButton = MessageBoxButton.OKCancel) Or (MsgBoxButton = MessageBoxButton.YesNoCancel)
            End Get
        End Property

        Public ReadOnly Property IsNoButtonVisible As Boolean
            Get
                Return (MsgBoxButton = MessageBoxButton.YesNo) Or (MsgBoxButton = MessageBoxButton.YesNoCancel)
            End Get
        End Property

        Public ReadOnly Property IsOKButtonEnabled As Boolean
            Get
                ' Without options, OK is always enabled; with options, it needs a selection. For
                ' example, three options with SelectedOption -1 give False, and setting
                ' SelectedOption to 0 makes it True.
                Return Not (HasOptions) Or (SelectedOption >= 0)
            End Get
        End Property

        Public ReadOnly Property IsOKButtonVisible As Boolean
            Get
                ' OK appears only for the OK and OKCancel layouts; YesNo and YesNoCancel use the
                ' Yes and No buttons instead.
                Return (MsgBoxButton = MessageBoxButton.OK) Or (MsgBoxButton = MessageBoxButton.OKCancel)

            End Get
        End Property

        Public ReadOnly Property IsYesButtonVisible As Boolean
            Get
                Return (MsgBoxButton = MessageBoxButton.YesNo) Or (MsgBoxButton = MessageBoxButton.YesNoCancel)
            End Get
        End Property

        Private Sub OnPropertyChanged(ByVal pstrPropertyName As String)

            ' Raises the event for a single name; setters call it once for each property they
            ' affect.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
        End Sub

        Public Property MsgBoxButton As MessageBoxButton
            Get
                Return _MsgBoxButton
            End Get

            Set(ByVal penuMsgButton As MessageBoxButton)
                If (penuMsgButton = _MsgBoxButton) Then
                    Exit Property
                End If

                _MsgBoxButton = penuMsgButton
                OnPropertyChanged(CdMsgBoxViewModel.MsgBoxButtonPropertyName)

                ' Each property derived from the button layout is announced after the change, so
                ' the button visibilities and CanUserAbort refresh together.
                OnPropertyChanged(CdMsgBoxViewModel.IsCancelButtonVisiblePropertyName)
                OnPropertyChanged(CdMsgBoxViewModel.IsNoButtonVisiblePropertyName)
                OnPropertyChanged(CdMsgBoxViewModel.IsOKButtonVisiblePropertyName)
                OnPropertyChanged(CdMsgBoxViewModel.CanUserAbortPropertyName)
                OnPropertyChanged(CdMsgBoxViewModel.IsYesButtonVisiblePropertyName)
                OnPropertyChanged(CdMsgBoxViewModel.IsOKButtonEnabledPropertyName)

            End Set
        End Property

        Public Property MsgBoxImage As MessageBoxImage
            Get
                Return _MsgBoxImage
            End Get

            Set(ByVal penuMsgImage As MessageBoxImage)
                If (penuMsgImage = _MsgBoxImage) Then
                    Exit Property
                End If

                _MsgBoxImage = penuMsgImage
                OnPropertyChanged(CdMsgBoxViewModel.MsgBoxImagePropertyName)
                ' Icon has no field of its own and is computed from MsgBoxImage, so its change is
                ' announced here.
                OnPropertyChanged(CdMsgBoxViewModel.IconPropertyName)

            End Set
        End Property

        Public Property MsgBoxResult As MessageBoxResult
            Get
                Return _MsgBoxResult
            End Get

            Set(value As MessageBoxResult)
                If (value = _MsgBoxResult) Then
                    Exit Property
                End If

                _MsgBoxResult = value
                OnPropertyChanged(CdMsgBoxViewModel.MsgBoxResultPropertyName)

                OnPropertyChanged(CdMsgBoxViewModel.IsOKButtonEnabledPropertyName)

            End Set
        End Property

        Public Property Options As List(Of String)
            Get
                Return _Options
            End Get

            Set(value As List(Of String))
                ' There is no equality check here, so assigning the same list again still raises
                ' every notification. Reassigning is the way to refresh the view after editing the
                ' list's items, since List does not report item changes itself.
                _Options = value

                OnPropertyChanged(CdMsgBoxViewModel.OptionsPropertyName)
                OnPropertyChanged(CdMsgBoxViewModel.HasOptionsPropertyName)

                ' Options affect both CanUserAbort and IsOKButtonEnabled, so both are announced.
                OnPropertyChanged(CdMsgBoxViewModel.CanUserAbortPropertyName)
                OnPropertyChanged(CdMsgBoxViewModel.IsOKButtonEnabledPropertyName)

            End Set
        End Property

        Public Property SelectedOption As Integer
            Get
                Return _SelectedOption
            End Get

            Set(value As Integer)
                If (value = _SelectedOption) Then
                    Exit Property
                End If

                ' The value is not checked against the size of Options; any value of 0 or more
                ' enables OK.
                _SelectedOption = value

                OnPropertyChanged(CdMsgBoxViewModel.SelectedOptionPropertyName)

                ' Choosing an option can switch the OK button from disabled to enabled.
                OnPropertyChanged(CdMsgBoxViewModel.IsOKButtonEnabledPropertyName)


            End Set
        End Property

        Public Property Text As String
            Get
                Return _Text
            End Get

            Set(ByVal pstrText As String)
                Dim strTmp As String

                strTmp = If(pstrText IsNot Nothing, pstrText, "")
                If String.Equals(strTmp, _Text) Then
                    Exit Property
                End If

                _Text = strTmp

                OnPropertyChanged(CdMsgBoxViewModel.TextPropertyName)

            End Set
        End Property

        ''' <summary>
        ''' Raised only through OnPropertyChanged; with no handler attached, RaiseEvent does
        ''' nothing.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    End Class

End Namespace
