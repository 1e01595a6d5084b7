' Holds the state behind a custom message box dialog: caption, text, optional details and details
' caption, the button set, the image, an optional list of choices with the selected index, and the
' result. Writable properties keep a backing field, while read-only ones such as the button flags,
' HasOptions, CanUserAbort and Icon are recomputed on every get from those fields. Each setter
' stores its value and raises PropertyChanged for itself and for every derived property that reads
' it, so bound controls refresh even though the derived properties store nothing. String setters
' turn Nothing into an empty string and, like the enum and index setters, return early when the
' value is unchanged.
Imports System.Windows

Namespace Dialogs
Public Class CdMsgBoxViewModel
    Implements ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Every caller passes one of the name constants below, so the raised names match the public
    ''' property names that bindings listen for.
    ''' </summary>
    Private Sub OnPropertyChanged(ByVal pstrPropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(pstrPropertyName))
    End Sub

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Die Eigenschaft, die an CanUserAbortProperty weitergeleitet wird.
    ''' </summary>
    Public Const CanUserAbortPropertyName As String = "CanUserAbort"
    ''' <summary>
    ''' Die Eigenschaft, die an CaptionProperty weitergeleitet wird.
    ''' </summary>
    Public Const CaptionPropertyName As String = "Caption"
    ''' <summary>
    ''' The string fields start as "" and their setters map Nothing to "", so Caption, Details,
    ''' DetailsCaption and Text never return Nothing.
    ''' </summary>
    Private _Caption As String = ""
    ''' <summary>
    ''' Die Eigenschaft, die an DetailsProperty weitergeleitet wird.
    ''' </summary>
    Public Const DetailsPropertyName As String = "Details"
    Private _Details As String = ""
    ''' <summary>
    ''' Die Eigenschaft, die an DetailsCaptionProperty weitergeleitet wird.
    ''' </summary>
    Public Const DetailsCaptionPropertyName As String = "DetailsCaption"
    Private _DetailsCaption As String = ""
    ''' <summary>
    ''' Die Eigenschaft, die an HasDetailsProperty weitergeleitet wird.
    ''' </summary>
    Public Const HasDetailsPropertyName As String = "HasDetails"
    ''' <summary>
    ''' Die Eigenschaft, die an HasDetailsCaptionProperty weitergeleitet wird.
    ''' </summary>
    Public Const HasDetailsCaptionPropertyName As String = "HasDetailsCaption"
    ''' <summary>
    ''' Die Eigenschaft, die an HasOptionsProperty weitergeleitet wird.
    ''' </summary>
    Public Const HasOptionsPropertyName As String = "HasOptions"
    ''' <summary>
    ''' Die Eigenschaft, die an IconProperty weitergeleitet wird.
    ''' </summary>
    Public Const IconPropertyName As String = "Icon"
    ''' <summary>
    ''' Die Eigenschaft, die an IsCancelButtonVisibleProperty weitergeleitet wird.
    ''' </summary>
    Public Const IsCancelButtonVisiblePropertyName As String = "IsCancelButtonVisible"
    ''' <summary>
    ''' Die Eigenschaft, die an IsNoButtonVisibleProperty weitergeleitet wird.
    ''' </summary>
    Public Const IsNoButtonVisiblePropertyName As String = "IsNoButtonVisible"
    ''' <summary>
    ''' Die Eigenschaft, die an IsOKButtonEnabledProperty weitergeleitet wird.
    ''' </summary>
    Public Const IsOKButtonEnabledPropertyName As String = "IsOKButtonEnabled"
    ''' <summary>
    ''' Die Eigenschaft, die an IsOKButtonVisibleProperty weitergeleitet wird.
    ''' </summary>
    Public Const IsOKButtonVisiblePropertyName As String = "IsOKButtonVisible"
    ''' <summary>
    ''' Die Eigenschaft, die an IsYesButtonVisibleProperty weitergeleitet wird.
    ''' </summary>
    Public Const IsYesButtonVisiblePropertyName As String = "IsYesButtonVisible"
    ''' <summary>
    ''' Die Eigenschaft, die an MsgBoxButtonProperty weitergeleitet wird.
    ''' </summary>
    Public Const MsgBoxButtonPropertyName As String = "MsgBoxButton"
    ''' <summary>
    ''' With OK as the default, a fresh instance shows only the OK button: IsOKButtonVisible is True
    ''' and the Cancel, Yes and No flags are False.
    ''' </summary>
    Private _MsgBoxButton As MessageBoxButton = MessageBoxButton.OK
    ''' <summary>
    ''' Die Eigenschaft, die an MsgBoxImageProperty weitergeleitet wird.
    ''' </summary>
    Public Const MsgBoxImagePropertyName As String = "MsgBoxImage"
    Private _MsgBoxImage As MessageBoxImage = MessageBoxImage.None
    ''' <summary>
    ''' Die Eigenschaft, die an MsgBoxResultProperty weitergeleitet wird.
    ''' </summary>
    Public Const MsgBoxResultPropertyName As String = "MsgBoxResult"
    ''' <summary>
    ''' Stays None until something assigns a result, for example from the dialog's button handlers.
    ''' </summary>
    Private _MsgBoxResult As MessageBoxResult = MessageBoxResult.None
    ''' <summary>
    ''' Die Eigenschaft, die an OptionsProperty weitergeleitet wird.
    ''' </summary>
    Public Const OptionsPropertyName As String = "Options"
    ''' <summary>
    ''' Nothing and an empty list both count as "no options" in HasOptions.
    ''' </summary>
    Private _Options As List(Of String) = Nothing
    ''' <summary>
    ''' Die Eigenschaft, die an SelectedOptionProperty weitergeleitet wird.
    ''' </summary>
    Public Const SelectedOptionPropertyName As String = "SelectedOption"
    ''' <summary>
    ''' -1 means nothing is selected; IsOKButtonEnabled treats any value of 0 or more as a
    ''' selection.
    ''' </summary>
    Private _SelectedOption As Integer = -1
    ''' <summary>
    ''' Die Eigenschaft, die an TextProperty weitergeleitet wird.
    ''' </summary>
    Public Const TextPropertyName As String = "Text"
    Private _Text As String = ""
    Public ReadOnly Property CanUserAbort As Boolean
        Get
            ' False for a YesNo button set or whenever options are present. Example: YesNoCancel
            ' with no options gives True; OK with a list of two options gives False.
            Return Not MsgBoxButton.Equals(MessageBoxButton.YesNo) And Not HasOptions
        End Get
    End Property
    Public Property Caption As String
        Get
            Return _Caption
        End Get
        Set(ByVal value As String)
            ' Normalising Nothing to "" keeps the stored value comparable and lets the Has* checks
            ' rely on IsNullOrEmpty alone.
            Dim strValue As String = If(value Is Nothing, "", value)
            ' Skips the notifications when the text is unchanged, so re-assigning the same caption
            ' causes no binding refresh.
            If String.Equals(strValue, _Caption) Then
                Return
            End If

            _Caption = strValue
            Me.OnPropertyChanged(Me.CaptionPropertyName)
        End Set
    End Property
    Public Property Details As String
        Get
            Return _Details
        End Get
        Set(ByVal value As String)
            Dim strValue As String = If(value Is Nothing, "", value)
            If String.Equals(strValue, _Details) Then
                Return
            End If

            _Details = strValue
            Me.OnPropertyChanged(Me.DetailsPropertyName)
            ' HasDetails is derived from Details, so it must be announced too or a bound
            ' visibility would not update.
            Me.OnPropertyChanged(Me.HasDetailsPropertyName)
        End Set
    End Property
    Public Property DetailsCaption As String
        Get
            Return _DetailsCaption
        End Get
        Set(ByVal value As String)
            Dim strValue As String = If(value Is Nothing, "", value)
            If String.Equals(strValue, _DetailsCaption) Then
                Return
            End If

            _DetailsCaption = strValue
            Me.OnPropertyChanged(Me.DetailsCaptionPropertyName)
            ' HasDetailsCaption reads DetailsCaption, hence the second notification.
            Me.OnPropertyChanged(Me.HasDetailsCaptionPropertyName)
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
            ' Nothing and a list with Count 0 both give False; only a list with at least one entry
            ' counts.
            If IsNothing(Options) Then
                Return False
            Else
                If Options.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Get
    End Property
    Public ReadOnly Property Icon As System.Drawing.Icon
        Get
            ' The MessageBoxImage enum gives Information, Error/Stop and Warning the same values
            ' as Asterisk, Hand and Exclamation, so those aliases land on the same cases; None and
            ' any other value give Nothing.
            Select Case MsgBoxImage
                Case MessageBoxImage.Asterisk
                    Return System.Drawing.SystemIcons.Asterisk
                Case MessageBoxImage.Exclamation
                    Return System.Drawing.SystemIcons.Exclamation
                Case MessageBoxImage.Hand
                    Return System.Drawing.SystemIcons.Error
                Case MessageBoxImage.Question
                    Return System.Drawing.SystemIcons.Question
                Case Else
                    Return Nothing
            End Select
        End Get
    End Property
    Public ReadOnly Property IsCancelButtonVisible As Boolean
        Get
            ' Cancel appears only for OKCancel and YesNoCancel.
            Return (MsgBoxButton.Equals(MessageBoxButton.OKCancel) Or MsgBoxButton.Equals(MessageBoxButton.YesNoCancel))
        End Get
    End Property
    Public ReadOnly Property IsNoButtonVisible As Boolean
        Get
            Return (MsgBoxButton.Equals(MessageBoxButton.YesNo) Or MsgBoxButton.Equals(MessageBoxButton.YesNoCancel))
        End Get
    End Property
    Public ReadOnly Property IsOKButtonEnabled As Boolean
        Get
            ' Example: with three options and SelectedOption -1 this is False; once SelectedOption
            ' becomes 0 it turns True. With no options it is always True, whatever the index.
            Return (Not HasOptions Or SelectedOption >= 0)
        End Get
    End Property
    Public ReadOnly Property IsOKButtonVisible As Boolean
        Get
            ' OK appears only for OK and OKCancel; the Yes/No sets show the Yes and No buttons
            ' instead.
            Return (MsgBoxButton.Equals(MessageBoxButton.OK) Or MsgBoxButton.Equals(MessageBoxButton.OKCancel))
        End Get
    End Property
    Public ReadOnly Property IsYesButtonVisible As Boolean
        Get
            ' Same condition as IsNoButtonVisible, so Yes and No always appear together.
            Return (MsgBoxButton.Equals(MessageBoxButton.YesNo) Or MsgBoxButton.Equals(MessageBoxButton.YesNoCancel))
        End Get
    End Property
    Public Property MsgBoxButton As MessageBoxButton
        Get
            Return _MsgBoxButton
        End Get
        Set(ByVal value As MessageBoxButton)
            If value = _MsgBoxButton Then
                Return
            End If

            _MsgBoxButton = value
            ' Every flag that reads MsgBoxButton is announced here, so a new button set updates
            ' all button visibilities and CanUserAbort at once.
            Me.OnPropertyChanged(Me.MsgBoxButtonPropertyName)
            Me.OnPropertyChanged(Me.IsCancelButtonVisiblePropertyName)
            Me.OnPropertyChanged(Me.IsNoButtonVisiblePropertyName)
            Me.OnPropertyChanged(Me.IsOKButtonVisiblePropertyName)
            Me.OnPropertyChanged(Me.CanUserAbortPropertyName)
            Me.OnPropertyChanged(Me.IsYesButtonVisiblePropertyName)
            Me.OnPropertyChanged(Me.IsOKButtonEnabledPropertyName)
        End Set
    End Property
    Public Property MsgBoxImage As MessageBoxImage
        Get
            Return _MsgBoxImage
        End Get
        Set(ByVal value As MessageBoxImage)
            If value = _MsgBoxImage Then
                Return
            End If

            _MsgBoxImage = value
            Me.OnPropertyChanged(Me.MsgBoxImagePropertyName)
            ' Icon is computed from MsgBoxImage, so it must be re-announced when the image
            ' changes.
            Me.OnPropertyChanged(Me.IconPropertyName)
        End Set
    End Property
    Public Property MsgBoxResult As MessageBoxResult
        Get
            Return _MsgBoxResult
        End Get
        Set(ByVal value As MessageBoxResult)
            If value = _MsgBoxResult Then
                Return
            End If

            _MsgBoxResult = value
            Me.OnPropertyChanged(Me.MsgBoxResultPropertyName)
            Me.OnPropertyChanged(Me.IsOKButtonEnabledPropertyName)
        End Set
    End Property
    Public Property Options As List(Of String)
        Get
            Return _Options
        End Get
        Set(ByVal value As List(Of String))
            ' There is no equality check, so assigning the same list instance again still raises
            ' all notifications; because List(Of String) raises no change events itself, that is
            ' how derived flags pick up edits to its contents.
            _Options = value

            Me.OnPropertyChanged(Me.OptionsPropertyName)
            Me.OnPropertyChanged(Me.HasOptionsPropertyName)
            Me.OnPropertyChanged(Me.CanUserAbortPropertyName)
            ' HasOptions, CanUserAbort and IsOKButtonEnabled all read Options, so each one is
            ' re-announced.
            Me.OnPropertyChanged(Me.IsOKButtonEnabledPropertyName)
        End Set
    End Property
    Public Property SelectedOption As Integer
        Get
            Return _SelectedOption
        End Get
        Set(ByVal value As Integer)
            ' The index is not checked against Options.Count; any value of 0 or more enables OK.
            If value = _SelectedOption Then
                Return
            End If

            _SelectedOption = value
            Me.OnPropertyChanged(Me.SelectedOptionPropertyName)
            ' IsOKButtonEnabled reads SelectedOption, so selecting or clearing a choice enables or
            ' disables OK.
            Me.OnPropertyChanged(Me.IsOKButtonEnabledPropertyName)
        End Set
    End Property
    Public Property Text As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            Dim strValue As String = If(value Is Nothing, "", value)
            If String.Equals(strValue, _Text) Then
                Return
            End If

            _Text = strValue
            Me.OnPropertyChanged(Me.TextPropertyName)
        End Set
    End Property
End Class
End Namespace
