' Holds the state of a message dialog and derives from it which buttons show, whether OK is
' enabled, whether the user may abort and which system icon to display. Callers set Caption, Text,
' Details, DetailsCaption, the button set, the image and an optional list of options. Each setter
' raises PropertyChanged for its own name and for every derived read-only property that reads it,
' so bound views refresh without further calls. The chosen option index is kept in SelectedOption
' and the outcome in MsgBoxResult. All notifications go through one private helper that uses the
' public name constants.
Imports System.ComponentModel
Imports System.Windows

Namespace Common.VB.Dialogs
  ''' <summary>
  ''' ViewModel für CdMsgBox
  ''' </summary>
  Public Class CdMsgBoxViewModel
    Implements INotifyPropertyChanged

#Region "Events"

    ''' <summary>
    ''' Derived properties such as HasDetails or Icon never raise this themselves; the setters of
    ''' the values they read announce them.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Fields"

    ''' <summary>
    ''' Listeners can compare PropertyChangedEventArgs.PropertyName against these constants instead
    ''' of literal strings; each must match its property name exactly, or a binding misses the
    ''' update.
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
    ''' Nothing means no options; HasOptions treats Nothing and an empty list the same way.
    ''' </summary>
    Private _Options As List(Of String) = Nothing
    Public Const SelectedOptionPropertyName As String = "SelectedOption"
    ''' <summary>
    ''' -1 means no option chosen; while options are present this keeps the OK button disabled.
    ''' </summary>
    Private _SelectedOption As Integer = -1
    Public Const TextPropertyName As String = "Text"
    Private _Text As String = ""

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gibt an, ob der Benutzer den Dialog abbrechen kann
    ''' </summary>
    Public ReadOnly Property CanUserAbort() As Boolean
      Get
        ' False for YesNo, since that set has no Cancel button, and false whenever options are
        ' offered, so a choice is forced. Example: OKCancel without options gives True; OK with a
        ' two-item option list gives False.
        Return MsgBoxButton <> MessageBoxButton.YesNo And Not HasOptions
      End Get
    End Property

    ''' <summary>
    ''' Gets / setst die Dialog-Überschrift
    ''' </summary>
    Public Property Caption() As String
      Get
        Return _Caption
      End Get
      Set(value As String)
        ' Nothing is stored as an empty string, so the getter never returns Nothing.
        If value Is Nothing Then value = ""
        ' Case-sensitive ordinal comparison; assigning the current value raises nothing, while "a"
        ' to "A" does raise.
        If Not String.Equals(value, _Caption) Then
          _Caption = value
          OnPropertyChanged(CaptionPropertyName)
        End If
      End Set
    End Property

    ''' <summary>
    ''' Gets / setst den Detail-Text
    ''' </summary>
    Public Property Details() As String
      Get
        Return _Details
      End Get
      Set(value As String)
        If value Is Nothing Then value = ""
        If Not String.Equals(value, _Details) Then
          _Details = value
          OnPropertyChanged(DetailsPropertyName)
          ' HasDetails reads Details, so its change has to be announced here as well.
          OnPropertyChanged(HasDetailsPropertyName)
        End If
      End Set
    End Property

    ''' <summary>
    ''' Gets / setst die DetailsCaption
    ''' </summary>
    Public Property DetailsCaption() As String
      Get
        Return _DetailsCaption
      End Get
      Set(value As String)
        If value Is Nothing Then value = ""
        If Not String.Equals(value, _DetailsCaption) Then
          _DetailsCaption = value
          OnPropertyChanged(DetailsCaptionPropertyName)
          ' HasDetailsCaption reads DetailsCaption, so it is re-announced with it.
          OnPropertyChanged(HasDetailsCaptionPropertyName)
        End If
      End Set
    End Property

    ''' <summary>
    ''' Gibt an, ob ein Detail-Text vorhanden ist
    ''' </summary>
    Public ReadOnly Property HasDetails() As Boolean
      Get
        Return Not String.IsNullOrEmpty(Details)
      End Get
    End Property

    ''' <summary>
    ''' Gibt an, ob eine DetailsCaption vorhanden ist
    ''' </summary>
    Public ReadOnly Property HasDetailsCaption() As Boolean
      Get
        Return Not String.IsNullOrEmpty(DetailsCaption)
      End Get
    End Property

    ''' <summary>
    ''' Gibt an, ob Optionen vorhanden sind
    ''' </summary>
    Public ReadOnly Property HasOptions() As Boolean
      Get
        Return Not IsNothing(Options) AndAlso Options.Count > 0
      End Get
    End Property


    ''' <summary>
    ''' Ermittelt das Icon für die aktuell angezeigte Grafik
    ''' </summary>
    Public ReadOnly Property Icon() As System.Drawing.Icon
      Get
        ' WPF gives several MessageBoxImage names the same value: Information equals Asterisk,
        ' Error and Stop equal Hand, Warning equals Exclamation, so those names land in the
        ' matching case. None yields Nothing.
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

    ''' <summary>
    ''' Gibt an, ob der Abbrechen-Button sichtbar ist
    ''' </summary>
    Public ReadOnly Property IsCancelButtonVisible() As Boolean
      Get
        ' Visibility per button set: OK shows OK; OKCancel shows OK and Cancel; YesNo shows Yes
        ' and No; YesNoCancel shows Yes, No and Cancel.
        Return MsgBoxButton = MessageBoxButton.OKCancel Or MsgBoxButton = MessageBoxButton.YesNoCancel
      End Get
    End Property

    ''' <summary>
    ''' Gibt an, ob der Nein-Button sichtbar ist
    ''' </summary>
    Public ReadOnly Property IsNoButtonVisible() As Boolean
      Get
        Return MsgBoxButton = MessageBoxButton.YesNo Or MsgBoxButton = MessageBoxButton.YesNoCancel
      End Get
    End Property

    ''' <summary>
    ''' Gibt an, ob der OK-Button aktiviert ist
    ''' </summary>
    Public ReadOnly Property IsOKButtonEnabled() As Boolean
      Get
        ' Without options OK is always enabled; with options it needs a selection. Example: three
        ' options and SelectedOption -1 gives False; setting SelectedOption to 0 gives True.
        Return Not HasOptions Or SelectedOption >= 0
      End Get
    End Property

    ''' <summary>
    ''' Gibt an, ob der OK-Button sichtbar ist
    ''' </summary>
    Public ReadOnly Property IsOKButtonVisible() As Boolean
      Get
        Return MsgBoxButton = MessageBoxButton.OK Or MsgBoxButton = MessageBoxButton.OKCancel
      End Get
    End Property

    ''' <summary>
    ''' Gibt an, ob der Ja-Button sichtbar ist
    ''' </summary>
    Public ReadOnly Property IsYesButtonVisible() As Boolean
      Get
        Return MsgBoxButton = MessageBoxButton.YesNo Or MsgBoxButton = MessageBoxButton.YesNoCancel
      End Get
    End Property

    ''' <summary>
    ''' Gets / setst die Anzahl und Beschriftung der Buttons
    ''' </summary>
    Public Property MsgBoxButton() As MessageBoxButton
      Get
        Return _MsgBoxButton
      End Get
      Set(value As MessageBoxButton)
        ' Every derived button property reads MsgBoxButton, so all of them are re-announced
        ' together; a new property derived from the button set needs its notification added here
        ' too.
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

    ''' <summary>
    ''' Gets / setst das anzuzeigende Symbol
    ''' </summary>
    Public Property MsgBoxImage() As MessageBoxImage
      Get
        Return _MsgBoxImage
      End Get
      Set(value As MessageBoxImage)
        If value <> _MsgBoxImage Then
          _MsgBoxImage = value
          OnPropertyChanged(MsgBoxImagePropertyName)
          OnPropertyChanged(IconPropertyName)
        End If
      End Set
    End Property

    ''' <summary>
    ''' Gets / setst das Ergebnis des Dialogs
    ''' </summary>
    Public Property MsgBoxResult() As MessageBoxResult
      Get
        Return _MsgBoxResult
      End Get
      Set(value As MessageBoxResult)
        If value <> _MsgBoxResult Then
          _MsgBoxResult = value
          OnPropertyChanged(MsgBoxResultPropertyName)
          OnPropertyChanged(IsOKButtonEnabledPropertyName)
        End If
      End Set
    End Property

    ''' <summary>
    ''' Gets / setst die zur Auswahl anzubietenden Optionen
    ''' </summary>
    Public Property Options() As List(Of String)
      Get
        Return _Options
      End Get
      Set(value As List(Of String))
        ' No equality check: every assignment, even of the same list, raises all four
        ' notifications. Changing the list's contents in place raises nothing, so HasOptions,
        ' CanUserAbort and IsOKButtonEnabled refresh only when a list is assigned.
        _Options = value
        OnPropertyChanged(OptionsPropertyName)
        OnPropertyChanged(HasOptionsPropertyName)
        OnPropertyChanged(CanUserAbortPropertyName)
        OnPropertyChanged(IsOKButtonEnabledPropertyName)
      End Set
    End Property

    ''' <summary>
    ''' Gets / setst den Index der gewählten Option
    ''' </summary>
    Public Property SelectedOption() As Integer
      Get
        Return _SelectedOption
      End Get
      Set(value As Integer)
        If value <> _SelectedOption Then
          _SelectedOption = value
          OnPropertyChanged(SelectedOptionPropertyName)
          ' IsOKButtonEnabled tests SelectedOption >= 0, so moving between -1 and a valid index
          ' can flip it.
          OnPropertyChanged(IsOKButtonEnabledPropertyName)
        End If
      End Set
    End Property

    ''' <summary>
    ''' Gets / setst den anzuzeigenden Text
    ''' </summary>
    Public Property Text() As String
      Get
        Return _Text
      End Get
      Set(value As String)
        If value Is Nothing Then value = ""
        If Not String.Equals(value, _Text) Then
          _Text = value
          OnPropertyChanged(TextPropertyName)
        End If
      End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Raises synchronously on the calling thread, so handlers run before the setter returns.
    ''' </summary>
    Private Sub OnPropertyChanged(pstrPropertyName As String)
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
    End Sub

#End Region

  End Class
End Namespace
