' Wraps the article/service search view model and adds a long-text panel that shows the text of
' the selected entry while the right-hand area is expanded. The inner view model is built on first
' access of ArtikLeistVM, and three handlers are attached at that point. Its title changes are
' re-raised, its selection requests are forwarded, and selection changes in its find list load the
' long text through an article or service repository. Settings, clearing, selected items and the
' window title are passed through to it. The placeholder height follows whether the inner search
' is in article mode.
Imports System.ComponentModel
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Interfaces
Imports Common.VB.UserControls.FindListUserControl
Imports SuchMasken.Classes
Imports System.Collections.ObjectModel

Namespace SuchMasken.ViewModels
    ''' <summary>
    ''' ViewModel der erweiterten Artikel-/Leistungssuche mit Anzeige des Langtextes
    ''' </summary>
    Public Class ArtikelLeistungsSucheErweitertViewModel
        Inherits PropertyChangedBase
        Implements IFindListViewModel

#Region "Definitionen"
#End Region


#Region "Klassenvariablen"

#End Region


#Region "Properties"

        Public Event SelectionRequested As EventHandler(Of CancelEventArgs) Implements IFindListViewModel.SelectionRequested

        ''' <summary>
        ''' Liefert das ViewModel für Artikel-/Leistungssuche
        ''' </summary>
        Public ReadOnly Property ArtikLeistVM As ArtikelLeistungsSucheViewModel
            Get
                ' Handlers are attached only here, once, when the inner view model is created.
                ' Most members reach it through this property, so it is built by whichever of them
                ' is used first. It receives DA, Settings and StorageKey, so the constructor must
                ' have set those fields before any such access.
                If IsNothing(_ArtikLeistVM) Then
                    _ArtikLeistVM = New ArtikelLeistungsSucheViewModel(DA, Settings, StorageKey)
                    AddHandler _ArtikLeistVM.PropertyChanged, AddressOf Evt_ArtikLeistVM_PropertyChanged
                    AddHandler _ArtikLeistVM.SelectionRequested, AddressOf Evt_ArtikLeistVM_SelectionRequested
                    ' The find list's own PropertyChanged carries the SelectedItem changes. The
                    ' inner view model's event is handled separately for title and search mode.
                    AddHandler _ArtikLeistVM.FindListVM.PropertyChanged, AddressOf Evt_ArtikLeistVM_FindListVM_PropertyChanged
                End If
                Return _ArtikLeistVM
            End Get
        End Property
        Private _ArtikLeistVM As ArtikelLeistungsSucheViewModel
        Public Const ArtikLeistVMPropertyName As String = "ArtikLeistVM"

        ''' <summary>
        ''' Liefert die Connection zur Datenbank
        ''' </summary>
        Public ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property
        Private _DA As DataAccess

        ''' <summary>
        ''' Reading this also creates the inner view model if it does not exist yet.
        ''' </summary>
        Public ReadOnly Property ExtraButtonsVM As ArtikelLeistungsSucheExtraButtonsViewModel
            Get
                Return ArtikLeistVM.ExtraButtonsVM
            End Get
        End Property

        ''' <summary>
        ''' Wert, der die Höhe des Platzhalterbereichs zur Eingabe des Langtextes festlegt
        ''' </summary>
        Public ReadOnly Property LangtextPlatzhalterVM As PlatzhalterViewModel
            Get
                ' The field is assigned before the height update runs. The nested getter call
                ' inside LangtextPlatzhalterHöheAktualisieren therefore returns this instance
                ' instead of entering this branch again. Later search-mode changes update the
                ' height through Evt_ArtikLeistVM_PropertyChanged.
                If IsNothing(_LangtextPlatzhalterVM) Then
                    _LangtextPlatzhalterVM = New PlatzhalterViewModel
                    LangtextPlatzhalterHöheAktualisieren()
                End If
                Return _LangtextPlatzhalterVM
            End Get
        End Property
        Private _LangtextPlatzhalterVM As PlatzhalterViewModel
        Public Const LangtextPlatzhalterVMPropertyName As String = "LangtextPlatzhalterVM"

        Public ReadOnly Property LangtextVM As TextViewModel
            Get
                If IsNothing(_LangtextVM) Then
                    _LangtextVM = New TextViewModel
                End If
                Return _LangtextVM
            End Get


        End Property
        Private _LangtextVM As TextViewModel
        Public Const LangtextVMPropertyName As String = "LangtextVM"

        ''' <summary>
        ''' Wert, der die Anzeige des Inhaltsbereichs steuert
        ''' </summary>
        Public Property RightAreaExpanded As Boolean
            Get
                Return _RightAreaExpanded
            End Get
            Set(value As Boolean)
                If value <> _RightAreaExpanded Then
                    _RightAreaExpanded = value

                    ' _RightAreaExpanded is already True at this point. When the selection is
                    ' reassigned below, the selection handler therefore passes its
                    ' RightAreaExpanded check and loads the text.
                    If _RightAreaExpanded Then
                        'Hack, weil sonst der Langtext nicht geladen & angezeigt wird 
                        Dim objTemp = ArtikLeistVM.FindListVM.SelectedItem
                        ArtikLeistVM.FindListVM.SelectedItem = Nothing
                        ArtikLeistVM.FindListVM.SelectedItem = objTemp
                    Else
                        ' While the area is collapsed, the selection handler loads nothing, so the
                        ' text stays empty until the area is expanded again.
                        LangtextVM.Text = String.Empty
                    End If

                    OnPropertyChanged(RightAreaExpandedPropertyName)
                End If
            End Set
        End Property
        Public Const RightAreaExpandedPropertyName As String = "RightAreaExpanded"
        Private _RightAreaExpanded As Boolean = False


        Public ReadOnly Property SelectedItems As ObservableCollection(Of Object) Implements IFindListViewModel.SelectedItems
            Get
                Return ArtikLeistVM.SelectedItems
            End Get
        End Property

        Public ReadOnly Property Settings As ISettings Implements IFindListViewModel.Settings
            Get
                Return _Settings
            End Get
        End Property
        Private _Settings As ISettings

        Public ReadOnly Property StorageKey As String Implements IFindListViewModel.StorageKey
            Get
                Return _StorageKey
            End Get
        End Property
        Private _StorageKey As String

        ''' <summary>
        ''' Der Fenstertitel
        ''' </summary>
        Public ReadOnly Property WindowTitle As String Implements IFindListViewModel.WindowTitle
            Get
                Return ArtikLeistVM.WindowTitle
            End Get
        End Property
        Public Const WindowTitlePropertyName As String = "WindowTitle"

#End Region


#Region "Eventhandler"

        ''' <summary>
        ''' Only SelectedItem changes are handled, and only while the right area is expanded. A
        ''' selection that is Nothing or not an ArtikelLeistung clears the text.
        ''' </summary>
        Private Sub Evt_ArtikLeistVM_FindListVM_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            Try
                Select Case e.PropertyName
                    Case NameOf(FindListUserControlViewModel.SelectedItem)
                        If RightAreaExpanded = True Then
                            Dim objItem = TryCast(ArtikLeistVM.FindListVM.SelectedItem, ArtikelLeistung)
                            If IsNothing(objItem) Then
                                LangtextVM.Text = String.Empty
                            Else
                                Dim strErrMsg As String = String.Empty
                                Dim strLangtext As String = String.Empty

                                ' If both Artikel and Leistung are set, the article repository is
                                ' used. If neither is set, the text becomes an empty string.
                                If Not IsNothing(objItem.Artikel) Then
                                    Dim objArtikelRepo As ArtikelRepository = New ArtikelRepository(DA)
                                    strLangtext = objArtikelRepo.GetLangtext(objItem.RecordNr, strErrMsg)
                                ElseIf Not IsNothing(objItem.Leistung) Then
                                    Dim objLeistungRepo As LeistungRepository = New LeistungRepository(DA)
                                    strLangtext = objLeistungRepo.GetLangtext(objItem.RecordNr, strErrMsg)
                                End If
                                ' The text is assigned before the error check, so after a
                                ' repository error it shows whatever GetLangtext returned. The
                                ' error itself is only logged.
                                LangtextVM.Text = strLangtext
                                If Not String.IsNullOrEmpty(strErrMsg) Then Logger.WriteEntry("Fehler beim Laden des Langtexts" + vbCrLf + vbCrLf + strErrMsg, TraceEventType.Error, "")
                            End If
                        End If
                End Select
            Catch ex As Exception
                ' Exceptions are shown in a dialog and not passed on to the code that raised the
                ' property change.
                CType(DialogService.Instance, IDialogServiceBase).ShowErr(ex, "", MsgButton.OK)
            End Try
        End Sub

        ''' <summary>
        ''' WindowTitle here just returns the inner title, so a change there is re-raised under the
        ''' same name. A change of ArtikelSuche recomputes the placeholder height.
        ''' </summary>
        Private Sub Evt_ArtikLeistVM_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            Select Case e.PropertyName
                Case WindowTitlePropertyName
                    OnPropertyChanged(WindowTitlePropertyName)
                Case NameOf(ArtikLeistVM.ArtikelSuche)
                    LangtextPlatzhalterHöheAktualisieren()
            End Select
        End Sub

        ''' <summary>
        ''' The same CancelEventArgs instance is passed on with this object as sender. A Cancel set
        ''' by subscribers of this event is therefore visible to the inner view model once
        ''' RaiseEvent returns.
        ''' </summary>
        Private Sub Evt_ArtikLeistVM_SelectionRequested(sender As Object, e As CancelEventArgs)
            RaiseEvent SelectionRequested(Me, e)
        End Sub

