Imports System.IO
Imports Dokumentenmanagement.Contract
Imports Dokumentenmanagement.Contract.Extensions
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Threading
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView

''' ---------------------------------------------------------------------------------------
''' <summary>
'''   Klasse für Prozessteuerungen
''' </summary>
''' ---------------------------------------------------------------------------------------
Public Class Processes

''' ---------------------------------------------------------------------------------------
''' <summary>
'''     Prüft, ob eine Instanz eines Prozesses läuft
''' </summary>
''' <param name="pstrProcessName">ProcessName - Name des Prozesses, ohne Suffix!</param>
''' <returns>True, wenn der Prozess läuft.</returns>
''' ---------------------------------------------------------------------------------------
   Public Shared Function ProcessIsRunning(ByVal pstrProcessName As String) As Boolean

      Dim bol As Boolean

      Try

            Dim myProcesses() As Process
            myProcesses = Process.GetProcesses
            For Each Proc As Process In myProcesses
            Dim ss As String = Proc.ProcessName
            ' Case-insensitive substring match: any process whose name contains the given text
            ' counts, so a short name can match several different programs. Returns at the first
            ' hit.
            If Proc.ProcessName.ToString.ToUpper.Contains(pstrProcessName.ToUpper) Then
               bol = True
               Return bol
            End If
         Next

         bol = False

      Catch ex As Exception
            ' Ausnahmebehandlung
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try

      ' Stays False unless a match was found; after an exception the error dialog is shown and
      ' False is returned.
      Return bol

   End Function


   Public Shared Sub KillProcess(ByVal pstrProcessName As String,
                                 Optional ByVal pbolKillMultipleTasks As Boolean = False)

      Dim intCount As Integer = 0


      ' A denied Kill, e.g. of another user's process, is logged and the loop goes on with the
      ' later matching processes; any other exception ends the loop silently.
      Try

         Dim myProcesses() As Process
         myProcesses = Process.GetProcesses
         For Each Proc As Process In myProcesses
            ' Unlike ProcessIsRunning this is a case-insensitive prefix match on the process name.
            If Proc.ProcessName.ToString.ToUpper.StartsWith(pstrProcessName.ToUpper) Then
               intCount += 1
               ' With pbolKillMultipleTasks the first match in enumeration order survives and
               ' every later one is killed, e.g. three matches leave one running; without it every
               ' match is killed.
               If (pbolKillMultipleTasks And intCount > 1) Or Not pbolKillMultipleTasks Then
                  Try
                     Proc.Kill()
                  Catch exKill As Exception
                     Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(exKill, False), TraceEventType.Warning, "")
                  End Try
               End If
            End If
         Next

      Catch ex As Exception
         ' Ausnahmebehandlung
      End Try

   End Sub

   ''' ---------------------------------------------------------------------------------------
   ''' <summary>
   ''' Startet ein Programm mit den übergebenen Parametern
   ''' </summary>
   ''' <param name="pstrProcessName">Name des ausführbaren Programms</param>
   ''' <param name="pstrArguments">Aufrufparameter</param>
   ''' <param name="pbolWaitForExit">warten beim Beenden des Programms; ExitCode wird zurückgegeben!</param>
   ''' <param name="pintExitCode">zurückgegebner ExitCode</param>
   ''' ---------------------------------------------------------------------------------------
   Public Shared Sub StartProcess(ByVal pstrProcessName As String,
                                  ByVal pstrArguments As String,
                                  ByVal pbolWaitForExit As Boolean,
                                  ByRef pintExitCode As Integer,
                                  Optional ByVal pbolCreateNoWindow As Boolean = False)

      Try

         Using myProcess As New Process
         With myProcess
            .StartInfo.FileName = pstrProcessName
            .StartInfo.Arguments = pstrArguments
            .StartInfo.CreateNoWindow = pbolCreateNoWindow
            .Start()
            ' pintExitCode is written only when waiting; otherwise, or if starting fails, it keeps
            ' the caller's value.
            If pbolWaitForExit Then
               .WaitForExit()
               If myProcess.HasExited Then
                  pintExitCode = myProcess.ExitCode
               End If
            End If
         End With
         End Using

      Catch ex As Exception
         ' Ausnahmebehandlung
         Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try

   End Sub


End Class


''' Application Result
Public Class DokuManServiceResult

  ''' <summary>
  ''' Anwendungs- Ergebnis des Aufrufes im Servicelayer
  ''' </summary>
  Public Enum ResultCode
    ''' <summary>
    ''' Ok ausgeführt
    ''' </summary>
    OK

    ''' <summary>
    ''' Der Benutzer hat den Vorgang abgebrochen
    ''' </summary>
    Cancel

    ''' <summary>
    ''' Ein Fehler ist im Ablauf aufgetreten
    ''' </summary>
    [Error]
  End Enum

  ''' <summary>
  ''' Detailbeschreibung (diese wird als Details beim Messagebox anzeigen angezeigt)
  ''' </summary>
  Public Property Details As String

  ''' <summary>
  ''' Beschreibung des Ergebnis und die Details (diese wird als Message beim Messagebox anzeigen angezeigt)
  ''' </summary>
  Public Property Message As String

  ''' <summary>
  ''' Anwendungs- Ergebnis des Aufrufes im Servicelayer
  ''' </summary>
  Public Property Result As ResultCode

  ''' <summary>
  ''' Konstruktor der Service Result Class
  ''' </summary>
  ''' <param name="penuResult">Service Result - Code</param>
  Public Sub New(penuResult As ResultCode)
    ' Only the result code is set; Message and Details start as Nothing, so ShowMsg shows nothing
    ' until Message is filled.
    Result = penuResult
  End Sub

  ''' <summary>
  ''' Info anzeigen im Messagebox
  ''' </summary>
  Public Sub ShowMsg(pstrAppName As String)

    ' An empty message suppresses the dialog for every result code, including Error.
    If String.IsNullOrEmpty(Message) Then
      Return
    End If

    ' Cancel is displayed like OK, with the information icon and the Hinweis caption.
    Dim img As MessageBoxImage = If(Result = ResultCode.Error, MessageBoxImage.Error, MessageBoxImage.Information)
    Dim caption As String = pstrAppName & " - " & If(Result = ResultCode.Error, "Fehlermeldung", "Hinweis")
    ' Without details the plain WPF MessageBox is used; with details CdMsgBox receives them under
    ' the label Details.
    If String.IsNullOrEmpty(Details) Then
      MessageBox.Show(Message, caption, MessageBoxButton.OK, img)
    Else
      Common.VB.Dialogs.CdMsgBox.ShowMsg(Message, caption, Details, "Details", MessageBoxButton.OK, img, MessageBoxResult.None)
    End If
  End Sub


