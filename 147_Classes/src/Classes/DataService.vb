' Keeps the data access object passed to the constructor and hands it to a repository to load the
' DMS settings for one user number.
Namespace Classes
Public Class DataService
    Private ReadOnly _DA As Common.VB.Classes.DataAccess

    Public Sub New(pDataAccess As Common.VB.Classes.DataAccess)
        _DA = pDataAccess
    End Sub

    Public Function GetDMSEinst(pintBenutzerNr As Integer, ByRef prefstrErrMsg As String) As Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen
        Dim objRepo As New Common.VB.Data.Repositories.XWinArchivDMSGlobalEinstellungenRepository(_DA)

        Dim result = objRepo.Get(pintBenutzerNr, prefstrErrMsg)

        ' A non-empty error message wins, giving Nothing; with no error and no row, callers get an
        ' empty entity, not Nothing.
        If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing
        If result Is Nothing Then Return New Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen
        Return result
    End Function

End Class
End Namespace
