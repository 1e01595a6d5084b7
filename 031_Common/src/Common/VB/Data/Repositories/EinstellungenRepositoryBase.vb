' Base for settings repositories of one entity type: subclasses supply the data access object and
' database name, from which the base lazily builds one EinstellungRepository, and they implement
' reading and updating the entity per user number, reporting errors through a by-reference message
' string.
Imports System.Collections.ObjectModel
Imports Common.VB.Data.Entities
Namespace Common.VB.Data.Repositories
Public MustInherit Class EinstellungenRepositoryBase(Of TEntity As EinstellungenBase)
    Private _EinstRepo As EinstellungRepository = Nothing
    ''' <summary>
    ''' ohne vorangestellten Punkt
    ''' </summary>
    Private Shared _ComputerUser As String = ""
    Protected Shared ReadOnly Property ComputerUser As String
        Get
            If String.IsNullOrEmpty(_ComputerUser) Then
                _ComputerUser = Environment.MachineName & "\" & Environment.UserName
            End If
            Return _ComputerUser
        End Get
    End Property
    Protected MustOverride ReadOnly Property DA() As Classes.DataAccess
    Public MustOverride ReadOnly Property DBName() As String
    Protected ReadOnly Property EinstRepo As EinstellungRepository
        Get
            If IsNothing(_EinstRepo) Then
                ' Built on first access, so DA and DBName must be valid by then; later changes to
                ' them are not picked up.
                _EinstRepo = New EinstellungRepository(DA, DBName)
            End If
            Return _EinstRepo
        End Get
    End Property
    Private ReadOnly _PropertiesFilter As New ObservableCollection(Of String)

    Public ReadOnly Property PropertiesFilter() As ObservableCollection(Of String)
        Get
            Return Me._PropertiesFilter
        End Get
    End Property
    Public MustOverride Sub Update(pEntity As TEntity, pintBenuzterNr As Integer, ByRef prefstrErrMsg As String)

    Public MustOverride Function [Get](pintBenuzterNr As Integer, ByRef prefstrErrMsg As String) As TEntity


End Class
End Namespace
