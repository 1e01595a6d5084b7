' Holds the state of a message box dialog for data binding: caption, text, optional details, an
' icon, which buttons to show, an optional list of options and the result. Each settable property
' stores its value and raises PropertyChanged for itself. It also raises it for every read-only
' property computed from it, so a bound view refreshes flags such as button visibility, HasDetails
' or IsOKButtonEnabled even though those flags have no fields. String setters turn Nothing into an
' empty string and notify only on an actual change. MsgBoxResult starts as None and SelectedOption
' as -1 until they are set.
Imports System.ComponentModel
Imports System.Windows

Namespace Common.VB.Dialogs
Public Class CdMsgBoxViewModel
    Implements INotifyPropertyChanged

#Region "Event declaration"
    ''' <summary>
    ''' Raised only through OnPropertyChanged with one of the name constants below; with no handlers
    ''' attached, RaiseEvent does nothing.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

#Region "PropertyNames"
    ''' <summary>
    ''' Each notification name must match its property name exactly, or bindings on that property
    ''' stop refreshing, so renaming a property means changing its constant too.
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

#Region "Data variables"
    ''' <summary>
    ''' Strings start as empty rather than Nothing, and the setters keep them that way, so readers
    ''' of these properties never see Nothing.
    ''' </summary>
    Private _Caption As String = ""
    Private _Details As String = ""
    Private _DetailsCaption As String = ""
    ''' <summary>
    ''' The defaults give a plain box with only the OK button, no icon and no result yet.
    ''' </summary>
    Private _MsgBoxButton As MessageBoxButton = MessageBoxButton.OK
    Private _MsgBoxImage As MessageBoxImage = MessageBoxImage.None
    Private _MsgBoxResult As MessageBoxResult = MessageBoxResult.None
#End Region

    ''' <summary>
    ''' Nothing and an empty list both count as having no options.
    ''' </summary>
    Private _Options As List(Of String) = Nothing
    ''' <summary>
    ''' Any negative value keeps OK disabled while options exist, because IsOKButtonEnabled tests
    ''' for zero or above.
    ''' </summary>
    Private _SelectedOption As Integer = -1 'Default = nicht selektiert
    Private _Text As String = ""

#Region "Property definition"
    Public ReadOnly Property CanUserAbort As Boolean
        Get
            ' False for YesNo, which has no Cancel, and whenever options are offered; e.g.
            ' YesNoCancel without options gives True, and OK with three options gives False.
            Return Not (MsgBoxButton = MessageBoxButton.YesNo) And Not HasOptions
        End Get
    End Property

    Public Property Caption As String
        Get
            Return _Caption
        End Get
        Set(value As String)
            ' Nothing is stored as an empty string, so assigning Nothing to an empty caption
            ' raises no event; String.Equals compares ordinally, so a change of case alone counts
            ' as a change.
            Dim strValue As String

            strValue = value
            If strValue Is Nothing Then strValue = ""

            If Not String.Equals(strValue, _Caption) Then
                _Caption = strValue
                OnPropertyChanged(CaptionPropertyName)
            End If
        End Set
    End Property

    Public Property Details As String
        Get
            Return _Details
        End Get
        Set(value As String)
            Dim strValue As String

            strValue = value
            If strValue Is Nothing Then strValue = ""

            If Not String.Equals(strValue, _Details) Then
                _Details = strValue
                OnPropertyChanged(DetailsPropertyName)

                ' HasDetails is computed from Details, so its bindings are told to re-read it
                ' whenever Details changes.
                OnPropertyChanged(HasDetailsPropertyName)
            End If
        End Set
    End Property

    Public Property DetailsCaption As String
        Get
            Return _DetailsCaption
        End Get
        Set(value As String)
            Dim strValue As String

            strValue = value
            If strValue Is Nothing Then strValue = ""

            If Not String.Equals(strValue, _DetailsCaption) Then
                _DetailsCaption = strValue
                OnPropertyChanged(DetailsCaptionPropertyName)

                ' The derived flag is announced together with its source, as with Details.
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
            ' AndAlso keeps Count from being read on a Nothing list.
            Return (Not IsNothing(Options) AndAlso Options.Count > 0)
        End Get
    End Property

    Public ReadOnly Property Icon As Drawing.Icon
        Get
            ' MessageBoxImage members share numeric values, so Error and Stop arrive here as Hand,
            ' Warning as Exclamation and Information as Asterisk; None gives no icon.
            Select Case MsgBoxImage
                Case MessageBoxImage.Asterisk : Return Drawing.SystemIcons.Asterisk
                Case MessageBoxImage.Hand : Return Drawing.SystemIcons.Error
                Case MessageBoxImage.Exclamation : Return Drawing.SystemIcons.Exclamation
                Case MessageBoxImage.Question : Return Drawing.SystemIcons.Question
                Case Else
                    Return Nothing
            End Select
        End Get
    End Property

    Public ReadOnly Property IsCancelButtonVisible As Boolean
        Get
            ' The visibility flags follow the button set: OK shows only OK, OKCancel shows OK and
            ' Cancel, YesNo shows Yes and No, and YesNoCancel shows Yes, No and Cancel.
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
            ' OK stays enabled without options; with options it needs a selection, e.g. three
            ' options and SelectedOption -1 give False, while SelectedOption 0 gives True.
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
            Return _MsgBoxButton
        End Get

        Set(value As MessageBoxButton)
            ' Every flag that reads MsgBoxButton is announced after the field has changed, so
            ' bindings see the new value when they re-read.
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

    Public Property MsgBoxImage As MessageBoxImage
        Get
            Return _MsgBoxImage
        End Get
        Set(value As MessageBoxImage)
            If value <> _MsgBoxImage Then
                _MsgBoxImage = value
                OnPropertyChanged(MsgBoxImagePropertyName)

                ' Icon has no field of its own and is recomputed from MsgBoxImage on each read.
                OnPropertyChanged(IconPropertyName)
            End If
        End Set
    End Property

    Public Property MsgBoxResult As MessageBoxResult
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

    Public Property Options As List(Of String)
        Get
            Return _Options
        End Get
        Set(value As List(Of String))
            ' Unlike the other setters, this one has no equality check, so assigning the same list
            ' again still raises every notification; adding items to the list without reassigning
            ' it raises nothing.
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
            If value <> _SelectedOption Then
                _SelectedOption = value
                OnPropertyChanged(SelectedOptionPropertyName)
                ' Changing the selection can flip IsOKButtonEnabled, so that flag is announced
                ' with it.
                OnPropertyChanged(IsOKButtonEnabledPropertyName)
            End If
        End Set
    End Property

    Public Property Text As String
        Get
            Return _Text
        End Get
        Set(value As String)
            Dim strValue As String

            strValue = value
            If strValue Is Nothing Then strValue = ""

            If Not String.Equals(strValue, _Text) Then
                _Text = strValue
                OnPropertyChanged(TextPropertyName)
            End If
        End Set
    End Property
#End Region

#Region "Handling events"
    ''' <summary>
    ''' PropertyChanged event
    ''' </summary>
    Private Sub OnPropertyChanged(ByVal pstrPropertyName As String)
        ' Each notification gets new event args that carry only the property name.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
    End Sub
#End Region

End Class
End Namespace
