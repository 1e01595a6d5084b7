' Holds the state a message box dialog binds to: caption, text, optional details and their
' caption, an icon choice, the button set, a list of options with the chosen index, and the
' result. Stored values sit in backing fields behind setters that compare the old and new value
' and raise PropertyChanged only on a real change. The read-only properties compute visibility,
' enablement, abort permission and the icon from those fields on every read. Because computed
' properties keep no state of their own, each setter also raises the names of the computed
' properties that read it, so bindings refresh. Options is the one setter that notifies without
' comparing.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Windows
Imports Common.VB.Dialogs

Namespace Common.VB.Dialogs


    ''' <summary>
    ''' View model for the message box dialog. Button visibility and the enabled state are computed
    ''' from MsgBoxButton, Options and SelectedOption, so each setter also raises change events for
    ''' the computed properties that read it.
    ''' </summary>
    Public Class CdMsgBoxViewModel
        Implements ComponentModel.INotifyPropertyChanged

#Region "Events"
        ''' <summary>
        ''' The sender is always this instance and each event carries one property name, so one
        ''' setter can raise several events in a row.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Properties"

#Region "CanUserAbort"
        ''' <summary>
        ''' Each PropertyName constant must spell its property's name exactly, because
        ''' OnPropertyChanged passes it on and bindings that listen by name would not refresh on a
        ''' mismatch.
        ''' </summary>
        Public Const CanUserAbortPropertyName As String = "CanUserAbort"

        ''' <summary>
        ''' False for YesNo buttons or whenever options are listed; only then must the user make an
        ''' explicit choice.
        ''' </summary>
        Public ReadOnly Property CanUserAbort As Boolean
            Get
                ' Example: YesNo with no options gives False; OKCancel with a one-item Options
                ' gives False; OKCancel with Options Nothing or empty gives True. And evaluates
                ' both operands, which is harmless here because HasOptions guards against Nothing
                ' itself.
                Return Not MsgBoxButton = MessageBoxButton.YesNo And Not HasOptions
            End Get
        End Property
#End Region

#Region "Caption"
        Public Const CaptionPropertyName As String = "Caption"

        Private _Caption As String = ""

        Public Property Caption As String
            Get
                Return _Caption
            End Get

            Set(ByVal value As String)

                ' Nothing and empty are both stored as "", so switching between them raises no
                ' change event and the getter never returns Nothing.
                Dim NewValue As String = value

                If String.IsNullOrEmpty(NewValue) Then
                    NewValue = ""
                End If

                ' String.Equals on two strings compares ordinally and case-sensitively, so
                ' changing "Save" to "save" still stores the new value and notifies.
                If Not String.Equals(NewValue, _Caption) Then
                    _Caption = NewValue
                    OnPropertyChanged(CaptionPropertyName)
                End If
            End Set
        End Property
#End Region

#Region "Details"
        Public Const DetailsPropertyName As String = "Details"

        Private _Details As String = ""

        Public Property Details As String
            Get
                Return _Details
            End Get

            Set(ByVal value As String)

                Dim NewValue As String = value

                ' Same normalization as Caption. If Details goes from "abc" to Nothing, it stores
                ' "" and raises both Details and HasDetails, and HasDetails then reads False.
                If String.IsNullOrEmpty(NewValue) Then
                    NewValue = ""
                End If

                If Not String.Equals(NewValue, _Details) Then
                    _Details = NewValue
                    OnPropertyChanged(DetailsPropertyName)
                    ' HasDetails is computed from Details, so bindings to it are refreshed here as
                    ' well.
                    OnPropertyChanged(HasDetailsPropertyName)
                End If
            End Set
        End Property
#End Region

#Region "DetailsCaption"
        Public Const DetailsCaptionPropertyName As String = "DetailsCaption"

        Private _DetailsCaption As String = ""

        Public Property DetailsCaption As String
            Get
                Return _DetailsCaption
            End Get

            Set(ByVal value As String)

                Dim NewValue As String = value

                If String.IsNullOrEmpty(NewValue) Then
                    NewValue = ""
                End If

                If Not String.Equals(NewValue, _DetailsCaption) Then
                    _DetailsCaption = NewValue
                    OnPropertyChanged(DetailsCaptionPropertyName)
                    ' HasDetailsCaption is computed from DetailsCaption and needs its own
                    ' notification.
                    OnPropertyChanged(HasDetailsCaptionPropertyName)
                End If
            End Set
        End Property
#End Region

#Region "HasDetails"
        Public Const HasDetailsPropertyName As String = "HasDetails"

        Public ReadOnly Property HasDetails As Boolean
            Get
                ' Because the setter stores "" in place of Nothing, this is True exactly when
                ' non-empty text was assigned.
                Return Not String.IsNullOrEmpty(Details)
            End Get
        End Property
#End Region

#Region "HasDetailsCaption"
        Public Const HasDetailsCaptionPropertyName As String = "HasDetailsCaption"

        Public ReadOnly Property HasDetailsCaption As Boolean
            Get
                ' True only after a non-empty caption; assigning Nothing or "" to DetailsCaption
                ' makes it False.
                Return Not String.IsNullOrEmpty(DetailsCaption)
            End Get
        End Property
#End Region

#Region "HasOptions"
        Public Const HasOptionsPropertyName As String = "HasOptions"

        Public ReadOnly Property HasOptions As Boolean
            Get
                ' AndAlso keeps Count from being read on Nothing. An empty list counts as no
                ' options, so CanUserAbort and IsOKButtonEnabled behave as if Options were
                ' Nothing.
                Return Not IsNothing(Options) AndAlso Options.Count > 0
            End Get
        End Property
#End Region

#Region "Icon"
        Public Const IconPropertyName As String = "Icon"

        Public ReadOnly Property Icon As System.Drawing.Icon
            Get
                ' Enum aliases share these cases: Stop and Error equal Hand, Warning equals
                ' Exclamation, Information equals Asterisk. None and any other value give no icon.
                Select Case MsgBoxImage
                    Case MessageBoxImage.Asterisk
                        Return System.Drawing.SystemIcons.Asterisk

                    Case MessageBoxImage.Hand
                        Return System.Drawing.SystemIcons.Error
                        ' MessageBoxImage.Error entspricht MessageBoximage.Hand

                    Case MessageBoxImage.Exclamation
                        Return System.Drawing.SystemIcons.Exclamation
                        ' MessageBoxImage.Warning entspricht MessageBoxImage.Exclamation

                    Case MessageBoxImage.Question
                        Return System.Drawing.SystemIcons.Question

                    Case Else
                        Return Nothing
                End Select
            End Get
        End Property

#End Region

#Region "IsCancelButtonVisible"
        Public Const IsCancelButtonVisiblePropertyName As String = "IsCancelButtonVisible"

        Public ReadOnly Property IsCancelButtonVisible As Boolean
            Get
                ' Button sets map as follows: OK shows OK; OKCancel shows OK and Cancel; YesNo
                ' shows Yes and No; YesNoCancel shows Yes, No and Cancel. Cancel is the only
                ' button that appears with both an OK set and a Yes set.
                Return MsgBoxButton = MessageBoxButton.OKCancel Or MsgBoxButton = MessageBoxButton.YesNoCancel
            End Get
        End Property
#End Region

#Region "IsNoButtonVisible"
        Public Const IsNoButtonVisiblePropertyName As String = "IsNoButtonVisible"

        Public ReadOnly Property IsNoButtonVisible As Boolean
            Get
                ' The condition is identical to IsYesButtonVisible, so Yes and No always appear or
                ' hide together.
                Return MsgBoxButton = MessageBoxButton.YesNo Or MsgBoxButton = MessageBoxButton.YesNoCancel
            End Get
        End Property
#End Region

#Region "IsOKButtonEnabled"
        Public Const IsOKButtonEnabledPropertyName As String = "IsOKButtonEnabled"

        ''' <summary>
        ''' Example: with three options and SelectedOption -1 this is False, and selecting index 0
        ''' makes it True. The setters of Options, SelectedOption, MsgBoxButton and MsgBoxResult all
        ''' raise its name.
        ''' </summary>
        Public ReadOnly Property IsOKButtonEnabled As Boolean
            Get
                ' Without options OK is always enabled; with options it needs SelectedOption of 0
                ' or more.
                Return Not HasOptions Or SelectedOption >= 0
            End Get
        End Property
