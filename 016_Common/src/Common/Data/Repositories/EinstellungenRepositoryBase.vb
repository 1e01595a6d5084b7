' Abstract base for repositories that load and save an EinstellungenBase-derived entity for a user
' number. Subclasses supply DA and DBName and implement Get and Update. They reach the settings
' table through EinstRepo, which is built on first use from those two overrides.
Imports Common.Classes

Namespace Common.Data.Repositories
  Public MustInherit Class EinstellungenRepositoryBase(Of TEntity As Common.Data.Entities.EinstellungenBase)
    Private Shared _ComputerUser As String = ""
    Private _EinstRepo As Repositories.EinstellungRepository
    ''' <summary>
    ''' This filter is separate from the PropertiesFilter of the EinstellungRepository returned by
    ''' EinstRepo.
    ''' </summary>
    Private _PropertiesFilter As New ObjectModel.ObservableCollection(Of String)


    Protected MustOverride ReadOnly Property DA() As DataAccess

    Public MustOverride ReadOnly Property DBName() As String

    Protected Shared ReadOnly Property ComputerUser() As String
      Get
        If String.IsNullOrEmpty(_ComputerUser) Then _ComputerUser = String.Concat(Environment.MachineName, "\", Environment.UserName)
        Return _ComputerUser
      End Get
    End Property

    Protected ReadOnly Property EinstRepo() As Repositories.EinstellungRepository
      Get
        If IsNothing(_EinstRepo) Then
          ' DA and DBName are read only here. Values they return later do not reach the cached
          ' repository.
          _EinstRepo = New Repositories.EinstellungRepository(DA, DBName)
        End If
        Return _EinstRepo
      End Get
    End Property

    Public ReadOnly Property PropertiesFilter() As ObjectModel.ObservableCollection(Of String)
      Get
        Return _PropertiesFilter
      End Get
    End Property

    Public MustOverride Sub Update(ByVal pEntity As TEntity, ByVal pintBenuzterNr As Integer, ByRef prefstrErrMsg As String)
    Public MustOverride Function [Get](ByVal pintBenuzterNr As Integer, ByRef prefstrErrMsg As String) As TEntity
  End Class
End Namespace
