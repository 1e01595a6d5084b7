' Synchronizes the positions of one project between the local database and the web service by
' filling the hooks of SynchronizerBase. Local positions are read by project number. Server
' positions are read by the server's project ID, found through a cached lookup of the web project
' by customer number, company number and project number. The client and server repositories are
' created on first request and reused. The mapping profile gets that same cached web project, so
' mapping and the server query rely on one lookup.
Imports EvdaVel.Shared
Imports EvdaVel.Synchro.Synchronization.Core
Imports EvdaVel.Synchro.Synchronization.Synchronizables

Namespace EvdaVel.Synchro.Synchronization.Synchronizers
Public Class PositionSynchronizer
    Inherits SynchronizerBase(Of SynchronizableProjektPosition, SynchronizableWebPosition)

#Region "Attributes"

    ''' <summary>
    ''' Cached after the first GetClientRepo call; _ServerRepo follows the same pattern in
    ''' GetServerRepo.
    ''' </summary>
    Private _ClientRepo As ISynchroRepo(Of SynchronizableProjektPosition)
    Private _CodexKundenNr As String
    Private _DA As Common.VB.Classes.DataAccess
    Private _PrjNr As String
    Private _ServerRepo As ISynchroRepo(Of SynchronizableWebPosition)
    ''' <summary>
    ''' Filled lazily by WebProjekt and shared by GetMappingProfile and GetServerEntities.
    ''' </summary>
    Private _WebProjekt As Models.WebProjekt
    Private _WebService As Interfaces.IEvdaVelServiceClient

#End Region

#Region "Properties"

    Private ReadOnly Property CodexKundenNr As String
        Get
            Return _CodexKundenNr
        End Get
    End Property


    Private ReadOnly Property DA As Common.VB.Classes.DataAccess
        Get
            Return _DA
        End Get
    End Property


    ''' <summary>
    ''' Not cached: each read queries the data access layer again, using the position repository's
    ''' database name.
    ''' </summary>
    Private ReadOnly Property FirmenNrFromView As Integer
        Get
            Return _DA.GetFirmenNrFromView(Common.VB.Data.Repositories.ProjektPositionRepository.DBName)
        End Get
    End Property


    Private ReadOnly Property PrjNr As String
        Get
            Return _PrjNr
        End Get
    End Property


    Private ReadOnly Property WebProjekt As Models.WebProjekt
        Get
            ' Only a non-Nothing result is kept, so if the server has no such project, every later
            ' access calls the web service again.
            If IsNothing(_WebProjekt) Then
                _WebProjekt = WebService.ProjekteGetByPrjNr(CodexKundenNr, FirmenNrFromView, PrjNr, False)
            End If

            Return _WebProjekt
        End Get
    End Property


    Private ReadOnly Property WebService As Interfaces.IEvdaVelServiceClient
        Get
            Return _WebService
        End Get
    End Property

#End Region


#Region "Constructor"

    Public Sub New(pdatLastSynchroDate As Date?,
                   penuSynchroPermissions As SynchroPermissions,
                   pstrCodexKundenNr As String,
                   pstrPrjNr As String,
                   pDA As Common.VB.Classes.DataAccess,
                   pWebService As Interfaces.IEvdaVelServiceClient)
        ' Only stores arguments; no database or web service call happens until the overrides below
        ' run.
        MyBase.New(pdatLastSynchroDate, penuSynchroPermissions)
        _CodexKundenNr = pstrCodexKundenNr
        _PrjNr = pstrPrjNr
        _DA = pDA
        _WebService = pWebService
    End Sub

#End Region


#Region "Private Methods"

    Protected Overrides Function GetClientEntities() As List(Of SynchronizableProjektPosition)
        Dim oProjektPositionRepo As New Common.VB.Data.Repositories.ProjektPositionRepository(DA)
        Dim strErrMsg As String = ""
        ' Error reporting follows the repository convention: a message string, not an exception.
        Dim lstEntities As List(Of Common.VB.Data.Entities.ProjektPosition) = oProjektPositionRepo.GetListByPrjNr(PrjNr, strErrMsg)

        ' Turns a non-empty message into an exception with truncated text, so a failed read is not
        ' mistaken for a project without positions.
        If Not String.IsNullOrEmpty(strErrMsg) Then Throw New Exception(Common.VB.Classes.ErrorHelper.TruncateErrMsg(strErrMsg))
        Return lstEntities.Select(Function(ce) New SynchronizableProjektPosition(ce)).ToList
    End Function


    Protected Overrides Function GetClientRepo() As ISynchroRepo(Of SynchronizableProjektPosition)
        If IsNothing(_ClientRepo) Then
            Dim oClientRepo As New Common.VB.Data.Repositories.ProjektPositionRepository(DA)
            _ClientRepo = New SynchroRepos.ProjektPositionSynchroRepo(oClientRepo)
        End If
        Return _ClientRepo
    End Function


    Protected Overrides Function GetMappingProfile() As AutoMapper.Profile
        ' The profile receives the web project as a one-element list with the customer and company
        ' numbers; if the project was not found, that list holds a single Nothing.
        Return New Mapping.MappingProfile_ProjektPosition_WebPosition(New List(Of Models.WebProjekt) From {WebProjekt}, CodexKundenNr, FirmenNrFromView)
    End Function


    Protected Overrides Function GetServerEntities() As List(Of SynchronizableWebPosition)
        ' Positions are fetched by the server-side ID_Projekt, not the local project number, so
        ' the project must already exist on the server; a Nothing WebProjekt makes this line
        ' throw.
        Dim lstEntities As List(Of Models.WebPosition) = WebService.ProjektPositionenGetListByProjektID(WebProjekt.ID_Projekt)
        Return lstEntities.Select(Function(se) New SynchronizableWebPosition(se)).ToList
    End Function


    Protected Overrides Function GetServerRepo() As ISynchroRepo(Of SynchronizableWebPosition)
        ' Created once and reused, so every server write in a run goes through the same adapter
        ' and web service client.
        If IsNothing(_ServerRepo) Then
            _ServerRepo = New SynchroRepos.WebPositionSynchroRepo(WebService)
        End If
        Return _ServerRepo
    End Function

#End Region

End Class
End Namespace
