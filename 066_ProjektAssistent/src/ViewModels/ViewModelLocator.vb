' Exposes one view model per property for XAML binding and fills it with sample data only while a
' designer renders the view. Each getter builds a fresh instance on every read, so repeated reads
' never share state. Outside design mode each getter returns Nothing, and at run time these
' properties therefore supply no data context. The sample records come either from design-time
' repository classes or from Titel and WLGruppe objects built inline. Any exception during
' construction is shown through DialogService and the getter then returns Nothing.
Imports GalaSoft.MvvmLight.Ioc
Imports MeldaRo.Entities
Imports MeldaRo.Repositories
Imports ProjektAssistent.Classes
Imports GalaSoft.MvvmLight.Views
Imports Common.Interfaces

Namespace ViewModels
	''' <summary>
	''' Dokumentation:
	''' http://www.galasoft.ch/mvvm/getstarted/#id7
	''' Collections im MVVM: http://blog.rangle.io/mvvm-using-observablecollection-correctly/
	''' </summary>
	Public Class ViewModelLocator

#Region "Properties"

		''' <summary>
		''' ViewModel für Artikel
		''' </summary>
		Public ReadOnly Property ArtikelViewModel As ArtikelViewModel
			Get
				Dim em As ArtikelViewModel = Nothing
				Try
					' A static check, so it works without a view model instance. At run time the
					' whole block is skipped.
					If GalaSoft.MvvmLight.ViewModelBase.IsInDesignModeStatic Then
						Dim repo As IArtikelRepository = New ArtikelRepositoryMock
						' msg is handed to the repository call and its content is not inspected
						' afterwards.
						Dim msg As String = ""
						Dim a As Artikel = repo.GetByArtikelNr("3000068753", False, 0, msg)
						em = New ArtikelViewModel(a)
					End If
				Catch ex As Exception
					' The error is shown, em stays Nothing, and the designer simply gets no data
					' context.
					DialogService.Instance.ShowErr(ex)
				End Try
				Return em
			End Get
		End Property

		''' <summary>
		''' ViewModel für ArtikelCollection
		''' </summary>
		Public ReadOnly Property ArtikelCollectionViewModel As ArtikelCollectionViewModel
			Get
				Dim ac As ArtikelCollectionViewModel = Nothing
				Try
					If GalaSoft.MvvmLight.ViewModelBase.IsInDesignModeStatic Then
						Dim repo As IArtikelRepository = New ArtikelRepositoryMock
						Dim msg As String = ""
						Dim alis As List(Of Artikel) = repo.GetListByWarengruppe("FlachIco", False, 0, msg)
						ac = New ArtikelCollectionViewModel(alis, True)
					End If
				Catch ex As Exception
					DialogService.Instance.ShowErr(ex)
				End Try
				Return ac
			End Get
		End Property

		''' <summary>
		''' ViewModel für LeistungCollection
		''' </summary>
		Public ReadOnly Property LeistungCollectionViewModel As LeistungCollectionViewModel
			Get
				Dim lc As LeistungCollectionViewModel = Nothing
				Try
					If GalaSoft.MvvmLight.ViewModelBase.IsInDesignModeStatic Then
						Dim repo As ILeistungRepository = New LeistungRepositoryMock
						Dim msg As String = ""
						Dim llis As List(Of Leistung) = repo.GetListByWarengruppe("FlachIco", False, 104, msg)
						lc = New LeistungCollectionViewModel(llis, True, Nothing)
					End If
				Catch ex As Exception
					DialogService.Instance.ShowErr(ex)
				End Try
				Return lc
			End Get
		End Property

		''' <summary>
		''' ViewModel für Leistung
		''' </summary>
		Public ReadOnly Property LeistungViewModel As LeistungViewModel
			Get
				Dim lm As LeistungViewModel = Nothing
				Try
					If GalaSoft.MvvmLight.ViewModelBase.IsInDesignModeStatic Then
						Dim repo As ILeistungRepository = New LeistungRepositoryMock
						Dim msg As String = ""
						Dim l As Leistung = repo.GetByLeistNr("CFlIco00S101", msg)
						lm = New LeistungViewModel(l)
					End If
				Catch ex As Exception
					DialogService.Instance.ShowErr(ex)
				End Try
				Return lm
			End Get
		End Property

		''' <summary>
		''' ViewModel für PositionCollection
		''' </summary>
		Public ReadOnly Property ProjektPositionCollectionViewModel As ProjektPositionCollectionViewModel
			Get
				Dim pc As ProjektPositionCollectionViewModel = Nothing
				Try
					If GalaSoft.MvvmLight.ViewModelBase.IsInDesignModeStatic Then
						Dim repoPos As IProjektPositionRepository = New ProjektPositionRepositoryMock
						Dim msgPos As String = ""
						Dim plis As List(Of ProjektPosition) = repoPos.GetListByPrjNr("1501006b", 0, msgPos)
						' A default PositionsFarben instance is enough to construct the collection
						' view model in the designer.
						Dim posFarb As New PositionsFarben
						pc = New ProjektPositionCollectionViewModel(plis, True, posFarb, False)
					End If
				Catch ex As Exception
					DialogService.Instance.ShowErr(ex)
				End Try
				Return pc
			End Get
		End Property

		''' <summary>
		''' ViewModel für Titel
		''' </summary>
		Public ReadOnly Property TitelCollectionViewModel As TitelCollectionViewModel
			Get
				Dim tc As TitelCollectionViewModel = Nothing
				Try
					If GalaSoft.MvvmLight.ViewModelBase.IsInDesignModeStatic Then
						Dim tlis As New List(Of Titel)
						With tlis
							' The first entry has an empty Bezeichnung because it becomes the
							' insert row below.
							.Add(New Titel() With {.Bezeichnung = ""})
							.Add(New Titel() With {.Bezeichnung = "Gerüst aufbauen"})
							.Add(New Titel() With {.Bezeichnung = "Dach decken"})
							.Add(New Titel() With {.Bezeichnung = "Gerüst abbauen"})
						End With
						Dim tcl As New TitelCollectionViewModel(tlis)
						' Only index 0 is flagged, so the designer shows one prompt row followed
						' by the three named titles.
						tcl.Titel(0).IsInsertTemplate = True
						tc = tcl
					End If
				Catch ex As Exception
					DialogService.Instance.ShowErr(ex)
				End Try
				Return tc
			End Get
		End Property

		Public ReadOnly Property TitelEditViewModel As TitelEditViewModel
			Get
				Dim te As TitelEditViewModel = Nothing
				Try
					If GalaSoft.MvvmLight.ViewModelBase.IsInDesignModeStatic Then
						Dim t As New Titel
						With t
							.Nr = "Titel 1"
							' A two-line Bezeichnung lets the designer show how the edit view lays
							' out multi-line text.
							.Bezeichnung = "Zeile 1" & vbCrLf & "Zeile2"
						End With
						te = New TitelEditViewModel(t)
					End If
				Catch ex As Exception
					DialogService.Instance.ShowErr(ex)
				End Try
				Return te
			End Get
		End Property

		''' <summary>
		''' ViewModel für WLGruppen
		''' </summary>
		Public ReadOnly Property WLGruppeViewModel As WLGruppeViewModel
			Get
				Dim wl As WLGruppeViewModel = Nothing
				Try
					If GalaSoft.MvvmLight.ViewModelBase.IsInDesignModeStatic Then
						Dim repo As IWLGruppeRepository = New WLGruppeRepositoryMock
						Dim msg As String = ""
						' This local only shares its name with the backing fields in other classes
						' and holds just the sample group.
						Dim _Model As WLGruppe = repo.GetByGruppe("FlachIco", msg)
						' A default Konfig instance is passed, because the WLGruppeViewModel
						' constructor requires one.
						Dim con As New Konfig
						wl = New WLGruppeViewModel(_Model, con)
					End If
				Catch ex As Exception
					DialogService.Instance.ShowErr(ex)
				End Try
				Return wl
			End Get
		End Property

		''' <summary>
		''' ViewModel für WLGruppenEdit
		''' </summary>
		Public ReadOnly Property WLGruppeEditViewModel As WLGruppeEditViewModel
			Get
				Dim we As WLGruppeEditViewModel = Nothing
				Try
					If GalaSoft.MvvmLight.ViewModelBase.IsInDesignModeStatic Then
						Dim repo As IWLGruppeRepository = New WLGruppeRepositoryMock
						Dim msg As String = ""
						Dim _Model As WLGruppe = repo.GetByGruppe("FlachIco", msg)
						we = New WLGruppeEditViewModel(_Model)
					End If
				Catch ex As Exception
					DialogService.Instance.ShowErr(ex)
				End Try
				Return we
			End Get
		End Property
#End Region ' Properties

		''' <summary>
		''' c'tor
		''' </summary>
		Public Sub New()
		End Sub

#Region "Methods"

		Public Shared Sub Cleanup()
		End Sub

#End Region ' Methods

	End Class

End Namespace
