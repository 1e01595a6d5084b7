' Holds the state a message-box dialog binds to: text, caption, optional details, the WPF button
' set and image, an optional list of choices and the chosen result. Writable properties store
' their value and raise PropertyChanged only when it really changes, and string setters store
' Nothing as an empty string. Read-only properties such as the button visibility flags, HasDetails
' and CanUserAbort are computed on each read, so each setter also raises the names of the derived
' properties that depend on it. Any new derived property must be raised from each setter it reads.
Option Infer Off
Imports System.ComponentModel
Imports System.Drawing

Namespace Common.VB.Dialogs
  
  Public Class CdMsgBoxViewModel
    Implements INotifyPropertyChanged

#Region "'Properties'"
    ''' <summary>
    ''' These name constants must match the property names exactly, because bindings are notified by
    ''' the string passed to OnPropertyChanged.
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
    Private _MsgBoxButton As System.Windows.MessageBoxButton = Windows.MessageBoxButton.OK
    Public Const MsgBoxImagePropertyName As String = "MsgBoxImage"
    Private _MsgBoxImage As System.Windows.MessageBoxImage = Windows.MessageBoxImage.None
    Public Const MsgBoxResultPropertyName As String = "MsgBoxResult"
    Private _MsgBoxResult As System.Windows.MessageBoxResult = Windows.MessageBoxResult.None
    Public Const OptionsPropertyName As String = "Options"
    ''' <summary>
    ''' Nothing means no choice list; together with SelectedOption = -1, this starts the dialog in
    ''' plain button mode.
    ''' </summary>
    Private _Options As List(Of String) = Nothing
    Public Const SelectedOptionPropertyName As String = "SelectedOption"
    ''' <summary>
    ''' -1 stands for no option selected, and IsOKButtonEnabled relies on it being below 0.
    ''' </summary>
    Private _SelectedOption As Integer = -1
    Public Const TextPropertyName As String = "Text"
    Private _Text As String = ""        
    
#End Region
    
#Region "'Events'"
    Public Event PropertyChanged As PropertyChangedEventHandler _
      Implements INotifyPropertyChanged.PropertyChanged
#End Region
   
