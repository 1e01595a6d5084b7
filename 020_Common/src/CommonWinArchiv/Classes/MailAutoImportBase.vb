' Imports Outlook mails that belong to a project or repair order. Start checks for Outlook, reads
' the monitored Outlook folder for this machine and user from the database, and looks up the
' order's search term. It then imports from the subfolder named after the number and that search
' term. Each new mail is saved as a .msg file in a WinMail temp folder and handed to the derived
' class, which uses MailImportiert to decide whether a mail is already imported and
' MailImportieren to store it. Results come back as MailImportResult, and MailImportCompleted is
' raised once per Start call or public MailsZuordnen call.
Imports System.IO
Imports Microsoft.Office.Interop
Imports System.Threading.Tasks
Imports Common.VB.Classes
Imports Common.VB.Classes.FileHelper
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories

Namespace CommonWinArchiv.Classes
  Public MustInherit Class MailAutoImportBase

#Region "Events"
    Public Event MailImportCompleted(pResult As MailImportResult)
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Runs once before the type is first used and deletes the whole WinMail folder, which removes
    ''' .msg files left by earlier runs; if deleting fails, this is only logged.
    ''' </summary>
    Shared Sub New()
      If Directory.Exists(TempPath) AndAlso Common.VB.Classes.FileHelper.DeleteDirectory(TempPath, True) = False Then
        Logging.Logger.WriteEntry($"Das temporäre WinMail-Verzeichnis {TempPath} konnte nicht gelöscht werden.", Diagnostics.TraceEventType.Warning, "")
      End If
    End Sub
    Protected Sub New()

    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' A single helper is shared by all instances and is created with a logger that discards its
    ''' output.
    ''' </summary>
    Private Shared ReadOnly _OutlookHelper As New OutlookHelper(Microsoft.Extensions.Logging.Abstractions.NullLogger.Instance)

    Private Shared _ComputerUser As String = ""
    ''' <summary>
    ''' Cached as machine name and user name joined by a backslash; Start uses this value to look up
    ''' the monitored folder.
    ''' </summary>
    Private Shared ReadOnly Property ComputerUser As String
      Get
        If String.IsNullOrEmpty(_ComputerUser) Then
          _ComputerUser = Environment.MachineName & "\" & Environment.UserName
        End If
        Return _ComputerUser
      End Get
    End Property

    Private Shared _TempPath As String
    Private Shared ReadOnly Property TempPath As String
      Get
        If String.IsNullOrEmpty(_TempPath) Then
          _TempPath = PathHelper.GetTempPath & $"\WinMail"
        End If
        Return _TempPath
      End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Reads the search term of a repair (table Repara) or a project (table Projek) by its number
    ''' without the leading type letter, and returns an empty string when no row matches.
    ''' </summary>
    Private Function GetPrjRepSuchbegriff(pDA As DataAccess,
                                          pbolReparatur As Boolean,
                                          pstrPrjRepNr As String) As String
      Dim lstrSQL As String = ""
      Dim lDic As New Dictionary(Of String, Object)
      Dim lDS As DataSet

      If pbolReparatur Then
        lstrSQL = $"select RepSuchbegriff from {pDA.GetTableName("Repara", "Vormaske")} where RepNr=@RepNr"
        lDic.Add("RepNr", pstrPrjRepNr)
        lDS = pDA.DBSelectDS("Repara", lstrSQL, lDic)
      Else
        lstrSQL = $"select PrjSuchbegriff from {pDA.GetTableName("Projek", "Vormaske")} where PrjNr=@PrjNr"
        lDic.Add("PrjNr", pstrPrjRepNr)
        lDS = pDA.DBSelectDS("Projek", lstrSQL, lDic)
      End If

      GetPrjRepSuchbegriff = If(lDS.Tables(0).Rows.Count > 0, If(pbolReparatur, lDS.Tables(0).Rows(0)!RepSuchbegriff.ToString(), lDS.Tables(0).Rows(0)!PrjSuchbegriff.ToString()), String.Empty)

    End Function
    ''' <summary>
    ''' Saves the mail under a new GUID file name, so two mails never overwrite each other, and
    ''' returns the path. A COM error whose message starts with the German or English text about a
    ''' missing digital ID returns an empty string, and the caller then skips that mail. Any other
    ''' COM error is rethrown.
    ''' </summary>
    Private Function MailDateiErzeugen(pMail As Outlook.MailItem) As String
      Try
        If Not Directory.Exists(TempPath) Then Directory.CreateDirectory(TempPath)
        Dim strMailFilePath As String = TempPath & "\" & Guid.NewGuid.ToString & ".msg"
        pMail.SaveAs(strMailFilePath)
        Return strMailFilePath
      Catch ex As Runtime.InteropServices.COMException
        Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")
        If Not LCase(ex.Message).StartsWith("der name ihrer digitalen id kann im zugrunde liegenden sicherheitssystem nicht gefunden werden") _
        And Not LCase(ex.Message).StartsWith("your digital id name cannot be found by the underlying security system") Then
          Throw ex
        End If
        Return String.Empty
      End Try
    End Function
