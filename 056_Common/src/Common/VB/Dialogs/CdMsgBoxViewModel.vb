' View model behind a WPF message box dialog. The caller sets text, caption, details, button set,
' icon kind and an optional list of choices. A view binds to these and to read-only properties
' computed from them. The computed properties store nothing. Instead, each setter raises
' PropertyChanged for its own name and for every computed property that reads it, using the shared
' name constants, so buttons and icon refresh together. MsgBoxResult and SelectedOption hold the
' outcome.
Imports System.ComponentModel
Imports System.Windows

Namespace Common.VB.Dialogs
''' <summary>
''' Verwaltet die "Controls" in der View "CdMsgBoxView"
''' </summary>
Public Class CdMsgBoxViewModel
    Implements INotifyPropertyChanged

#Region "Felder"
    ''' <summary>
    ''' Each constant must equal its property name exactly, because bindings match PropertyChanged
    ''' events by that string; renaming a property without its constant stops the view from
    ''' refreshing.
    ''' </summary>
    Public Const CanUserAbortPropertyName As String = "CanUserAbort"

    Public Const CaptionPropertyName As String = "Caption"

    ''' <summary>
    ''' Titelleiste
    ''' </summary>
    Private _Caption As String = ""

    Public Const DetailsPropertyName As String = "Details"
    Private _Details As String = ""

    Public Const DetailsCaptionPropertyName As String = "DetailsCaption"

    Private _DetailsCaption As String = ""

    Public Const HasDetailsPropertyName As String = "HasDetails"

    Public Const HasDetailsCaptionPropertyName As String = "HasDetailsCaption"

    Public Const HasOptionsPropertyName As String = "HasOptions"
    ''' <summary>
    ''' geladenes Icon anhand MsgBoxImage
    ''' </summary>
    Public Const IconPropertyName As String = "Icon"

    ''' <summary>
    ''' Steuert die Sichtbarkeit es Cancel Buttons
    ''' </summary>
    Public Const IsCancelButtonVisiblePropertyName As String = "IsCancelButtonVisible"

    Public Const IsNoButtonVisiblePropertyName As String = "IsNoButtonVisible"

    Public Const IsOKButtonEnabledPropertyName As String = "IsOKButtonEnabled"

    Public Const IsOKButtonVisiblePropertyName As String = "IsOKButtonVisible"

    Public Const IsYesButtonVisiblePropertyName As String = "IsYesButtonVisible"

    ''' <summary>
    ''' Welche Buttons anzeigen?
    ''' </summary>
    Public Const MsgBoxButtonPropertyName As String = "MsgBoxButton"
    ''' <summary>
    ''' Together with the image default below, a new instance shows only the OK button and no icon.
    ''' </summary>
    Private _MsgBoxButton As MessageBoxButton = MessageBoxButton.OK

    ''' <summary>
    ''' Welches Icon anzeigen?
    ''' </summary>
    Public Const MsgBoxImagePropertyName As String = "MsgBoxImage"
    Private _MsgBoxImage As MessageBoxImage = MessageBoxImage.None

    Public Const MsgBoxResultPropertyName As String = "MsgBoxResult"
    ''' <summary>
    ''' Stays None until a result is assigned.
    ''' </summary>
    Private _MsgBoxResult As MessageBoxResult = MessageBoxResult.None

    Public Const OptionsPropertyName As String = "Options"
    ''' <summary>
    ''' Nothing means no choice list; HasOptions treats Nothing and an empty list alike.
    ''' </summary>
    Private _Options As List(Of String) = Nothing

    Public Const SelectedOptionPropertyName As String = "SelectedOption"
    ''' <summary>
    ''' -1 means no entry is chosen; while options exist this keeps the OK button disabled.
    ''' </summary>
    Private _SelectedOption As Integer = -1

    ''' <summary>
    ''' Anzeigetext
    ''' </summary>
    Public Const TextPropertyName As String = "Text"
    Private _Text As String = ""

#End Region

#Region "Events"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

