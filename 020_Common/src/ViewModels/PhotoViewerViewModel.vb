Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Linq
Imports Telerik.Windows.Data
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports WinArchivData
Imports Microsoft.VisualBasic

Namespace ViewModels
''' <summary>
''' Pages the Photos collection through a QueryableCollectionView, so each page follows whatever
''' grouping and sorting is applied to that view rather than the raw insertion order.
''' </summary>
Public Class PhotoViewerViewModel
    Inherits PropertyChangedBase

#Region "Fields, Constants..."
    Public Const BildBereichPropertyName As String = "BildBereich"
    Public Const IsPagingActivePropertyName As String = "IsPagingActive"
    Private Const NumPhotosPerPage As Integer = 25
    Public Const PageIndexPropertyName As String = "PageIndex"
    Public Const PhotosOfPagePropertyName As String = "PhotosOfPage"
    Public Const PhotosPropertyName As String = "Photos"
    Public Const SelektiertePhotosPropertyName As String = "SelektiertePhotos"
    Public Const ShowGridViewPropertyName As String = "ShowGridView"
    Public Const ShowTileViewPropertyName As String = "ShowTileView"
    Public Const ViewModePropertyName As String = "ViewMode"
    Private _PageIndex As Integer
    Private _Photos As New ObservableCollection(Of DocuInfo)
    Private _PhotosQCV As QueryableCollectionView
    ''' <summary>
    ''' Shared, so all instances see one selection. A picture removed and added again with the same
    ''' FullName gets its IsSelected restored from this list.
    ''' </summary>
    Private Shared _SelektiertePhotos As New List(Of DocuInfo)
    ''' <summary> Photos this instance has attached its PropertyChanged handler to. </summary>
    Private _AttachedPhotos As New List(Of DocuInfo)
    Private _ViewMode As EnumViewMode = EnumViewMode.TileView

#Region "Bildbereich"
    Public ReadOnly Property BildBereich As String
        Get
            ' Page 2 with 60 photos gives 25 * 2 + 1 = 51, and 51 + 24 = 75 is capped to the
            ' total, so the result reads "51 bis 60 (insgesamt: 60)".
            Dim Von As Integer = NumPhotosPerPage * PageIndex + 1
            Dim Gesamt As Integer = PhotosSorted.Count
            Dim Bis As Integer = Von + NumPhotosPerPage - 1
            If Bis > Gesamt Then Bis = Gesamt
            Return " Bildbereich " & Von.ToString & " bis " & Bis.ToString & " (insgesamt: " & Gesamt.ToString & ")"
        End Get
    End Property

#End Region

#Region "IsPagingActive"
    ''' <summary> Gets a value indicating whether there are more photos than fit on one page </summary>
    Public ReadOnly Property IsPagingActive As Boolean
        Get
            Return PhotosSorted.Count > NumPhotosPerPage
        End Get
    End Property

#End Region

#Region "PageIndex"
    ''' <summary> Gets or sets the PageIndex </summary>
    Public Property PageIndex As Integer
        Get
            Return _PageIndex
        End Get
        Set(value As Integer)
            Dim numPhotos As Integer = PhotosSorted.Count()
            Dim actPageIndex As Integer = value
            If actPageIndex < 0 Then actPageIndex = 0
            ' The last valid index is (n - 1) \ 25, so 60 photos give 59 \ 25 = 2. With no photos,
            ' -1 \ 25 truncates to 0, so the index stays 0.
            If actPageIndex > (numPhotos - 1) \ NumPhotosPerPage Then
                actPageIndex = (numPhotos - 1) \ NumPhotosPerPage
            End If
            _PageIndex = actPageIndex

            ' These three are raised even when the value is unchanged. The collection handler
            ' relies on this to refresh the page after adds and removes.
            OnPropertyChanged(PageIndexPropertyName)
            OnPropertyChanged(BildBereichPropertyName)
            OnPropertyChanged(PhotosOfPagePropertyName)

        End Set
    End Property
#End Region

#Region "Photos"
    ''' <summary> Gets the Photos </summary>
    Public ReadOnly Property Photos As ObservableCollection(Of DocuInfo)
        Get
            Return _Photos
        End Get
    End Property
#End Region

#Region "PhotosOfPage"
    ''' <summary> Gets the photos of the current page </summary>
    Public ReadOnly Property PhotosOfPage As List(Of DocuInfo)
        Get
            ' Page 2 skips 50 items and takes the next 25, so it holds positions 51 to 75.
            Return (PhotosSorted.Skip(NumPhotosPerPage * PageIndex).Take(NumPhotosPerPage)).ToList
        End Get
    End Property

#End Region

    Public ReadOnly Property PhotosQCV As QueryableCollectionView
        Get
            ' Created once over _Photos. Group and sort descriptors set on it persist and are read
            ' back by PhotosSorted.
            If IsNothing(_PhotosQCV) Then
                _PhotosQCV = New QueryableCollectionView(_Photos)
            End If
            Return _PhotosQCV
        End Get
    End Property

    Private ReadOnly Property PhotosSorted As List(Of DocuInfo)
        Get
            ' Refresh applies any descriptor changes before reading. When grouped, items are taken
            ' group by group so paging matches the grouped display.
            Me.PhotosQCV.Refresh()
            If Not IsNothing(Me.PhotosQCV.Groups) AndAlso Me.PhotosQCV.Groups.Count > 0 Then
                Dim groups = Me.PhotosQCV.Groups.OfType(Of QueryableCollectionViewGroup)().ToList
                Return groups.SelectMany(Function(g) g.Items.OfType(Of DocuInfo)()).ToList
            Else
                Return PhotosQCV.OfType(Of DocuInfo)().ToList
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the shared list itself, so changes made through any instance affect every instance.
    ''' </summary>
    Public ReadOnly Property SelektiertePhotos As List(Of DocuInfo)
        Get
            Return _SelektiertePhotos
        End Get
    End Property
