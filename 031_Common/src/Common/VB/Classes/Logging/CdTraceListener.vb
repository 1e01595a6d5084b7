' Writes trace output as XML to a file whose path is built from placeholders, and can rotate that
' file when it grows past a configured size. The constructor expands the placeholders from the
' temp folder, a registry path, the machine and user names and the application folder. It then
' creates the directory and opens an appending, auto-flushing writer. Every overridden trace
' method first calls CheckFileSize. That method loads the maxFileSizeMB attribute once per
' instance and, when the file exceeds the limit, copies it to a .bak file, truncates it and logs a
' notice. The two shared path properties are computed lazily and cached for all instances.
Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32

Namespace Common.VB.Classes.Logging
''' <summary>
''' Erweitert TraceListener um eigenen Dateinamen-Pfad inkl. Platzhalter
''' </summary>
Public Class CdTraceListener
  Inherits XmlWriterTraceListener

#Region "Konstanten"

  ''' <summary>
  ''' Attribut zum Festlegen der maximalen Dateigröße in MB
  ''' </summary>
  ''' <remarks>Default: Kein Limit</remarks>
  Private Const MaxFileSizeMBAttribute As String = "maxFileSizeMB"

#End Region

#Region "Felder und Properties"

  ''' <summary>
  ''' Basis-Pfad der Anwendung
  ''' </summary>
  ''' <remarks></remarks>
  Private Shared _AppPath As String = ""
  ''' <summary>
  ''' Falls back to the executing assembly when GetEntryAssembly returns Nothing, which can happen
  ''' when the process was not started from a managed executable. An empty result is not cached, so
  ''' it is computed again on the next access.
  ''' </summary>
  Private Shared ReadOnly Property AppPath As String
    Get
      If String.IsNullOrEmpty(_AppPath) Then
        Dim entryAssembly As Assembly = Assembly.GetEntryAssembly()
        If IsNothing(entryAssembly) Then
          entryAssembly = Assembly.GetExecutingAssembly()
        End If
        _AppPath = If(IsNothing(entryAssembly), String.Empty, Path.GetDirectoryName(entryAssembly.Location))
      End If
      Return _AppPath
    End Get
  End Property
  ''' <summary>
  ''' Aus Registry ausgelesener Velvelor-Pfad des lokalen Servers
  ''' </summary>
  Private Shared _VelvelorPathServer As String = ""
  Private Shared ReadOnly Property VelvelorPathServer As String
    Get
      If String.IsNullOrEmpty(_VelvelorPathServer) Then
        _VelvelorPathServer = RegistryHelper.GetRegString32(RegistryHive.LocalMachine,
                                                           "Software\Codex\Pfade",
                                                           "Velvelor",
                                                           False)
        ' Nothing becomes "" so the constructor's TrimEnd call never receives Nothing. Because
        ' only non-empty values stay cached, a missing entry is read from the registry again on
        ' each access.
        _VelvelorPathServer = If(_VelvelorPathServer, "")
      End If
      Return _VelvelorPathServer
    End Get
  End Property

  ''' <summary>
  ''' Maximale Dateigröße in MB
  ''' </summary>
  Public Property MaxFileSizeMB As Integer = 0

#End Region

