Imports System

Namespace Common.VB.Classes.Transactions
''' <summary>
''' Used when transaction scopes are switched off; callers keep the same Complete/Dispose pattern,
''' but nothing is committed or rolled back.
''' </summary>
Public Class InactiveTransactionScope
    Implements ITransactionScope


    Public Sub Complete() Implements ITransactionScope.Complete
    End Sub


#Region " Dispose "

    Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in der Methode "Dispose(disposing As Boolean)" Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
End Namespace