#End Region

#Region "IsOKButtonVisible"
        Public Const IsOKButtonVisiblePropertyName As String = "IsOKButtonVisible"

        Public ReadOnly Property IsOKButtonVisible As Boolean
            Get
                ' For YesNo and YesNoCancel this is False, so those dialogs show no OK button at
                ' all.
                Return MsgBoxButton = MessageBoxButton.OK Or MsgBoxButton = MessageBoxButton.OKCancel
            End Get
        End Property
#End Region

#Region "IsYesButtonVisible"
        Public Const IsYesButtonVisiblePropertyName As String = "IsYesButtonVisible"

        Public ReadOnly Property IsYesButtonVisible As Boolean
            Get
                Return MsgBoxButton = MessageBoxButton.YesNo Or MsgBoxButton = MessageBoxButton.YesNoCancel
            End Get
        End Property
#End Region

#Region "MsgBoxButton"
        Public Const MsgBoxButtonPropertyName As String = "MsgBoxButton"

        ''' <summary>
        ''' The default is OK, so a new instance shows only the OK button, and assigning OK as its
        ''' first value raises no events.
        ''' </summary>
        Private _MsgBoxButton As MessageBoxButton = MessageBoxButton.OK

        Public Property MsgBoxButton As MessageBoxButton
            Get
                Return _MsgBoxButton
            End Get
            Set(ByVal value As MessageBoxButton)
                ' Every visibility flag, CanUserAbort and IsOKButtonEnabled are computed from the
                ' button set; a new property computed from it must be raised here too.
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
#End Region

