' View model behind a custom WPF message box. The caller sets text, caption, details, button set,
' image and an optional list of options. The view binds to derived flags that decide which buttons
' show, whether OK is enabled, whether the user may abort and which system icon appears. The
' derived properties have no fields of their own, so each setter raises PropertyChanged for its
' own property and for every derived property that reads it; otherwise the view would keep stale
' values. Most setters skip unchanged values, and every notification goes through
' OnPropertyChanged with the name constants.
Imports System.ComponentModel
Imports System.Windows

Namespace Common.VB.Dialogs

Public Class CdMsgBoxViewModel
Implements INotifyPropertyChanged

#Region "Constants"
''' <summary>
''' Each constant must match its property name exactly, because bindings match PropertyChanged names
''' as strings; a mismatch leaves the view stale without any error.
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

#Region "Properties"
''' <summary>
''' False for YesNo, which has no cancel choice, and False whenever options exist, since a choice is
''' then required. For example, YesNoCancel without options gives True, while OK with a two-item
''' list gives False.
''' </summary>
Public ReadOnly Property CanUserAbort As Boolean
    Get
        Return _
            (Not MsgBoxButton = MessageBoxButton.YesNo) _
            And (Not HasOptions)
    End Get
End Property
Private _Caption As String = ""
Public Property Caption As String
    Get
        Return _Caption
    End Get
    Set
        ' Nothing is stored as an empty string, so the getter never returns Nothing. The ordinal
        ' comparison also treats Nothing and an empty string as equal and raises no event.
        Dim value_ As String = If(Value, "")
        If Not String.Equals(value_, _Caption) Then
            _Caption = value_
            OnPropertyChanged(CaptionPropertyName)
        End If
    End Set
End Property
Private _Details As String = ""
Public Property Details As String
    Get
        Return _Details
    End Get
    Set
        Dim value_ As String = If(Value, "")
        If Not String.Equals(value_, _Details) Then
            _Details = value_
            OnPropertyChanged(DetailsPropertyName)
            ' HasDetails is computed from Details, so bindings on it refresh only through this
            ' extra notification.
            OnPropertyChanged(HasDetailsPropertyName)
        End If
    End Set
End Property
Private _DetailsCaption As String = ""
Public Property DetailsCaption As String
    Get
        Return _DetailsCaption
    End Get
    Set
        Dim value_ As String = If(Value, "")
        If Not String.Equals(value_, _DetailsCaption) Then
            _DetailsCaption = value_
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
        ' Nothing and an empty list both count as having no options.
        Return Not IsNothing(Options) AndAlso Options.Count > 0
    End Get
End Property
Public ReadOnly Property Icon As System.Drawing.Icon
    Get
        ' In the enum, Error and Stop share Hand's value, Warning shares Exclamation's and
        ' Information shares Asterisk's, so they reach the same cases. None and any other value
        ' give Nothing.
        Select Case MsgBoxImage
            Case MessageBoxImage.Asterisk
                Return System.Drawing.SystemIcons.Asterisk
            Case MessageBoxImage.Hand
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
        Return (MsgBoxButton = MessageBoxButton.OKCancel _
                Or MsgBoxButton = MessageBoxButton.YesNoCancel)
    End Get
End Property
Public ReadOnly Property IsNoButtonVisible As Boolean
    Get
        Return (MsgBoxButton = MessageBoxButton.YesNo _
                Or MsgBoxButton = MessageBoxButton.YesNoCancel)
    End Get
End Property
Public ReadOnly Property IsOKButtonEnabled As Boolean
    Get
        ' With options, OK stays disabled until an index is chosen: three options with
        ' SelectedOption -1 give False, and selecting index 0 gives True. Without options the
        ' result is always True; the index is not compared with Options.Count.
        Return (Not HasOptions) _
                 Or (SelectedOption >= 0)
    End Get
End Property
Public ReadOnly Property IsOKButtonVisible As Boolean
    Get
        Return (MsgBoxButton = MessageBoxButton.OK _
                Or MsgBoxButton = MessageBoxButton.OKCancel)
    End Get
End Property
Public ReadOnly Property IsYesButtonVisible As Boolean
    Get
        Return (MsgBoxButton = MessageBoxButton.YesNo _
                Or MsgBoxButton = MessageBoxButton.YesNoCancel)
    End Get
End Property
Private _MsgBoxButton As MessageBoxButton = MessageBoxButton.OK
Public Property MsgBoxButton As MessageBoxButton
    Get
        Return _MsgBoxButton
    End Get
    Set
        ' Every property computed from the button set is announced, so that a switch from OK to
        ' YesNo hides OK and shows Yes and No in one update.
        If Not Value = _MsgBoxButton Then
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
Private _MsgBoxImage As MessageBoxImage = MessageBoxImage.None
Public Property MsgBoxImage As MessageBoxImage
    Get
        Return _MsgBoxImage
    End Get
    Set
        If Not Value = _MsgBoxImage Then
            _MsgBoxImage = Value
            OnPropertyChanged(MsgBoxImagePropertyName)
            OnPropertyChanged(IconPropertyName)
        End If
    End Set
End Property
Private _MsgBoxResult As MessageBoxResult = MessageBoxResult.None
Public Property MsgBoxResult As MessageBoxResult
    Get
        Return _MsgBoxResult
    End Get
    Set
        If Not Value = _MsgBoxResult Then
            _MsgBoxResult = Value
            OnPropertyChanged(MsgBoxResultPropertyName)
            OnPropertyChanged(IsOKButtonEnabledPropertyName)
        End If
    End Set
End Property
''' <summary>
''' Nothing means no options. The setter notifies even when the same list is assigned again, but
''' adding items to the current list raises nothing, so assign a new list for the view to see the
''' change.
''' </summary>
Private _Options As List(Of String) = Nothing
Public Property Options As List(Of String)
    Get
        Return _Options
    End Get
    Set(value As List(Of String))
        _Options = value
        OnPropertyChanged(OptionsPropertyName)
        OnPropertyChanged(HasOptionsPropertyName)
        OnPropertyChanged(CanUserAbortPropertyName)
        OnPropertyChanged(IsOKButtonEnabledPropertyName)
    End Set
End Property
''' <summary>
''' -1 stands for no selection and keeps OK disabled while options exist.
''' </summary>
Private _SelectedOption As Integer = -1
Public Property SelectedOption As Integer
    Get
        Return _SelectedOption
    End Get
    Set
        If Not Value = _SelectedOption Then
            _SelectedOption = Value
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
    Set
        Dim value_ As String = If(Value, "")
        If Not String.Equals(value_, _Text) Then
            _Text = value_
            OnPropertyChanged(TextPropertyName)
        End If
    End Set
End Property
#End Region

#Region "Events"
Public Event PropertyChanged As PropertyChangedEventHandler _
        Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Methods"
''' <summary>
''' Raises the event with this instance as sender, and bound views re-read the named property.
''' </summary>
Private Sub OnPropertyChanged(pstrPropertyName As String)
    RaiseEvent PropertyChanged(Me,
                               New PropertyChangedEventArgs(
                                                            pstrPropertyName))
End Sub

#End Region
End Class
End Namespace
