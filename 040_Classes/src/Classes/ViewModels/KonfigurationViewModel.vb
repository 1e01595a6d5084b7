Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.CommandWpf
Imports Classes.Messages
Imports GalaSoft.MvvmLight.Messaging

Namespace Classes.ViewModels
    ''' <summary>
    ''' View model for the settings dialog. It holds only the insertion flags the dialog binds to
    ''' and the dialog result. No flag is read or acted on in this class.
    ''' </summary>
    Public Class KonfigurationViewModel
        Inherits ViewModelBase

        Private _AskForAddressOptions As Boolean
        ''' <summary>
        ''' Dieses Flag wird hier nicht verwendet, wird aber im KonfigurationViewModel im App-Projekt verwendet, um in der
        ''' Kommunikation mit dem Backend abzufragen, ob der Benutzer die Option hat, jedesmal nach einer Adressoption beim
        ''' Einfügen eines Adressfeldes gefragt zu werden. Der Zugriff auf die Konfiguration erfolgt zentral in der Kommu-
        ''' nikation mit dem Backend, daher ist nur im KonfigurationViewModel eine Auswertung möglich, dass hier wird nur 
        ''' das gleichnamige Flag zugefügt.
        ''' </summary>
        Public Property AskForAddressOptions() As Boolean
            Get
                Return _AskForAddressOptions
            End Get
            Set(ByVal value As Boolean)
                _AskForAddressOptions = value
                ' The string must match the property name exactly. Renaming the property without
                ' changing this string silently breaks the binding update.
                RaisePropertyChanged("AskForAddressOptions")
            End Set
        End Property

        Private _InsertPhoneDataField As Boolean
        ''' <summary>
        ''' Mit diesem Flag wird festgesteuert, dass bei Einfügen der Adressfelder grundsätzlich in einer abgegrenzten Spalte die beiden Telefon-Datenfelder einge-
        ''' f+gt werden sollen
        ''' </summary>
        Public Property InsertPhoneDataField() As Boolean
            Get
                Return _InsertPhoneDataField
            End Get
            Set(ByVal value As Boolean)
                _InsertPhoneDataField = value
                RaisePropertyChanged("InsertPhoneDataField")
            End Set
        End Property

        Private _InsertFaxDataField As Boolean
        ''' <summary>
        ''' Mit diesem Flag wird festegesteuert, dass bei Einfügen der Adressfelder grundsätzlich in einer abgegerenzten Spalte das Telefax-Datenfeld einge-
        ''' f+gt werden soll
        ''' </summary>
        Public Property InsertFaxDataField() As Boolean
            Get
                Return _InsertFaxDataField
            End Get
            Set(ByVal value As Boolean)
                _InsertFaxDataField = value
                RaisePropertyChanged("InsertFaxDataField")
            End Set
        End Property

        Private _InsertImageNotes As Boolean
        Public Property InsertImageNotes() As Boolean
            Get
                Return _InsertImageNotes
            End Get
            Set(ByVal value As Boolean)
                _InsertImageNotes = value
                RaisePropertyChanged("InsertImageNotes")
            End Set
        End Property

        Private _CloseDlgCommand As New RelayCommand(Of Boolean)(AddressOf Cmd_CloseDlg)
        Public ReadOnly Property CloseDlgCommand() As RelayCommand(Of Boolean)
            Get
                Return _CloseDlgCommand
            End Get
        End Property
        ''' <summary>
        ''' Command target for both close buttons. The Boolean parameter is the button's result, and
        ''' this is the only place in the class that sets DialogResult.
        ''' </summary>
        Public Sub Cmd_CloseDlg(pbolDialogResult As Boolean)
            DialogResult = pbolDialogResult
        End Sub

        ''' <summary>
        ''' Nullable so that Nothing means the close command has not run yet, as distinct from True
        ''' (confirm) and False (cancel).
        ''' </summary>
        Private _DialogResult As Boolean?
        Public Property DialogResult() As Boolean?
            Get
                Return _DialogResult
            End Get
            Set(ByVal value As Boolean?)
                _DialogResult = value
                RaisePropertyChanged("DialogResult")
            End Set
        End Property

        ''' <summary>
        ''' All flags start False and DialogResult starts Nothing. The caller must load the current
        ''' settings into the properties after construction.
        ''' </summary>
        Public Sub New()

            ' Do nothing.

        End Sub

    End Class

End Namespace
