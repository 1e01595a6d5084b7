' Builds the list of insertable data-field entries for a field-picker dialog and reports which
' fields the user chose. The constructor fills an ObservableCollection with one entry per
' repository field of the requested kind, either mail-merge fields plus one combined "Adresse"
' entry, or form fields. Each added entry has its PropertyChanged event wired through the
' CollectionChanged handler, so toggling IsSelected on any entry is relayed as a change of
' SelectedDataFields. SelectDataFieldsCommand flattens the selected entries into one DataField
' list, sends it through the default MVVM Light Messenger as a DataFieldsSelectedMessage, and then
' clears the selection. The DataFieldType and Linebreak setters write their values down onto the
' wrapped DataField objects, so they only reach entries that are already in the collection.
Imports System.Collections.ObjectModel
Imports System.Windows.Forms
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.CommandWpf
Imports Classes.Messages
Imports GalaSoft.MvvmLight.Messaging

Namespace Classes.ViewModels
    ''' <summary>
    ''' View model behind the field-picker. It owns the entry collection and turns the user's
    ''' selection into a message for whichever receiver is registered for DataFieldsSelectedMessage.
    ''' </summary>
    Public Class DatenFeldAuswahlViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' Created once in the constructor and never replaced. Because of that, the
        ''' CollectionChanged subscription made there stays valid for the whole lifetime of the
        ''' object.
        ''' </summary>
        Private _DataFields As ObservableCollection(Of DataFieldViewModel)
        Public ReadOnly Property DataFields() As ObservableCollection(Of DataFieldViewModel)
            Get
                Return _DataFields
            End Get
        End Property

        Private _DataFieldType As DataField.EnumDataFieldType
        ''' <summary>
        ''' Besides storing the value, the setter stamps it onto every DataField of every entry,
        ''' including the separately built copies inside the "Adresse" entry. Header depends on this
        ''' value, so a change notification is raised for Header as well.
        ''' </summary>
        Public Property DataFieldType() As DataField.EnumDataFieldType
            Get
                Return _DataFieldType
            End Get
            Set(ByVal value As DataField.EnumDataFieldType)
                _DataFieldType = value
                ''' Damit sich bei Umschaltung das Durchstreichen der IsSelected anpaßt
                For Each df As DataFieldViewModel In DataFields
                    For Each ldf As DataField In df.DataFields
                        ldf.DataFieldType = _DataFieldType
                    Next
                Next
                RaisePropertyChanged("DataFieldType")
                RaisePropertyChanged("Header")
            End Set
        End Property

        Public ReadOnly Property Header As String
            Get
                ' Both checks are independent Ifs. Any type other than MailMergeField or FormField
                ' leaves the header as an empty string.
                Dim strHeader As String = ""
                If _DataFieldType = DataField.EnumDataFieldType.MailMergeField Then
                    strHeader = "Seriendruck-Datenfelder einfügen"
                End If
                If _DataFieldType = DataField.EnumDataFieldType.FormField Then
                    strHeader = "Sonstige Datenfelder einfügen"
                End If
                Return strHeader
            End Get
        End Property

        Private _Linebreak As Boolean
        ''' <summary>
        ''' Pushes the choice down as a delimiter, so True becomes EnumDelimiter.Linebreak and False
        ''' becomes EnumDelimiter.None.
        ''' </summary>
        Public Property Linebreak() As Boolean
            Get
                Return _Linebreak
            End Get
            Set(ByVal value As Boolean)
                _Linebreak = value
                For Each ldf As DataFieldViewModel In DataFields
                    ' Only entries wrapping exactly one field are touched. The 11-field "Adresse"
                    ' entry therefore keeps the per-field delimiters set in the constructor
                    ' whatever this flag says.
                    If ldf.DataFields.Count = 1 Then
                        ldf.DataFields(0).Delimiter = If(_Linebreak, DataField.EnumDelimiter.Linebreak, DataField.EnumDelimiter.None)
                    End If
                Next
                RaisePropertyChanged("Linebreak")
            End Set
        End Property

        ''' <summary>
        ''' Rebuilt on every read, so callers get a snapshot that later selection changes do not
        ''' alter. Entries stay in collection order. If the collection is Nothing, an empty list is
        ''' returned instead of Nothing.
        ''' </summary>
        Public ReadOnly Property SelectedDataFields() As List(Of DataFieldViewModel)
            Get
                If Not IsNothing(_DataFields) Then
                    Return _DataFields.Where(Function(df) df.IsSelected).ToList
                Else
                    Return New List(Of DataFieldViewModel)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Created in the field initializer, so the command exists before the constructor body
        ''' runs. It has no CanExecute predicate, which means it can run even with nothing selected.
        ''' </summary>
        Private _SelectDataFieldsCommand As New RelayCommand(AddressOf Cmd_SelectDataFields)
        Public ReadOnly Property SelectDataFieldsCommand() As RelayCommand
            Get
                Return _SelectDataFieldsCommand
            End Get
        End Property
        Public Sub Cmd_SelectDataFields()
            Try
                ' Flattens the selected entries in collection order, keeping each entry's field
                ' order. For example, selecting "Name1" and "Adresse" yields 1 + 11 = 12
                ' DataFields, starting with Name1 and followed by the address fields from
                ' Adressanrede to Ort. With nothing selected, the message carries an empty list.
                Dim lisDataFields As List(Of DataField) = SelectedDataFields.SelectMany(Function(dfvm) dfvm.DataFields).ToList
                Dim lMsg As New DataFieldsSelectedMessage(lisDataFields)
                ' Sent before the selection is cleared. If Send throws, the catch below runs and
                ' the entries stay selected.
                Messenger.Default.Send(lMsg)

                ''' Es muss die Selektion nach Einfügen der Felder zurückgesetzt werden
                SelectedDataFields.ForEach(Sub(dfvm)
                                               ' Works on a fresh snapshot from SelectedDataFields.
                                               ' Each reset fires IsSelected, which is relayed as
                                               ' SelectedDataFields, and that cannot disturb the
                                               ' list being iterated.
                                               dfvm.IsSelected = False
                                           End Sub)

            Catch ex As Exception
                ' Errors are shown to the user rather than rethrown, so a failure while sending or
                ' clearing ends the command quietly after the dialog box.
                MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True), "CodexWordAddIn - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Keeps the per-entry subscriptions in step with the collection. Removed entries are
        ''' unhooked so they no longer drive SelectedDataFields, and added entries are hooked.
        ''' OldItems and NewItems are checked separately because each can be Nothing depending on
        ''' the kind of change.
        ''' </summary>
        Public Sub Evt_DataFields_CollectionChanged(sender As Object, e As Collections.Specialized.NotifyCollectionChangedEventArgs)
            If Not IsNothing(e.OldItems) Then
                For Each ldfvm As DataFieldViewModel In e.OldItems
                    RemoveHandler ldfvm.PropertyChanged, AddressOf Evt_DataFieldViewModel_PropertyChanged
                Next
            End If
            If Not IsNothing(e.NewItems) Then
                For Each ldfvm As DataFieldViewModel In e.NewItems
                    AddHandler ldfvm.PropertyChanged, AddressOf Evt_DataFieldViewModel_PropertyChanged
                Next
            End If

            ' Raised for every kind of collection change, including each single Add made during
            ' construction.
            RaisePropertyChanged("DataFields")
        End Sub

        Public Sub Evt_DataFieldViewModel_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
            Dim lDataFieldViewModel As DataFieldViewModel = DirectCast(sender, DataFieldViewModel)
            ' Only IsSelected is relayed. Changes to any other property of an entry do not affect
            ' the selection and are ignored here.
            Select Case e.PropertyName
                Case "IsSelected"
                    RaisePropertyChanged("SelectedDataFields")
            End Select
        End Sub

        ''' <summary>
        ''' Must run in this order: create the collection, hook CollectionChanged, add the entries,
        ''' then set DataFieldType and Linebreak. Hooking after the Adds would leave the initial
        ''' entries without the IsSelected relay, and setting the two properties before the Adds
        ''' would loop over an empty collection.
        ''' </summary>
        Public Sub New(pDataFieldsRepository As DataFieldsRepository, penuDataFieldType As DataField.EnumDataFieldType, pbolLinebreak As Boolean)
            Try
                _DataFields = New ObservableCollection(Of DataFieldViewModel)
                ' Attached before any Add, so the handler subscribes to every entry created below.
                AddHandler _DataFields.CollectionChanged, AddressOf Evt_DataFields_CollectionChanged
                ''' Die Befüllen von _DataFields mit den Seri- oder Formfeldern in Abhängigkeit der Repositories
                Dim ldfvm As DataFieldViewModel = Nothing
                Dim ldf As DataField = Nothing

                ' Mail-merge mode produces 24 single-field entries followed by the combined
                ' "Adresse" entry, 25 in all. Each single entry wraps the DataField returned by
                ' the repository indexer, and its DisplayName comes from that field.
                If penuDataFieldType = DataField.EnumDataFieldType.MailMergeField Then
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.Adressanrede)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.Name1)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.Name2)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.Name3)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.Name4)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.Straße)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.PLZ)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.Ort)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.Telefon1)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.Telefon2)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.MobilTelefon1)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.MobilTelefon2)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.Telefax)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.NKZ)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.Kundennr)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.BriefAnsprechpartner)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.Postfach)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.Branche)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.Notizen)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.AnzahlBaustellen)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.Anredezeile)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.EMail)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.Homepage)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.EigenKundenNr)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)

                    ''' Einfügen der Adressatresse als Ganzes
                    Dim lisAdressFields As New List(Of DataField)

                    ' The address parts are fresh DataField objects filled via Copy. Their
                    ' delimiters are set here and differ from the single entries above, so
                    ' changing them does not go through the objects used by those entries.
                    ldf = New DataField
                    ldf.Copy(pDataFieldsRepository(DataFieldsRepository.EnumDataField.Adressanrede))
                    ' Each address part ends with its own delimiter, which lays the address out
                    ' line by line. This order differs from the single entries:
                    ' BriefAnsprechpartner and Postfach come before Straße.
                    ldf.Delimiter = DataField.EnumDelimiter.Linebreak
                    lisAdressFields.Add(ldf)

                    ldf = New DataField
                    ldf.Copy(pDataFieldsRepository(DataFieldsRepository.EnumDataField.Name1))
                    ldf.Delimiter = DataField.EnumDelimiter.Linebreak
                    lisAdressFields.Add(ldf)

                    ldf = New DataField
                    ldf.Copy(pDataFieldsRepository(DataFieldsRepository.EnumDataField.Name2))
                    ldf.Delimiter = DataField.EnumDelimiter.Linebreak
                    lisAdressFields.Add(ldf)

                    ldf = New DataField
                    ldf.Copy(pDataFieldsRepository(DataFieldsRepository.EnumDataField.Name3))
                    ldf.Delimiter = DataField.EnumDelimiter.Linebreak
                    lisAdressFields.Add(ldf)

                    ldf = New DataField
                    ldf.Copy(pDataFieldsRepository(DataFieldsRepository.EnumDataField.Name4))
                    ldf.Delimiter = DataField.EnumDelimiter.Linebreak
                    lisAdressFields.Add(ldf)

                    ldf = New DataField
                    ldf.Copy(pDataFieldsRepository(DataFieldsRepository.EnumDataField.BriefAnsprechpartner))
                    ldf.Delimiter = DataField.EnumDelimiter.Linebreak
                    lisAdressFields.Add(ldf)

                    ldf = New DataField
                    ldf.Copy(pDataFieldsRepository(DataFieldsRepository.EnumDataField.Postfach))
                    ldf.Delimiter = DataField.EnumDelimiter.Linebreak
                    lisAdressFields.Add(ldf)

                    ldf = New DataField
                    ldf.Copy(pDataFieldsRepository(DataFieldsRepository.EnumDataField.Straße))
                    ldf.Delimiter = DataField.EnumDelimiter.Linebreak
                    lisAdressFields.Add(ldf)

                    ldf = New DataField
                    ldf.Copy(pDataFieldsRepository(DataFieldsRepository.EnumDataField.NKZ))
                    ' NKZ and PLZ end with a space and Ort ends with a line break, so these three
                    ' print on one line as "NKZ PLZ Ort".
                    ldf.Delimiter = DataField.EnumDelimiter.Space
                    lisAdressFields.Add(ldf)

                    ldf = New DataField
                    ldf.Copy(pDataFieldsRepository(DataFieldsRepository.EnumDataField.PLZ))
                    ldf.Delimiter = DataField.EnumDelimiter.Space
                    lisAdressFields.Add(ldf)

                    ldf = New DataField
                    ldf.Copy(pDataFieldsRepository(DataFieldsRepository.EnumDataField.Ort))
                    ldf.Delimiter = DataField.EnumDelimiter.Linebreak
                    lisAdressFields.Add(ldf)

                    ' The only entry with more than one field. Its display name is the literal
                    ' "Adresse" rather than a DisplayName from the repository.
                    ldfvm = New DataFieldViewModel("Adresse", lisAdressFields)
                    _DataFields.Add(ldfvm)

                End If

                ' Form-field mode produces 20 single-field entries and no combined entry. A type
                ' that is neither mail-merge nor form field leaves the collection empty.
                If penuDataFieldType = DataField.EnumDataFieldType.FormField Then
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.BenutzerName)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.BenutzerTel)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.BenutzerFax)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.BenutzerHandy)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.BenutzereMail)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.BenutzerHomepage)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.BenutzerAbteilung1)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.BenutzerAbteilung2)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.BenutzerAbteilung3)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.BenutzerKurzzeichen)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.Projektnummer)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.ProjektSuchwort)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.ProjektBezeichnung)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.ProjektAngAdr)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.ProjektAufAdr)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.ProjektRechAdr)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.ProjektArchAdr)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.ProjektBauAdr)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.ProjektBauTel)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                    ldf = pDataFieldsRepository(DataFieldsRepository.EnumDataField.ProjektBestellz)
                    ldfvm = New DataFieldViewModel(ldf.DisplayName, New List(Of DataField) From {ldf})
                    _DataFields.Add(ldfvm)
                End If

                ''' Für die Filterung der IsSelected ist der DataFieldType notwendig
                DataFieldType = penuDataFieldType

                ' Also goes through the property setter, so single-field entries receive the
                ' matching delimiter right away. Setting the field directly would leave them with
                ' whatever delimiter the repository supplied.
                Linebreak = pbolLinebreak

            Catch ex As Exception
                ' A failure here is reported but not rethrown. The object is still created,
                ' possibly with a partly filled collection and with DataFieldType and Linebreak
                ' not applied.
                MessageBox.Show(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True), "CodexWordAddIn - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' One selectable row in the picker. It pairs a display name with the DataFields that get
    ''' inserted when the row is chosen, and exposes an IsSelected flag for binding.
    ''' </summary>
    Public Class DataFieldViewModel
        Inherits ViewModelBase
        ''' <summary>
        ''' Holds the list passed to the constructor itself rather than a copy, so the parent's
        ''' DataFieldType and Linebreak setters change those very DataField objects.
        ''' </summary>
        Private _DataFields As List(Of DataField)

        Public ReadOnly Property DataFields As List(Of DataField)
            Get
                Return _DataFields
            End Get
        End Property
        Private _IsSelected As Boolean
        ''' <summary>
        ''' Raises IsSelected on every assignment, even when the value is unchanged. Each raise is
        ''' relayed by the parent as a change of SelectedDataFields.
        ''' </summary>
        Public Property IsSelected() As Boolean
            Get
                Return _IsSelected
            End Get
            Set(ByVal value As Boolean)
                _IsSelected = value
                RaisePropertyChanged("IsSelected")
            End Set
        End Property

        Private _DisplayName As String
        Public ReadOnly Property DisplayName() As String
            Get
                Return _DisplayName
            End Get
        End Property

        Public Sub New(pstrDisplayName As String, plisDataFields As List(Of DataField))
            _DisplayName = pstrDisplayName
            ' At this point no handler can be attached yet, because the object has not been
            ' returned to any caller, so these notifications reach no listener.
            RaisePropertyChanged("DisplayName")

            _DataFields = plisDataFields
            RaisePropertyChanged("DataFields")
        End Sub


    End Class
End Namespace