#Region "Properties"
    ''' <summary>
    ''' ist der Abbruch Button aktiv?
    ''' </summary>
    Public ReadOnly Property CanUserAbort As Boolean
        Get
            ' True unless the buttons are YesNo or a choice list is shown: OKCancel without
            ' options gives True, YesNo gives False, and OK with two options gives False.
            Return MsgBoxButton <> MessageBoxButton.YesNo And Not HasOptions
        End Get
    End Property

    Public Property Caption() As String
        Get
            Return _Caption
        End Get
        Set(ByVal value As String)
            ' Nothing is stored as "", so the view never gets Nothing for the title.
            Dim strValue As String = If(value, "")

            If Not String.Equals(strValue, _Caption) Then
                _Caption = strValue
                OnPropertyChanged(CaptionPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Details aus dem Fehler
    ''' </summary>
    Public Property Details As String
        Get
            Return _Details
        End Get
        Set(ByVal value As String)
            Dim strValue As String = If(value, "")

            If Not String.Equals(strValue, _Details) Then
                _Details = strValue
                ' HasDetails is computed from Details, so both names are raised together.
                OnPropertyChanged(CdMsgBoxViewModel.DetailsPropertyName)
                OnPropertyChanged(CdMsgBoxViewModel.HasDetailsPropertyName)
            End If
        End Set
    End Property

    Public Property DetailsCaption() As String
        Get
            Return _DetailsCaption
        End Get
        Set(ByVal value As String)
            Dim strValue As String = If(value, "")

            If Not String.Equals(strValue, _DetailsCaption) Then
                _DetailsCaption = strValue
                OnPropertyChanged(CdMsgBoxViewModel.DetailsCaptionPropertyName)
                OnPropertyChanged(CdMsgBoxViewModel.HasDetailsCaptionPropertyName)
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

    ''' <summary>
    ''' gibt es zusätzliche Auwahlmöglichkeiten?
    ''' </summary>
    Public ReadOnly Property HasOptions As Boolean
        Get
            ' AndAlso keeps Count from being read when Options is Nothing.
            Return Not IsNothing(Options) AndAlso Options.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' gibt das Icon auf Basis von MsgBoxImage zurück
    ''' </summary>
    Public ReadOnly Property Icon As Drawing.Icon
        Get
            ' MessageBoxImage.Error and Stop share Hand's value, Warning shares Exclamation's and
            ' Information shares Asterisk's, so those names land in the matching cases; None gives
            ' Nothing.
            Select Case MsgBoxImage
                Case MessageBoxImage.Asterisk
                    Return Drawing.SystemIcons.Asterisk
                Case MessageBoxImage.Hand
                    Return Drawing.SystemIcons.Error
                Case MessageBoxImage.Exclamation
                    Return Drawing.SystemIcons.Exclamation
                Case MessageBoxImage.Question
                    Return Drawing.SystemIcons.Question
                Case Else
                    Return Nothing
            End Select
        End Get
    End Property

    Public ReadOnly Property IsCancelButtonVisible As Boolean
        Get
            ' With YesNoCancel the Yes, No and Cancel buttons show and OK stays hidden; with OK
            ' only the OK button shows.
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
            ' Without options OK is always enabled; with options it needs a selection, e.g.
            ' SelectedOption -1 gives False and 0 gives True.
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

    ''' <summary>
    ''' Welche Buttons anzeigen?
    ''' </summary>
    Public Property MsgBoxButton() As MessageBoxButton
        Get
            Return Me._MsgBoxButton
        End Get
        Set(ByVal value As MessageBoxButton)
            ' Setting the same value raises nothing; a change refreshes every button property that
            ' depends on the button set.
            If value <> Me._MsgBoxButton Then
                Me._MsgBoxButton = value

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
    ''' Welches Icon anzeigen?
    ''' </summary>
    Public Property MsgBoxImage() As MessageBoxImage
        Get
            Return Me._MsgBoxImage
        End Get
        Set(ByVal value As MessageBoxImage)
            ' Icon is derived from this value, so it is raised as well.
            If value <> Me._MsgBoxImage Then
                Me._MsgBoxImage = value

                OnPropertyChanged(MsgBoxImagePropertyName)
                OnPropertyChanged(IconPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Ergebnis
    ''' </summary>
    Public Property MsgBoxResult() As MessageBoxResult
        Get
            Return Me._MsgBoxResult
        End Get
        Set(ByVal value As MessageBoxResult)
            If value <> Me._MsgBoxResult Then
                Me._MsgBoxResult = value

                OnPropertyChanged(MsgBoxResultPropertyName)
                OnPropertyChanged(IsOKButtonEnabledPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Mögliche Auswahl
    ''' </summary>
    Public Property Options() As List(Of String)
        Get
            Return _Options
        End Get
        Set(ByVal value As List(Of String))
            ' There is no equality check, so assigning always raises the events. Adding to or
            ' removing from the current list raises none, so a new list must be assigned for
            ' HasOptions and the buttons to refresh.
            _Options = value
            OnPropertyChanged(CdMsgBoxViewModel.OptionsPropertyName)
            OnPropertyChanged(CdMsgBoxViewModel.HasOptionsPropertyName)
            OnPropertyChanged(CdMsgBoxViewModel.CanUserAbortPropertyName)
            OnPropertyChanged(CdMsgBoxViewModel.IsOKButtonEnabledPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Ausgewählter Eintrag
    ''' </summary>
    Public Property SelectedOption As Integer
        Get
            Return _SelectedOption
        End Get
        Set(ByVal value As Integer)
            ' A new selection can enable OK, so IsOKButtonEnabled is refreshed along with it.
            If value <> _SelectedOption Then
                _SelectedOption = value
                OnPropertyChanged(CdMsgBoxViewModel.SelectedOptionPropertyName)
                OnPropertyChanged(CdMsgBoxViewModel.IsOKButtonEnabledPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Anzeigetext
    ''' </summary>
    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            Dim strValue As String = If(value, "")

            If Not String.Equals(strValue, _Text) Then
                _Text = strValue
                OnPropertyChanged(CdMsgBoxViewModel.TextPropertyName)
            End If
        End Set
    End Property
#End Region

#Region "Methoden - privat"
    Private Sub OnPropertyChanged(ByVal pstrPropertyName As String)
        ' The sender is always this instance; with no handler attached, RaiseEvent does nothing.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
    End Sub
#End Region

End Class
End Namespace
