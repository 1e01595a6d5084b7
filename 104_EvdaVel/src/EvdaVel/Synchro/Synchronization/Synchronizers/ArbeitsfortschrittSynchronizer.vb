' Synchronizes the work-progress records of one project between the local database and the web
' service. Local rows come from the Arbeitsfortschritt repository, filtered by project number. Web
' rows come from the service through a web project ID that is looked up from the project number on
' first use. The web project ID, the web position list and both repositories are loaded lazily and
' cached on the instance. The base class drives the order: client list, then server list, then
' mapping profile.
Imports EvdaVel.Shared.Interfaces
Imports EvdaVel.Shared.Models
Imports EvdaVel.Synchro.Synchronization.Core
Imports EvdaVel.Synchro.Synchronization.Synchronizables
Imports AutoMapper

Namespace EvdaVel.Synchro.Synchronization.Synchronizers
Public Class ArbeitsfortschrittSynchronizer
    Inherits SynchronizerBase(Of SynchronizableArbeitsfortschritt, SynchronizableWebArbeitsfortschritt)

    ''' <summary>
    ''' Created on first request and reused for later saves.
    ''' </summary>
    Private _ClientRepo As ISynchroRepo(Of SynchronizableArbeitsfortschritt)
    Private _JaltaRen As String
    Private _DA As Common.VB.Classes.DataAccess
    Private _PrjNr As String
    Private _ServerRepo As ISynchroRepo(Of SynchronizableWebArbeitsfortschritt)
    ''' <summary>
    ''' Nothing until it is first read through WebPositionen.
    ''' </summary>
    Private _WebPositionen As List(Of WebPosition)
    ''' <summary>
    ''' Zero means the ID has not been resolved yet.
    ''' </summary>
    Private _WebProjektID As Integer
    Private _WebService As IEvdaVelServiceClient

    Private ReadOnly Property JaltaRen As String
        Get
            Return Me._JaltaRen
        End Get
    End Property

    Private ReadOnly Property DA As Common.VB.Classes.DataAccess
        Get
            Return Me._DA
        End Get
    End Property

    ''' <summary>
    ''' Read from the database on every access; the value is not cached.
    ''' </summary>
    Private ReadOnly Property FirmenNrFromView As Integer
        Get
            Return Me._DA.GetFirmenNrFromView(Common.VB.Data.Repositories.ArbeitsfortschrittRepository.DBName)
        End Get
    End Property

    Private ReadOnly Property PrjNr As String
        Get
            Return Me._PrjNr
        End Get
    End Property

    Private ReadOnly Property WebPositionen As List(Of WebPosition)
        Get
            ' The first read triggers the web project ID lookup if that has not happened yet, then
            ' a service call for that project's positions.
            If IsNothing(Me._WebPositionen) Then
                Me._WebPositionen = Me.WebService.ProjektPositionenGetListByProjektID(Me.WebProjektID)
            End If
            Return Me._WebPositionen
        End Get
    End Property

    Private ReadOnly Property WebProjektID As Integer
        Get
            ' A lookup that returns 0 is not remembered, so the service is asked again on the next
            ' access.
            If Me._WebProjektID = 0 Then
                Me._WebProjektID = Me.WebService.ProjekteGetProjektIDByPrjNr(JaltaRen, Me.FirmenNrFromView, Me.PrjNr, False)
            End If
            Return Me._WebProjektID
        End Get
    End Property

    Private ReadOnly Property WebService As IEvdaVelServiceClient
        Get
            Return Me._WebService
        End Get
    End Property

    ''' <summary>
    ''' Only stores its arguments, so no database or service call happens until Synchronize runs.
    ''' </summary>
    Public Sub New(pdatLastSynchroDate As Date?, penuSynchroPermissions As SynchroPermissions, pstrJaltaRen As String, pstrPrjNr As String, pDA As Common.VB.Classes.DataAccess, pWebService As IEvdaVelServiceClient)
        MyBase.New(pdatLastSynchroDate, penuSynchroPermissions)

        Me._JaltaRen = pstrJaltaRen
        Me._PrjNr = pstrPrjNr
        Me._DA = pDA
        Me._WebService = pWebService

    End Sub

    Protected Overrides Function GetClientEntities() As List(Of SynchronizableArbeitsfortschritt)
        Dim liEx As Exception = Nothing
        Dim repClient As Common.VB.Data.Repositories.ArbeitsfortschrittRepository = New Common.VB.Data.Repositories.ArbeitsfortschrittRepository(Me.DA)
        Dim strError As String = ""
        ' Errors come back in strError, and any non-empty text stops the run with an exception
        ' carrying the truncated message.
        Dim liArbeitsfortschritte As List(Of Common.VB.Data.Entities.Arbeitsfortschritt) = repClient.GetListByPrjNr(Me.PrjNr, strError)

        If Not String.IsNullOrEmpty(strError) Then
            liEx = New Exception(Common.VB.Classes.ErrorHelper.TruncateErrMsg(strError))
            Throw liEx
        End If

        ' Each local row is wrapped so the change tracker sees the common synchronizable members.
        Return liArbeitsfortschritte.Select(Function(ce) New SynchronizableArbeitsfortschritt(ce)).ToList()

    End Function

    Protected Overrides Function GetClientRepo() As ISynchroRepo(Of SynchronizableArbeitsfortschritt)
        If IsNothing(Me._ClientRepo) Then
            Dim repClient As Common.VB.Data.Repositories.ArbeitsfortschrittRepository = New Common.VB.Data.Repositories.ArbeitsfortschrittRepository(Me.DA)
            Me._ClientRepo = New EvdaVel.Synchro.Synchronization.SynchroRepos.ArbeitsfortschrittSynchroRepo(repClient)
        End If

        Return Me._ClientRepo

    End Function

    Protected Overrides Function GetMappingProfile() As Profile
        ' The profile receives the cached position list, and by this point in the base sequence
        ' GetServerEntities has already resolved WebProjektID.
        Dim profile As Profile = New EvdaVel.Synchro.Mapping.MappingProfile_Arbeitsfortschritt_WebArbeitsfortschritt(Me.WebPositionen)
        Return profile
    End Function

    Protected Overrides Function GetServerEntities() As List(Of SynchronizableWebArbeitsfortschritt)
        ' Resolves WebProjektID on the first call.
        Dim webArbeitsfortschritte As List(Of WebArbeitsfortschritt) = Me.WebService.ArbeitsfortschritteGetListByProjektID(Me.WebProjektID)
        Return webArbeitsfortschritte.Select(Function(se) New SynchronizableWebArbeitsfortschritt(se)).ToList()
    End Function

    Protected Overrides Function GetServerRepo() As ISynchroRepo(Of SynchronizableWebArbeitsfortschritt)
        If IsNothing(Me._ServerRepo) Then
            ' Server writes go through the same service client that is used for reading.
            Me._ServerRepo = New EvdaVel.Synchro.Synchronization.SynchroRepos.WebArbeitsfortschrittSynchroRepo(Me.WebService)
        End If

        Return Me._ServerRepo

    End Function


End Class
End Namespace
