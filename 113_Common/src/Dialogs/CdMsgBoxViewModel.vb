' Holds the state a message-box dialog binds to: caption, text, optional details, an icon choice,
' a button set, an optional list of choices with a selected index, and the result. Each settable
' property stores its value and raises PropertyChanged for itself. It also raises the event for
' each read-only property derived from it, so bindings to flags such as IsOKButtonEnabled or
' CanUserAbort re-read them. The read-only properties keep no state of their own and are
' recomputed on every read. String setters store Nothing as an empty string.
Imports System.ComponentModel
Imports System.Windows

Namespace Dialogs


Public Class CdMsgBoxViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public ReadOnly Property CanUserAbort() As Boolean
        Get
            ' Abort is ruled out for YesNo and whenever choices are offered. For example, OKCancel
            ' with no options gives True, while OK with a two-item Options list gives False.
            Return MsgBoxButton <> MessageBoxButton.YesNo And Not HasOptions
        End Get
    End Property
    Public Const CanUserAbortPropertyName As String = "CanUserAbort"

    Public Property Caption() As String
    Get
        Return _Caption
    End Get
    Set(ByVal value As String)
        ' Turning Nothing into "" means the getter never returns Nothing, and setting Nothing over
        ' "" raises no event.
        Dim tempValue As String = If(value, "")
        
        ' String.Equals compares ordinally, so only a real change in the text is announced.
        If String.Equals(tempValue, _Caption) Then Return
        
        _Caption = tempValue
        OnPropertyChanged(CaptionPropertyName)
        
    End Set
