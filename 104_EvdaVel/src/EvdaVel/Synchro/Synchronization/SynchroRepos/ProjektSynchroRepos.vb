' Four adapters let the synchronization code write to different stores through ISynchroRepo, using
' the same Delete, Insert and Update calls for each. The first four forward each call to a local
' Common.VB repository. They hand on the wrapped Entity instead of the synchronization wrapper,
' and they pass the caller's error-message variable through by reference. The Web adapter sends
' the same operations to the web service client instead. It catches any exception and reports it
' through that same ByRef message, so callers can check every adapter the same way after each
' call.
Imports EvdaVel.Shared
Imports EvdaVel.Synchro.Synchronization.Core
Imports EvdaVel.Synchro.Synchronization.Synchronizables

Namespace EvdaVel.Synchro.Synchronization.SynchroRepos

''' <summary>
''' Client-side adapter for Arbeitsfortschritt records; it holds no state beyond the wrapped
''' repository.
''' </summary>
Public Class ArbeitsfortschrittSynchroRepo
    Implements ISynchroRepo(Of SynchronizableArbeitsfortschritt)

#Region "Attributes"

    ''' <summary>
    ''' Set only in the constructor and never replaced or checked, so a Nothing repository surfaces
    ''' as a NullReferenceException on the first Delete, Insert or Update.
    ''' </summary>
    Private _Repo As Common.VB.Data.Repositories.ArbeitsfortschrittRepository

#End Region


#Region "Constructor"

    Public Sub New(pRepo As Common.VB.Data.Repositories.ArbeitsfortschrittRepository)
        _Repo = pRepo
    End Sub

#End Region


#Region "Public Methods"

    ''' <summary>
    ''' Forwards the id unchanged and passes the message variable straight through by reference, so
    ''' whatever text the repository writes reaches the caller; there is no try/catch here, so
    ''' exceptions from the repository propagate.
    ''' </summary>
    Public Sub Delete(pintId As Integer, ByRef prefstrErrMsg As String) Implements ISynchroRepo(Of SynchronizableArbeitsfortschritt).Delete
        _Repo.Delete(pintId, prefstrErrMsg)
    End Sub

    ''' <summary>
    ''' Unwraps the synchronizable to its Entity, because the repository works on plain entities,
    ''' not on synchronization wrappers.
    ''' </summary>
    Public Sub Insert(pSynchronizable As SynchronizableArbeitsfortschritt, ByRef prefstrErrMsg As String) Implements ISynchroRepo(Of SynchronizableArbeitsfortschritt).Insert
        _Repo.Insert(pSynchronizable.Entity, prefstrErrMsg)
    End Sub


    ''' <summary>
    ''' Same forwarding as Insert; the repository decides how the record is matched.
    ''' </summary>
    Public Sub Update(pSynchronizable As SynchronizableArbeitsfortschritt, ByRef prefstrErrMsg As String) Implements ISynchroRepo(Of SynchronizableArbeitsfortschritt).Update
        _Repo.Update(pSynchronizable.Entity, prefstrErrMsg)
    End Sub

#End Region

End Class


''' <summary>
''' Pass-through adapter over the PrjVormaske repository; ProjektSynchronizer creates it as its
''' client-side repository.
''' </summary>
Public Class PrjVormaskeSynchroRepo
    Implements ISynchroRepo(Of SynchronizablePrjVormaske)

#Region "Attributes"

    Private _Repo As Common.VB.Data.Repositories.PrjVormaskeRepository

#End Region


#Region "Constructor"

    Public Sub New(pRepo As Common.VB.Data.Repositories.PrjVormaskeRepository)
        _Repo = pRepo
    End Sub

#End Region


#Region "Public Methods"

    Public Sub Delete(pintId As Integer, ByRef prefstrErrMsg As String) Implements ISynchroRepo(Of SynchronizablePrjVormaske).Delete
        _Repo.Delete(pintId, prefstrErrMsg)
    End Sub

    Public Sub Insert(pSynchronizable As SynchronizablePrjVormaske, ByRef prefstrErrMsg As String) Implements ISynchroRepo(Of SynchronizablePrjVormaske).Insert
        _Repo.Insert(pSynchronizable.Entity, prefstrErrMsg)
    End Sub


    Public Sub Update(pSynchronizable As SynchronizablePrjVormaske, ByRef prefstrErrMsg As String) Implements ISynchroRepo(Of SynchronizablePrjVormaske).Update
        _Repo.Update(pSynchronizable.Entity, prefstrErrMsg)
    End Sub

#End Region

End Class


''' <summary>
''' Pass-through adapter over the ProjektPosition repository; PositionSynchronizer creates it as its
''' client-side repository.
''' </summary>
Public Class ProjektPositionSynchroRepo
    Implements ISynchroRepo(Of SynchronizableProjektPosition)

#Region "Attributes"

    Private _Repo As Common.VB.Data.Repositories.ProjektPositionRepository

