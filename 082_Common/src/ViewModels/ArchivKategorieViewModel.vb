' Wraps one ArchivKategorie entity for binding, reading and writing its fields directly so the
' view model keeps no copies and edits land in the entity at once. Each setter compares with the
' current entity value, writes only on a difference and notifies through the inherited
' OnPropertyChanged.
Imports System.ComponentModel
Imports Common.VB.Classes
Imports Classes.Entities

Namespace ViewModels
Public Class ArchivKategorieViewModel
	Inherits PropertyChangedBase

#Region "Constants"

	Public Const BezeichnungPropertyName As String = "Bezeichnung"
	''' <summary>
	''' The value is "IconPath", matching the IconPath property rather than this constant's own
	''' name.
	''' </summary>
	Public Const IconPropertyName As String = "IconPath"
	Public Const ReihenfolgePropertyName As String = "Reihenfolge"
	Public Const TypPropertyName As String = "Typ"

#End Region

#Region "Member variables"

	Private _Model As ArchivKategorie

#End Region

#Region "Properties"

	Public ReadOnly Property Model As ArchivKategorie
		Get
			Return _Model
		End Get
	End Property

	Public Property Bezeichnung As String
		Get
			Return Model.Bezeichnung
		End Get
		Set(value As String)
			' No Nothing-to-"" coercion here: String.Equals(Nothing, Nothing) is True so nothing
			' is written, but Nothing versus "" counts as a change.
			If Not String.Equals(value, Bezeichnung) Then
				Model.Bezeichnung = value
				OnPropertyChanged(BezeichnungPropertyName)
			End If
		End Set
	End Property

	Public Property IconPath As String
		Get
			Return Model.IconPath
		End Get
		Set(value As String)
			If Not String.Equals(value, IconPath) Then
				Model.IconPath = value
				OnPropertyChanged(IconPropertyName)
			End If
		End Set
	End Property

	Public Property Reihenfolge As Integer
		Get
			Return Model.Reihenfolge
		End Get
		Set(value As Integer)
			If value <> Reihenfolge Then
				Model.Reihenfolge = value
				OnPropertyChanged(ReihenfolgePropertyName)
			End If
		End Set
	End Property

	Public Property Typ As String
		Get
			Return Model.Typ
		End Get
		Set(value As String)
			If Not String.Equals(value, Typ) Then
				Model.Typ = value
				OnPropertyChanged(TypPropertyName)
			End If
		End Set
	End Property

#End Region

#Region "Constructor"

	''' <summary>
	''' The reference is stored without a null check, so passing Nothing fails on the first property
	''' access, not here.
	''' </summary>
	Public Sub New(pModel As ArchivKategorie)
		_Model = pModel
	End Sub

#End Region

End Class
End Namespace