#End Region


#Region "Methods"


        Public Sub ClearItems() Implements IFindListViewModel.ClearItems
            ArtikLeistVM.ClearItems()
        End Sub


        ''' <summary>
        ''' Aktualisiert die Höhe des Platzhalterbereichs
        ''' </summary>
        Private Sub LangtextPlatzhalterHöheAktualisieren()
            ' The height is 54 when the inner search is in article mode and 32 otherwise. For
            ' example, switching ArtikelSuche from False to True changes the height from 32 to 54.
            LangtextPlatzhalterVM.Height = If(ArtikLeistVM.ArtikelSuche, 54, 32)
        End Sub

        Public Sub LoadSettings() Implements IFindListViewModel.LoadSettings
            ArtikLeistVM.LoadSettings()
        End Sub

        Public Sub SaveSettings() Implements IFindListViewModel.SaveSettings
            ArtikLeistVM.SaveSettings()
        End Sub

#End Region


#Region "Constructor"

        ''' <summary>
        ''' Neue Instanz anlegen
        ''' </summary>
        Public Sub New(pDA As DataAccess, pSettings As ISettings, pstrStorageKey As String)
            _DA = pDA
            _Settings = pSettings
            ' An empty or Nothing key stays String.Empty. Otherwise a suffix is appended, so
            ' "Suche" becomes "Suche_ArtikelLeistungsSucheErweitert", and this key is handed to
            ' the inner view model.
            _StorageKey = If(String.IsNullOrEmpty(pstrStorageKey), String.Empty, pstrStorageKey & "_ArtikelLeistungsSucheErweitert")
        End Sub

#End Region

    End Class
End Namespace
