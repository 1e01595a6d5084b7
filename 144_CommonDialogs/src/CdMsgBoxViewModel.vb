' Holds the message box state and publishes it to WPF data binding through INotifyPropertyChanged.
' Stored properties keep caption, text, details, buttons, image, result, options and selected
' option. After storing a value, each setter raises PropertyChanged for its own property and for
' every computed property that reads it. Computed properties such as button visibility,
' CanUserAbort, IsOKButtonEnabled and Icon have no field, so a view refreshes them only when one
' of those setters names them. Each property has a public constant holding its name for these
' notifications.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows

Public Class CdMsgBoxViewModel
   Implements INotifyPropertyChanged

   '-----------------------------------------------------------------------------
   Public Sub New()
      ' Initialisierung nur zur Vollständigkeit.
   End Sub

   '-----------------------------------------------------------------------------
   Public Const CanUserAbortPropertyName = "CanUserAbort"
   Public ReadOnly Property CanUserAbort As Boolean
      Get
         ' Abort means closing without pressing a button; it is refused for YesNo boxes and
         ' whenever a non-empty option list is present. Example: OKCancel without options gives
         ' True, OK with two options gives False.
         Return Not (_MsgBoxButton = MessageBoxButton.YesNo) And Not HasOptions
      End Get
   End Property

   '-----------------------------------------------------------------------------
   Public Const CaptionPropertyName = "Caption"
   Private _Caption As String = ""
   Public Property Caption As String
      Get
         Return _Caption
      End Get
      Set(ByVal value As String)
         ' Nothing is stored as an empty string, so the getter never returns Nothing, and an
         ' unchanged value raises no notification; the other string setters follow the same rule.
         Dim strNewValue As String = If(value Is Nothing, "", value)
         If System.String.Equals(strNewValue, _Caption) Then
            Return
         End If
         _Caption = strNewValue
         OnPropertyChanged(CaptionPropertyName)
      End Set
   End Property

   '-----------------------------------------------------------------------------
   Public Const DetailsPropertyName = "Details"
   Private _Details As String = ""
   Public Property Details As String
      Get
         Return _Details
      End Get
      Set(ByVal value As String)
         Dim strNewValue As String = If(value Is Nothing, "", value)
         If String.Equals(strNewValue, _Details) Then
            Return
         End If
         _Details = strNewValue
         OnPropertyChanged(DetailsPropertyName)
         ' HasDetails is computed from Details, so it is raised here to refresh bindings that
         ' depend on whether details exist.
         OnPropertyChanged(HasDetailsPropertyName)
      End Set
   End Property

   '-----------------------------------------------------------------------------
   Public Const DetailsCaptionPropertyName = "DetailsCaption"
   Private _DetailsCaption As String = ""
   Public Property DetailsCaption As String
      Get
         Return _DetailsCaption
      End Get
      Set(ByVal value As String)
         Dim strNewValue As String = If(value Is Nothing, "", value)
         If String.Equals(strNewValue, _DetailsCaption) Then
            Return
         End If
         _DetailsCaption = strNewValue
         OnPropertyChanged(DetailsCaptionPropertyName)
         ' HasDetailsCaption is computed from DetailsCaption and is refreshed the same way.
         OnPropertyChanged(HasDetailsCaptionPropertyName)
      End Set
   End Property

   '-----------------------------------------------------------------------------
   Public Const HasDetailsPropertyName = "HasDetails"
   Public ReadOnly Property HasDetails As Boolean
      Get
         Return Not String.IsNullOrEmpty(Details)
      End Get
   End Property

   '-----------------------------------------------------------------------------
   Public Const HasDetailsCaptionPropertyName = "HasDetailsCaption"
   Public ReadOnly Property HasDetailsCaption As Boolean
      Get
         Return Not String.IsNullOrEmpty(DetailsCaption)
      End Get
   End Property

   '-----------------------------------------------------------------------------
   Public Const HasOptionsPropertyName = "HasOptions"
   Public ReadOnly Property HasOptions As Boolean
      Get
         ' Both Nothing and an empty list count as having no options.
         Return Not IsNothing(Options) AndAlso Options.Count > 0
      End Get
   End Property

   '-----------------------------------------------------------------------------
   Public Const IconPropertyName = "Icon"
   Public ReadOnly Property Icon As Icon
      Get
         ' Because MessageBoxImage.Information, Error, Stop and Warning share the values of
         ' Asterisk, Hand and Exclamation, they match these cases too; ShowErr's Error therefore
         ' yields SystemIcons.Error, while None or any other value gives Nothing.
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

   '-----------------------------------------------------------------------------
   Public Const IsCancelButtonVisiblePropertyName = "IsCancelButtonVisible"
   Public ReadOnly Property IsCancelButtonVisible As Boolean
      Get
         ' Together with the next three properties this picks the visible buttons: YesNoCancel
         ' shows Yes, No and Cancel, OKCancel shows OK and Cancel, OK shows only OK.
         Return MsgBoxButton = MessageBoxButton.OKCancel Or MsgBoxButton = MessageBoxButton.YesNoCancel
      End Get
   End Property

   '-----------------------------------------------------------------------------
   Public Const IsNoButtonVisiblePropertyName = "IsNoButtonVisible"
   Public ReadOnly Property IsNoButtonVisible As Boolean
      Get
         Return MsgBoxButton = MessageBoxButton.YesNo Or MsgBoxButton = MessageBoxButton.YesNoCancel
      End Get
   End Property

   '-----------------------------------------------------------------------------
   Public Const IsOKButtonEnabledPropertyName = "IsOKButtonEnabled"
   Public ReadOnly Property IsOKButtonEnabled As Boolean
      Get
         ' Without options OK is always enabled; with options it needs a selection. Example: two
         ' options with SelectedOption -1 give False, with SelectedOption 1 give True.
         Return Not HasOptions Or SelectedOption >= 0
      End Get
   End Property

   '-----------------------------------------------------------------------------
   Public Const IsOKButtonVisiblePropertyName = "IsOKButtonVisible"
   Public ReadOnly Property IsOKButtonVisible As Boolean
      Get
         Return MsgBoxButton = MessageBoxButton.OK Or MsgBoxButton = MessageBoxButton.OKCancel
      End Get
   End Property

   '-----------------------------------------------------------------------------
   Public Const IsYesButtonVisiblePropertyName = "IsYesButtonVisible"
   Public ReadOnly Property IsYesButtonVisible As Boolean
      Get
         Return MsgBoxButton = MessageBoxButton.YesNo Or MsgBoxButton = MessageBoxButton.YesNoCancel
      End Get
   End Property

   '-----------------------------------------------------------------------------
   Public Const MsgBoxButtonPropertyName = "MsgBoxButton"
   Private _MsgBoxButton As MessageBoxButton = MessageBoxButton.OK
   Public Property MsgBoxButton As MessageBoxButton
      Get
         Return _MsgBoxButton
      End Get
      Set(ByVal value As MessageBoxButton)
         If value = _MsgBoxButton Then
            Return
         End If
         _MsgBoxButton = value
         ' Button visibility, CanUserAbort and IsOKButtonEnabled are refreshed after the new value
         ' is stored, so bindings reading them see the new button set.
         OnPropertyChanged(MsgBoxButtonPropertyName)
         OnPropertyChanged(IsCancelButtonVisiblePropertyName)
         OnPropertyChanged(IsNoButtonVisiblePropertyName)
         OnPropertyChanged(IsOKButtonVisiblePropertyName)
         OnPropertyChanged(CanUserAbortPropertyName)
         OnPropertyChanged(IsYesButtonVisiblePropertyName)
         OnPropertyChanged(IsOKButtonEnabledPropertyName)
      End Set
   End Property

   '-----------------------------------------------------------------------------
   Public Const MsgBoxImagePropertyName = "MsgBoxImage"
   Private _MsgBoxImage As MessageBoxImage = MessageBoxImage.None
   Public Property MsgBoxImage As MessageBoxImage
      Get
         Return _MsgBoxImage
      End Get
      Set(ByVal value As MessageBoxImage)
         If value = _MsgBoxImage Then
            Return
         End If
         _MsgBoxImage = value
         OnPropertyChanged(MsgBoxImagePropertyName)
         ' Icon is derived from MsgBoxImage, so it must be refreshed whenever the image changes.
         OnPropertyChanged(IconPropertyName)
      End Set
   End Property

   '-----------------------------------------------------------------------------
   Public Const MsgBoxResultPropertyName = "MsgBoxResult"
   ''' <summary>
   ''' Shared with the window: holds the caller's default until Loaded, then None until a button,
   ''' Enter or an allowed abort sets it, and ShowDlg reads it after the dialog closes.
   ''' </summary>
   Private _MsgBoxResult As MessageBoxResult = MessageBoxResult.None
   Public Property MsgBoxResult As MessageBoxResult
      Get
         Return _MsgBoxResult
      End Get
      Set(ByVal value As MessageBoxResult)
         If value = _MsgBoxResult Then
            Return
         End If
         _MsgBoxResult = value
         OnPropertyChanged(MsgBoxResultPropertyName)
         OnPropertyChanged(IsOKButtonEnabledPropertyName)
      End Set
   End Property

   '-----------------------------------------------------------------------------
   Public Const OptionsPropertyName = "Options"
   Private _Options As List(Of String) = Nothing
   Public Property Options() As List(Of String)
      Get
         Return _Options
      End Get
      Set(ByVal value As List(Of String))
         ' Unlike the other setters there is no equality check, and the list is kept by reference;
         ' adding items later raises no notification, so it has to be filled before bindings read
         ' it, as ShowDlg does.
         _Options = value
         OnPropertyChanged(OptionsPropertyName)
         OnPropertyChanged(HasOptionsPropertyName)
         ' CanUserAbort and IsOKButtonEnabled both depend on HasOptions, so they are raised along
         ' with it.
         OnPropertyChanged(CanUserAbortPropertyName)
         OnPropertyChanged(IsOKButtonEnabledPropertyName)
      End Set
   End Property

   '-----------------------------------------------------------------------------
   Public Const SelectedOptionPropertyName = "SelectedOption"
   ''' <summary>
   ''' -1 means no option is selected; ShowOpt callers receive whatever value this holds when the
   ''' dialog closes.
   ''' </summary>
   Private _SelectedOption As Integer = -1
   Public Property SelectedOption As Integer
      Get
         Return _SelectedOption
      End Get
      Set(ByVal value As Integer)
         If value = _SelectedOption Then
            Return
         End If
         _SelectedOption = value
         OnPropertyChanged(SelectedOptionPropertyName)
         ' When options exist, whether OK is enabled depends on this value, so the change is
         ' passed on.
         OnPropertyChanged(IsOKButtonEnabledPropertyName)
      End Set
   End Property

   '-----------------------------------------------------------------------------
   Public Const TextPropertyName = "Text"
   Private _Text As String = ""
   Public Property Text As String
      Get
         Return _Text
      End Get
      Set(ByVal value As String)
         Dim strNewValue As String = If(value Is Nothing, "", value)
         If System.String.Equals(strNewValue, _Text) Then
            Return
         End If
         _Text = strNewValue
         OnPropertyChanged(TextPropertyName)
      End Set
   End Property

   '-----------------------------------------------------------------------------
   Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

   '-----------------------------------------------------------------------------
   Private Sub OnPropertyChanged(ByVal pstrPropertyName As String)
      ' Raised with the names held in the PropertyName constants, so each constant must match its
      ' property's name for bindings to refresh.
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
   End Sub

End Class
