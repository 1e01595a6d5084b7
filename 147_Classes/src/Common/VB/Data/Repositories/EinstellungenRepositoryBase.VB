Imports System.Runtime.CompilerServices
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Repositories
Public MustInherit Class EinstellungenRepositoryBase(Of TEntity As EinstellungenBase)
    Protected MustOverride ReadOnly Property DA As Common.VB.Classes.DataAccess

    Private _EinstRepo As EinstellungRepository = Nothing
    Private _PropertiesFilter As New ObjectModel.ObservableCollection(Of String)

    Public MustOverride ReadOnly Property DBName As String

    Private Shared _ComputerUser As String = ""

    Protected Shared ReadOnly Property ComputerUser As String
        Get
            If [String].IsNullOrEmpty(_ComputerUser) Then
                _ComputerUser = System.Environment.MachineName & "\" & System.Environment.UserName
            End If
            Return _ComputerUser
        End Get
    End Property

    Protected ReadOnly Property EinstRepo As EinstellungRepository
        Get
            If (IsNothing(_EinstRepo)) Then
                _EinstRepo = New EinstellungRepository(DA, DBName)
            End If
            Return _EinstRepo
        End Get
    End Property

    Public MustOverride Sub Update(ByVal pEntity As TEntity, ByVal pintBenuzterNr As Integer, ByRef prefstrErrMsg As String)
    Public MustOverride Function [Get](ByVal pintBenuzterNr As Integer, ByRef prefstrErrMsg As String) As TEntity

    Public ReadOnly Property PropertiesFilter As Collections.ObjectModel.ObservableCollection(Of String)
        Get
            Return _PropertiesFilter
        End Get
    End Property
End Class
End Namespace
