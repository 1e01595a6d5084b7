' Synchronizes the single repair header for one repair number between the local RepVormaske table
' and the web service's WebProjekt. Each side is fetched by the repair number and returned as a
' list of zero or one element. The server lookup uses the same ProjekteGetByPrjNr call as
' ProjektSynchronizer but passes True as the last argument. Mapping reuses the
' Vormaske-to-WebProjekt profile with the current time, customer number and company number.
' Repositories are created on first request and then reused.
Imports EvdaVel.Shared
Imports EvdaVel.Synchro.Synchronization.Core
Imports EvdaVel.Synchro.Synchronization.Synchronizables

Namespace EvdaVel.Synchro.Synchronization.Synchronizers
Public Class ReparaturSynchronizer
    Inherits SynchronizerBase(Of SynchronizableRepVormaske, SynchronizableWebProjekt)

#Region "Attributes"

    Private _ClientRepo As ISynchroRepo(Of SynchronizableRepVormaske)
    Private _CodexKundenNr As String
    Private _DA As Common.VB.Classes.DataAccess
    ''' <summary>
    ''' Key of the local record; it is also sent to the server in the position where
    ''' ProjektSynchronizer sends its project number.
    ''' </summary>
    Private _RepNr As String
    Private _ServerRepo As ISynchroRepo(Of SynchronizableWebProjekt)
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


    Private ReadOnly Property FirmenNrFromView As Integer
        Get
            ' Queried on every read, using the RepVormaske database name instead of the
            ' PrjVormaske one.
            Return _DA.GetFirmenNrFromView(Common.VB.Data.Repositories.RepVormaskeRepository.DBName)
        End Get
    End Property


    Private ReadOnly Property RepNr As String
        Get
            Return _RepNr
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
                   pstrRepNr As String,
                   pDA As Common.VB.Classes.DataAccess,
                   pWebService As Interfaces.IEvdaVelServiceClient)
        MyBase.New(pdatLastSynchroDate, penuSynchroPermissions)
        _CodexKundenNr = pstrCodexKundenNr
        _RepNr = pstrRepNr
        _DA = pDA
        _WebService = pWebService
    End Sub

#End Region


#Region "Private Methods"

    Protected Overrides Function GetClientEntities() As List(Of SynchronizableRepVormaske)
        Dim oVormaskeRepo As New Common.VB.Data.Repositories.RepVormaskeRepository(DA)
        Dim strErrMsg As String = ""
        ' Returns one record or Nothing for the repair number; failures come back as message text
        ' in strErrMsg.
        Dim oEntity As Common.VB.Data.Entities.RepVormaske = oVormaskeRepo.GetByRepNr(RepNr, strErrMsg)
        ' Raising here keeps a read failure from being treated as a repair that does not exist
        ' locally.
        If Not String.IsNullOrEmpty(strErrMsg) Then Throw New Exception(Common.VB.Classes.ErrorHelper.TruncateErrMsg(strErrMsg))

        Dim lstEntities As New List(Of Common.VB.Data.Entities.RepVormaske)
        ' A missing record gives an empty list, never a list holding Nothing.
        If Not IsNothing(oEntity) Then lstEntities.Add(oEntity)
        Return lstEntities.Select(Function(ce) New SynchronizableRepVormaske(ce)).ToList
    End Function


    Protected Overrides Function GetClientRepo() As ISynchroRepo(Of SynchronizableRepVormaske)
        If IsNothing(_ClientRepo) Then
            ' Created once from the shared DataAccess and then reused.
            Dim oClientRepo As New Common.VB.Data.Repositories.RepVormaskeRepository(DA)
            _ClientRepo = New SynchroRepos.RepVormaskeSynchroRepo(oClientRepo)
        End If
        Return _ClientRepo
    End Function


    Protected Overrides Function GetMappingProfile() As AutoMapper.Profile
        ' Uses the same profile type and arguments as ProjektSynchronizer, although the client
        ' type here is SynchronizableRepVormaske.
        Return New Mapping.MappingProfile_Vormaske_WebProjekt(Date.Now, CodexKundenNr, FirmenNrFromView)
    End Function


    Protected Overrides Function GetServerEntities() As List(Of SynchronizableWebProjekt)
        ' Passes RepNr where a project number is expected, with True as the last argument; this is
        ' the only difference from the project lookup in ProjektSynchronizer.
        Dim oEntity As Models.WebProjekt = WebService.ProjekteGetByPrjNr(CodexKundenNr, FirmenNrFromView, RepNr, True)
        Dim lstEntities As New List(Of Models.WebProjekt)
        ' A repair not found on the server yields an empty list.
        If Not IsNothing(oEntity) Then lstEntities.Add(oEntity)
        Return lstEntities.Select(Function(se) New SynchronizableWebProjekt(se)).ToList
    End Function


    Protected Overrides Function GetServerRepo() As ISynchroRepo(Of SynchronizableWebProjekt)
        If IsNothing(_ServerRepo) Then
            ' Uses the same server adapter type as ProjektSynchronizer, so repair and project
            ' headers are written through the same web service operations.
            _ServerRepo = New SynchroRepos.WebProjektSynchroRepo(WebService)
        End If
        Return _ServerRepo
    End Function

#End Region

End Class
End Namespace
