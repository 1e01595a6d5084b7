' Backs a custom message box with text, caption, optional details and their caption, the button
' set, the image, the result, and an optional list of options with the selected index. The button
' flags, the icon and the OK enablement are read-only values computed from those stored ones. Each
' setter therefore also raises PropertyChanged for every computed property that reads it, which
' keeps bound controls in step. String setters turn Nothing into an empty string, and most setters
' stay silent when the value is unchanged; Options raises on every assignment.
Option Explicit On
Option Strict On
Imports System.Drawing
Imports System.Windows

Namespace Common.VB.Dialogs
Public Class CdMsgBoxViewModel
  Implements System.ComponentModel.INotifyPropertyChanged

#Region "Constants"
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

#Region "Fields"
  Private _Caption As String = ""
  Private _Details As String = ""
  Private _DetailsCaption As String = ""
  Private _MsgBoxButton As MessageBoxButton = MessageBoxButton.OK
  Private _MsgBoxImage As MessageBoxImage = MessageBoxImage.None
  Private _MsgBoxResult As MessageBoxResult = MessageBoxResult.None
  ''' <summary>
  ''' Nothing and an empty list both count as "no options" for HasOptions.
  ''' </summary>
  Private _Options As List(Of String) = Nothing
  ''' <summary>
  ''' -1 means no option has been chosen yet; IsOKButtonEnabled treats any value of 0 or more as a
  ''' choice.
  ''' </summary>
  Private _SelectedOption As Integer = -1
  Private _Text As String = ""
#End Region

#Region "Methods"
  Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

  Private Sub OnPropertyChanged(pstrPropertyName As String)
    ' With no subscribers RaiseEvent does nothing, so setters can run before any view has bound.
    RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(pstrPropertyName))
  End Sub
#End Region

#Region "Properties"
  Public ReadOnly Property CanUserAbort As Boolean
    Get
      ' False for YesNo or when options are shown, True otherwise: OKCancel without options gives
      ' True, and OK with two options gives False. And evaluates both sides, which does no harm
      ' here because HasOptions guards against Nothing.
      Return Not (MsgBoxButton = MessageBoxButton.YesNo) And Not HasOptions
    End Get
  End Property

  Public Property Caption As String
    Get
      Return _Caption
    End Get
    Set(value As String)
      ' Normalizing first means that assigning Nothing while the caption is already empty counts
      ' as no change and raises nothing.
      value = If(value, "")

      If Not String.Equals(value, _Caption) Then
        _Caption = value
        OnPropertyChanged(CaptionPropertyName)
      End If
    End Set
  End Property

  Public Property Details As String
    Get
      Return _Details
    End Get
    Set(value As String)
      value = If(value, "")

      If Not String.Equals(value, _Details) Then
        _Details = value
        OnPropertyChanged(DetailsPropertyName)
        ' HasDetails reads Details, so it is raised too; without that, a bound details area would
        ' not appear or disappear.
        OnPropertyChanged(HasDetailsPropertyName)
      End If
    End Set
  End Property

  Public Property DetailsCaption As String
    Get
      Return _DetailsCaption
    End Get
    Set(value As String)
      value = If(value, "")

      If Not String.Equals(value, _DetailsCaption) Then
        _DetailsCaption = value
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
      ' AndAlso keeps Count from being read on Nothing.
      Return Not (IsNothing(Options)) AndAlso Options.Count > 0
    End Get
  End Property

  Public ReadOnly Property Icon As Icon
    Get
      ' WPF gives Error and Stop the same value as Hand, Warning the same as Exclamation, and
      ' Information the same as Asterisk, so those members land in these cases too. None, and any
      ' value not matched, gives Nothing and leaves no icon.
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

  Public ReadOnly Property IsCancelButtonVisible As Boolean
    Get
      ' OK shows only OK, OKCancel shows OK and Cancel, YesNo shows Yes and No, and YesNoCancel
      ' shows Yes, No and Cancel.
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
      ' When options exist, OK stays disabled until one is picked: with two options and
      ' SelectedOption -1 this gives False, and selecting index 0 gives True. Without options it
      ' is always True.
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
      Return Me._MsgBoxButton
    End Get
    Set(value As MessageBoxButton)
      ' One change of the button set changes several computed flags, so each of them is raised
      ' after the field is stored.
      If Not (value = _MsgBoxButton) Then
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

  Public Property MsgBoxImage As MessageBoxImage
    Get
      Return Me._MsgBoxImage
    End Get
    Set(value As MessageBoxImage)
      If Not (value = _MsgBoxImage) Then
        _MsgBoxImage = value
        OnPropertyChanged(MsgBoxImagePropertyName)
        OnPropertyChanged(IconPropertyName)
      End If
    End Set
  End Property

  Public Property MsgBoxResult As MessageBoxResult
    Get
      Return Me._MsgBoxResult
    End Get
    Set(value As MessageBoxResult)
      If Not (value = _MsgBoxResult) Then
        _MsgBoxResult = value
        OnPropertyChanged(MsgBoxResultPropertyName)
        OnPropertyChanged(IsOKButtonEnabledPropertyName)
      End If
    End Set
  End Property

  Public Property Options As List(Of String)
    Get
      Return _Options
    End Get
    Set(value As List(Of String))
      ' There is no equality check, and SelectedOption is not reset. An index chosen for an
      ' earlier list therefore still counts toward IsOKButtonEnabled after the list is replaced.
      _Options = value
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
    Set(value As Integer)
      ' Any integer is stored, and nothing ties the index to the length of Options; values below
      ' -1 also keep OK disabled when options exist.
      If Not (value = _SelectedOption) Then
        _SelectedOption = value
        OnPropertyChanged(SelectedOptionPropertyName)
        OnPropertyChanged(IsOKButtonEnabledPropertyName)
      End If
    End Set
  End Property

  Public Property Text As String
    Get
      Return _Text
    End Get
    Set(value As String)
      value = If(value, "")

      If Not String.Equals(value, _Text) Then
        _Text = value
        OnPropertyChanged(TextPropertyName)
      End If
    End Set
  End Property
#End Region

End Class

End Namespace
