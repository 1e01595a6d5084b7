' Wraps a single Firma entity for binding, passing each property through to the entity's field of
' the same name, so the view model stores nothing besides the entity reference. Every setter reads
' the current value through its own getter, writes to the entity only when the new value differs,
' and then raises PropertyChanged with the matching name constant via the inherited
' OnPropertyChanged. Edits therefore reach the entity immediately; there is no pending copy to
' cancel. Code that writes to Model directly bypasses these setters and raises no notification.
Imports System.ComponentModel
Imports Common.VB.Classes
Imports Classes.Entities

Namespace ViewModels
Public Class FirmaViewModel
	Inherits PropertyChangedBase

#Region "Constants"

	''' <summary>
	''' Each constant holds its property's exact name, umlauts included; renaming a property without
	''' updating its constant leaves bound controls unrefreshed.
	''' </summary>
	Public Const AngelegtWannPropertyName As String = "AngelegtWann"
	Public Const AngelegtWerPropertyName As String = "AngelegtWer"
	Public Const FirmenPropertyName As String = "Firmen"
	Public Const FirmennamePropertyName As String = "Firmenname"
	Public Const GeändertWannPropertyName As String = "GeändertWann"
	Public Const GeändertWerPropertyName As String = "GeändertWer"
	Public Const LagerdPropertyName As String = "Lagerd"
	Public Const MitarbPropertyName As String = "Mitarb"
	Public Const NachkaPropertyName As String = "Nachka"
	Public Const ProjekPropertyName As String = "Projek"
	Public Const RecordNrPropertyName As String = "RecordNr"
	Public Const ReparaPropertyName As String = "Repara"
	Public Const SAdresPropertyName As String = "SAdres"
	Public Const SArchiPropertyName As String = "SArchi"
	Public Const SArtikPropertyName As String = "SArtik"
	Public Const SInterPropertyName As String = "SInter"
	Public Const SKundePropertyName As String = "SKunde"
	Public Const SLeistPropertyName As String = "SLeist"
	Public Const SLiefePropertyName As String = "SLiefe"
	Public Const StatisPropertyName As String = "Statis"

#End Region

#Region "Member variables"

	''' <summary>
	''' Set only in the constructor, and Model has no setter, so one instance wraps the same entity
	''' for its whole life.
	''' </summary>
	Private _Model As Firma

#End Region

