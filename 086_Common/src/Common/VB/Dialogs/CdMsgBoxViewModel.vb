' Holds the state shown by a custom message box: caption, text, optional details, the button set,
' the image and an optional list of choices. The derived read-only properties (which buttons show,
' whether OK is enabled, whether the user can abort, the icon) are recomputed on every read from
' the stored fields. Each setter therefore raises PropertyChanged for its own name and also for
' each derived name that reads it, so bound views refresh. String setters turn Nothing into "" and
' stay silent when the value is unchanged.
Imports System.ComponentModel
Imports System.Windows
Imports System.Drawing

Namespace Common.VB.Dialogs
  Public Class CdMsgBoxViewModel
    Implements INotifyPropertyChanged


    Public Sub New()
      MyBase.New()
    End Sub


    Public Const CanUserAbortPropertyName As String = "CanUserAbort"
    Public ReadOnly Property CanUserAbort As Boolean
      Get
        ' Both conditions are always evaluated because And does not short-circuit. With OKCancel
        ' and no options this gives True, and with OK plus two options it gives False. The
        ' MsgBoxButton and Options setters both raise this name.
        Return (Me.MsgBoxButton <> MessageBoxButton.YesNo) And (Not Me.HasOptions)
      End Get
    End Property


    Public Const CaptionPropertyName As String = "Caption"
    ''' <summary>
    ''' The setter never stores Nothing, so readers and IsNullOrEmpty checks never meet a null
    ''' caption.
    ''' </summary>
    Private _Caption As String = ""
    Public Property Caption As String
      Get
        Return Me._Caption
      End Get

      Set(value As String)
        ' Nothing and "" count as the same value, so assigning Nothing over an empty caption
        ' raises no event.
        Dim strValue As String = If(value Is Nothing, "", value)
        If Not String.Equals(strValue, Me._Caption) Then
          Me._Caption = strValue
          Me.OnPropertyChanged(CdMsgBoxViewModel.CaptionPropertyName)
        End If
      End Set
    End Property


    Public Const DetailsPropertyName As String = "Details"
    Private _Details As String = ""
    Public Property Details As String
      Get
        Return Me._Details
      End Get

      Set(value As String)
        Dim strValue As String = If(value Is Nothing, "", value)
        If Not String.Equals(strValue, Me._Details) Then
          Me._Details = strValue
          Me.OnPropertyChanged(CdMsgBoxViewModel.DetailsPropertyName)
          ' HasDetails is derived from Details, so it is announced together with it.
          Me.OnPropertyChanged(CdMsgBoxViewModel.HasDetailsPropertyName)
        End If
      End Set
    End Property


    Public Const DetailsCaptionPropertyName As String = "DetailsCaption"
    Private _DetailsCaption As String = ""
    Public Property DetailsCaption As String
      Get
        Return Me._DetailsCaption
      End Get

      Set(value As String)
        Dim strValue As String = If(value Is Nothing, "", value)
        If Not String.Equals(strValue, Me._DetailsCaption) Then
          Me._DetailsCaption = strValue
          Me.OnPropertyChanged(CdMsgBoxViewModel.DetailsCaptionPropertyName)
          ' HasDetailsCaption depends on this value and is announced with it.
          Me.OnPropertyChanged(CdMsgBoxViewModel.HasDetailsCaptionPropertyName)
        End If
      End Set
    End Property


    Public Const HasDetailsPropertyName As String = "HasDetails"
    Public ReadOnly Property HasDetails As Boolean
      Get
        ' Details is never Nothing, so this only tests the length; a string of spaces still counts
        ' as details.
        Return Not String.IsNullOrEmpty(Me.Details)
      End Get
    End Property


    Public Const HasDetailsCaptionPropertyName As String = "HasDetailsCaption"
    Public ReadOnly Property HasDetailsCaption As Boolean
      Get
        Return Not String.IsNullOrEmpty(Me.DetailsCaption)
      End Get
    End Property


    Public Const HasOptionsPropertyName As String = "HasOptions"
    Public ReadOnly Property HasOptions As Boolean
      Get
        ' AndAlso is needed because Options starts as Nothing and Count would throw. Adding items
        ' to the list raises no events; only assigning Options does.
        Return (Not IsNothing(Me.Options)) AndAlso (Me.Options.Count > 0)
      End Get
    End Property


    Public Const IconPropertyName As String = "Icon"
    Public ReadOnly Property Icon As Icon
      Get
        Dim uIcon As Icon

        ' WPF gives Hand and Stop the same value as Error, Information the same as Asterisk and
        ' Warning the same as Exclamation, so those members match here too. None and OK give
        ' Nothing, which the icon converter turns into no image.
        Select Case Me.MsgBoxImage
          Case MessageBoxImage.Asterisk : uIcon = SystemIcons.Asterisk
          Case MessageBoxImage.Error : uIcon = SystemIcons.Error
          Case MessageBoxImage.Exclamation : uIcon = SystemIcons.Exclamation
          Case MessageBoxImage.Question : uIcon = SystemIcons.Question
          Case Else : uIcon = Nothing
        End Select

        Return uIcon
      End Get
    End Property


    Public Const IsCancelButtonVisiblePropertyName As String = "IsCancelButtonVisible"
    Public ReadOnly Property IsCancelButtonVisible As Boolean
      Get
        ' For example, YesNoCancel shows Yes, No and Cancel and hides OK, while OK shows only OK.
        Return (Me.MsgBoxButton = MessageBoxButton.OKCancel) Or (Me.MsgBoxButton = MessageBoxButton.YesNoCancel)
      End Get
    End Property


    Public Const IsNoButtonVisiblePropertyName As String = "IsNoButtonVisible"
    Public ReadOnly Property IsNoButtonVisible As Boolean
      Get
        Return (Me.MsgBoxButton = MessageBoxButton.YesNo) Or (Me.MsgBoxButton = MessageBoxButton.YesNoCancel)
      End Get
    End Property


    Public Const IsOKButtonEnabledPropertyName As String = "IsOKButtonEnabled"
    Public ReadOnly Property IsOKButtonEnabled As Boolean
      Get
        ' With three options and SelectedOption at -1 OK is disabled; setting SelectedOption to 0
        ' enables it. Any non-negative index counts.
        Return (Not Me.HasOptions) Or (Me.SelectedOption >= 0)
      End Get
    End Property


    Public Const IsOKButtonVisiblePropertyName As String = "IsOKButtonVisible"
    Public ReadOnly Property IsOKButtonVisible As Boolean
      Get
        Return (Me.MsgBoxButton = MessageBoxButton.OK) Or (Me.MsgBoxButton = MessageBoxButton.OKCancel)
      End Get
    End Property


    Public Const IsYesButtonVisiblePropertyName As String = "IsYesButtonVisible"
    Public ReadOnly Property IsYesButtonVisible As Boolean
      Get
        Return (Me.MsgBoxButton = MessageBoxButton.YesNo) Or (Me.MsgBoxButton = MessageBoxButton.YesNoCancel)
      End Get
    End Property


    Public Const MsgBoxButtonPropertyName As String = "MsgBoxButton"
    Private _MsgBoxButton As MessageBoxButton = MessageBoxButton.OK
    Public Property MsgBoxButton As MessageBoxButton
      Get
        Return Me._MsgBoxButton
      End Get

      Set(value As MessageBoxButton)
        ' Skipping equal values prevents a burst of seven notifications when nothing changed.
        If value = Me._MsgBoxButton Then Return

        Me._MsgBoxButton = value

        ' Every button-related derived property is announced because each one reads MsgBoxButton.
        Me.OnPropertyChanged(CdMsgBoxViewModel.MsgBoxButtonPropertyName)
        Me.OnPropertyChanged(CdMsgBoxViewModel.IsCancelButtonVisiblePropertyName)
        Me.OnPropertyChanged(CdMsgBoxViewModel.IsNoButtonVisiblePropertyName)
        Me.OnPropertyChanged(CdMsgBoxViewModel.IsOKButtonVisiblePropertyName)
        Me.OnPropertyChanged(CdMsgBoxViewModel.CanUserAbortPropertyName)
        Me.OnPropertyChanged(CdMsgBoxViewModel.IsYesButtonVisiblePropertyName)
        Me.OnPropertyChanged(CdMsgBoxViewModel.IsOKButtonEnabledPropertyName)
      End Set
    End Property


    Public Const MsgBoxImagePropertyName As String = "MsgBoxImage"
    Private _MsgBoxImage As MessageBoxImage = MessageBoxImage.None
    Public Property MsgBoxImage As MessageBoxImage
      Get
        Return Me._MsgBoxImage
      End Get

      Set(value As MessageBoxImage)
        If value = Me._MsgBoxImage Then Return

        Me._MsgBoxImage = value

        Me.OnPropertyChanged(CdMsgBoxViewModel.MsgBoxImagePropertyName)
        ' Icon is computed from MsgBoxImage, so it is announced with it.
        Me.OnPropertyChanged(CdMsgBoxViewModel.IconPropertyName)
      End Set
    End Property


    Public Const MsgBoxResultPropertyName As String = "MsgBoxResult"
    ''' <summary>
    ''' Stays None until a caller assigns a result; nothing in this class sets it.
    ''' </summary>
    Private _MsgBoxResult As MessageBoxResult = MessageBoxResult.None
    Public Property MsgBoxResult As MessageBoxResult
      Get
        Return Me._MsgBoxResult
      End Get

      Set(value As MessageBoxResult)
        If value = Me._MsgBoxResult Then Return

        Me._MsgBoxResult = value

        Me.OnPropertyChanged(CdMsgBoxViewModel.MsgBoxResultPropertyName)
        Me.OnPropertyChanged(CdMsgBoxViewModel.IsOKButtonEnabledPropertyName)
      End Set
    End Property


    Public Const OptionsPropertyName As String = "Options"
    Private _Options As List(Of String) = Nothing
    Public Property Options As List(Of String)
      Get
        Return Me._Options
      End Get

      Set(value As List(Of String))
        ' There is no equality check, so assigning the same list again re-raises all four
        ' notifications, which refreshes bindings after the list was changed in place.
        Me._Options = value
        Me.OnPropertyChanged(CdMsgBoxViewModel.OptionsPropertyName)
        Me.OnPropertyChanged(CdMsgBoxViewModel.HasOptionsPropertyName)
        Me.OnPropertyChanged(CdMsgBoxViewModel.CanUserAbortPropertyName)
        Me.OnPropertyChanged(CdMsgBoxViewModel.IsOKButtonEnabledPropertyName)
      End Set
    End Property


    Public Const SelectedOptionPropertyName As String = "SelectedOption"
    ''' <summary>
    ''' -1 means no option is chosen, and IsOKButtonEnabled depends on that.
    ''' </summary>
    Private _SelectedOption As Integer = -1
    Public Property SelectedOption As Integer
      Get
        Return Me._SelectedOption
      End Get

      Set(value As Integer)
        If value = Me._SelectedOption Then Return

        Me._SelectedOption = value

        Me.OnPropertyChanged(CdMsgBoxViewModel.SelectedOptionPropertyName)
        Me.OnPropertyChanged(CdMsgBoxViewModel.IsOKButtonEnabledPropertyName)
      End Set
    End Property


    Public Const TextPropertyName As String = "Text"
    Private _Text As String = ""
    Public Property Text As String
      Get
        Return Me._Text
      End Get

      Set(value As String)
        ' Text follows the same normalisation as Caption: Nothing becomes "" and equal values
        ' raise nothing.
        Dim strValue As String = If(value Is Nothing, "", value)
        If Not String.Equals(strValue, Me._Text) Then
          Me._Text = strValue
          Me.OnPropertyChanged(CdMsgBoxViewModel.TextPropertyName)
        End If
      End Set
    End Property


    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub OnPropertyChanged(pstrPropertyName As String)
      ' Me is the sender; with no subscribers RaiseEvent does nothing.
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
    End Sub
  End Class
End Namespace