#Region "'Public Properties'"

    Public ReadOnly Property CanUserAbort() As Boolean
      Get
        ' Abort is refused when only Yes and No are offered or when a choice list is shown; e.g.
        ' OKCancel without options gives True, and YesNo gives False.
        Return MsgBoxButton <> Windows.MessageBoxButton.YesNo And Not HasOptions
      End Get
    End Property


    Public Property Caption() As String
      Get
        Return _Caption
      End Get
      Set
        Dim lstrValue As String = value
        ' Nothing is turned into "" before the compare, so setting Nothing on an empty caption
        ' raises no event.
        If lstrValue Is Nothing Then lstrValue = ""
        If String.Equals(lstrValue, _Caption) = False Then
          _Caption = lstrValue
          OnPropertyChanged(CaptionPropertyName)
        End If
      End Set
    End Property


    Public Property Details() As String
      Get
        Return _Details
      End Get
      Set
        Dim lstrValue As String = value
        If lstrValue Is Nothing Then lstrValue = ""
        If String.Equals(lstrValue, _Details) = False Then
          _Details = lstrValue
          OnPropertyChanged(DetailsPropertyName)
          ' HasDetails is derived from Details, so its change is announced here too.
          OnPropertyChanged(HasDetailsPropertyName)
        End If
      End Set
    End Property


    Public Property DetailsCaption() As String
      Get
        Return _DetailsCaption
      End Get
      Set
        Dim lstrValue As String = value
        If lstrValue Is Nothing Then lstrValue = ""
        If String.Equals(lstrValue, _DetailsCaption) = False Then
          _DetailsCaption = lstrValue
          OnPropertyChanged(DetailsCaptionPropertyName)
          OnPropertyChanged(HasDetailsCaptionPropertyName)
        End If
      End Set
    End Property


    Public ReadOnly Property HasDetails() As Boolean
      Get
        Return String.IsNullOrEmpty(Details) = False
      End Get
    End Property


    Public ReadOnly Property HasDetailsCaption() As Boolean
      Get
        Return String.IsNullOrEmpty(DetailsCaption) = False
      End Get
    End Property


    Public ReadOnly Property HasOptions() As Boolean
      Get
        Return Not IsNothing(Options) AndAlso Options.Count > 0
      End Get
    End Property


    Public ReadOnly Property Icon As Icon
      Get
        Dim licoRet As Icon
        ' WPF's Information, Error/Stop and Warning share values with Asterisk, Hand and
        ' Exclamation, so they land in these cases; None gives Nothing.
        Select Case MsgBoxImage

          Case System.Windows.MessageBoxImage.Asterisk
            licoRet = System.Drawing.SystemIcons.Asterisk
            
          Case System.Windows.MessageBoxImage.Hand
            licoRet = System.Drawing.SystemIcons.Error
            
          Case System.Windows.MessageBoxImage.Exclamation
            licoRet = System.Drawing.SystemIcons.Exclamation
            
          Case System.Windows.MessageBoxImage.Question
            licoRet = System.Drawing.SystemIcons.Question
            
          Case Else
            licoRet = Nothing
        End Select
        Return licoRet
      End Get
    End Property


    Public ReadOnly Property IsCancelButtonVisible() As Boolean
      Get
        Return MsgBoxButton = Windows.MessageBoxButton.OKCancel Or MsgBoxButton = Windows.MessageBoxButton.YesNoCancel
      End Get
    End Property


    Public ReadOnly Property IsNoButtonVisible() As Boolean
      Get
        Return MsgBoxButton = Windows.MessageBoxButton.YesNo Or MsgBoxButton = Windows.MessageBoxButton.YesNoCancel
      End Get
    End Property


    Public ReadOnly Property IsOKButtonEnabled() As Boolean
      Get
        ' With options, the OK button waits for a selection: options {"A","B"} with SelectedOption
        ' -1 give False, and selecting index 0 gives True. Without options it is always True.
        Return Not HasOptions Or SelectedOption >= 0
      End Get
    End Property


    Public ReadOnly Property IsOKButtonVisible() As Boolean
      Get
        Return MsgBoxButton = Windows.MessageBoxButton.OK Or MsgBoxButton = Windows.MessageBoxButton.OKCancel
      End Get
    End Property


    Public ReadOnly Property IsYesButtonVisible() As Boolean
      Get
        Return MsgBoxButton = Windows.MessageBoxButton.YesNo Or MsgBoxButton = Windows.MessageBoxButton.YesNoCancel
      End Get
    End Property


    Public Property MsgBoxButton() As System.Windows.MessageBoxButton
      Get
        Return _MsgBoxButton
      End Get
      Set
        ' The visibility getters and CanUserAbort read MsgBoxButton, so their names are raised
        ' together with the button set.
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


    Public Property MsgBoxImage() As System.Windows.MessageBoxImage
      Get
        Return _MsgBoxImage
      End Get
      Set
        ' Icon is computed from MsgBoxImage, so its change is raised too.
        If value <> _MsgBoxImage Then
          _MsgBoxImage = value
          OnPropertyChanged(MsgBoxImagePropertyName)
          OnPropertyChanged(IconPropertyName)
        End If
      End Set
    End Property


    Public Property MsgBoxResult() As System.Windows.MessageBoxResult
      Get
        Return _MsgBoxResult
      End Get
      Set
        If value <> _MsgBoxResult Then
          _MsgBoxResult = value
          OnPropertyChanged(MsgBoxResultPropertyName)
          OnPropertyChanged(IsOKButtonEnabledPropertyName)
        End If
      End Set
    End Property


    Public Property Options() As List(Of String)
      Get
        Return _Options
      End Get
      Set
        ' There is no equality check, so assigning a list always raises these events, even for the
        ' same instance. Adding items to the existing list raises none, so a new list has to be
        ' assigned for bound views to update.
        _Options = value
        OnPropertyChanged(OptionsPropertyName)
        OnPropertyChanged(HasOptionsPropertyName)
        OnPropertyChanged(CanUserAbortPropertyName)
        OnPropertyChanged(IsOKButtonEnabledPropertyName)
      End Set
    End Property


    Public Property SelectedOption() As Integer
      Get
        Return _SelectedOption
      End Get
      Set
        ' Changing the selection can switch the OK button on or off, so IsOKButtonEnabled is
        ' raised as well.
        If value <> _SelectedOption Then
          _SelectedOption = value
          OnPropertyChanged(SelectedOptionPropertyName)
          OnPropertyChanged(IsOKButtonEnabledPropertyName)
        End If
      End Set
    End Property


    Public Property Text() As String
      Get
        Return _Text
      End Get
      Set
        Dim lstrValue As String = value
        If lstrValue Is Nothing Then lstrValue = ""
        If String.Equals(lstrValue, _Text) = False Then
          _Text = lstrValue
          OnPropertyChanged(TextPropertyName)
        End If
      End Set
    End Property
		
#End Region

#Region "'Private Methods'"
    Private Sub OnPropertyChanged(pstrPropertyName As String)
      ' The sender is always this instance, and handlers run synchronously on the calling thread.
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
    End Sub    
    
#End Region

  End Class
End Namespace
