Imports System.Drawing
Imports System.Windows
Imports System.Windows.MessageBox
Imports System.Windows.MessageBoxButton
Imports System.Windows.MessageBoxImage

Namespace Common.Dialogs
  ''' <summary>
  ''' View model for a message box dialog. Every setter raises PropertyChanged for its own name and
  ''' for each derived property that reads it, so bound visibility and enabled states update without
  ''' the view recomputing them.
  ''' </summary>
  Public Class CdMsgBoxViewModel : Implements System.ComponentModel.INotifyPropertyChanged

  #Region " Constants "

    ' Summary: Name of CanUserAbort property. Field can be used as parameter string in OnPropertyChanged() 
    Public Const CanUserAbortPropertyName As String = "CanUserAbort"
    ' Summary: Can user abort the message by keyboard or window icons
    Public Overridable ReadOnly Property CanUserAbort() As Boolean
      Get
        ' Aborting is blocked for YesNo, which has no Cancel button, and whenever options exist,
        ' so the user has to close through a visible button.
        Return (Not (Me.MsgBoxButton = YesNo)) And (Not Me.HasOptions)
      End Get
    End Property

    ' Summary: Name of Caption property. Field can be used as parameter string in OnPropertyChanged() 
    Public Const CaptionPropertyName As String = "Caption"
    ' Summary: Message caption or window header (Me.Caption)
    Private _Caption As String = ""
    Public Overridable Property Caption() As String
      Set(ByVal pstrValue As String)
        If pstrValue Is Nothing Then pstrValue = ""
        ' Nothing is normalized to "" first, so Nothing and "" count as equal here and switching
        ' between them raises no event.
        If String.Equals(pstrValue, Me._Caption) Then Return
        ' store value and notify property changed
        Me._Caption = pstrValue
        OnPropertyChanged(CaptionPropertyName)
      End Set
      Get
        Return Me._Caption
      End Get
    End Property

    ' Summary: Name of Details property. Field can be used as parameter string in OnPropertyChanged() 
    Public Const DetailsPropertyName As String = "Details"
    ' Summary: Message details text displayed below the message
    Private _Details As String = ""
    Public Overridable Property Details() As String
      Set(ByVal pstrValue As String)
        If pstrValue Is Nothing Then pstrValue = ""
        If String.Equals(pstrValue, Me._Details) Then Return
        ' store value and notify property changed
        Me._Details = pstrValue
        OnPropertyChanged(DetailsPropertyName)
        ' HasDetails is computed from Details, so it has to be announced here as well or bindings
        ' on it go stale.
        OnPropertyChanged(HasDetailsPropertyName)
      End Set
      Get
        Return Me._Details
      End Get
    End Property

    ' Summary: Name of DetailsCaption property. Field can be used as parameter string in OnPropertyChanged() 
    Public Const DetailsCaptionPropertyName As String = "DetailsCaption"
    ' Summary: Message details caption
    Private _DetailsCaption As String = ""
    Public Overridable Property DetailsCaption() As String
      Set(ByVal pstrValue As String)
        If pstrValue Is Nothing Then pstrValue = ""
        If String.Equals(pstrValue, Me._DetailsCaption) Then Return
        ' store value and notify property changed
        Me._DetailsCaption = pstrValue
        OnPropertyChanged(DetailsCaptionPropertyName)
        ' HasDetailsCaption is computed from DetailsCaption and is notified for the same reason.
        OnPropertyChanged(HasDetailsCaptionPropertyName)
      End Set
      Get
        Return Me._DetailsCaption
      End Get
    End Property

    ' Summary: Name of HasDetails property. Field can be used as parameter string in OnPropertyChanged() 
    Public Const HasDetailsPropertyName As String = "HasDetails"
    ' Summary: Does message have details (Me.Details)
    Public Overridable ReadOnly Property HasDetails() As Boolean
      Get
        Return Not String.IsNullOrEmpty(Me.Details)
      End Get
    End Property

    ' Summary: Name of HasDetailsCaption property. Field can be used as parameter string in OnPropertyChanged() 
    Public Const HasDetailsCaptionPropertyName As String = "HasDetailsCaption"
    ' Summary: Does message have details caption (Me.DetailsCaption)
    Public Overridable ReadOnly Property HasDetailsCaption() As Boolean
      Get
        Return Not String.IsNullOrEmpty(Me.DetailsCaption)
      End Get
    End Property

    ' Summary: Name of HasOptions property. Field can be used as parameter string in OnPropertyChanged() 
    Public Const HasOptionsPropertyName As String = "HasOptions"
    ' Summary: Does message have options (Me.Options)
    Public Overridable ReadOnly Property HasOptions() As Boolean
      Get
        ' Nothing and an empty list both mean no options, which keeps abort and the OK button free
        ' of any selection rule.
        If IsNothing(Me.Options) OrElse Me.Options.Count <= 0 Then Return False
        Return True
      End Get
    End Property

    ' Summary: Name of Icon property. Field can be used as parameter string in OnPropertyChanged() 
    Public Const IconPropertyName As String = "Icon"
    ' Summary: Window header icon derived from Me.MsgBoxImage or Nothing
    Public Overridable ReadOnly Property Icon() As Icon
      Get
        ' WPF MessageBoxImage values share numbers, so Asterisk also matches Information, Hand
        ' also matches Error and Stop, and Exclamation also matches Warning. None and any unlisted
        ' value give no icon.
        Select Case Me.MsgBoxImage
          Case Asterisk : Return SystemIcons.Asterisk
          Case Hand : Return SystemIcons.Error
          Case Exclamation : Return SystemIcons.Exclamation
          Case Question : Return SystemIcons.Question
          Case Else : Return Nothing
        End Select
      End Get
    End Property

    ' Summary: Name of IsCancelButtonVisible property. Field can be used as parameter string in OnPropertyChanged() 
    Public Const IsCancelButtonVisiblePropertyName As String = "IsCancelButtonVisible"
    ' Summary: Is Cancel button visible based on Me.MsgBoxButton
    Public Overridable ReadOnly Property IsCancelButtonVisible() As Boolean
      Get
        Return (Me.MsgBoxButton = OKCancel) Or (Me.MsgBoxButton = YesNoCancel)
      End Get
    End Property

    ' Summary: Name of IsNoButtonVisible property. Field can be used as parameter string in OnPropertyChanged() 
    Public Const IsNoButtonVisiblePropertyName As String = "IsNoButtonVisible"
    ' Summary: Is No button visible based on Me.MsgBoxButton
    Public Overridable ReadOnly Property IsNoButtonVisible() As Boolean
      Get
        Return (Me.MsgBoxButton = YesNo) Or (Me.MsgBoxButton = YesNoCancel)
      End Get
    End Property

    ' Summary: Name of IsOKButtonEnabled property. Field can be used as parameter string in OnPropertyChanged() 
    Public Const IsOKButtonEnabledPropertyName As String = "IsOKButtonEnabled"
    ' Summary: Is OK button enabled based on Me.Options and Me.SelectedOption
    Public Overridable ReadOnly Property IsOKButtonEnabled() As Boolean
      Get
        ' With options present, OK stays disabled until an index is chosen. For example, three
        ' options with SelectedOption at its default -1 leave OK disabled, and setting it to 0
        ' enables it.
        Return (Not Me.HasOptions) Or (0 <= Me.SelectedOption)
      End Get
    End Property

    ' Summary: Name of IsOKButtonVisible property. Field can be used as parameter string in OnPropertyChanged() 
    Public Const IsOKButtonVisiblePropertyName As String = "IsOKButtonVisible"
    ' Summary: Is OK button visible based on Me.MsgBoxButton
    Public Overridable ReadOnly Property IsOKButtonVisible() As Boolean
      Get
        Return (Me.MsgBoxButton = OK) Or (Me.MsgBoxButton = OKCancel)
      End Get
    End Property

    ' Summary: Name of IsYesButtonVisible property. Field can be used as parameter string in OnPropertyChanged() 
    Public Const IsYesButtonVisiblePropertyName As String = "IsYesButtonVisible"
    ' Summary: Is Yes button visible based on Me.MsgBoxButton
    Public Overridable ReadOnly Property IsYesButtonVisible() As Boolean
      Get
        Return (Me.MsgBoxButton = YesNo) Or (Me.MsgBoxButton = YesNoCancel)
      End Get
    End Property

    ' Summary: Name of MsgBoxButton property. Field can be used as parameter string in OnPropertyChanged() 
    Public Const MsgBoxButtonPropertyName As String = "MsgBoxButton"
    ' Summary: Which message box buttons to display
    Private _MsgBoxButton As MessageBoxButton = OK
    Public Overridable Property MsgBoxButton() As MessageBoxButton
      Set(ByVal penumValue As MessageBoxButton)
        If penumValue = Me._MsgBoxButton Then Return
        ' store value and notify property changed
        Me._MsgBoxButton = penumValue
        ' Every property that reads MsgBoxButton is announced here. A new property derived from it
        ' must be added to this list.
        OnPropertyChanged(MsgBoxButtonPropertyName)
        OnPropertyChanged(IsCancelButtonVisiblePropertyName)
        OnPropertyChanged(IsNoButtonVisiblePropertyName)
        OnPropertyChanged(IsOKButtonVisiblePropertyName)
        OnPropertyChanged(CanUserAbortPropertyName)
        OnPropertyChanged(IsYesButtonVisiblePropertyName)
        OnPropertyChanged(IsOKButtonEnabledPropertyName)
      End Set
      Get
        Return Me._MsgBoxButton
      End Get
    End Property

    ' Summary: Name of MsgBoxImage property. Field can be used as parameter string in OnPropertyChanged() 
    Public Const MsgBoxImagePropertyName As String = "MsgBoxImage"
    ' Summary: Which message box image to display
    Private _MsgBoxImage As MessageBoxImage = MessageBoxImage.None
    Public Overridable Property MsgBoxImage() As MessageBoxImage
      Set(ByVal penumValue As MessageBoxImage)
        If penumValue = Me._MsgBoxImage Then Return
        ' store value and notify property changed
        Me._MsgBoxImage = penumValue
        OnPropertyChanged(MsgBoxImagePropertyName)
        OnPropertyChanged(IconPropertyName)
      End Set
      Get
        Return Me._MsgBoxImage
      End Get
    End Property

    ' Summary: Name of MsgBoxResult property. Field can be used as parameter string in OnPropertyChanged() 
    Public Const MsgBoxResultPropertyName As String = "MsgBoxResult"
    ' Summary: Message box result selected by user
    Private _MsgBoxResult As MessageBoxResult = MessageBoxResult.None
    Public Overridable Property MsgBoxResult() As MessageBoxResult
      Set(ByVal penumValue As MessageBoxResult)
        If penumValue = Me._MsgBoxResult Then Return
        ' store value and notify property changed
        Me._MsgBoxResult = penumValue
        OnPropertyChanged(MsgBoxResultPropertyName)
        OnPropertyChanged(IsOKButtonEnabledPropertyName)
      End Set
      Get
        Return Me._MsgBoxResult
      End Get
    End Property

    ' Summary: Name of Options property. Field can be used as parameter string in OnPropertyChanged() 
    Public Const OptionsPropertyName As String = "Options"
    ' Summary: Options to choose from
    Private _Options As List(Of String) = Nothing
    Public Overridable Property Options() As List(Of String)
      Set(ByVal pcolValue As List(Of String))
        ' store value and notify property changed
        Me._Options = pcolValue
        OnPropertyChanged(OptionsPropertyName)
        OnPropertyChanged(HasOptionsPropertyName)
        OnPropertyChanged(CanUserAbortPropertyName)
        OnPropertyChanged(IsOKButtonEnabledPropertyName)
      End Set
      Get
        Return Me._Options
      End Get
    End Property
    
    ' Summary: Name of SelectedOption property. Field can be used as parameter string in OnPropertyChanged() 
    Public Const SelectedOptionPropertyName As String = "SelectedOption"
    ' Summary: Which option was selected by user (Me.Options(Me.SelectedOption))
    Private _SelectedOption As Int32 = -1
    Public Overridable Property SelectedOption() As Int32
      Set(ByVal pintValue As Int32)
        If pintValue = Me._SelectedOption Then Return
        ' store value and notify property changed
        Me._SelectedOption = pintValue
        OnPropertyChanged(SelectedOptionPropertyName)
        OnPropertyChanged(IsOKButtonEnabledPropertyName)
      End Set
      Get
        Return Me._SelectedOption
      End Get
    End Property

    ' Summary: Name of Text property. Field can be used as parameter string in OnPropertyChanged() 
    Public Const TextPropertyName As String = "Text"
    ' Summary: Message text (Me.Text)
    Private _Text As String = ""
    Public Overridable Property Text As String
      Set(ByVal pstrValue As String)
        If pstrValue Is Nothing Then pstrValue = ""
        If String.Equals(pstrValue, Me._Text) Then Return
        ' store value and notify property changed
        Me._Text = pstrValue
        OnPropertyChanged(TextPropertyName)
      End Set
      Get
        Return Me._Text
      End Get
    End Property

  #End Region ' Constants

  #Region " Methods "

    ' Summary: INotifyPropertyChanged Members
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Callers pass the *PropertyName constants so the names raised always match the property names
    ''' used in bindings.
    ''' </summary>
    Private Sub OnPropertyChanged(ByVal pstrPropertyName As String)
      RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(pstrPropertyName))
    End Sub

  #End Region ' Methods

  End Class
End Namespace
