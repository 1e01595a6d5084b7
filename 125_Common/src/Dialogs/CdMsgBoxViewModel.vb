Imports Common.Dialogs
Imports System.Drawing
Imports System.Windows
Imports System.ComponentModel

Namespace Dialogs
  ''' <summary>
  ''' View model behind the custom message box. Each setter raises PropertyChanged for its own
  ''' property and for every read-only property computed from it, so bound controls refresh without
  ''' polling.
  ''' </summary>
  Public Class CdMsgBoxViewModel
    'Implements INotifyPropertyChanged Class EventHandler - to help us raise events
    Implements INotifyPropertyChanged

    'Private members to hold onto the data being passed from view to the ViewModel 
    ' Set default values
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
    ''' Nothing means the box shows no option list; HasOptions treats an empty list the same way.
    ''' </summary>
    Private _Options As List(Of String) = Nothing
    Public Const SelectedOptionPropertyName As String = "SelectedOption"
    ''' <summary>
    ''' -1 means no option is selected yet, which keeps OK disabled while options are shown.
    ''' </summary>
    Private _SelectedOption As Integer = -1
    Public Const TextPropertyName As String = "Text"
    Private _Text As String = ""

#Region " PROPERTY GETS AND SETS "
    Public ReadOnly Property CanUserAbort() As Boolean
      Get
        ' The user cannot abort when only Yes/No is offered or when an option must be chosen.
        Return Not (MsgBoxButton = MessageBoxButton.YesNo) And Not HasOptions
      End Get
    End Property

    Public Property Caption() As String
      Get
        Return _Caption
      End Get
      Set(ByVal d As String)
        ' Nothing is stored as "", so the getter never returns Nothing and the equality check
        ' below compares like with like.
        d = If(d Is Nothing, "", d)

        ' An unchanged value raises no event, so bindings are not refreshed for nothing.
        If String.Equals(d, _Caption) Then
          Exit Property 'There is *NO* reason to update the _Caption value or raise the PropertyChanged event, hence, we exit.
        End If

        _Caption = d

        'Notify the world that the value for the Caption() property has changed
        'This event is caught by the dialog window
        OnPropertyChanged(CaptionPropertyName)

      End Set
    End Property

    Public Property Details() As String
      Get
        Return _Details
      End Get
      Set(ByVal d As String)
        d = If(d Is Nothing, "", d)

        If String.Equals(d, _Details) Then
          Exit Property 'There is *NO* reason to update the _Details value or raise the PropertyChanged event, hence, we exit.
        End If

        _Details = d

        'Notify the world that the value for the Details() property has changed
        'This event is caught by the dialog window
        OnPropertyChanged(DetailsPropertyName)
        ' HasDetails is computed from Details, so its binding has to be told as well.
        OnPropertyChanged(HasDetailsPropertyName)

      End Set
    End Property

    Public Property DetailsCaption() As String
      Get
        Return _DetailsCaption
      End Get
      Set(ByVal d As String)
        d = If(d Is Nothing, "", d)

        If String.Equals(d, _DetailsCaption) Then
          Exit Property 'There is *NO* reason to update the _DetailsCaption value or raise the PropertyChanged event, hence, we exit.
        End If

        _DetailsCaption = d

        'Notify the world that the value for the DetailsCaption() property has changed
        'This event is caught by the dialog window
        OnPropertyChanged(DetailsCaptionPropertyName)
        ' HasDetailsCaption is computed from DetailsCaption and needs its own notification.
        OnPropertyChanged(HasDetailsCaptionPropertyName)

      End Set
    End Property

    Public ReadOnly Property HasDetails() As Boolean
      Get
        Return Not String.IsNullOrEmpty(Details)
      End Get
    End Property

    Public ReadOnly Property HasDetailsCaption() As Boolean
      Get
        Return Not String.IsNullOrEmpty(DetailsCaption)
      End Get
    End Property

    Public ReadOnly Property HasOptions() As Boolean
      Get
        Return Not IsNothing(Options) AndAlso Options.Count > 0
      End Get
    End Property

    Public ReadOnly Property Icon() As Icon
      Get
        ' MessageBoxImage aliases share values (Information with Asterisk, Error and Stop with
        ' Hand, Warning with Exclamation), so those match here too. None and any other value give
        ' no icon.
        Select Case MsgBoxImage
          Case MessageBoxImage.Asterisk
            Return SystemIcons.Asterisk
          Case MessageBoxImage.Hand
            Return SystemIcons.Error
          Case MessageBoxImage.Exclamation
            Return SystemIcons.Exclamation
          Case MessageBoxImage.Question
            Return SystemIcons.Question
          Case Else
            Return Nothing
        End Select
      End Get
    End Property

    Public ReadOnly Property IsCancelButtonVisible() As Boolean
      Get
        Return MsgBoxButton = MessageBoxButton.OKCancel Or MsgBoxButton = MessageBoxButton.YesNoCancel
      End Get
    End Property

    Public ReadOnly Property IsNoButtonVisible() As Boolean
      Get
        Return MsgBoxButton = MessageBoxButton.YesNo Or MsgBoxButton = MessageBoxButton.YesNoCancel
      End Get
    End Property

    Public ReadOnly Property IsOKButtonEnabled() As Boolean
      Get
        ' With options shown, OK stays disabled until SelectedOption is 0 or more. Without options
        ' it is always enabled.
        Return Not HasOptions Or SelectedOption >= 0
      End Get
    End Property

    Public ReadOnly Property IsOKButtonVisible() As Boolean
      Get
        Return MsgBoxButton = MessageBoxButton.OK Or MsgBoxButton = MessageBoxButton.OKCancel
      End Get
    End Property

    Public ReadOnly Property IsYesButtonVisible() As Boolean
      Get
        Return MsgBoxButton = MessageBoxButton.YesNo Or MsgBoxButton = MessageBoxButton.YesNoCancel
      End Get
    End Property

    Public Property MsgBoxButton() As MessageBoxButton
      Get
        Return _MsgBoxButton
      End Get
      Set(ByVal d As MessageBoxButton)

        If d = _MsgBoxButton Then
          Exit Property 'There is *NO* reason to update the _MsgBoxButton value or raise the PropertyChanged event, hence, we exit.
        End If

        _MsgBoxButton = d

        'Notify the world that the value for the MsgBoxButton() property has changed
        'This event is caught by the dialog window
        OnPropertyChanged(MsgBoxButtonPropertyName)
        ' Every button visibility, CanUserAbort and IsOKButtonEnabled depend on the button set. A
        ' new property computed from MsgBoxButton must be added here.
        OnPropertyChanged(IsCancelButtonVisiblePropertyName)
        OnPropertyChanged(IsNoButtonVisiblePropertyName)
        OnPropertyChanged(IsOKButtonVisiblePropertyName)
        OnPropertyChanged(CanUserAbortPropertyName)
        OnPropertyChanged(IsYesButtonVisiblePropertyName)
        OnPropertyChanged(IsOKButtonEnabledPropertyName)

      End Set
    End Property

    Public Property MsgBoxImage() As MessageBoxImage
      Get
        Return _MsgBoxImage
      End Get
      Set(ByVal d As MessageBoxImage)

        If d = _MsgBoxImage Then
          Exit Property 'There is *NO* reason to update the _MsgBoxImage value or raise the PropertyChanged event, hence, we exit.
        End If

        _MsgBoxImage = d

        'Notify the world that the value for the MsgBoxImage() property has changed
        'This event is caught by the dialog window
        OnPropertyChanged(MsgBoxImagePropertyName)
        OnPropertyChanged(IconPropertyName)

      End Set
    End Property

    Public Property MsgBoxResult() As MessageBoxResult
      Get
        Return _MsgBoxResult
      End Get
      Set(ByVal d As MessageBoxResult)

        If d = _MsgBoxResult Then
          Exit Property 'There is *NO* reason to update the _MsgBoxResult value or raise the PropertyChanged event, hence, we exit.
        End If

        _MsgBoxResult = d

        'Notify the world that the value for the MsgBoxResult() property has changed
        'This event is caught by the dialog window
        OnPropertyChanged(MsgBoxResultPropertyName)
        OnPropertyChanged(IsOKButtonEnabledPropertyName)

      End Set
    End Property

    Public Property Options() As List(Of String)
      Get
        Return _Options
      End Get
      Set(ByVal d As List(Of String))

        ' The list reference is stored as given, with no equality check, so every assignment
        ' notifies. Adding to or removing from the same list afterwards raises nothing. Assign the
        ' list again to refresh HasOptions and the buttons.
        _Options = d

        'Notify the world that the value for the Options() property has changed
        'This event is caught by the dialog window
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
      Set(ByVal d As Integer)

        ' The value is not checked against Options.Count; any index of 0 or more enables OK.
        If d = _SelectedOption Then
          Exit Property 'There is *NO* reason to update the _SelectedOption value or raise the PropertyChanged event, hence, we exit.
        End If

        _SelectedOption = d

        'Notify the world that the value for the SelectedOption() property has changed
        'This event is caught by the dialog window
        OnPropertyChanged(SelectedOptionPropertyName)
        OnPropertyChanged(IsOKButtonEnabledPropertyName)

      End Set
    End Property

    Public Property Text() As String
      Get
        Return _Text
      End Get
      Set(ByVal d As String)
        d = If(d Is Nothing, "", d)

        If String.Equals(d, _Text) Then
          Exit Property 'There is *NO* reason to update the _Text value or raise the PropertyChanged event, hence, we exit.
        End If

        _Text = d

        'Notify the world that the value for the Text() property has changed
        'This event is caught by the dialog window
        OnPropertyChanged(TextPropertyName)

      End Set
    End Property
#End Region

#Region " CONSTRUCTOR "

#End Region

#Region " FUNCTIONS "

#End Region

#Region " EVENT HANDLERS "

#End Region

#Region " MISC "
    Private Sub OnPropertyChanged(ByVal pstrPropertyName As String)
      RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(pstrPropertyName))

    End Sub
#End Region

#Region " INotifyPropertyChanged IMPLEMENTATION "
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

  End Class
End Namespace
