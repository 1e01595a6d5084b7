' Holds shared, lazily created view models for places that cannot build them themselves. Each
' property creates its instance on first read and then returns that same object every time.
Imports CommonWinArchiv.ViewModels
Imports CommonWinArchiv.Classes
Imports Microsoft.VisualBasic
Imports WinArchivData

Namespace ViewModels
''' <summary>
''' Lädt Viewmodels an Orte, die via xaml nicht bedienbar sind
''' </summary>
Public Class ViewModelLocator
    Private Shared _DruckParamBildDokuViewModel As DruckParamBildDokuViewModel
    Private Shared _PhotoViewerViewModel As PhotoViewerViewModel
    ''' <summary>
    ''' Zentral verfügbares ViewModel für den Ausdruck von Bilddokus
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property DruckParamBildDokuViewModel As DruckParamBildDokuViewModel
        Get
            ' The print-parameter view model is built from a fresh DruckParamBildDoku and two
            ' empty strings.
            If IsNothing(_DruckParamBildDokuViewModel) Then _DruckParamBildDokuViewModel = New DruckParamBildDokuViewModel(New DruckParamBildDoku, String.Empty, String.Empty)
            Return _DruckParamBildDokuViewModel
        End Get
    End Property

    Public Shared ReadOnly Property PhotoViewerViewModel As PhotoViewerViewModel
        Get
            If IsNothing(_PhotoViewerViewModel) Then
                ' Setting ViewMode raises its notifications before any photo is added. Each
                ' Photos.Add then runs the view model's CollectionChanged handler, which attaches
                ' to the photo and syncs its IsSelected from the shared selection list.
                _PhotoViewerViewModel = New PhotoViewerViewModel
                _PhotoViewerViewModel.ViewMode = EnumViewMode.GridView
                _PhotoViewerViewModel.Photos.Add(DocuInfo.CreateDocuInfo(GlobalSettings.BereichDetail.Bilder, "C:\Daten\Programme\Musterort\Bilder\00000002.JPG"))
                _PhotoViewerViewModel.Photos.Add(DocuInfo.CreateDocuInfo(GlobalSettings.BereichDetail.Bilder, "C:\Daten\Programme\Musterort\Bilder\00000018.JPG"))
            End If
            Return _PhotoViewerViewModel
        End Get

    End Property


End Class
End Namespace