End Property
    Public Const CaptionPropertyName As String = "Caption"
    Private _Caption As String = ""
            
    Public Property Details() As String
        Get
            Return _Details
        End Get
        Set(ByVal value As String)
            Dim tempValue As String = If(value, "")
            
            If String.Equals(tempValue, _Details) Then Return
            
            _Details = tempValue
            OnPropertyChanged(DetailsPropertyName)
            ' HasDetails is computed from Details, so its binding must be told as well.
            OnPropertyChanged(HasDetailsPropertyName)
            
        End Set
    End Property
    Public Const DetailsPropertyName As String = "Details"
    Private _Details As String = ""
            
    Public Property DetailsCaption() As String
        Get
            Return _DetailsCaption
        End Get
        Set(ByVal value As String)
            Dim tempValue As String = If(value, "")
            
            If String.Equals(tempValue, _DetailsCaption) Then Return
            
            _DetailsCaption = tempValue
            OnPropertyChanged(DetailsCaptionPropertyName)
            ' HasDetailsCaption is computed from DetailsCaption and is announced with it.
            OnPropertyChanged(HasDetailsCaptionPropertyName)
            
        End Set
    End Property
    Public Const DetailsCaptionPropertyName As String = "DetailsCaption"
    Private _DetailsCaption As String = ""
            
    Public ReadOnly Property HasDetails() As Boolean
        Get
            Return Not String.IsNullOrEmpty(Details)
        End Get
    End Property
    Public Const HasDetailsPropertyName As String = "HasDetails"
            
    Public ReadOnly Property HasDetailsCaption() As Boolean
        Get
            Return Not String.IsNullOrEmpty(DetailsCaption)
        End Get
    End Property
    Public Const HasDetailsCaptionPropertyName As String = "HasDetailsCaption"
     
    Public ReadOnly Property HasOptions() As Boolean
        Get
            ' A Nothing list and an empty list both count as no options. Only assigning Options
            ' announces a change, not editing the list in place.
            If IsNothing(Options) OrElse Options.Count <= 0 Then Return False
            
            Return True
        End Get
    End Property
    Public Const HasOptionsPropertyName As String = "HasOptions"
     
    Public ReadOnly Property Icon() As System.Drawing.Icon
        Get
            ' A WPF MessageBoxImage name that shares a value with a listed one, such as
            ' Information with Asterisk, takes the same branch. Warning maps to the Exclamation
            ' system icon.
            Select Case MsgBoxImage
                Case MessageBoxImage.Asterisk
                    Return System.Drawing.SystemIcons.Asterisk
                Case MessageBoxImage.Error
                    Return System.Drawing.SystemIcons.Error
                Case MessageBoxImage.Warning
                    Return System.Drawing.SystemIcons.Exclamation
                Case MessageBoxImage.Question
                    Return System.Drawing.SystemIcons.Question
                Case Else
                    ' None, and any value not listed above, shows no icon.
                    Return Nothing
            End Select
        End Get
    End Property
    Public Const IconPropertyName As String = "Icon"
     
    Public ReadOnly Property IsCancelButtonVisible() As Boolean
        Get
            ' Cancel appears only for the two button sets that include it.
            Return MsgBoxButton = MessageBoxButton.OKCancel Or MsgBoxButton = MessageBoxButton.YesNoCancel
        End Get
    End Property
    Public Const IsCancelButtonVisiblePropertyName As String = "IsCancelButtonVisible"
     
    Public ReadOnly Property IsNoButtonVisible() As Boolean
        Get
            ' Yes and No are shown together, so this matches IsYesButtonVisible.
            Return MsgBoxButton = MessageBoxButton.YesNo Or MsgBoxButton = MessageBoxButton.YesNoCancel
        End Get
    End Property
    Public Const IsNoButtonVisiblePropertyName As String = "IsNoButtonVisible"
     
    Public ReadOnly Property IsOKButtonEnabled() As Boolean
        Get
            ' Without options OK is always enabled. With options a choice is required: with
            ' Options {"A","B"} and SelectedOption -1 this gives False, and setting SelectedOption
            ' to 1 makes it True.
            Return Not HasOptions Or SelectedOption >= 0
        End Get
    End Property
    Public Const IsOKButtonEnabledPropertyName As String = "IsOKButtonEnabled"
    
    Public ReadOnly Property IsOKButtonVisible() As Boolean
        Get
            ' OK appears only for OK and OKCancel, never together with Yes/No.
            Return MsgBoxButton = MessageBoxButton.OK Or MsgBoxButton = MessageBoxButton.OKCancel
        End Get
    End Property
    Public Const IsOKButtonVisiblePropertyName As String = "IsOKButtonVisible"
     
    Public ReadOnly Property IsYesButtonVisible() As Boolean
        Get
            Return MsgBoxButton = MessageBoxButton.YesNo Or MsgBoxButton = MessageBoxButton.YesNoCancel
        End Get
    End Property
    Public Const IsYesButtonVisiblePropertyName As String = "IsYesButtonVisible"

    Public Property MsgBoxButton() As MessageBoxButton
        Get
            Return _MsgBoxButton
        End Get
        Set(ByVal value As MessageBoxButton)
            If value = _MsgBoxButton Then Return
                    
            _MsgBoxButton = value
            ' Every visibility and abort flag is re-announced, because each one is computed from
            ' the button set.
            OnPropertyChanged(MsgBoxButtonPropertyName)
            OnPropertyChanged(IsCancelButtonVisiblePropertyName)
            OnPropertyChanged(IsNoButtonVisiblePropertyName)
            OnPropertyChanged(IsOKButtonVisiblePropertyName)
            OnPropertyChanged(CanUserAbortPropertyName)
            OnPropertyChanged(IsYesButtonVisiblePropertyName)
            OnPropertyChanged(IsOKButtonEnabledPropertyName)
        End Set
    End Property
    Public Const MsgBoxButtonPropertyName As String = "MsgBoxButton"
    ''' <summary>
    ''' The default OK set makes OK visible and CanUserAbort True until the button set is changed.
    ''' </summary>
    Private _MsgBoxButton As MessageBoxButton = MessageBoxButton.OK

    Public Property MsgBoxImage() As MessageBoxImage
        Get
            Return _MsgBoxImage
        End Get
        Set(ByVal value As MessageBoxImage)
            If value = _MsgBoxImage Then Return
            
            _MsgBoxImage = value
            OnPropertyChanged(MsgBoxImagePropertyName)
            ' Icon is computed from MsgBoxImage and needs its own notification.
            OnPropertyChanged(IconPropertyName)
        End Set
    End Property
    Public Const MsgBoxImagePropertyName As String = "MsgBoxImage"
    Private _MsgBoxImage As MessageBoxImage = MessageBoxImage.None

    Public Property MsgBoxResult() As System.Windows.MessageBoxResult
        Get
            Return _MsgBoxResult
        End Get
        Set(ByVal value As System.Windows.MessageBoxResult)
            If value = _MsgBoxResult Then Return
            
            _MsgBoxResult = value
            OnPropertyChanged(MsgBoxResultPropertyName)
            OnPropertyChanged(IsOKButtonEnabledPropertyName)
        End Set
    End Property
    Public Const MsgBoxResultPropertyName As String = "MsgBoxResult"
    ''' <summary>
    ''' The result starts as None until a value is assigned.
    ''' </summary>
    Private _MsgBoxResult As System.Windows.MessageBoxResult = MessageBoxResult.None

    Public Property Options() As List(Of String)
        Get
            Return _Options
        End Get
        Set(ByVal value As List(Of String))
            ' There is no equality check, so reassigning the same list still raises all four
            ' notifications and refreshes bindings after its contents change.
            _Options = value
            OnPropertyChanged(OptionsPropertyName)
            OnPropertyChanged(HasOptionsPropertyName)
            ' CanUserAbort and IsOKButtonEnabled both read HasOptions, so they change with the
            ' list.
            OnPropertyChanged(CanUserAbortPropertyName)
            OnPropertyChanged(IsOKButtonEnabledPropertyName)
        End Set
    End Property
    Public Const OptionsPropertyName As String = "Options"
    Private _Options As List(Of String) = Nothing
    
    Public Property SelectedOption() As Integer
        Get
            Return _SelectedOption
        End Get
        Set(ByVal value As Integer)
            ' The index is not checked against Options.Count, so any value of 0 or more enables
            ' OK.
            If value = _SelectedOption Then Return
                    
            _SelectedOption = value
            OnPropertyChanged(SelectedOptionPropertyName)
            OnPropertyChanged(IsOKButtonEnabledPropertyName)
        End Set
    End Property
    Public Const SelectedOptionPropertyName As String = "SelectedOption"
    ''' <summary>
    ''' -1 means no choice has been made yet.
    ''' </summary>
    Private _SelectedOption As Integer = -1
 
    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            Dim tempValue As String = If(value, "")
            
            If String.Equals(tempValue, _Text) Then Return
            
            _Text = tempValue
            OnPropertyChanged(TextPropertyName)
            
        End Set
    End Property
    Public Const TextPropertyName As String = "Text"
    Private _Text As String = ""
    
    ''' <summary>
    ''' The names passed in come from the PropertyName constants, which match the property names
    ''' that bindings resolve.
    ''' </summary>
    Private Sub OnPropertyChanged(ByVal pstrPropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
    End Sub
    
End Class

End Namespace
