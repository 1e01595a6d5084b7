' Holds the main window's state: the address text, the current KundenBild record and an observable
' list of BemassungsLinieViewModel items. Loading replaces the list with rows from
' BemassungsLinieRepository. Saving walks the list and deletes, updates or inserts each item
' according to its RecordNr and IsDeleted flag. BildInDBSpeichern stores or refreshes one picture
' record through KundenBildRepository. Selection is tracked by attaching a PropertyChanged handler
' to each item as it enters the collection, and repositories are built on demand from the
' DataAccess passed to the constructor.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Threading
Imports common.vb.Classes
Imports common.Vb.Interfaces

Namespace ViewModels

Public Class MainWindowViewModel
    Inherits PropertyChangedBase

    ''' <summary>
    ''' Raised with the affected line and its new Auswahl value each time one line's Auswahl
    ''' changes, including changes made by ClearSelection.
    ''' </summary>
    Public Event LineSelectionChanged As EventHandler(Of Classes.EventArgs.SelectionChangedEventArgs(Of BemassungsLinieViewModel))
    Public Const AdressePropertyName As String = "Adresse"
    Private _Adresse As String
    Public Const BemassungButtonTextPropertyName As String = "BemassungButtonText"
    Public Const BemassungLaeuftPropertyName As String = "BemassungLaeuft"
    Private _BemassungLaeuft As Boolean
    Private _DA As DataAccess
    Public Const KundenBildPropertyName As String = "KundenBild"
    ''' <summary>
    ''' Starts as an empty entity, so KundenBild is not Nothing before any picture is saved.
    ''' </summary>
    Private _KundenBild As New Classes.Entities.KundenBild
    Private _Lines As New ObservableCollection(Of BemassungsLinieViewModel)
    Public Const SelectedLinesPropertyName As String = "SelectedLines"

    Public Property Adresse As String
        Get
            Return Me._Adresse
        End Get
        Set(value As String)
            Me._Adresse = value
            OnPropertyChanged(AdressePropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Derived from BemassungLaeuft: False gives 'Bemaßung', and True gives 'Bem. abbrechen'.
    ''' </summary>
    Public ReadOnly Property BemassungButtonText As String
        Get
            If Not Me.BemassungLaeuft Then Return "Bemaßung"
            Return "Bem. abbrechen"
        End Get
    End Property

    Public Property BemassungLaeuft As Boolean
        Get
            Return Me._BemassungLaeuft
        End Get
        Set(value As Boolean)
            ' Also notifies BemassungButtonText, because that text is computed from this flag and
            ' has no setter of its own.
            Me._BemassungLaeuft = value
            OnPropertyChanged(BemassungLaeuftPropertyName)
            OnPropertyChanged(BemassungButtonTextPropertyName)
        End Set
    End Property

    Private ReadOnly Property DA As DataAccess
        Get
            Return Me._DA
        End Get
    End Property

    Public Property KundenBild As Classes.Entities.KundenBild
        Get
            Return Me._KundenBild
        End Get
        Set(value As Classes.Entities.KundenBild)
            Me._KundenBild = value
            OnPropertyChanged(KundenBildPropertyName)
        End Set
    End Property

    Public ReadOnly Property Lines As ObservableCollection(Of BemassungsLinieViewModel)
        Get
            Return Me._Lines
        End Get
    End Property

    ''' <summary>
    ''' Filters Lines on every read and returns a new list, so callers get a snapshot. Bindings
    ''' learn of changes only through the SelectedLinesPropertyName notifications raised elsewhere
    ''' in this class.
    ''' </summary>
    Public ReadOnly Property SelectedLines As List(Of BemassungsLinieViewModel)
        Get
            Return Me.Lines.Where(Function(vm) vm.Auswahl).ToList
        End Get
    End Property

    ''' <summary>
    ''' Keeps one PropertyChanged subscription on each item that enters the collection. Removing the
    ''' handler before adding it avoids a second handler when the same item is added again.
    ''' </summary>
    Private Sub Evt_Lines_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        Try
            If Not IsNothing(e.NewItems) Then
                'Add PropertyChanged handlers for any items
                For Each l As BemassungsLinieViewModel In e.NewItems
                    RemoveHandler l.PropertyChanged, AddressOf Evt_Line_PropertyChanged
                    AddHandler l.PropertyChanged, AddressOf Evt_Line_PropertyChanged
                Next l
            End If
            ' Items leaving the collection lose the handler, so their later changes no longer
            ' affect SelectedLines.
            If Not IsNothing(e.OldItems) Then
                'Remove PropertyChanged handlers for any items
                For Each l As BemassungsLinieViewModel In e.OldItems
                    RemoveHandler l.PropertyChanged, AddressOf Evt_Line_PropertyChanged
                Next l
            End If
            ' Any add or remove can change which items are selected, so the filtered list is
            ' announced as changed.
            OnPropertyChanged(SelectedLinesPropertyName)
        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    Private Sub Evt_Line_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Try
            ' Only Auswahl affects selection; other property changes of a line are ignored.
            If e.PropertyName = NameOf(BemassungsLinieViewModel.Auswahl) Then
                OnPropertyChanged(SelectedLinesPropertyName)
                Dim l As BemassungsLinieViewModel = CType(sender, BemassungsLinieViewModel)
                RaiseEvent LineSelectionChanged(Me, New Classes.EventArgs.SelectionChangedEventArgs(Of BemassungsLinieViewModel)(l, l.Auswahl))
            End If
        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Subscribes to the collection before any item is added, so every line that enters Lines gets
    ''' its selection handler.
    ''' </summary>
    Public Sub New(pDA As DataAccess)
        Try
            Me._DA = pDA

            RemoveHandler Me._Lines.CollectionChanged, AddressOf Evt_Lines_CollectionChanged
            AddHandler Me._Lines.CollectionChanged, AddressOf Evt_Lines_CollectionChanged

        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    Public Sub BemassungsLinienAusDBEinlesen(penuAdressArt As EnumAdressArt,
                                             pstrKundenNr As String,
                                             pintBaustellenNr As Integer)
        Try
            ' Clearing first makes Lines hold only the rows for the given Kundennr and
            ' BaustellenNr.
            Me.Lines.Clear()
            Dim rpsty As New Classes.Repositories.BemassungsLinieRepository(Me.DA, penuAdressArt)
            Dim strErrMsg As String = ""
            ' Each entity is wrapped in a view model. Adding it fires CollectionChanged, which
            ' attaches the selection handler.
            rpsty.GetListByKundenNrBaustellenNr(pstrKundenNr, pintBaustellenNr, strErrMsg).
                ForEach(Sub(l)
                            Me.Lines.Add(New BemassungsLinieViewModel(l))
                        End Sub)
            ' The error is checked after the rows were added, so any rows already returned stay in
            ' Lines.
            If Not String.IsNullOrEmpty(strErrMsg) Then
                Dim strMsg As String = "Fehler beim Laden der Bemaßungs-Linien aus der Datenbank"
                Classes.DialogService.Instance.ShowMsg(strMsg,
                                     "Fehlermeldung",
                                     strMsg & vbCrLf & vbCrLf & strErrMsg, "Details",
                                     MsgButton.OK,
                                     MsgImage.Error,
                                     MsgResult.None)
                Exit Sub
            End If
        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each line in list order. RecordNr &gt; 0 with IsDeleted calls Delete, and RecordNr
    ''' &gt; 0 without it calls Update. RecordNr ≤ 0 without IsDeleted calls Insert, and RecordNr ≤
    ''' 0 with IsDeleted is skipped.
    ''' </summary>
    Public Sub BemassungsLinienInDBSpeichern(penuAdressArt As EnumAdressArt)
        Try
            Dim rpsty As New Classes.Repositories.BemassungsLinieRepository(Me.DA, penuAdressArt)
            For Each nxtModel As BemassungsLinieViewModel In Me.Lines
                Dim strErrMsg As String = ""
                Dim strAction As String = ""
                If nxtModel.RecordNr > 0 Then
                    If nxtModel.IsDeleted Then
                        strAction = "Löschen"
                        rpsty.Delete(nxtModel.RecordNr, strErrMsg)
                    Else
                        strAction = "Aktualisieren"
                        rpsty.Update(nxtModel.Model, strErrMsg)
                    End If
                Else
                    If Not nxtModel.IsDeleted Then
                        strAction = "Einfügen"
                        rpsty.Insert(nxtModel.Model, strErrMsg)
                    End If
                End If
                ' Stops at the first failing line; lines processed before it stay written.
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim strMsg As String = "Fehler beim " & strAction & " der Bemaßungs-Linien in der Datenbank"
                    Classes.DialogService.Instance.ShowMsg(strMsg,
                                         "Fehlermeldung",
                                         strMsg & vbCrLf & vbCrLf & strErrMsg, "Details",
                                         MsgButton.OK,
                                         MsgImage.Error,
                                         MsgResult.None)
                    Exit Sub
                End If
            Next nxtModel
        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the picture row for the Kundennr, BaustellenNr and file path, then updates it or
    ''' inserts a new one. On success the resulting record is stored in KundenBild.
    ''' </summary>
    Public Sub BildInDBSpeichern(penuAdressArt As EnumAdressArt,
                                 pstrKundenNr As String,
                                 pintBaustellenNr As Integer,
                                 pstrImgFilePath As String)
        Try
            Dim rcbld As New Classes.Repositories.KundenBildRepository(Me.DA, penuAdressArt)
            Dim strErrMsg As String = ""
            Dim model As Classes.Entities.KundenBild = rcbld.GetByKundennrBaustellennrDateiname(pstrKundenNr, pintBaustellenNr, pstrImgFilePath, strErrMsg)
            ' GetByKundennrBaustellennrDateiname also fills strErrMsg when no row matches, so this
            ' branch is taken both for a failed query and for a missing row.
            If Not String.IsNullOrEmpty(strErrMsg) Then
                Dim strMsg As String = "Fehler beim Laden der Bilder aus der Datenbank"
                Classes.DialogService.Instance.ShowMsg(strMsg,
                                     "Fehlermeldung",
                                     strMsg & vbCrLf & vbCrLf & strErrMsg, "Details",
                                     MsgButton.OK,
                                     MsgImage.Error,
                                     MsgResult.None)
                Exit Sub
            End If
            If IsNothing(model) Then model = New Classes.Entities.KundenBild
            model.Kundennr = pstrKundenNr
            model.Baustellennr = pintBaustellenNr
            model.Dateiname = pstrImgFilePath
            ' Datum is today's date as text: two-digit day and month and a four-digit year,
            ' separated by dots.
            model.Datum = Now.ToString("dd.MM.yyyy")
            ' A positive RecordNr means the row came from the database, so it is updated;
            ' otherwise Insert adds a new row.
            If model.RecordNr > 0 Then
                rcbld.Update(model, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim strMsg As String = "Fehler beim Aktualisieren des Bildes in der Datenbank"
                    Classes.DialogService.Instance.ShowMsg(strMsg,
                                         "Fehlermeldung",
                                         strMsg & vbCrLf & vbCrLf & strErrMsg, "Details",
                                         MsgButton.OK,
                                         MsgImage.Error,
                                         MsgResult.None)
                    Exit Sub
                End If
            Else
                rcbld.Insert(model, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim strMsg As String = "Fehler beim Einfügen des Bildes in die Datenbank"
                    Classes.DialogService.Instance.ShowMsg(strMsg,
                                         "Fehlermeldung",
                                         strMsg & vbCrLf & vbCrLf & strErrMsg, "Details",
                                         MsgButton.OK,
                                         MsgImage.Error,
                                         MsgResult.None)
                    Exit Sub
                End If
                ' Insert does not write a new RecordNr back to the model, so the row is read again
                ' by its key to get the database copy with its RecordNr.
                model = rcbld.GetByKundennrBaustellennrDateiname(model.Kundennr, model.Baustellennr, model.Dateiname, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim strMsg As String = "Fehler beim Laden der Bilder aus der Datenbank"
                    Classes.DialogService.Instance.ShowMsg(strMsg,
                                         "Fehlermeldung",
                                         strMsg & vbCrLf & vbCrLf & strErrMsg, "Details",
                                         MsgButton.OK,
                                         MsgImage.Error,
                                         MsgResult.None)
                    Exit Sub
                End If
            End If
            ' Application reads KundenBild.RecordNr as its exit code after the window closes, so
            ' this assignment decides that code.
            Me.KundenBild = model
        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    Public Sub ClearSelection()
        Try
            ' SelectedLines returns a separate list, so clearing Auswahl does not change the list
            ' being walked. Each change goes through Evt_Line_PropertyChanged, which raises
            ' LineSelectionChanged for that line.
            Me.SelectedLines.ForEach(Sub(vm)
                                         vm.Auswahl = False
                                     End Sub)
            OnPropertyChanged(SelectedLinesPropertyName)
        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            PropertyChangedEnabled = True
        End Try
    End Sub

End Class

End Namespace
