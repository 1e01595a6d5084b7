' Synchronizes the single project header for one project number between the local PrjVormaske
' table and the web service's WebProjekt. Both sides are looked up by project number and wrapped
' in lists of zero or one element. An existing record on only one side therefore shows up as a
' one-element list against an empty one. The repositories are created lazily and cached. The
' mapping profile is rebuilt on each request with the current time, the customer number and the
' company number.
Imports EvdaVel.Shared
Imports EvdaVel.Synchro.Synchronization.Core
Imports EvdaVel.Synchro.Synchronization.Synchronizables

Namespace EvdaVel.Synchro.Synchronization.Synchronizers
Public Class ProjektSynchronizer
    Inherits SynchronizerBase(Of SynchronizablePrjVormaske, SynchronizableWebProjekt)

#Region "Attributes"

    Private _ClientRepo As ISynchroRepo(Of SynchronizablePrjVormaske)
    Private _CodexKundenNr As String
    Private _DA As Common.VB.Classes.DataAccess
    Private _PrjNr As String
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


    ''' <summary>
    ''' Looked up again on every read, using the PrjVormaske database name; GetMappingProfile and
    ''' GetServerEntities each trigger their own query.
    ''' </summary>
    Private ReadOnly Property FirmenNrFromView As Integer
        Get
            Return _DA.GetFirmenNrFromView(Common.VB.Data.Repositories.PrjVormaskeRepository.DBName)
        End Get
    End Property


    Private ReadOnly Property PrjNr As String
        Get
            Return _PrjNr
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
        MyBase.New(pdatLastSynchroDate, penuSynchroPermissions)
        _CodexKundenNr = pstrCodexKundenNr
        _PrjNr = pstrPrjNr
        _DA = pDA
        _WebService = pWebService
    End Sub

#End Region


#Region "Private Methods"

    Protected Overrides Function GetClientEntities() As List(Of SynchronizablePrjVormaske)
        Dim oVormaskeRepo As New Common.VB.Data.Repositories.PrjVormaskeRepository(DA)
        Dim strErrMsg As String = ""
        ' The local repository returns one record or Nothing for the project number and reports
        ' failures through strErrMsg.
        Dim oEntity As Common.VB.Data.Entities.PrjVormaske = oVormaskeRepo.GetByPrjNr(PrjNr, strErrMsg)
        ' A failed read must raise instead of looking like a missing record, which would otherwise
        ' produce an empty list.
        If Not String.IsNullOrEmpty(strErrMsg) Then Throw New Exception(Common.VB.Classes.ErrorHelper.TruncateErrMsg(strErrMsg))

        Dim lstEntities As New List(Of Common.VB.Data.Entities.PrjVormaske)
        ' Only a found record is added, so the result has zero or one element and never contains
        ' Nothing.
        If Not IsNothing(oEntity) Then lstEntities.Add(oEntity)
        Return lstEntities.Select(Function(ce) New SynchronizablePrjVormaske(ce)).ToList
    End Function


    Protected Overrides Function GetClientRepo() As ISynchroRepo(Of SynchronizablePrjVormaske)
        ' Built once from the shared DataAccess and reused for all client-side writes.
        If IsNothing(_ClientRepo) Then
            Dim oClientRepo As New Common.VB.Data.Repositories.PrjVormaskeRepository(DA)
            _ClientRepo = New SynchroRepos.PrjVormaskeSynchroRepo(oClientRepo)
        End If
        Return _ClientRepo
    End Function


    Protected Overrides Function GetMappingProfile() As AutoMapper.Profile
        ' Date.Now is read each time a profile is built, so the profile gets the time of that
        ' call, not the time of construction.
        Return New Mapping.MappingProfile_Vormaske_WebProjekt(Date.Now, CodexKundenNr, FirmenNrFromView)
    End Function


    Protected Overrides Function GetServerEntities() As List(Of SynchronizableWebProjekt)
        ' The last argument is False here; ReparaturSynchronizer makes the same call with a repair
        ' number and True.
        Dim oEntity As Models.WebProjekt = WebService.ProjekteGetByPrjNr(CodexKundenNr, FirmenNrFromView, PrjNr, False)
        Dim lstEntities As New List(Of Models.WebProjekt)
        ' Same zero-or-one rule as the client side; for example, a project that exists only
        ' locally gives one client element and an empty server list.
        If Not IsNothing(oEntity) Then lstEntities.Add(oEntity)
        Return lstEntities.Select(Function(se) New SynchronizableWebProjekt(se)).ToList
    End Function


    Protected Overrides Function GetServerRepo() As ISynchroRepo(Of SynchronizableWebProjekt)
        ' Cached like _ClientRepo; ReparaturSynchronizer creates the same WebProjektSynchroRepo
        ' type for its server side.
        If IsNothing(_ServerRepo) Then
            _ServerRepo = New SynchroRepos.WebProjektSynchroRepo(WebService)
        End If
        Return _ServerRepo
    End Function

#End Region

End Class
End Namespace
