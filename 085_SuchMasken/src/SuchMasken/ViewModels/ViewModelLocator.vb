' Supplies one shared instance of each search view model through static read-only properties,
' creating each on first access and returning the same object afterwards. Every instance is built
' with only Nothing arguments, so any dependency a constructor stores from its arguments is
' Nothing. Because the fields are Shared, every caller in the process, for example several views
' bound to the same property, works on the same view model and sees its state.
Namespace SuchMasken.ViewModels


	''' <summary>
	''' Gibt eine Instanz der ViewModels bereit.
	''' </summary>
	Public Class ViewModelLocator


#Region " Fields "

		''' <summary>
		''' Backing fields for the properties below; each stays Nothing until its property is first
		''' read, and nothing in this class sets one back to Nothing.
		''' </summary>
		Private Shared _AdressSucheErweitertViewModel As AdressSucheErweitertViewModel
		Private Shared _AdressSucheViewModel As AdressSucheViewModel
		Private Shared _AnsprechpartnerSucheViewModel As AnsprechpartnerSucheViewModel
		Private Shared _ArtikelLeistungsSucheErweitertViewModel As ArtikelLeistungsSucheErweitertViewModel
		Private Shared _ArtikelLeistungsSucheViewModel As ArtikelLeistungsSucheViewModel
		Private Shared _DokumentSucheErweitertViewModel As DokumentSucheErweitertViewModel
		Private Shared _DokumentSucheViewModel As DokumentSucheViewModel
		Private Shared _MitarbeiterSucheViewModel As MitarbeiterSucheViewModel
		Private Shared _ProjektReparaturSucheErweitertViewModel As ProjektReparaturSucheErweitertViewModel
		Private Shared _ProjektReparaturSucheViewModel As ProjektReparaturSucheViewModel
		Private Shared _PositionsSucheViewModel As PositionsSucheViewModel

#End Region

#Region " Properties "

		''' <summary>
		''' Gibt eine Instanz des Models zurück
		''' </summary>
		Public Shared ReadOnly Property AdressSucheErweitertViewModel As AdressSucheErweitertViewModel
			Get
				' Lazy creation: an instance is only built when its property is read, so view
				' models that nothing asks for are never constructed.
				If IsNothing(_AdressSucheErweitertViewModel) Then
					_AdressSucheErweitertViewModel = New AdressSucheErweitertViewModel(Nothing, Nothing, Nothing, Nothing)
				End If

				Return _AdressSucheErweitertViewModel
			End Get
		End Property

		''' <summary>
		''' Gibt eine Instanz des Models zurück
		''' </summary>
		Public Shared ReadOnly Property AdressSucheViewModel As AdressSucheViewModel
			Get
				If IsNothing(_AdressSucheViewModel) Then
					_AdressSucheViewModel = New AdressSucheViewModel(Nothing, Nothing, Nothing, Nothing)
				End If

				Return _AdressSucheViewModel
			End Get
		End Property

		''' <summary>
		''' Gibt eine Instanz des Models zurück
		''' </summary>
		Public Shared ReadOnly Property AnsprechpartnerSucheViewModel As AnsprechpartnerSucheViewModel
			Get
				If IsNothing(_AnsprechpartnerSucheViewModel) Then
					_AnsprechpartnerSucheViewModel = New AnsprechpartnerSucheViewModel(Nothing, Nothing, Nothing, Nothing)
				End If

				Return _AnsprechpartnerSucheViewModel
			End Get
		End Property

		''' <summary>
		''' Gibt eine Instanz des Models zurück
		''' </summary>
		Public Shared ReadOnly Property ArtikelLeistungsSucheErweitertViewModel As ArtikelLeistungsSucheErweitertViewModel
			Get
				' This constructor takes three arguments, unlike the four of the address and
				' contact search view models above; all of them are still Nothing.
				If IsNothing(_ArtikelLeistungsSucheErweitertViewModel) Then
					_ArtikelLeistungsSucheErweitertViewModel = New ArtikelLeistungsSucheErweitertViewModel(Nothing, Nothing, Nothing)
				End If

				Return _ArtikelLeistungsSucheErweitertViewModel
			End Get
		End Property

		''' <summary>
		''' Gibt eine Instanz des Models zurück
		''' </summary>
		Public Shared ReadOnly Property ArtikelLeistungsSucheViewModel As ArtikelLeistungsSucheViewModel
			Get
				If IsNothing(_ArtikelLeistungsSucheViewModel) Then
					_ArtikelLeistungsSucheViewModel = New ArtikelLeistungsSucheViewModel(Nothing, Nothing, Nothing)
				End If

				Return _ArtikelLeistungsSucheViewModel
			End Get
		End Property

		''' <summary>
		''' Gibt eine Instanz des Models zurück
		''' </summary>
		Public Shared ReadOnly Property DokumentSucheErweitertViewModel As DokumentSucheErweitertViewModel
			Get
				If IsNothing(_DokumentSucheErweitertViewModel) Then
					_DokumentSucheErweitertViewModel = New DokumentSucheErweitertViewModel(Nothing, Nothing, Nothing)
				End If

				Return _DokumentSucheErweitertViewModel
			End Get
		End Property

		''' <summary>
		''' Gibt eine Instanz des Models zurück
		''' </summary>
		Public Shared ReadOnly Property DokumentSucheViewModel As DokumentSucheViewModel
			Get
				If IsNothing(_DokumentSucheViewModel) Then
					_DokumentSucheViewModel = New DokumentSucheViewModel(Nothing, Nothing, Nothing)
				End If

				Return _DokumentSucheViewModel
			End Get
		End Property

		''' <summary>
		''' Gibt eine Instanz des Models zurück
		''' </summary>
		Public Shared ReadOnly Property MitarbeiterSucheViewModel As MitarbeiterSucheViewModel
			Get
				If IsNothing(_MitarbeiterSucheViewModel) Then
					_MitarbeiterSucheViewModel = New MitarbeiterSucheViewModel(Nothing, Nothing, Nothing)
				End If

				Return _MitarbeiterSucheViewModel
			End Get
		End Property

		''' <summary>
		''' Gibt eine Instanz des Models zurück
		''' </summary>
		Public Shared ReadOnly Property PositionsSucheViewModel As PositionsSucheViewModel
			Get
				If IsNothing(_PositionsSucheViewModel) Then
					' With Nothing for all three arguments the constructor leaves DA and Settings
					' as Nothing and sets StorageKey to String.Empty, because
					' String.IsNullOrEmpty(Nothing) is True and the "_PositionsSuche" suffix is
					' only appended to a non-empty key.
					_PositionsSucheViewModel = New PositionsSucheViewModel(Nothing, Nothing, Nothing)
				End If

				' On this instance FindListVM is therefore created with a Nothing settings object
				' and an empty storage key, and LoadSettings and SaveSettings are passed on to
				' that find list view model.
				Return _PositionsSucheViewModel
			End Get
		End Property

		''' <summary>
		''' Gibt eine Instanz des Models zurück
		''' </summary>
		Public Shared ReadOnly Property ProjektReparaturSucheErweitertViewModel As ProjektReparaturSucheErweitertViewModel
			Get
				If IsNothing(_ProjektReparaturSucheErweitertViewModel) Then
					_ProjektReparaturSucheErweitertViewModel = New ProjektReparaturSucheErweitertViewModel(Nothing, Nothing, Nothing)
				End If

				Return _ProjektReparaturSucheErweitertViewModel
			End Get
		End Property

		''' <summary>
		''' Gibt eine Instanz des Models zurück
		''' </summary>
		Public Shared ReadOnly Property ProjektReparaturSucheViewModel As ProjektReparaturSucheViewModel
			Get
				' Same pattern as the other properties: a second read returns the object created
				' by the first, so state set on it, such as loaded items, persists between reads.
				If IsNothing(_ProjektReparaturSucheViewModel) Then
					_ProjektReparaturSucheViewModel = New ProjektReparaturSucheViewModel(Nothing, Nothing, Nothing)
				End If

				Return _ProjektReparaturSucheViewModel
			End Get
		End Property

		#End Region

	End Class

End Namespace