#Region "MsgBoxImage"
        Public Const MsgBoxImagePropertyName As String = "MsgBoxImage"

        ''' <summary>
        ''' The default is None, so Icon returns Nothing until an image is assigned.
        ''' </summary>
        Private _MsgBoxImage As MessageBoxImage = MessageBoxImage.None

        Public Property MsgBoxImage As MessageBoxImage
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

#End Region

#Region "MsgBoxResult"
        Public Const MsgBoxResultPropertyName As String = "MsgBoxResult"

        ''' <summary>
        ''' Stays None until something assigns a result; the setter only stores the result and
        ''' notifies.
        ''' </summary>
        Private _MsgBoxResult As MessageBoxResult = MessageBoxResult.None

        Public Property MsgBoxResult As MessageBoxResult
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
#End Region

#Region "Options"
        Public Const OptionsPropertyName As String = "Options"

        ''' <summary>
        ''' Starts as Nothing, which HasOptions treats the same as an empty list.
        ''' </summary>
        Private _Options As List(Of String) = Nothing

        Public Property Options As List(Of String)
            Get
                Return _Options
            End Get
            Set(ByVal value As List(Of String))
                ' No equality check, so assigning always notifies. Items added to the list
                ' afterwards raise nothing, so HasOptions, CanUserAbort and the OK state refresh
                ' only when the list is assigned again.
                _Options = value
                ' Assigning Options does not reset SelectedOption, so an index chosen for an
                ' earlier list stays in place.
                OnPropertyChanged(OptionsPropertyName)
                OnPropertyChanged(HasOptionsPropertyName)
                OnPropertyChanged(CanUserAbortPropertyName)
                OnPropertyChanged(IsOKButtonEnabledPropertyName)
            End Set
        End Property
#End Region

#Region "SelectedOption"
        Public Const SelectedOptionPropertyName As String = "SelectedOption"

        ''' <summary>
        ''' -1 means no option chosen; other values are indexes into Options.
        ''' </summary>
        Private _SelectedOption As Integer = -1

        Public Property SelectedOption As Integer
            Get
                Return _SelectedOption
            End Get
            Set(ByVal value As Integer)
                ' Any integer is stored. Negative values other than -1 also keep OK disabled when
                ' options exist, because the check is >= 0.
                If value <> _SelectedOption Then
                    _SelectedOption = value
                    OnPropertyChanged(SelectedOptionPropertyName)
                    OnPropertyChanged(IsOKButtonEnabledPropertyName)
                End If
            End Set
        End Property
#End Region

#Region "Text"
        Public Const TextPropertyName As String = "Text"

        Private _Text As String = ""

        Public Property Text As String
            Get
                Return _Text
            End Get

            Set(ByVal value As String)

                Dim NewValue As String = value

                If String.IsNullOrEmpty(NewValue) Then
                    NewValue = ""
                End If

                ' Text follows the same empty-string rule as Caption but feeds no computed
                ' property, so only its own name is raised.
                If Not String.Equals(NewValue, _Text) Then
                    _Text = NewValue
                    OnPropertyChanged(TextPropertyName)
                End If
            End Set
        End Property
#End Region

#End Region

#Region "Methods"

#Region "OnPropertyChanged"
        ''' <summary>
        ''' Every setter routes its notifications through here. RaiseEvent calls the subscribed
        ''' handlers synchronously on the calling thread, so they have run before the setter returns
        ''' and before the next name in a sequence is raised.
        ''' </summary>
        Private Sub OnPropertyChanged(ByVal pstrPropertyName As String)
            ' RaiseEvent does nothing while no handler is subscribed.
            RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(pstrPropertyName))
        End Sub
#End Region

#End Region
    End Class
End Namespace
