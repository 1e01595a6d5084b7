Imports EvdaVel.Synchro.Synchronization.Core

Namespace EvdaVel.Synchro.Synchronization.Core
''' <summary>
''' Abstraktion eines Repositories für synchronisierbare Entitäten.
''' </summary>
Public Interface ISynchroRepo(Of TEntity As ISynchronizable)

    ''' <summary>
    ''' Löscht die synchronisierbare Entität aus der Datenbank
    ''' </summary>
    ''' <param name="pintId">Die ID des zu löschenden Datensatzes.</param>
    ''' <param name="prefstrErrMsg">Fehlermeldung</param>
    Sub Delete(ByVal pintId As Integer, ByRef prefstrErrMsg As String)

    ''' <summary>
    ''' Fügt die synchronisierbare Entität in die Datenbank ein
    ''' </summary>
    ''' <param name="pSynchronizable">Entität, die eingefügt werden soll.</param>
    ''' <param name="prefstrErrMsg">Fehlermeldung</param>
    Sub Insert(ByVal pSynchronizable As TEntity, ByRef prefstrErrMsg As String)

    ''' <summary>
    ''' Aktualisiert die übergebenen Entitäten in der Datenbank
    ''' </summary>
    ''' <param name="pSynchronizable">Entität, wovon die Daten obendrauf gespeichert werden sollen.</param>
    ''' <param name="prefstrErrMsg">Fehlermeldung</param>
    Sub Update(ByVal pSynchronizable As TEntity, ByRef prefstrErrMsg As String)

End Interface
End Namespace
