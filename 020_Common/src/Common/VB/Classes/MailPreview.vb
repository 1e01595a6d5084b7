' Extracts Outlook messages into cached HTML previews under a per-application temp folder and
' deletes them again. Each message gets a folder named from its subject and its sent or received
' time, so a second request reuses the existing MailPreview.htm. A MailItem is first saved as
' MailPreview.msg and then handled like any .msg path. The shared constructor clears old folders
' when the class is first used.
Imports System
Imports System.IO
Imports System.Reflection

Namespace Common.VB.Classes
Public Class MailPreview
  Private Shared _RootDirectory As String

  Private Shared ReadOnly Property RootDirectory As String
    Get
      If String.IsNullOrEmpty(_RootDirectory) Then
        Dim asm As Assembly = Nothing
        asm = Assembly.GetEntryAssembly
        If IsNothing(asm) Then asm = Assembly.GetExecutingAssembly
        ' Computed once from the temp path, the entry assembly's name (or this assembly's name if
        ' there is no entry assembly), then MailPreview.
        _RootDirectory = Path.GetTempPath.TrimEnd("\"c) & "\" & asm.GetName.Name & "\" & "MailPreview"
      End If

      Return _RootDirectory
    End Get
  End Property

  ''' <summary>
  ''' An exception here surfaces as a TypeInitializationException and leaves the class unusable in
  ''' that application domain.
  ''' </summary>
  Shared Sub New()
    ClearMailPreviewFolders()
  End Sub

  Private Shared Sub ClearMailPreviewFolders()
    Dim strErrMsg As String = ""

    If Directory.Exists(RootDirectory) Then
      FileHelper.DeleteObsoleteFoldersInDir(RootDirectory, New TimeSpan(7, 0, 0, 0), "*.*", strErrMsg)
      If Not (String.IsNullOrEmpty(strErrMsg)) Then Throw New Exception("Fehler beim Löschen der temporären Dateiordner in Modul MailPreview.ClearObsoleteFolders", New Exception(strErrMsg))
    End If
  End Sub

  ''' <summary>
  ''' An unreadable .msg leaves every folder in place. Otherwise the message's folder is deleted
  ''' with all its contents.
  ''' </summary>
  Public Shared Sub DeleteMailPreviewFolder(pstrMsgFilePath As String)
    Dim strFolder As String = ""

    Try

      Using message As MsgReader.Outlook.Storage.Message = New MsgReader.Outlook.Storage.Message(pstrMsgFilePath, FileAccess.Read)
        strFolder = GetMailPreviewFolderPath(message.Subject, message.SentOn?.LocalDateTime, message.ReceivedOn?.LocalDateTime)
      End Using
    Catch exMsg As Exception
      Exit Sub
    End Try

    If Directory.Exists(strFolder) Then Directory.Delete(strFolder, True)
  End Sub

  Public Shared Function GetMailPreviewFile(pMailItem As Microsoft.Office.Interop.Outlook.MailItem) As String
    Dim strMailItemFile As String = GetMailPreviewFolderPath(pMailItem.Subject,
                                                             pMailItem.SentOn,
                                                             pMailItem.ReceivedTime) & "\" &
      "MailPreview.msg"


    If Not (File.Exists(strMailItemFile)) Then
      Call Directory.CreateDirectory(Path.GetDirectoryName(strMailItemFile))
      Call pMailItem.SaveAs(strMailItemFile)
    End If

    ' The path overload reopens the saved file and derives the folder again from that file's
    ' values.
    Return GetMailPreviewFile(strMailItemFile)
  End Function

  Public Shared Function GetMailPreviewFile(pstrMsgFilePath As String) As String
    Dim strMsgPreviewFolder As String = ""

    Try

      Using message As MsgReader.Outlook.Storage.Message = New MsgReader.Outlook.Storage.Message(pstrMsgFilePath, FileAccess.Read)
        strMsgPreviewFolder = GetMailPreviewFolderPath(message.Subject, message.SentOn?.LocalDateTime, message.ReceivedOn?.LocalDateTime)
      End Using
    Catch exMsg As Exception
      Return String.Empty
    End Try

    Dim strHtFilePath As String = strMsgPreviewFolder & "\" & "MailPreview.htm"


    If Not (File.Exists(strHtFilePath)) Then
      Dim reader As MsgReader.Reader = New MsgReader.Reader()
      ' Create folder
      Call Directory.CreateDirectory(strMsgPreviewFolder)
      ' The first extracted file is taken as the body and renamed to MailPreview.htm unless the
      ' names already match case-insensitively, so the existence check above finds it next time.
      Dim fileHtFilePath As String = reader.ExtractToFolder(pstrMsgFilePath, strMsgPreviewFolder, False, False)(0)
      If UCase(fileHtFilePath) <> UCase(strHtFilePath) Then Call File.Move(fileHtFilePath, strHtFilePath)
    End If

    Return strHtFilePath
  End Function

  Private Shared Function GetMailPreviewFolderName(pstrSubject As String, pdatSentOn As Date?, pdatReceivedOn As Date?) As String
    Dim arrFileNameChars As Char() = PathHelper.ReplaceInvalidFileNameChars(If(Not String.IsNullOrEmpty(pstrSubject), pstrSubject, "kein Betreff"), "_").ToCharArray()

    For i As Integer = 0 To arrFileNameChars.Length - 1
      ' Characters with a code above 255 also become underscores.
      If arrFileNameChars(i) < ChrW(0) Or AscW(arrFileNameChars(i)) > 255 Then arrFileNameChars(i) = "_"c
    Next

    Dim strFileName As String = Left(String.Join("", New String() {New String(arrFileNameChars)}), 100).Trim()
    ' The sent time is used unless it is missing or equals the fixed tick value that also serves
    ' as the last fallback; otherwise the received time is used. Messages with the same cleaned
    ' subject and the same second share one folder.
    Dim datSentOn As Date = If(pdatSentOn.HasValue AndAlso pdatSentOn.Value <> New DateTime(1420062624000000000L), pdatSentOn.Value, If(pdatReceivedOn.HasValue, pdatReceivedOn.Value, New DateTime(1420062624000000000L)))
    Return strFileName & " " & datSentOn.ToString("yyyyMMddHHmmss")
  End Function

  Private Shared Function GetMailPreviewFolderPath(pstrSubject As String, pdatSentOn As Date?, pdatReceivedOn As Date?) As String
    Return RootDirectory & "\" & GetMailPreviewFolderName(pstrSubject, pdatSentOn, pdatReceivedOn)
  End Function

End Class
End Namespace
