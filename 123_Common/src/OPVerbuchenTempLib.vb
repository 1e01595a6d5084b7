' Builds one SQL Server DataAccess from the server, user, password and company number, and hands
' that single instance to both a Verbuchen and a Helfer. Both are exposed as read-only properties,
' so all their queries run against the same company.
Imports Common.VB.Classes
Imports Dokumentenmanagement.API

Public Class OPVerbuchenTempLib

    ReadOnly Property Verbuchen As Verbuchen

    ReadOnly Property Helfer As Helfer

    Public Sub New(pDokuMan As IDokumentenmanagement, pstrSQLServer As String, pstrSQLUser As String, pstrSQLPassword As String, pintFirmenNr As Integer)
        Console.WriteLine("OPVerbuchenTempLib.ctor")

        ' The DataAccess has to exist before either constructor runs, because both keep it for all
        ' later queries.
        Dim _DataAccess As DataAccess = Me.CreateDataAccess(pstrSQLServer, pstrSQLUser, pstrSQLPassword, pintFirmenNr)
        Me._Verbuchen = New Verbuchen(_DataAccess, pDokuMan)
        Me._Helfer = New Helfer(_DataAccess)

    End Sub


    Private Function CreateDataAccess(pstrSQLServer As String, pstrSQLUser As String, pstrSQLPassword As String, pintFirmenNr As Integer) As DataAccess
        Dim _DataAccess As New DataAccess
        _DataAccess.FirmenNr = pintFirmenNr
        _DataAccess.DBType = DataAccess.EnumDBType.SQL
        _DataAccess.Server = pstrSQLServer
        _DataAccess.User = pstrSQLUser
        _DataAccess.Password = pstrSQLPassword
        Return _DataAccess
    End Function

End Class