#End Region

#Region "Abstract"
    ''' <summary>
    ''' MailImportieren stores one mail whose .msg file already exists. MailImportiert must return
    ''' True for mails stored earlier so that they are skipped.
    ''' </summary>
    Protected MustOverride Sub MailImportieren(pMail As Outlook.MailItem, pstrMailFilePath As String, pstrAdrNr As String, pstrPrjRepNr As String)
    Protected MustOverride Function MailImportiert(pMail As Outlook.MailItem, pstrAdrNr As String, pstrPrjRepNr As String) As Boolean
#End Region

#Region "Default-Import"
    Private Function MailImport(pstrImportFolderPath As String, pstrAdrNr As String, pstrPrjRepNr As String, pstrPrjRepSuchbegriff As String) As MailImportResult
      Try
        ' The subfolder name is the number and the search term with invalid folder characters
        ' removed, so R12 and Dach give "R12 Dach". Here the number keeps its type letter, unlike
        ' in the search-term lookup.
        Dim lstrSubfolder As String = $"{pstrPrjRepNr} {pstrPrjRepSuchbegriff}"
        lstrSubfolder = _OutlookHelper.ReplaceInvalidFolderNameChars(lstrSubfolder, "")

        If IsNothing(_OutlookHelper.GetFolderByPath(pstrImportFolderPath)) Then
          Return New MailImportResult With {.ErrorCode = EnumErrorCode.ImportFolderNotFound, .Message = $"Überwachungsordner {pstrImportFolderPath} nicht gefunden."}
        End If

        Dim fldProject As Outlook.Folder = _OutlookHelper.GetFolderByPath($"{pstrImportFolderPath}\{lstrSubfolder}")

        If IsNothing(fldProject) Then
          ' The message drops the first character of the number and adds "Reparatur-" when that
          ' character is R.
          Return New MailImportResult With {.ErrorCode = EnumErrorCode.ProjectFolderNotFound, .Message = $"Keine Überwachung zu {If(Left(pstrPrjRepNr, 1) = "R", "Reparatur-", "")}Projekt {Mid(pstrPrjRepNr, 2)} festgelegt."}
        End If

        Dim itmMailItems As Outlook.Items = fldProject.Items
        Dim MailItems As New List(Of Outlook.MailItem)

        ' Only MailItem entries are kept; other Outlook item types in the folder are ignored.
        For Each itm As Object In itmMailItems
          Dim m As Outlook.MailItem = TryCast(itm, Outlook.MailItem)
          If Not IsNothing(m) Then MailItems.Add(m)
        Next

        ' Passes False because Start raises MailImportCompleted itself in its Finally block, so
        ' the event is not raised twice.
        Return MailsZuordnen(MailItems, False, pstrAdrNr, pstrPrjRepNr)

      Catch ex As System.Exception
        Return New MailImportResult With {.ErrorCode = EnumErrorCode.CriticalError, .Message = ex.Message, .Details = ErrorHelper.GetErrMsg(ex, False)}
      End Try
    End Function
    ''' <summary>
    ''' Entry point for a list of mails supplied by the caller; MailImportCompleted is raised after
    ''' the import.
    ''' </summary>
    Public Sub MailsZuordnen(plisMailItems As List(Of Outlook.MailItem), pstrAdrNr As String, pstrPrjRepNr As String)
      MailsZuordnen(plisMailItems, True, pstrAdrNr, pstrPrjRepNr)
    End Sub
    Private Function MailsZuordnen(plisMailItems As List(Of Outlook.MailItem),
                                   pbolRaiseEventMailImportCompleted As Boolean,
                                   pstrAdrNr As String, pstrPrjRepNr As String) As MailImportResult
      Dim Result As New MailImportResult
      Try
        Dim lisImportedMails As New List(Of Outlook.MailItem)
        For Each msgOutlook In plisMailItems
          ' A mail is imported only when it is not imported yet and its .msg file could be
          ' written, and only those mails go into ImportedMails.
          If Not MailImportiert(msgOutlook, pstrAdrNr, pstrPrjRepNr) Then
            Dim strMailFilePath As String = MailDateiErzeugen(msgOutlook)
            If Not String.IsNullOrEmpty(strMailFilePath) Then
              MailImportieren(msgOutlook, strMailFilePath, pstrAdrNr, pstrPrjRepNr)
              lisImportedMails.Add(msgOutlook)
            End If
          End If
        Next

        Dim lResult As New MailImportResult
        With lResult
          .ImportedMails = lisImportedMails.ToArray
          ' With no new mails and no number, the message is "Keine neuen Mails importiert."; with
          ' two new mails for R12, it is "2 neue Mails zu Reparatur-Projekt 12 importiert."
          If .ImportedMails.Count = 0 Then
            .Message = "Keine neuen Mails "
          Else
            .Message = $"{ .ImportedMails.Count.ToString} neue Mail{If(.ImportedMails.Count > 1, "s", "")} "
          End If
          If Not String.IsNullOrEmpty(pstrPrjRepNr) Then
            .Message &= $"zu {If(Left(pstrPrjRepNr, 1) = "R", "Reparatur-", "")}Projekt {Mid(pstrPrjRepNr, 2)} "
          End If
          .Message &= "importiert."
          .ErrorCode = EnumErrorCode.Success
        End With
        Result = lResult
        Return Result

      Catch ex As System.Exception
        ' An exception discards the list built so far, so mails already passed to MailImportieren
        ' do not appear in this result.
        Result = New MailImportResult With {.ErrorCode = EnumErrorCode.CriticalError, .Message = ex.Message, .Details = ErrorHelper.GetErrMsg(ex, False)}
        Return Result
      Finally
        ' Result is either the success result or the error result set above, because Finally runs
        ' after either Return.
        If pbolRaiseEventMailImportCompleted Then RaiseEvent MailImportCompleted(Result)
      End Try
    End Function
