' Serves as the abstract base for settings repositories bound to an EinstellungenBase entity type.
' Subclasses supply DataAccess and the database name and implement Get and Update for a user
' number. The base gives them an EinstellungRepository created on demand from those two overrides,
' a machine-and-user identifier, and a property filter.
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports System.Collections.ObjectModel

Namespace Common.VB.Data.Repositories

    Public MustInherit Class EinstellungenRepositoryBase(Of TEntity As EinstellungenBase)

#Region "Properties"

        Private _EinstRepo As EinstellungRepository = Nothing
        Private _PropertiesFilter As New ObservableCollection(Of String)

        Protected MustOverride ReadOnly Property DA As DataAccess
        Public MustOverride ReadOnly Property DBName As String

        Private Shared _ComputerUser As String = ""

        Protected Shared ReadOnly Property ComputerUser As String
            Get
                If String.IsNullOrEmpty(_ComputerUser) Then
                    _ComputerUser = Environment.MachineName & "\" & Environment.UserName
                End If
                Return _ComputerUser
            End Get
        End Property

        Protected ReadOnly Property EinstRepo As EinstellungRepository
            Get
                ' Created on first access from the overridden DA and DBName, so a subclass must be
                ' able to return both by then; the same instance is reused afterwards.
                If IsNothing(_EinstRepo) Then _EinstRepo = New EinstellungRepository(DA, DBName)
                Return _EinstRepo
            End Get
        End Property

        Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String)
            Get
                Return _PropertiesFilter
            End Get
        End Property

#End Region ' Properties

#Region "Methods"

        Public MustOverride Sub Update(pEntity As TEntity, pintBenuzterNr As Integer, ByRef prefstrErrMsg As String)

        Public MustOverride Function [Get](pintBenuzterNr As Integer, ByRef prefstrErrMsg As String) As TEntity

#End Region ' Methods

    End Class

End Namespace