#Region "ShowGridView"
    ''' <summary>
    ''' Gets a value indicating whether ShowGridView is true (Photos will be displayed in a tabular grid).
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if [show grid view]; otherwise, <c>false</c>.
    ''' </value>
    Public ReadOnly Property ShowGridView As Boolean
        Get
            Return ViewMode = EnumViewMode.GridView
        End Get
    End Property
#End Region

#Region "ShowTileView"
    ''' <summary>
    ''' Gets a value indicating whether ShowTileView is true (Photos will be displayed in TileView).
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if [show tile view]; otherwise, <c>false</c>.
    ''' </value>
    Public ReadOnly Property ShowTileView As Boolean
        Get
            Return ViewMode = EnumViewMode.TileView
        End Get
    End Property
#End Region

    Public Property ViewMode As EnumViewMode
        Get
            Return _ViewMode
        End Get
        Set(value As EnumViewMode)
            _ViewMode = value

            OnPropertyChanged(ViewModePropertyName)
            OnPropertyChanged(ShowGridViewPropertyName)
            OnPropertyChanged(ShowTileViewPropertyName)

        End Set
    End Property

#End Region

#Region "Methoden"

    Private Sub Evt_Photos_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        Try
            If Not IsNothing(e.NewItems) Then
                For Each lPic In e.NewItems
                    Dim Photo = DirectCast(lPic, DocuInfo)
                    ' Removing first keeps a picture that is added twice from being subscribed
                    ' twice.
                    RemoveHandler Photo.PropertyChanged, AddressOf Evt_PhotoViewModel_PropertyChanged
                    'Fügt einen neuen Eventhandler hinzu. beim Informieren über eine Änderung durch ein Photo wird dieses Viewmodell benanchrichtigt und diese entscheidet wie gehandelt werden soll
                    AddHandler Photo.PropertyChanged, AddressOf Evt_PhotoViewModel_PropertyChanged
                    If Not _AttachedPhotos.Contains(Photo) Then _AttachedPhotos.Add(Photo)
                    ' Selection is matched by FullName, not by reference, so a new instance of an
                    ' already selected file shows up selected.
                    Photo.IsSelected = (Not IsNothing(SelektiertePhotos.FirstOrDefault(Function(di) di.FullName = Photo.FullName)))
                Next

            End If

            If Not IsNothing(e.OldItems) Then
                For Each lPic In e.OldItems
                    Dim Photo = DirectCast(lPic, DocuInfo)
                    ' Cleared while the handler is still attached, so the change notification
                    ' removes the picture from the shared selection. Moving this below
                    ' RemoveHandler would leave it selected.
                    Photo.IsSelected = False
                    'Entfernt den Eventhandler ( zu einem Photo )
                    RemoveHandler Photo.PropertyChanged, AddressOf Evt_PhotoViewModel_PropertyChanged
                    _AttachedPhotos.Remove(Photo)
                Next
            End If

            ' A reset (Clear) carries no old items, so detach every photo no longer in the collection.
            If e.Action = System.Collections.Specialized.NotifyCollectionChangedAction.Reset Then
                For Each Photo In _AttachedPhotos.ToList
                    If Not _Photos.Contains(Photo) Then
                        Photo.IsSelected = False
                        RemoveHandler Photo.PropertyChanged, AddressOf Evt_PhotoViewModel_PropertyChanged
                        _AttachedPhotos.Remove(Photo)
                    End If
                Next
            End If
            ' Reassigning clamps the index to the new count and raises the page notifications.
            Me.PageIndex = _PageIndex
        Catch ex As Exception
            ' Errors are shown to the user here and not passed back to whoever changed the
            ' collection.
            Call CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Event wird gemeldet, wenn sich ein Property in infoFoto geändert hat.
    ''' Dann wird ModelSelection angepasst.
    ''' </summary>
    ''' <param name="sender">Objekt, das Event gemeldet hat</param>
    ''' <param name="e">Standard- Eventargument</param>
    ''' <remarks></remarks>
    Private Sub Evt_PhotoViewModel_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Try
            Dim lPhoto = DirectCast(sender, DocuInfo)
            Select Case e.PropertyName
                Case "IsSelected"
                    UpdateSelection(lPhoto)
            End Select
        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    Public Sub New()
        MyBase.New()
        AddHandler _Photos.CollectionChanged, AddressOf Evt_Photos_CollectionChanged

    End Sub

    ''' <summary>
    ''' Aktualisiert das Selection Model.
    ''' </summary>
    ''' <param name="pPhoto">infoFoto, dessen Selection-Status aktualisiert werden soll</param>
    ''' <remarks></remarks>
    Private Sub UpdateSelection(pPhoto As DocuInfo)
        If pPhoto.IsSelected Then
            ' Only one entry per FullName is kept. A reselected file replaces the stored instance
            ' with the current one.
            Dim index As Integer = SelektiertePhotos.FindIndex(Function(di) di.FullName = pPhoto.FullName)
            If index < 0 Then
                SelektiertePhotos.Add(pPhoto)
            Else
                SelektiertePhotos(index) = pPhoto
            End If
        Else
            Dim DocuInfo = SelektiertePhotos.FirstOrDefault(Function(di) di.FullName = pPhoto.FullName)
            ' Removes only the first match, which is enough because UpdateSelection never stores
            ' duplicates.
            If Not IsNothing(DocuInfo) Then SelektiertePhotos.Remove(DocuInfo)
        End If
    End Sub


#End Region

End Class
End Namespace
