' Holds one installed program version of a company and writes such rows to the Versionsliste table
' of the Firmen database through DataAccess. The repository looks up the physical table name with
' GetTableName on every call and reports failures in prefstrErrMsg instead of throwing. It clears
' the message first, so an empty string after a call means success. DeleteAll and Insert do not
' depend on each other; a caller replacing the whole list calls DeleteAll before the Inserts.
Imports Common.VB.Classes

Namespace Classes
''' <summary>
''' Installierte Programmversion (aus Version.ini) einer Firma, Tabelle Firmen_Versionsliste der Firmen-Datenbank.
''' </summary>
Public Class VelvelorVersionsliste
    ''' <summary>
    ''' The text properties start as empty strings rather than Nothing, so Insert binds "" when they
    ''' were never set.
    ''' </summary>
    Public Property ProgrammName As String = ""
    Public Property Versionsnummer As String = ""
    Public Property ModulNr As Integer
    ''' <summary>
    ''' When never set, this is Date.MinValue, and Insert passes it on unchanged.
    ''' </summary>
    Public Property GeaendertAm As Date
End Class

Public Class VelvelorVersionslisteRepository
    Private ReadOnly _DA As DataAccess

    Public Shared ReadOnly Property DBName As String = "Firmen"
    Public Shared ReadOnly Property TableName As String = "Versionsliste"

    Public Sub New(pDA As DataAccess)
        _DA = pDA
    End Sub

    Public Sub DeleteAll(ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            ' The DELETE has no WHERE clause, so every row of the table goes, and the empty
            ' dictionary supplies no parameters.
            _DA.DBNonQuery(DBName, "delete from " & _DA.GetTableName(DBName, TableName), New Dictionary(Of String, Object))
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub

    Public Sub Insert(pEntity As VelvelorVersionsliste, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            ' The keys match the @-placeholders of the INSERT below by name, so renaming one means
            ' renaming both.
            Dim dicParams As New Dictionary(Of String, Object) From {
                {"ProgrammName", pEntity.ProgrammName}, {"Versionsnummer", pEntity.Versionsnummer},
                {"ModulNr", pEntity.ModulNr}, {"GeaendertAm", pEntity.GeaendertAm}}
            _DA.DBNonQuery(DBName, "insert into " & _DA.GetTableName(DBName, TableName) &
                           " (ProgrammName, Versionsnummer, ModulNr, GeaendertAm) values (@ProgrammName, @Versionsnummer, @ModulNr, @GeaendertAm)", dicParams)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub
End Class
End Namespace
