' Holds the state of a custom message box for WPF binding: caption, text, optional details and an
' optional list of options, plus the chosen button set, image and result. Stored properties turn
' Nothing into an empty string and raise PropertyChanged only when the value really changes. Each
' setter also raises the names of the read-only properties computed from it, so bound visibility,
' enablement and icon refresh together. The computed properties derive from MsgBoxButton,
' MsgBoxImage, Options, SelectedOption and the detail strings, and keep no state of their own.
Imports System.ComponentModel
Imports System.Windows

Namespace Common.VB.Dialogs
  ''' <summary>
  ''' View-Model des DelMsgBox-ViewModel.
  ''' </summary>
  ''' <remarks>Beinhaltet INotifyPropertychanged, sowie die Bool-Values für die einzelnen Buttons</remarks>
  Public Class CdMsgBoxViewModel
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' These are the names passed to OnPropertyChanged. Bindings match them by string, so each must
    ''' equal its property's name exactly or the view misses the update.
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

    Private _Caption As String = ""
    Private _Details As String = ""
    Private _DetailsCaption As String = ""
    Private _MsgBoxButton As MessageBoxButton = MessageBoxButton.OK
    Private _MsgBoxImage As MessageBoxImage = MessageBoxImage.None
    Private _MsgBoxResult As MessageBoxResult = MessageBoxResult.None
    ''' <summary>
    ''' Nothing and an empty list both count as having no options; see HasOptions.
    ''' </summary>
    Private _Options As List(Of String) = Nothing
    ''' <summary>
    ''' -1 means no option has been chosen yet. While options exist, this keeps the OK button
    ''' disabled.
    ''' </summary>
    Private _SelectedOption As Integer = -1
    Private _Text As String = ""