#Region "Konstruktoren"

  ''' <summary>
  ''' Konstruktor mit Dateiname inkl. Platzhalter
  ''' </summary>
  ''' <param name="filename"></param>
  ''' <remarks>Mögliche Platzhalter:
  ''' %apppath% -> Applikations-Verzeichnis
  ''' %velvelor% -> Velvelor-Pfad des lokalen Servers
  ''' %temp% -> Temporäres Verzeichnis (z.B. "C:\Users\Benutzer\AppData\Local\Temp")
  ''' %computer% -> Aktueller Computer-Name
  ''' %user% -> Aktueller Benutzer
  ''' z.B. CdTraceListener("%temp%\WinArchiv.log")</remarks>
  Public Sub New(ByVal filename As String)
    'Leerer Konstruktor-Aufruf der Eltern-Klasse, Werte werden danach eingefügt.
    MyBase.New(String.Empty)

    'Platzhalter ersetzen
    Dim strDict = filename.Replace("%temp%", Path.GetTempPath().TrimEnd("\"c))
    ' Replace is case-sensitive, so only the lower-case placeholders are expanded. Trailing
    ' backslashes are trimmed so that "%temp%\a.log" with a temp path of "C:\Temp\" yields
    ' "C:\Temp\a.log"; with no registry value, "%velvelor%\a.log" becomes "\a.log".
    strDict = strDict.Replace("%velvelor%", VelvelorPathServer.TrimEnd("\"c))
    strDict = strDict.Replace("%computer%", Environment.MachineName)
    strDict = strDict.Replace("%user%", Environment.UserName)
    strDict = strDict.Replace("%apppath%", AppPath.TrimEnd("\"c))

    'Verzeichnis erzeugen, falls nicht vorhanden
    Dim strDictPath As String = Path.GetDirectoryName(strDict)
    ' A bare file name has no directory part and opens relative to the working directory.
    ' CreateDirectory builds any missing parent folders too.
    If Not String.IsNullOrEmpty(strDictPath) AndAlso Not Directory.Exists(strDictPath) Then
      Directory.CreateDirectory(strDictPath)
    End If

    'Stream erzeugen
    Dim stream As New FileStream(strDict, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
    ' FileMode.Append creates a missing file and keeps earlier entries, and FileShare.ReadWrite
    ' lets other handles open the same file. AutoFlush pushes each entry to disk, so the length
    ' that CheckFileSize reads through FileInfo is current.
    Me.Writer = New StreamWriter(stream) With {.AutoFlush = True}
  End Sub

#End Region

#Region "Private Methoden"

  ''' <summary>
  ''' Runs before every overridden trace call. Attributes are read here rather than in the
  ''' constructor because the configuration system fills them in only after construction.
  ''' </summary>
  Private Sub CheckFileSize(ByVal eventCache As TraceEventCache, ByVal source As String)
    LoadAttributes()
    ' Relies on Writer still being the StreamWriter over a FileStream that the constructor or this
    ' method created.
    Dim stream As FileStream = DirectCast(DirectCast(Me.Writer, StreamWriter).BaseStream, FileStream)
    Dim strPath As String = stream.Name
    ' A limit of zero or below, which is the default, turns rotation off.
    If File.Exists(strPath) And _MaxFileSizeMB > 0 Then
      ' For example, 5 MB gives 5 * 1024 * 1024 = 5242880 bytes. The product is computed as
      ' Long, so values of 2048 and above are allowed.
      Dim maxSize As Long = CLng(_MaxFileSizeMB) * 1024 * 1024
      Dim fileInfoLog As New FileInfo(strPath)
      ' Only a length strictly above the limit rotates, so at 5 MB a file of exactly 5242880 bytes
      ' is kept.
      If fileInfoLog.Length > maxSize = True Then
        ' For "C:\Logs\app.log" this gives "C:\Logs\app.bak.log". Copy overwrites it, so only the
        ' latest backup remains.
        Dim backupPath As String = Path.GetDirectoryName(strPath) &
                                   "\" &
                                   Path.GetFileNameWithoutExtension(strPath) &
                                   ".bak" &
                                   Path.GetExtension(strPath)
        File.Copy(strPath, backupPath, True)
        stream.Close()
        ' FileMode.Create truncates the log to zero bytes.
        stream = New FileStream(strPath, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
        Me.Writer = New StreamWriter(stream) With {.AutoFlush = True}
        Dim message As String = "Protokolldatei am: " &
                                Date.Today.ToString("dd.MM.yyyy") &
                                " geleert, da max. Größe (" &
                                _MaxFileSizeMB.ToString() &
                                " MB) überschritten war."
        ' Calls the base method directly, so the notice becomes the first entry of the emptied
        ' file without re-entering CheckFileSize.
        MyBase.TraceEvent(eventCache, source, TraceEventType.Information, 8, message)
        stream.Close()
        ' Reopens in the same append mode the constructor uses, so following entries go after the
        ' notice.
        stream = New FileStream(strPath, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
        Me.Writer = New StreamWriter(stream) With {.AutoFlush = True}
      End If
    End If
  End Sub

#End Region

#Region "Overrides"

  ''' <summary>
  ''' The configuration system rejects listener attributes not listed here, so maxFileSizeMB must be
  ''' declared to be accepted.
  ''' </summary>
  Protected Overrides Function GetSupportedAttributes() As String()
    Return New String() {MaxFileSizeMBAttribute}
  End Function

  Private Sub LoadAttributes()
    ' A Static local in an instance method is kept per instance, so each listener parses its
    ' attributes once. The flag is set before parsing, so an unparseable value such as "abc"
    ' throws only from the first trace call, and later calls leave the limit at 0.
    Static attributesLoaded As Boolean = False
    If Not attributesLoaded Then
      attributesLoaded = True

      If Me.Attributes.ContainsKey(MaxFileSizeMBAttribute) AndAlso
            Not String.IsNullOrEmpty(Me.Attributes(MaxFileSizeMBAttribute)) Then
        Dim logMaxFileSizeMBString As String = Me.Attributes(MaxFileSizeMBAttribute)
        Dim logMaxFileSizeMBInt As Integer = 0
        If Integer.TryParse(logMaxFileSizeMBString, logMaxFileSizeMBInt) Then
          _MaxFileSizeMB = logMaxFileSizeMBInt
        Else
          Throw New System.Configuration.ConfigurationErrorsException(
            String.Format("Trace listener {0} has an unparseable configuration attribute maxFileSizeMB. The value ""{1}"" cannot be parsed.",
                          Name, logMaxFileSizeMBString))
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' This and the following overrides each run the size check before delegating to
  ''' XmlWriterTraceListener. Write and WriteLine are not overridden, so calls to them skip the
  ''' check.
  ''' </summary>
  Public Overrides Sub TraceData(ByVal eventCache As TraceEventCache, ByVal source As String, ByVal eventType As TraceEventType, ByVal id As Integer, ByVal data As Object)
    CheckFileSize(eventCache, source)
    MyBase.TraceData(eventCache, source, eventType, id, data)
  End Sub

  Public Overrides Sub TraceData(ByVal eventCache As TraceEventCache, ByVal source As String, ByVal eventType As TraceEventType, ByVal id As Integer, ByVal ParamArray data() As Object)
    CheckFileSize(eventCache, source)
    MyBase.TraceData(eventCache, source, eventType, id, data)
  End Sub

  Public Overrides Sub TraceEvent(ByVal eventCache As TraceEventCache, ByVal source As String, ByVal eventType As TraceEventType, ByVal id As Integer)
    CheckFileSize(eventCache, source)
    MyBase.TraceEvent(eventCache, source, eventType, id)
  End Sub

  Public Overrides Sub TraceEvent(ByVal eventCache As TraceEventCache, ByVal source As String, ByVal eventType As TraceEventType, ByVal id As Integer, ByVal format As String, ByVal ParamArray args() As Object)
    CheckFileSize(eventCache, source)
    MyBase.TraceEvent(eventCache, source, eventType, id, format, args)
  End Sub

  Public Overrides Sub TraceEvent(ByVal eventCache As TraceEventCache, ByVal source As String, ByVal eventType As TraceEventType, ByVal id As Integer, ByVal message As String)
    CheckFileSize(eventCache, source)
    MyBase.TraceEvent(eventCache, source, eventType, id, message)
  End Sub

  ''' <summary>
  ''' Activity transfers are checked the same way, so they can also trigger a rotation.
  ''' </summary>
  Public Overrides Sub TraceTransfer(ByVal eventCache As TraceEventCache, ByVal source As String, ByVal id As Integer, ByVal message As String, ByVal relatedActivityId As Guid)
    CheckFileSize(eventCache, source)
    MyBase.TraceTransfer(eventCache, source, id, message, relatedActivityId)
  End Sub

#End Region

End Class
End Namespace
