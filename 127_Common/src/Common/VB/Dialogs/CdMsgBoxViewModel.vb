' Holds the state of a custom message box for binding: caption, text, optional details, a WPF
' button set and image, and an optional list of choices with the selected index. Read-only
' properties derive button visibility, OK enablement, whether the user may abort, and the icon
' from that state. Each setter raises change events for every derived property that depends on the
' value it changed, so a bound view stays consistent. String setters turn Nothing into an empty
' string; they, like the enum and index setters, raise events only on a real change.
Option Explicit On
Option Strict On

Imports Common.VB.Classes
Imports System.ComponentModel 'for PropertyChangedEventArgs
Imports System.Windows

Namespace Common.VB.Dialogs
Public Class CdMsgBoxViewModel : Implements INotifyPropertyChanged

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

    Private _Caption As String = ""
    Private _Details As String = ""
    Private _DetailsCaption As String = ""
    Private _MsgBoxButton As MessageBoxButton = MessageBoxButton.OK
    Private _MsgBoxImage As MessageBoxImage = MessageBoxImage.None
    Private _MsgBoxResult As MessageBoxResult = MessageBoxResult.None
    Private _Options As List(Of String) = Nothing
    ''' <summary>
    ''' -1 means no choice has been made; IsOKButtonEnabled counts any index of 0 or more as a
    ''' selection.
    ''' </summary>
    Private _SelectedOption As Integer = -1
    Private _Text As String = ""

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New()

    End Sub

    ''' <summary>
    ''' True unless the buttons are YesNo or choices are offered. OKCancel without choices gives
    ''' True, YesNo gives False, and OK with two choices gives False.
    ''' </summary>
    Public ReadOnly Property CanUserAbort As Boolean
        Get
            CanUserAbort = MsgBoxButton <> MessageBoxButton.YesNo And Not HasOptions
        End Get
    End Property

    Public Property Caption As String
        Get
            Return _Caption
        End Get
        Set
            Dim NewValue As String = Value
            If NewValue Is Nothing Then NewValue = ""
            ' String.Equals compares ordinally, so a change in case alone counts as a change and
            ' raises the event.
            If Not String.Equals(NewValue, _Caption) Then
                _Caption = NewValue
                OnPropertyChanged(CaptionPropertyName)
            End If
        End Set
    End Property

    Public Property Details As String
        Get
            Return _Details
        End Get
        Set
            Dim NewValue As String = Value
            If NewValue Is Nothing Then NewValue = ""
            If Not String.Equals(NewValue, _Details) Then
                _Details = NewValue
                OnPropertyChanged(DetailsPropertyName)
                ' HasDetails is computed from Details, so its event must go out with it for bound
                ' views to update.
                OnPropertyChanged(HasDetailsPropertyName)
            End If
        End Set
    End Property

    Public Property DetailsCaption As String
        Get
            Return _DetailsCaption
        End Get
        Set
            Dim NewValue As String = Value
            If NewValue Is Nothing Then NewValue = ""
            If Not String.Equals(NewValue, _DetailsCaption) Then
                _DetailsCaption = NewValue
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
            ' AndAlso keeps Count from being read on Nothing; an empty list counts as no choices.
            Return Not IsNothing(Options) AndAlso Options.Count > 0
        End Get
    End Property

    Public ReadOnly Property Icon As System.Drawing.Icon
        Get
            ' MessageBoxImage has aliases that share values, so Information, Error, Stop and
            ' Warning land on the Asterisk, Hand and Exclamation cases. None gives no icon.
            Select Case MsgBoxImage
                Case MessageBoxImage.Asterisk
                    Icon = System.Drawing.SystemIcons.Asterisk
                Case MessageBoxImage.Hand
                    Icon = System.Drawing.SystemIcons.Error
                Case MessageBoxImage.Exclamation
                    Icon = System.Drawing.SystemIcons.Exclamation
                Case MessageBoxImage.Question
                    Icon = System.Drawing.SystemIcons.Question
                Case Else
                    Icon = Nothing
            End Select
        End Get
    End Property

    Public ReadOnly Property IsCancelButtonVisible As Boolean
        Get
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
            ' Enabled when there are no choices, or when one is selected. With choices 'A' and
            ' 'B', SelectedOption -1 gives False and 0 gives True.
            Return Not HasOptions Or SelectedOption >= 0
        End Get
    End Property

    Public ReadOnly Property IsOKButtonVisible As Boolean
        Get
            Return MsgBoxButton = MessageBoxButton.OK Or MsgBoxButton = MessageBoxButton.OKCancel
        End Get
    End Property

    Public ReadOnly Property IsYesButtonVisible As Boolean
        Get
            Return MsgBoxButton = MessageBoxButton.YesNo Or MsgBoxButton = MessageBoxButton.YesNoCancel
        End Get
    End Property

    Public Property MsgBoxButton As MessageBoxButton
        Get
            Return _MsgBoxButton
        End Get
        Set
            ' Changing the button set affects every visibility property, CanUserAbort and OK
            ' enablement, so all of them are announced.
            If Value <> _MsgBoxButton Then
                _MsgBoxButton = Value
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
        Set
            If Value <> _MsgBoxImage Then
                _MsgBoxImage = Value
                OnPropertyChanged(MsgBoxImagePropertyName)
                OnPropertyChanged(IconPropertyName)
            End If
        End Set
    End Property

    Public Property MsgBoxResult As MessageBoxResult
        Get
            Return _MsgBoxResult
        End Get
        Set
            If Value <> _MsgBoxResult Then
                _MsgBoxResult = Value
                OnPropertyChanged(MsgBoxResultPropertyName)
                OnPropertyChanged(IsOKButtonEnabledPropertyName)
            End If
        End Set
    End Property

    Public Property Options As List(Of String)
        Get
            Return _Options
        End Get
        Set
            ' Every assignment raises the events, even with the same list, since there is no
            ' comparison here. Adding to or removing from the list in place raises nothing, so a
            ' new list must be assigned for HasOptions and the buttons to refresh.
            _Options = Value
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
        Set
            If Value <> _SelectedOption Then
                _SelectedOption = Value
                OnPropertyChanged(SelectedOptionPropertyName)
                OnPropertyChanged(IsOKButtonEnabledPropertyName)
            End If
        End Set
    End Property

    Public Property Text As String
        Get
            Text = _Text
        End Get
        Set
            Dim NewValue As String = Value
            If NewValue Is Nothing Then NewValue = ""
            If Not String.Equals(NewValue, _Text) Then
                _Text = NewValue
                OnPropertyChanged(TextPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' RaiseEvent does nothing when no handler is attached, so the setters may run before the view
    ''' model is bound.
    ''' </summary>
    Private Sub OnPropertyChanged(pstrPropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
    End Sub

End Class
End Namespace