#Region "Eigenschaften"
    ''' <summary>
    ''' 27.10.2010 Kann der Dialog mit "Cancel" im KopfBereich abgebrochen werden?
    '''            Ja, falls weder "yesNo" gewählt wurde, NOCH Optionen hinterlegt sind.
    ''' </summary>
    Public ReadOnly Property CanUserAbort() As Boolean
      Get
        ' Comparison binds tighter than Not, so this reads as (button is not YesNo) And (no
        ' options). Example: OKCancel without options gives True; YesNo, or any button set with
        ' two options, gives False.
        CanUserAbort = Not MsgBoxButton = MessageBoxButton.YesNo And Not HasOptions
      End Get
    End Property

    ''' <summary>
    ''' Caption der Titelleiste
    ''' </summary>
    Public Property Caption() As String
      Get
        Return _Caption
      End Get
      Set(ByVal value As String)
        ' Nothing is stored as an empty string, so readers never see Nothing and the check below
        ' treats Nothing and empty as the same value.
        Dim local_Caption As String = If(value Is Nothing, "", value)
        ' An unchanged value exits here, so no PropertyChanged is raised for it.
        If String.Equals(local_Caption, _Caption) Then Exit Property
        _Caption = local_Caption
        OnPropertyChanged(CaptionPropertyName)
      End Set
    End Property

    ''' <summary>
    ''' Detailtext
    ''' </summary>
    Public Property Details() As String
      Get
        Return _Details
      End Get
      Set(ByVal value As String)
        Dim local_Details As String = If(value Is Nothing, "", value)
        If String.Equals(local_Details, _Details) Then Exit Property
        _Details = local_Details
        OnPropertyChanged(DetailsPropertyName)
        ' HasDetails is computed from Details, so it is announced together with it.
        OnPropertyChanged(HasDetailsPropertyName)
      End Set
    End Property

    ''' <summary>Detailtext Titel</summary>
    Public Property DetailsCaption() As String
      Get
        Return _DetailsCaption
      End Get
      Set(ByVal value As String)
        Dim local_DetailsCaption As String = If(value Is Nothing, "", value)
        If String.Equals(local_DetailsCaption, _DetailsCaption) Then Exit Property
        _DetailsCaption = local_DetailsCaption
        OnPropertyChanged(DetailsCaptionPropertyName)
        ' This follows the same pairing as Details: HasDetailsCaption depends on this value.
        OnPropertyChanged(HasDetailsCaptionPropertyName)
      End Set
    End Property

    ''' <summary>Detailtext gesetzt?</summary>
    Public ReadOnly Property HasDetails() As Boolean
      Get
        ' Because the setter turns Nothing into an empty string, only an empty string makes this
        ' False.
        HasDetails = Not String.IsNullOrEmpty(Details)
      End Get
    End Property

    ''' <summary>Detailtext Titel gesetzt?</summary>
    Public ReadOnly Property HasDetailsCaption() As Boolean
      Get
        HasDetailsCaption = Not String.IsNullOrEmpty(DetailsCaption)
      End Get
    End Property

    ''' <summary>Optionen vorhanden?</summary>
    Public ReadOnly Property HasOptions() As Boolean
      Get
        ' AndAlso short-circuits, so a Nothing list gives False before Count is read.
        HasOptions = Not IsNothing(Options) AndAlso Options.Count > 0
      End Get
    End Property

    Public ReadOnly Property Icon() As System.Drawing.Icon
      Get
        ' WPF gives alias members the same values (Information equals Asterisk, Warning equals
        ' Exclamation, Hand and Stop equal Error), so those aliases land in the matching case.
        ' Case Else catches None and any value outside the enum, returning Nothing so that no icon
        ' is shown.
        Select Case MsgBoxImage
          Case MessageBoxImage.Asterisk
            Icon = System.Drawing.SystemIcons.Asterisk
          Case MessageBoxImage.Error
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

    ''' <summary>
    ''' 27.10.2010 Ist der "CANCEL" Button sichtbar?
    '''            Ja, wenn OKCanncel oder YesNoCancel gewählt wurde
    ''' </summary>
    Public ReadOnly Property IsCancelButtonVisible() As Boolean
      Get
        ' Or on Booleans evaluates both sides. The result is True only for OKCancel and
        ' YesNoCancel.
        IsCancelButtonVisible = MsgBoxButton = MessageBoxButton.OKCancel Or MsgBoxButton = MessageBoxButton.YesNoCancel
      End Get
    End Property

    ''' <summary>
    ''' 27.10.2010 Ist der "NO" Button sichtbar?
    '''            Ja, wenn YesNo oder YesNoCancel gewählt wurde
    ''' </summary>
    Public ReadOnly Property IsNoButtonVisible() As Boolean
      Get
        IsNoButtonVisible = MsgBoxButton = MessageBoxButton.YesNo Or MsgBoxButton = MessageBoxButton.YesNoCancel
      End Get
    End Property

    ''' <summary>OK-Button aktiv?</summary>
    Public ReadOnly Property IsOKButtonEnabled() As Boolean
      Get
        ' This is parsed as (Not HasOptions) Or (SelectedOption >= 0). Example: with Options
        ' {"A","B"} and SelectedOption -1 it gives False Or False = False, and choosing index 0
        ' makes it True. Without options it is always True.
        IsOKButtonEnabled = Not HasOptions Or SelectedOption >= 0
      End Get
    End Property

    ''' <summary>
    ''' 27.10.2010 Ist der "OK" Button sichtbar?
    '''            Ja, wenn OK od. OKCancel gewählt wurde
    ''' </summary>
    Public ReadOnly Property IsOKButtonVisible() As Boolean
      Get
        IsOKButtonVisible = MsgBoxButton = MessageBoxButton.OK Or MsgBoxButton = MessageBoxButton.OKCancel
      End Get
    End Property

    ''' <summary>
    ''' 27.10.2010 Ist der "YES" Button sichtbar?
    '''            Ja, wenn YesNo od. YesNoCancel gewählt wurde
    ''' </summary>
    Public ReadOnly Property IsYesButtonVisible() As Boolean
      Get
        ' Yes uses the same condition as No, so both buttons always appear together.
        IsYesButtonVisible = MsgBoxButton = MessageBoxButton.YesNo Or MsgBoxButton = MessageBoxButton.YesNoCancel
      End Get
    End Property

    Public Property MsgBoxButton() As MessageBoxButton
      Get
        Return _MsgBoxButton
      End Get
      Set(ByVal value As MessageBoxButton)
        ' Notification is skipped when the button set is unchanged.
        If value = _MsgBoxButton Then Exit Property
        _MsgBoxButton = value
        OnPropertyChanged(MsgBoxButtonPropertyName)
        ' Every button-related computed property is announced here, so the view re-reads all
        ' visibility and abort state at once.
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
      Set(ByVal value As MessageBoxImage)
        If value = _MsgBoxImage Then Exit Property
        _MsgBoxImage = value
        OnPropertyChanged(MsgBoxImagePropertyName)
        ' Icon is computed from MsgBoxImage, so the view needs both names.
        OnPropertyChanged(IconPropertyName)
      End Set
    End Property

    Public Property MsgBoxResult() As MessageBoxResult
      Get
        Return _MsgBoxResult
      End Get
      Set(ByVal value As MessageBoxResult)
        If value = _MsgBoxResult Then Exit Property
        _MsgBoxResult = value
        OnPropertyChanged(MsgBoxResultPropertyName)
        OnPropertyChanged(IsOKButtonEnabledPropertyName)
      End Set
    End Property

    ''' <summary>
    ''' 25.11.2010 Optionen zur Auswahl falls kein Text ausgegeben werden soll nur Optionen zur Auswahl.
    ''' </summary>
    Public Property Options() As List(Of String)
      Get
        Return _Options
      End Get
      Set(ByVal value As List(Of String))
        ' There is no equality check, so every assignment notifies, even of the same list. Adding
        ' or removing items inside the current list raises nothing, so HasOptions, CanUserAbort
        ' and IsOKButtonEnabled are re-read only when a list is assigned.
        _Options = value
        OnPropertyChanged(OptionsPropertyName)
        OnPropertyChanged(HasOptionsPropertyName)
        OnPropertyChanged(CanUserAbortPropertyName)
        OnPropertyChanged(IsOKButtonEnabledPropertyName)
      End Set
    End Property

    ''' <summary>
    '''  25.11.2010 Selektierte Option
    ''' </summary>
    Public Property SelectedOption() As Integer
      Get
        Return _SelectedOption
      End Get
      Set(ByVal value As Integer)
        ' This is an index into Options. It is not checked against Options.Count, so any value of
        ' 0 or more enables OK.
        If value = _SelectedOption Then Exit Property
        _SelectedOption = value
        OnPropertyChanged(SelectedOptionPropertyName)
        OnPropertyChanged(IsOKButtonEnabledPropertyName)
      End Set
    End Property

    Public Property Text() As String
      Get
        Return _Text
      End Get
      Set(ByVal value As String)
        Dim local_Text As String = If(value Is Nothing, "", value)
        If String.Equals(local_Text, _Text) Then Exit Property
        _Text = local_Text
        OnPropertyChanged(TextPropertyName)
      End Set
    End Property
#End Region

#Region "INotifyPropertyChanged"

    ''' <summary>
    ''' Benachrichtigt die Applikation über Änderungen
    ''' </summary>
    Private Sub OnPropertyChanged(ByVal pstrPropertyName As String)
      ' Handlers run synchronously on the caller's thread. With no subscribers, RaiseEvent does
      ' nothing.
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler _
    Implements INotifyPropertyChanged.PropertyChanged

#End Region

  End Class
End Namespace
