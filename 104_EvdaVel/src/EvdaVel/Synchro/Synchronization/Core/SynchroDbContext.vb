' Writes one side's tracked entries to a repository. Entries are split by state and Unchanged ones
' are dropped. The repo is called for deletions first, then inserts, then updates.
Namespace EvdaVel.Synchro.Synchronization.Core
    Public Class SynchroDbContext(Of TEntity As ISynchronizable)

        Public Sub SaveChanges(plisEntityEntries As List(Of EntityEntry(Of TEntity)), pRepo As ISynchroRepo(Of TEntity))

            Dim lisDeleted As List(Of TEntity) = plisEntityEntries.Where(Function(e) e.EntityState = EntityState.Deleted).Select(Function(e) e.Entity).ToList()
            Dim lisAddedServer As List(Of TEntity) = plisEntityEntries.Where(Function(e) e.EntityState = EntityState.Added).Select(Function(e) e.Entity).ToList()
            Dim lisModifiedServer As List(Of TEntity) = plisEntityEntries.Where(Function(e) e.EntityState = EntityState.Modified).Select(Function(e) e.Entity).ToList()

            ' A single message variable is shared by all three loops and handed to every repo
            ' call.
            Dim strErrMsg As String = ""

            'Delete
            For Each entity As TEntity In lisDeleted

                ' Deletion needs only the ID. The error text is checked after each call, and the
                ' first non-empty message throws. Later entries are then not written, and this
                ' method does nothing to undo those already written.
                pRepo.Delete(entity.ID, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Throw New Exception("Fehler beim Löschen der Datensätze:" & Common.VB.Classes.ErrorHelper.TruncateErrMsg(strErrMsg))
                End If

            Next

            'Insert
            For Each entity As TEntity In lisAddedServer

                pRepo.Insert(entity, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Throw New Exception("Fehler beim Hinzufügen der Datensätze:" & Common.VB.Classes.ErrorHelper.TruncateErrMsg(strErrMsg))
                End If

            Next

            'Update
            For Each entity As TEntity In lisModifiedServer

                pRepo.Update(entity, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Throw New Exception("Fehler beim Aktualisieren der Datensätze:" & Common.VB.Classes.ErrorHelper.TruncateErrMsg(strErrMsg))
                End If

            Next

        End Sub

    End Class

End Namespace
