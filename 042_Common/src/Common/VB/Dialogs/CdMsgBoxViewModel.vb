Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows


Namespace Common.VB.Dialogs

    ''' <summary>
    ''' View-model for the message dialog. Read-only properties derived from others have no change
    ''' notification of their own. Each setter of a source property raises them, so a new derived
    ''' property must be added to every setter it depends on.
    ''' </summary>
    Public Class CdMsgBoxViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Gibt an, ob der Benutzer den Dialog abbrechen kann, ohne eine Auswahl
        ''' zu treffen.
        ''' 
        ''' Wahr, wenn Dialog mit einer Schließen-Funktion verfügbar ist. Falsch,
        ''' wenn Dialog eine Schaltfläche zum Abbruch mit Antwort-Option hat.
        ''' </summary>
        Public ReadOnly Property CanUserAbort As Boolean
            Get
                ' Wenn keine Auswahl-Option und auch keine Ja-/Nein-Auswahl angeboten wird,
                ' kann der Benutzer den Dialog abbrechen. Sonst muss er entscheiden.
                Return Not (MsgBoxButton = MessageBoxButton.YesNo) And Not HasOptions
            End Get
        End Property ' CanUserAbort
        ''' <summary>
        ''' Raised by the MsgBoxButton and Options setters. OKCancel without options gives True.
        ''' YesNo, or any button set with a non-empty option list, gives False.
        ''' </summary>
        Public Const CanUserAbortPropertyName As String = "CanUserAbort"

        ''' <summary>
        ''' Text, der in der Titelleiste angezeigt wird. 
        ''' Dieser sollte einen globalen Bezug haben, z.B. den Namen der Anwendung.
        ''' </summary>
        Private _Caption As String = ""
        Public Property Caption As String
            Get
                Return _Caption
            End Get
            Set(value As String)
                ' Nothing is stored as "", so the text getters never return Nothing and the Has...
                ' checks only need to test for empty.
                Dim tmpStr As String = If(value, "")

                ' Notifies only on a real change, compared ordinally.
                If Not String.Equals(tmpStr, _Caption) Then
                    _Caption = tmpStr
                    OnPropertyChanged(CaptionPropertyName)
                End If
            End Set
        End Property ' Caption
        Public Const CaptionPropertyName As String = "Caption"

        ''' <summary>
        ''' Detaillierte Informationen zum Fehler für Support-Prozess.
        ''' 
        ''' Dies soll es dem Benutzer erleichtern, Analysten die richtigen Informationen zuzusenden.
        ''' </summary>
        Private _Details As String = ""
        Public Property Details As String
            Get
                Return _Details
            End Get
            Set(value As String)
                Dim tmpStr As String = If(value, "")

                If Not String.Equals(tmpStr, _Details) Then
                    _Details = tmpStr
                    OnPropertyChanged(DetailsPropertyName)
                    ' HasDetails depends on Details and is raised here.
                    OnPropertyChanged(HasDetailsPropertyName)
                End If
            End Set
        End Property ' Details
        Public Const DetailsPropertyName As String = "Details"

        ''' <summary>
        ''' Anzeige-Name für den Detail-Bereich (z.B. "Verfahrenshinweise").
        ''' </summary>
        Private _DetailsCaption As String = ""
        Public Property DetailsCaption As String
            Get
                Return _DetailsCaption
            End Get
            Set(value As String)
                Dim tmpStr As String = If(value, "")

                If Not String.Equals(tmpStr, _DetailsCaption) Then
                    _DetailsCaption = tmpStr
                    OnPropertyChanged(DetailsCaptionPropertyName)
                    ' HasDetailsCaption depends on DetailsCaption and is raised here.
                    OnPropertyChanged(HasDetailsCaptionPropertyName)
                End If
            End Set
        End Property ' DetailsCaption
        Public Const DetailsCaptionPropertyName As String = "DetailsCaption"

        ''' <summary>
        ''' Gibt an, ob im Dialog Detail-Informationen vorhanden sind.
        ''' </summary>
        Public ReadOnly Property HasDetails As Boolean
            Get
                Return Not String.IsNullOrEmpty(Details)
            End Get
        End Property ' HasDetails
        Public Const HasDetailsPropertyName As String = "HasDetails"

        ''' <summary>
        ''' Gibt an, ob im Dialog ein Beschriftung für den Detail-Bereich
        ''' angezeigt wird.
        ''' </summary>
        Public ReadOnly Property HasDetailsCaption As Boolean
            Get
                Return Not String.IsNullOrEmpty(DetailsCaption)
            End Get
        End Property ' HasDetailsCaption
        Public Const HasDetailsCaptionPropertyName As String = "HasDetailsCaption"

        ''' <summary>
        ''' Ermittelt, ob für den Benutzer eine oder mehrere Antwort-Optionen (Dropdown-Auswahl)
        ''' angeboten werden.
        ''' </summary>
        Public ReadOnly Property HasOptions As Boolean
            Get
                ' An empty list counts the same as no list.
                Return (Not IsNothing(Options) AndAlso Options.Count > 0)
            End Get
        End Property ' HasOptions
        Public Const HasOptionsPropertyName As String = "HasOptions"

        ''' <summary>
        ''' Icon, das links neben dem Text im Dialog angezeigt wird.
        ''' </summary>
        Public ReadOnly Property Icon As Icon
            Get
                Dim tmpIcon As Icon

                ' In the MessageBoxImage enum, Hand and Stop share the value of Error, Warning
                ' shares Exclamation, and Information shares Asterisk. So only None falls through
                ' to Nothing.
                Select Case MsgBoxImage
                    Case MessageBoxImage.Asterisk
                        tmpIcon = SystemIcons.Asterisk
                    Case MessageBoxImage.Error
                        tmpIcon = SystemIcons.Error
                    Case MessageBoxImage.Exclamation
                        tmpIcon = SystemIcons.Exclamation
                    Case MessageBoxImage.Question
                        tmpIcon = SystemIcons.Question
                    Case Else
                        tmpIcon = Nothing
                End Select

                Return tmpIcon
            End Get
        End Property ' Icon
        Public Const IconPropertyName As String = "Icon"

        ''' <summary>
        ''' Legt fest, ob die Abbrechen-Schaltfläche angezeigt wird.
        ''' </summary>
        Public ReadOnly Property IsCancelButtonVisible As Boolean
            Get
                ' YesNoCancel shows Cancel together with Yes and No, but never OK.
                Return (MsgBoxButton = MessageBoxButton.OKCancel Or MsgBoxButton = MessageBoxButton.YesNoCancel)
            End Get
        End Property ' IsCancelButtonVisible
        Public Const IsCancelButtonVisiblePropertyName As String = "IsCancelButtonVisible"

        ''' <summary>
        ''' Legt fest, ob die Nein-Schaltfläche angezeigt wird.
        ''' </summary>
        Public ReadOnly Property IsNoButtonVisible As Boolean
            Get
                Return (MsgBoxButton = MessageBoxButton.YesNo Or MsgBoxButton = MessageBoxButton.YesNoCancel)
            End Get
        End Property ' IsNoButtonVisible
        Public Const IsNoButtonVisiblePropertyName As String = "IsNoButtonVisible"

        ''' <summary>
        ''' Legt fest, ob die OK-Schaltfläche aktivierbar ist.
        ''' 
        ''' OK ist deaktiviert, wenn eine Auswahl verlangt wird, aber noch keine Auswahl
        ''' getroffen ist.
        ''' </summary>
        Public ReadOnly Property IsOKButtonEnabled As Boolean
            Get
                ' -1 means nothing is chosen. With options ["A","B"], OK stays disabled at -1 and
                ' is enabled at 0. Without options it is always enabled.
                Return (Not HasOptions Or SelectedOption >= 0)
            End Get
        End Property
        Public Const IsOKButtonEnabledPropertyName As String = "IsOKButtonEnabled"

        ''' <summary>
        ''' Legt fest, ob die OK-Schaltfläche angezeigt wird.
        ''' </summary>
        Public ReadOnly Property IsOKButtonVisible As Boolean
            Get
                Return (MsgBoxButton = MessageBoxButton.OK Or MsgBoxButton = MessageBoxButton.OKCancel)
            End Get
        End Property ' IsOKButtonVisible
        Public Const IsOKButtonVisiblePropertyName As String = "IsOKButtonVisible"

        ''' <summary>
        ''' Legt fest, ob die Ja-Schaltfläche angezeigt wird.
        ''' </summary>
        Public ReadOnly Property IsYesButtonVisible As Boolean
            Get
                Return (MsgBoxButton = MessageBoxButton.YesNo Or MsgBoxButton = MessageBoxButton.YesNoCancel)
            End Get
        End Property ' IsYesButtonVisible
        Public Const IsYesButtonVisiblePropertyName As String = "IsYesButtonVisible"

        ''' <summary>
        ''' Legt fest, welche Dialog-Schaltflächen angezeigt werden.
        ''' </summary>
        Private _MsgBoxButton As MessageBoxButton = MessageBoxButton.OK
        Public Property MsgBoxButton As MessageBoxButton
            Get
                Return _MsgBoxButton
            End Get
            Set(value As MessageBoxButton)
                ' Every property derived from the button set is raised here, so bound buttons
                ' update together.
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
        End Property ' MsgBoxButton
        Public Const MsgBoxButtonPropertyName As String = "MsgBoxButton"

        ''' <summary>
        ''' Legt Icon (Image) fest, das links neben dem Text im Dialog angezeigt wird.
        ''' </summary>
        Private _MsgBoxImage As MessageBoxImage = MessageBoxImage.None
        Public Property MsgBoxImage As MessageBoxImage
            Get
                Return _MsgBoxImage
            End Get
            Set(value As MessageBoxImage)
                If value <> _MsgBoxImage Then
                    _MsgBoxImage = value
                    OnPropertyChanged(MsgBoxImagePropertyName)
                    ' Icon is derived from MsgBoxImage and has no setter of its own.
                    OnPropertyChanged(IconPropertyName)
                End If
            End Set
        End Property ' MsgBoxImage
        Public Const MsgBoxImagePropertyName As String = "MsgBoxImage"

        ''' <summary>
        ''' Ergebnis des Dialogs:
        ''' 
        ''' Bei Beendigung des Dialogs wird dieser Wert ausgewertet, um herauszufinden, welche
        ''' Antwort-Schaltfläche gedrückt wurde.
        ''' </summary>
        Private _MsgBoxResult As MessageBoxResult = MessageBoxResult.None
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
        End Property ' MsgBoxResult
        Public Const MsgBoxResultPropertyName As String = "MsgBoxResult"

        ''' <summary>
        ''' Auswahl-Möglichkeiten anzeigen.
        ''' 
        ''' Wenn gesetzt, wird zusätzdlich zu den anderen Antwortmöglichkeiten eine
        ''' Liste mit Optionen angezeigt. Der ausgewählte Index steht in SelectedOption.
        ''' </summary>
        Private _Options As List(Of String) = Nothing
        Public Property Options As List(Of String)
            Get
                Return _Options
            End Get
            Set(value As List(Of String))
                ' There is no equality check, and changes inside the same list instance raise
                ' nothing. Options must be reassigned for HasOptions, CanUserAbort and
                ' IsOKButtonEnabled to refresh. SelectedOption is left unchanged.
                _Options = value
                OnPropertyChanged(OptionsPropertyName)
                OnPropertyChanged(HasOptionsPropertyName)
                OnPropertyChanged(CanUserAbortPropertyName)
                OnPropertyChanged(IsOKButtonEnabledPropertyName)
            End Set
        End Property ' Options
        Public Const OptionsPropertyName As String = "Options"

        ''' <summary>
        ''' Index des ausgewählten Options-Eintrags (falls im Dialog ange- und abgefragt).
        '''
        ''' Achtung: An Anzeigeliste angepasst (-1 = keine Auswahl), echte Daten anpassen!
        ''' </summary>
        Private _SelectedOption As Int32 = -1
        Public Property SelectedOption As Int32
            Get
                Return _SelectedOption
            End Get
            Set(value As Int32)
                ' Any negative value is treated like -1 by IsOKButtonEnabled.
                If value <> _SelectedOption Then
                    _SelectedOption = value
                    OnPropertyChanged(SelectedOptionPropertyName)
                    OnPropertyChanged(IsOKButtonEnabledPropertyName)
                End If
            End Set
        End Property ' SelectedOption
        Public Const SelectedOptionPropertyName As String = "SelectedOption"

        ''' <summary>
        ''' Haupt-Text, der die Benutzer-Entscheidung veranlasst, oder ohne Abbruch
        ''' im Dialog angezeigt werden soll.
        ''' </summary>
        Private _Text As String = ""
        Public Property Text As String
            Get
                Return _Text
            End Get
            Set(value As String)
                Dim tmpStr As String = If(value, "")

                If Not String.Equals(tmpStr, _Text) Then
                    _Text = tmpStr
                    OnPropertyChanged(TextPropertyName)
                End If
            End Set
        End Property ' Text
        Public Const TextPropertyName As String = "Text"

        ''' <summary>
        ''' Behandlung für INotifyPropertyChanged. Löst einen Aktualisierungs-Event für das
        ''' Ziel-Objekt aus.
        ''' </summary>
        ''' <param name="pstrPropertyName">Name der zu aktualisierenden Eigenschaft</param>
        Private Sub OnPropertyChanged(pstrPropertyName As String)
            ' Raised synchronously on the calling thread, so bindings update before the setter
            ' returns.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
        End Sub ' OnPropertyChanged

        ''' <summary>
        ''' Event wurde in INotifyPropertyChanged definiert und wird generell in Bindings eingesetzt.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    End Class ' CdMsgBoxViewModel
End Namespace ' Common.VB.Dialogs