#End Region


#Region "Constructor"

    Public Sub New(pRepo As Common.VB.Data.Repositories.ProjektPositionRepository)
        _Repo = pRepo
    End Sub

#End Region


#Region "Public Methods"

    Public Sub Delete(pintId As Integer, ByRef prefstrErrMsg As String) Implements ISynchroRepo(Of SynchronizableProjektPosition).Delete
        _Repo.Delete(pintId, prefstrErrMsg)
    End Sub

    Public Sub Insert(pSynchronizable As SynchronizableProjektPosition, ByRef prefstrErrMsg As String) Implements ISynchroRepo(Of SynchronizableProjektPosition).Insert
        _Repo.Insert(pSynchronizable.Entity, prefstrErrMsg)
    End Sub


    Public Sub Update(pSynchronizable As SynchronizableProjektPosition, ByRef prefstrErrMsg As String) Implements ISynchroRepo(Of SynchronizableProjektPosition).Update
        _Repo.Update(pSynchronizable.Entity, prefstrErrMsg)
    End Sub

#End Region

End Class


''' <summary>
''' Pass-through adapter over the RepVormaske repository; ReparaturSynchronizer creates it as its
''' client-side repository.
''' </summary>
Public Class RepVormaskeSynchroRepo
    Implements ISynchroRepo(Of SynchronizableRepVormaske)

#Region "Attributes"

    Private _Repo As Common.VB.Data.Repositories.RepVormaskeRepository

#End Region


#Region "Constructor"

    Public Sub New(pRepo As Common.VB.Data.Repositories.RepVormaskeRepository)
        _Repo = pRepo
    End Sub

#End Region


#Region "Public Methods"

    Public Sub Delete(pintId As Integer, ByRef prefstrErrMsg As String) Implements ISynchroRepo(Of SynchronizableRepVormaske).Delete
        _Repo.Delete(pintId, prefstrErrMsg)
    End Sub

    Public Sub Insert(pSynchronizable As SynchronizableRepVormaske, ByRef prefstrErrMsg As String) Implements ISynchroRepo(Of SynchronizableRepVormaske).Insert
        _Repo.Insert(pSynchronizable.Entity, prefstrErrMsg)
    End Sub


    Public Sub Update(pSynchronizable As SynchronizableRepVormaske, ByRef prefstrErrMsg As String) Implements ISynchroRepo(Of SynchronizableRepVormaske).Update
        _Repo.Update(pSynchronizable.Entity, prefstrErrMsg)
    End Sub

#End Region

End Class

#Region "Web"

''' <summary>
''' Server-side adapter for Arbeitsfortschritt records that calls the web service instead of a
''' database repository. It turns any exception into the ByRef error message, matching the signature
''' the local adapters share.
''' </summary>
Public Class WebArbeitsfortschrittSynchroRepo
    Implements ISynchroRepo(Of SynchronizableWebArbeitsfortschritt)

#Region "Attributes"

    Private _WebService As Interfaces.IEvdaVelServiceClient

#End Region

#Region "Constructor"

    Public Sub New(pWebService As Interfaces.IEvdaVelServiceClient)
        _WebService = pWebService
    End Sub

#End Region


#Region "Public Methods"

    Public Sub Delete(pintId As Integer, ByRef prefstrErrMsg As String) Implements ISynchroRepo(Of SynchronizableWebArbeitsfortschritt).Delete
        ' Clearing first makes an empty string mean success, so a variable reused after an earlier
        ' failed call does not keep stale text.
        prefstrErrMsg = ""
        Try
            _WebService.ArbeitsfortschritteDelete(pintId)
        Catch ex As Exception
            ' Only the message text is kept; the exception type and stack trace are dropped, and
            ' the exception is not rethrown.
            prefstrErrMsg = ex.Message
        End Try
    End Sub


    Public Sub Insert(pSynchronizable As SynchronizableWebArbeitsfortschritt, ByRef prefstrErrMsg As String) Implements ISynchroRepo(Of SynchronizableWebArbeitsfortschritt).Insert
        prefstrErrMsg = ""
        Try
            _WebService.ArbeitsfortschritteInsert(pSynchronizable.Entity)
        Catch ex As Exception
            prefstrErrMsg = ex.Message
        End Try
    End Sub


    Public Sub Update(pSynchronizable As SynchronizableWebArbeitsfortschritt, ByRef prefstrErrMsg As String) Implements ISynchroRepo(Of SynchronizableWebArbeitsfortschritt).Update
        prefstrErrMsg = ""
        Try
            ' Only the entity is supplied; the second argument of the update call is passed as
            ' Nothing.
            _WebService.ArbeitsfortschritteUpdate(pSynchronizable.Entity, Nothing)
        Catch ex As Exception
            prefstrErrMsg = ex.Message
        End Try
    End Sub

#End Region

End Class

#End Region

End Namespace
