Imports System.Transactions
Imports Common.VB.Classes
Imports Common.VB.Data
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports DokumentenManagement.NET.ServiceClient
Imports DokumentenManagement.NET.ServiceClient.V3
Imports Dokumentenmanagement.API
Imports Dokumentenmanagement.API.Impl

Namespace Dokumentenmanagement.API.Impl
    Public Class DokManImplCallbacks

        Private ReadOnly _SQLServer As String
        Private ReadOnly _SQLUser As String
        Private ReadOnly _SQLPassword As String
        Private ReadOnly _DokumentePfad As String

        Public Sub New(pstrSQLServer As String, pstrSQLUser As String, pstrSQLPassword As String, pstrDokumentePfad As String)
            If String.IsNullOrEmpty(pstrSQLServer) Then Throw New ArgumentException("pstrSQLServer leer", NameOf(pstrSQLServer))
            If String.IsNullOrEmpty(pstrDokumentePfad) Then Throw New ArgumentException("pstrDokumentePfad leer", NameOf(pstrDokumentePfad))
            _SQLServer = pstrSQLServer
            _SQLUser = pstrSQLUser
            _SQLPassword = pstrSQLPassword
            _DokumentePfad = pstrDokumentePfad
        End Sub

        Public Function GetAdresseKeyByAuftragKey(pintFirmenNr As Integer, pstrAuftragKey As String, ByRef prefstrErrMsg As String) As String
            prefstrErrMsg = String.Empty
            Try
                Dim da As New DataAccess With {.DBType = DataAccess.EnumDBType.SQL, .Server = _SQLServer, .User = _SQLUser, .Password = _SQLPassword, .FirmenNr = pintFirmenNr}
                Dim blnIsRepara As Boolean = (Left(pstrAuftragKey, 1) = "R")
                Dim strAuftragNr As String = Mid(pstrAuftragKey, 2)
                Dim strTable = If(blnIsRepara, "Repara", "Projek")
                Dim strSql As String = $"SELECT HNr FROM {strTable}_Vormaske WHERE {If(blnIsRepara, "Rep", "Prj")}Nr = @PrjRepNr"
                Dim dctSqlParams As New Dictionary(Of String, Object)
                dctSqlParams.Add("PrjRepNr", strAuftragNr)
                Return DataAccess.CStr(da.DBScalar(strTable, strSql, dctSqlParams))
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return String.Empty
            End Try
        End Function

        Public Sub WriteImportProtocolEntry(pintFirmenNr As Integer, pstrAuftragKey As String, pstrDokuDateiPfad As String, pstrDokuBezeichnung As String, ByRef prefstrErrMsg As String)
            prefstrErrMsg = String.Empty
            Try
                Dim da As New DataAccess With {.DBType = DataAccess.EnumDBType.SQL, .Server = _SQLServer, .User = _SQLUser, .Password = _SQLPassword, .FirmenNr = pintFirmenNr}
                Dim blnIsRepara As Boolean = (Left(pstrAuftragKey, 1) = "R")
                Dim strAuftragNr As String = Mid(pstrAuftragKey, 2)

                Dim strTable = If(blnIsRepara, "Repara", "Projek")
                Dim strSql As String = $"SELECT {If(blnIsRepara, "Rep", "Prj")}Suchbegriff FROM {strTable}_Vormaske WHERE {If(blnIsRepara, "Rep", "Prj")}Nr = @PrjRepNr"
                Dim dctSqlParams As New Dictionary(Of String, Object)
                dctSqlParams.Add("PrjRepNr", strAuftragNr)
                Dim strSuchbegriff = DataAccess.CStr(da.DBScalar(strTable, strSql, dctSqlParams))

                Dim strDateiPfadRelativ As String = If(pstrDokuDateiPfad, String.Empty)
                Dim strDateiPfadRoot As String = _DokumentePfad.TrimEnd("\"c) + "\"
                If strDateiPfadRelativ.StartsWith(strDateiPfadRoot) Then
                    strDateiPfadRelativ = strDateiPfadRelativ.Substring(strDateiPfadRoot.Length)
                End If

                Dim oEntity As New VelvelorImportDokuApp With
                        {.PrjNr = strAuftragNr,
                         .PrjSuchbegriff = strSuchbegriff,
                         .Reparatur = blnIsRepara,
                         .FileName = strDateiPfadRelativ,
                         .ImportDatum = Date.Now,
                         .DokuBezeichnung = pstrDokuBezeichnung}

                Dim oRepo As New VelvelorImportDokuAppRepository(da)
                oRepo.Insert(oEntity, prefstrErrMsg)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub


    End Class

End Namespace