End Class

''' <summary>
''' Same result with a typed payload; the constructor does not set PayLoad.
''' </summary>
Public Class DokuManServiceResult(Of TPayLoad)

  Inherits DokuManServiceResult

  ''' <summary>
  ''' Nutzdaten (Rückgabewert)
  ''' </summary>
  Public Property PayLoad As TPayLoad

  ''' <summary>
  ''' Konstruktor der Service Result Class
  ''' </summary>
  ''' <param name="penuResult">Service Result - Code</param>
  Public Sub New(penuResult As ResultCode)
    MyBase.New(penuResult)

  End Sub
End Class

Public Class NoWorkSlotUrlPlaner
  Inherits Slot

  Public Sub New(ByVal start As DateTime, ByVal [end] As DateTime)
    MyBase.New(start, [end])
  End Sub

  ''' <summary>
  ''' Returns the same subclass so copies keep their type; CopyFrom takes over the remaining slot
  ''' state from this instance.
  ''' </summary>
  Public Overrides Function Copy() As Slot
    Dim clone As New NoWorkSlotUrlPlaner([Start], [End])
    clone.CopyFrom(Me)
    Return clone
  End Function

End Class

''' ---------------------------------------------------------------------------------------------------------------------
''' <summary>
'''   Klasse wird für die Anzeige der Sachvorhalte aus Verzeichnis. Nach MW-Abrechnungen wurde gesucht.
''' </summary>
''' ---------------------------------------------------------------------------------------------------------------------
Public Class ScanDirectories

   ''' <summary>
   '''   Liste der Modeldaten der Sachvorhalte
   ''' </summary> 
   Private Shared _DirList As List(Of String)

   ''' <summary>
   '''   alle Sachvorhalte mit Suchkriterien
   ''' </summary> 
   Private Shared _FileListInfos As List(Of IO.FileInfo)

   Private Shared _Extensions() As String

   ''' ---------------------------------------------------------------------------------------------------------------------
   ''' <summary>
   '''   Startet die Scan-Routine in einem Verzeichnis.
   ''' </summary>
   ''' <param name="pstrPath">Pfad</param>
   ''' <param name="pstrExtensions">Dateiendungen</param>
   ''' <returns>Liste der Sachvorhalte</returns>
   ''' ---------------------------------------------------------------------------------------------------------------------
   Public Shared Function StartScan(ByVal pstrPath As String,
                                ByVal pstrExtensions As String()) As List(Of IO.FileInfo)

      ' All scan state lives in shared fields: each call replaces the lists, and GetFiles,
      ' ProcessDirectory and ProcessFile need StartScan to have set them first. A list returned
      ' earlier is not touched by a later scan.
      _Extensions = pstrExtensions

      Dim z As Integer = 0
      _DirList = New List(Of String)
      _FileListInfos = New List(Of IO.FileInfo)
      GetFiles(pstrPath)

      For Each fii As IO.FileInfo In _FileListInfos
         If Array.IndexOf(pstrExtensions, fii.Extension.ToUpper) >= 0 Then z += 1
      Next

      Return _FileListInfos
   End Function


   ''' <summary>
   '''   Durchsuchen der Dateien 
   ''' </summary>
   ''' <param name="path">Vorgabepfad</param>
   Public Shared Sub GetFiles(ByVal path As String)


      ' The start path may be a single file or a directory; if it is neither, the result stays
      ' empty.
      If File.Exists(path) Then
         ' This path is a file
         ProcessFile(path)
      ElseIf Directory.Exists(path) Then
         ' This path is a directory
         ProcessDirectory(path)
      End If

   End Sub

   ''' <summary>
   '''   Durchsucht ein Verzeichnis samt Unterverzeichnissen
   ''' </summary>
   ''' <param name="targetDirectory">Vorgabeverzeichnis</param>
   Public Shared Sub ProcessDirectory(ByVal targetDirectory As String)

      ' Erst in aktuellem Pfad suchen
      Dim fileEntries As String() = Directory.GetFiles(targetDirectory)
      For Each fileName As String In fileEntries
         ProcessFile(fileName)
      Next

      ' Dann in Unterpfaden suchen:
      Dim subdirectoryEntries As String() = Directory.GetDirectories(targetDirectory)
      ' Depth-first: files of a directory come before those of its subdirectories, and each
      ' subdirectory is recorded in _DirList before it is searched.
      For Each subdirectory As String In subdirectoryEntries
         _DirList.Add(subdirectory)
         ' An exception from Directory.GetFiles or GetDirectories, such as a denied folder, is not
         ' caught here and ends the whole scan.
         ProcessDirectory(subdirectory)
      Next

   End Sub


   ''' <summary>
   '''   Fund eines Sachvorhaltes. Ggf. die Datei als Sachvorhalt verarbeiten.
   ''' </summary>
   ''' <param name="path">Dateipfad</param>
   Public Shared Sub ProcessFile(ByVal path As String)

      Dim fi As FileInfo = New FileInfo(path)

      ' Extension keeps its leading dot and is upper-cased, so wanted extensions must be given
      ' like ".PDF": "report.pdf" yields ".PDF", while ".pdf" in the array never matches.
      If Array.IndexOf(_Extensions, fi.Extension.ToUpper) >= 0 Then
         _FileListInfos.Add(fi)
      End If

   End Sub

End Class