#End Region

#Region "Start"
		Public Function Start(pDA As DataAccess,
                          pstrAdrNr As String, pstrPrjRepNr As String,
                          pbolMailUeberwachungBenutzerSpez As Boolean) As MailImportResult
      Dim Result As New MailImportResult
      Try
        ' The checks run in this order, and each early Return still passes through Finally, so the
        ' event is raised for every outcome.
        If Not OutlookHelper.IsOutlookInstalled Then
          Result = New MailImportResult() With {.ErrorCode = EnumErrorCode.OutlookNotInstalled, .Message = "Kein Outlook installiert."}
          Return Result
        End If

        Dim dbMail As New MailOrdnerRepository(pDA)
        Dim strError As String = ""
        ' The repository fills strError when reading fails; an empty strError together with
        ' Nothing means no monitored folder is configured.
        Dim mlo As MailOrdner = dbMail.GetUeberwachungsOrdner(ComputerUser, pbolMailUeberwachungBenutzerSpez, strError)
        If Not String.IsNullOrEmpty(strError) Then
          Result = New MailImportResult With {.ErrorCode = EnumErrorCode.CriticalError, .Message = "Fehler beim Lesen des Überwachungsordners aus der Datenbank", .Details = strError}
          Return Result
        End If
        If IsNothing(mlo) Then
          Result = New MailImportResult With {.ErrorCode = EnumErrorCode.ImportFolderNotFound, .Message = "Es wurde kein Überwachungsordner definiert."}
          Return Result
        End If

        ' The first character picks repair (R) or project, and the rest is the number, so R12
        ' looks up repair 12. An empty number takes the project branch.
        Dim strPrjRepSuchbegriff As String = GetPrjRepSuchbegriff(pDA, If(Left(pstrPrjRepNr, 1) = "R", True, False), Mid(pstrPrjRepNr, 2))
        Dim strImportFolderPath As String = mlo.OrdnerName
        Result = MailImport(strImportFolderPath, pstrAdrNr, pstrPrjRepNr, strPrjRepSuchbegriff)
        Return Result

      Catch ex As System.Exception
        Result = New MailImportResult() With {.ErrorCode = EnumErrorCode.CriticalError, .Message = ex.Message, .Details = ErrorHelper.GetErrMsg(ex, False)}
        Return Result
      Finally
        RaiseEvent MailImportCompleted(Result)
      End Try
    End Function

    Public Async Function StartAsync(pDA As DataAccess,
                          pstrAdrNr As String, pstrPrjRepNr As String,
                          pbolMailUeberwachungBenutzerSpez As Boolean) As Task(Of MailImportResult)
			' Runs the synchronous Start on a thread-pool thread, so MailImportCompleted is raised
			' on that thread and not on the caller's thread.
			Return Await Task.Run(Function() Start(pDA, pstrAdrNr, pstrPrjRepNr, pbolMailUeberwachungBenutzerSpez))
		End Function

#End Region

  End Class
  Public Class MailImportResult

    Public Property Details As String = ""
    ''' <summary>
    ''' Defaults to CriticalError, so a result counts as failed until a code is set explicitly;
    ''' ImportedMails starts as an empty array.
    ''' </summary>
    Public Property ErrorCode As EnumErrorCode = EnumErrorCode.CriticalError
    Public Property ImportedMails As Outlook.MailItem() = {}
    Public Property Message As String = ""

  End Class
End Namespace