#Region "Properties"

	Public ReadOnly Property Model As Firma
		Get
			Return _Model
		End Get
	End Property

	Public Property AngelegtWann As String
		Get
			Return Model.AngelegtWann
		End Get
		Set(value As String)
			' String.Equals on two strings is ordinal and case-sensitive: "Abc" over "abc" counts
			' as a change, and so does "" over Nothing, since these setters do not coerce Nothing.
			If Not String.Equals(value, AngelegtWann) Then
				Model.AngelegtWann = value
				OnPropertyChanged(AngelegtWannPropertyName)
			End If
		End Set
	End Property

	Public Property AngelegtWer As String
		Get
			Return Model.AngelegtWer
		End Get
		Set(value As String)
			If Not String.Equals(value, AngelegtWer) Then
				Model.AngelegtWer = value
				OnPropertyChanged(AngelegtWerPropertyName)
			End If
		End Set
	End Property

	Public Property Firmen As String
		Get
			Return Model.Firmen
		End Get
		Set(value As String)
			If Not String.Equals(value, Firmen) Then
				Model.Firmen = value
				OnPropertyChanged(FirmenPropertyName)
			End If
		End Set
	End Property

	Public Property Firmenname As String
		Get
			Return Model.Firmenname
		End Get
		Set(value As String)
			If Not String.Equals(value, Firmenname) Then
				Model.Firmenname = value
				OnPropertyChanged(FirmennamePropertyName)
			End If
		End Set
	End Property

	''' <summary>
	''' Values such as this are plain strings, so two texts meaning the same thing but written
	''' differently still count as a change and are written through.
	''' </summary>
	Public Property GeändertWann As String
		Get
			Return Model.GeändertWann
		End Get
		Set(value As String)
			If Not String.Equals(value, GeändertWann) Then
				Model.GeändertWann = value
				OnPropertyChanged(GeändertWannPropertyName)
			End If
		End Set
	End Property

	Public Property GeändertWer As String
		Get
			Return Model.GeändertWer
		End Get
		Set(value As String)
			If Not String.Equals(value, GeändertWer) Then
				Model.GeändertWer = value
				OnPropertyChanged(GeändertWerPropertyName)
			End If
		End Set
	End Property

	Public Property Lagerd As String
		Get
			Return Model.Lagerd
		End Get
		Set(value As String)
			' No trimming or validation is applied; the text is stored in the entity exactly as
			' given.
			If Not String.Equals(value, Lagerd) Then
				Model.Lagerd = value
				OnPropertyChanged(LagerdPropertyName)
			End If
		End Set
	End Property

	Public Property Mitarb As String
		Get
			Return Model.Mitarb
		End Get
		Set(value As String)
			If Not String.Equals(value, Mitarb) Then
				Model.Mitarb = value
				OnPropertyChanged(MitarbPropertyName)
			End If
		End Set
	End Property

	Public Property Nachka As String
		Get
			Return Model.Nachka
		End Get
		Set(value As String)
			If Not String.Equals(value, Nachka) Then
				Model.Nachka = value
				OnPropertyChanged(NachkaPropertyName)
			End If
		End Set
	End Property

	Public Property Projek As String
		Get
			Return Model.Projek
		End Get
		Set(value As String)
			If Not String.Equals(value, Projek) Then
				Model.Projek = value
				OnPropertyChanged(ProjekPropertyName)
			End If
		End Set
	End Property

	Public Property RecordNr As Integer
		Get
			Return Model.RecordNr
		End Get
		Set(value As Integer)
			' Plain integer comparison with no range check, so zero or negative numbers are
			' written through like any other value.
			If value <> RecordNr Then
				Model.RecordNr = value
				OnPropertyChanged(RecordNrPropertyName)
			End If
		End Set
	End Property

	Public Property Repara As String
		Get
			Return Model.Repara
		End Get
		Set(value As String)
			If Not String.Equals(value, Repara) Then
				Model.Repara = value
				OnPropertyChanged(ReparaPropertyName)
			End If
		End Set
	End Property

	''' <summary>
	''' Like the other pass-through properties, this holds no value of its own; reading it after
	''' another component edits the entity returns the new value, but bound views are not told of
	''' that change.
	''' </summary>
	Public Property SAdres As String
		Get
			Return Model.SAdres
		End Get
		Set(value As String)
			If Not String.Equals(value, SAdres) Then
				Model.SAdres = value
				OnPropertyChanged(SAdresPropertyName)
			End If
		End Set
	End Property

	Public Property SArchi As String
		Get
			Return Model.SArchi
		End Get
		Set(value As String)
			If Not String.Equals(value, SArchi) Then
				Model.SArchi = value
				OnPropertyChanged(SArchiPropertyName)
			End If
		End Set
	End Property

	Public Property SArtik As String
		Get
			Return Model.SArtik
		End Get
		Set(value As String)
			If Not String.Equals(value, SArtik) Then
				Model.SArtik = value
				OnPropertyChanged(SArtikPropertyName)
			End If
		End Set
	End Property

	Public Property SInter As String
		Get
			Return Model.SInter
		End Get
		Set(value As String)
			If Not String.Equals(value, SInter) Then
				Model.SInter = value
				OnPropertyChanged(SInterPropertyName)
			End If
		End Set
	End Property

	Public Property SKunde As String
		Get
			Return Model.SKunde
		End Get
		Set(value As String)
			If Not String.Equals(value, SKunde) Then
				Model.SKunde = value
				OnPropertyChanged(SKundePropertyName)
			End If
		End Set
	End Property

	Public Property SLeist As String
		Get
			Return Model.SLeist
		End Get
		Set(value As String)
			If Not String.Equals(value, SLeist) Then
				Model.SLeist = value
				OnPropertyChanged(SLeistPropertyName)
			End If
		End Set
	End Property

	Public Property SLiefe As String
		Get
			Return Model.SLiefe
		End Get
		Set(value As String)
			If Not String.Equals(value, SLiefe) Then
				Model.SLiefe = value
				OnPropertyChanged(SLiefePropertyName)
			End If
		End Set
	End Property

	Public Property Statis As String
		Get
			Return Model.Statis
		End Get
		Set(value As String)
			If Not String.Equals(value, Statis) Then
				Model.Statis = value
				OnPropertyChanged(StatisPropertyName)
			End If
		End Set
	End Property

#End Region

#Region "Constructor"

	''' <summary>
	''' The entity reference is kept without a null check, so a Nothing model fails only when a
	''' property is first read or written.
	''' </summary>
	Public Sub New(pModel As Firma)
		_Model = pModel
	End Sub

#End Region

End Class
End Namespace
