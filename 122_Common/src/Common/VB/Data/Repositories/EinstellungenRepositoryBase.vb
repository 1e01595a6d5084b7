' Abstract base for settings repositories, typed by an entity derived from EinstellungenBase.
' Subclasses supply the data access object and database name, and the base lazily builds one
' EinstellungRepository from them. Reading and writing the entity are left to the subclass through
' Get and Update.
Imports Common.VB.Data.Entities
Imports Common.VB.Classes

Namespace Common.VB.Data.Repositories
	Public MustInherit Class EinstellungenRepositoryBase(Of TEntity As EinstellungenBase)
		Protected Sub New()

		End Sub

		Protected MustOverride ReadOnly Property DA() As DataAccess

		Protected Shared ReadOnly Property ComputerUser As String
			Get
				If String.IsNullOrEmpty(_ComputerUser) Then
					' Built once and cached as machine and user name, for example "PC01\anna",
					' shared by every instance of the same closed generic type.
					_ComputerUser = $"{Environment.MachineName}\{Environment.UserName}"
				End If

				Return _ComputerUser
			End Get
		End Property
		''' <summary>
		''' Empty means not yet computed.
		''' </summary>
		Private Shared _ComputerUser As String = ""

		Public MustOverride ReadOnly Property DBName As String

		''' <summary>
		''' Stays Nothing until EinstRepo is first read, then is reused for the life of this
		''' instance.
		''' </summary>
		Private _EinstRepo As EinstellungRepository = Nothing
		Protected ReadOnly Property EinstRepo As EinstellungRepository
			Get
				If IsNothing(_EinstRepo) Then
					' Created on first read with DA and DBName, so both overrides must already
					' return usable values by then.
					_EinstRepo = New EinstellungRepository(DA, DBName)
				End If

				Return _EinstRepo
			End Get
		End Property

		''' <summary>
		''' Starts empty, and this base class never fills or reads it.
		''' </summary>
		Public ReadOnly Property PropertiesFilter() As ObjectModel.ObservableCollection(Of String) = New ObjectModel.ObservableCollection(Of String)

		Public MustOverride Sub Update(pEntity As TEntity, pintBenuzterNr As Integer, ByRef prefstrErrMsg As String)

		Public MustOverride Function [Get](pintBenuzterNr As Integer, ByRef prefstrErrMsg As String) As TEntity
	End Class

End Namespace
