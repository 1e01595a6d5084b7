' Writes trace output as XML to a log file whose path may contain %temp%, %velvelor%, %computer%,
' %user% and %apppath% placeholders, and copies the file aside and truncates it once it passes a
' configured size. CdTraceListener opens the file itself, and every trace override runs
' CheckFileSize before the base class writes the entry. Logger keeps a locked, name-keyed registry
' of TraceSource objects and sends messages to a named source or to the current default.
' TraceSourceHelper builds a TraceSource with its own SourceSwitch, so callers can register it
' with Logger.
Imports System.Reflection
Imports System.Diagnostics
Imports System.IO
Imports System.Configuration

Namespace Common.VB.Classes.Logging
  Public Class CdTraceListener
    Inherits XmlWriterTraceListener
    ''' <summary>
    ''' Name of the configuration attribute that sets the size limit. GetSupportedAttributes
    ''' declares it and LoadAttributes reads it.
    ''' </summary>
    Private Const MaxFileSizeMBAttribute As String = "maxFileSizeMB"
    Private Shared _AppPath As String = ""
    Private Shared _VelvelorPathServer As String = ""

    ''' <summary>
    ''' Resolves the directory of the entry assembly. It falls back to the executing assembly when
    ''' there is no entry assembly, for example when a host process has none. The result is cached
    ''' only when it is non-empty, so an empty result is worked out again on the next access.
    ''' </summary>
    Private Shared ReadOnly Property AppPath() As String
      Get
        If String.IsNullOrEmpty(_AppPath) Then
          Dim objAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetEntryAssembly()

          If IsNothing(objAssembly) Then objAssembly = System.Reflection.Assembly.GetExecutingAssembly()
          _AppPath = If(IsNothing(objAssembly), String.Empty, Path.GetDirectoryName(objAssembly.Location))
        End If

        Return _AppPath
      End Get
    End Property

    ''' <summary>
    ''' A value of 0 or less turns the size check off. If the maxFileSizeMB attribute is present,
    ''' LoadAttributes overwrites any value set through the property.
    ''' </summary>
    Private _MaxFileSizeMB As Integer = 0
    Public Property MaxFileSizeMB() As Integer
      Get
        Return _MaxFileSizeMB
      End Get
      Set(value As Integer)
        _MaxFileSizeMB = value
      End Set
    End Property

    ''' <summary>
    ''' The registry value is cached only when it is non-empty, so an absent value causes a new
    ''' registry read on every access.
    ''' </summary>
    Private Shared ReadOnly Property VelvelorPathServer() As String
      Get
        If String.IsNullOrEmpty(_VelvelorPathServer) Then
          _VelvelorPathServer = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)
          ' A missing registry value leaves an empty string rather than Nothing. %velvelor% then
          ' expands to nothing.
          _VelvelorPathServer = If(_VelvelorPathServer, "")
        End If
        Return _VelvelorPathServer
      End Get
    End Property

    ''' <summary>
    ''' Placeholders are replaced case-sensitively, and trailing backslashes are trimmed so that
    ''' "%temp%\app.log" yields exactly one separator. The base class gets an empty name, and Writer
    ''' is replaced below with a stream opened here.
    ''' </summary>
    Public Sub New(ByVal filename As String)
      MyBase.New(String.Empty)

      Dim correctedFileName As String = filename.Replace("%temp%", Path.GetTempPath().TrimEnd("\"c))
      correctedFileName = correctedFileName.Replace("%velvelor%", VelvelorPathServer.TrimEnd("\"c))
      correctedFileName = correctedFileName.Replace("%computer%", Environment.MachineName)
      correctedFileName = correctedFileName.Replace("%user%", Environment.UserName)
      correctedFileName = correctedFileName.Replace("%apppath%", AppPath.TrimEnd("\"c))

      ' A bare file name has an empty directory part and is opened relative to the current
      ' directory without creating anything.
      Dim strDirectory As String = Path.GetDirectoryName(correctedFileName)
      If Not String.IsNullOrEmpty(strDirectory) AndAlso Not Directory.Exists(strDirectory) Then
        Directory.CreateDirectory(strDirectory)
      End If
      ' FileShare.ReadWrite lets CheckFileSize open the same file for copying while this stream
      ' stays open. AutoFlush keeps FileInfo.Length up to date with everything written so far.
      Dim objFileStream As New FileStream(correctedFileName, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
      Writer = New StreamWriter(objFileStream) With {
        .AutoFlush = True
                }
    End Sub

    ''' <summary>
    ''' Runs before every entry. When the file exceeds the limit, it copies the file to a backup,
    ''' reopens the file truncated, writes a notice and then reopens it for appending.
    ''' </summary>
    Private Sub CheckFileSize(ByVal eventCache As TraceEventCache, source As String)
      LoadAttributes()

      ' The casts assume Writer is still the StreamWriter over a FileStream set by the constructor
      ' or by an earlier rollover. Any other writer raises InvalidCastException.
      Dim sw As StreamWriter = DirectCast(Writer, StreamWriter)
      Dim fs As FileStream = DirectCast(sw.BaseStream, FileStream)

      Dim strCurDateiname As String = fs.Name
      If (File.Exists(strCurDateiname)) And _MaxFileSizeMB > 0 Then
        ' Converts megabytes to bytes in Long arithmetic. For example, 5 becomes 5 * 1024 * 1024 =
        ' 5,242,880, and rollover starts once the file is larger than that.
        Dim lngCurMaxFileSize As Long = CLng(_MaxFileSizeMB) * 1024 * 1024
        Dim fi As New FileInfo(strCurDateiname)
        If (fi.Length > lngCurMaxFileSize) Then
          ' For example, C:\Logs\app.svclog is backed up as C:\Logs\app.bak.svclog.
          ' FileMode.Create overwrites any earlier backup, so only one backup generation is kept.
          Dim backupFileName As String = Path.GetDirectoryName(strCurDateiname) & "\" & Path.GetFileNameWithoutExtension(strCurDateiname) & ".bak" & Path.GetExtension(strCurDateiname)
          Using objSource As New FileStream(strCurDateiname, FileMode.Open, FileAccess.Read, FileShare.ReadWrite),
                objTarget As New FileStream(backupFileName, FileMode.Create, FileAccess.Write)
            objSource.CopyTo(objTarget)
          End Using
          fs.Close()

          ' FileMode.Create truncates the log to zero length before the notice is written.
          fs = New FileStream(strCurDateiname, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
          Writer = New StreamWriter(fs) With { .AutoFlush = True }

          Dim strMessage As String = "Protokolldatei am: " & System.DateTime.Today.ToString("dd.MM.yyyy") & " geleert, da max. Größe (" & _MaxFileSizeMB.ToString & " MB) überschritten war."
          ' Calls MyBase directly so that writing the notice does not re-enter CheckFileSize.
          MyBase.TraceEvent(eventCache, source, TraceEventType.Information, 8, strMessage)

          fs.Close()
          ' Reopens in Append mode, the same mode the constructor uses, for the entries that
          ' follow.
          fs = New FileStream(strCurDateiname, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
          Writer = New StreamWriter(fs) With { .AutoFlush = True }
        End If
      End If
    End Sub

    ''' <summary>
    ''' Declaring maxFileSizeMB here lets the configuration system accept the attribute on this
    ''' listener and place it in Attributes.
    ''' </summary>
    Protected Overrides Function GetSupportedAttributes() As String()
      Return New String() {MaxFileSizeMBAttribute}
    End Function

    ''' <summary>
    ''' The configuration system fills Attributes only after construction, so reading is deferred to
    ''' the first trace call. The Static flag is per instance and is set before parsing, so an
    ''' unparseable value throws once and is not read again.
    ''' </summary>
    Private Sub LoadAttributes()
      Static initialized As Boolean = False
      If Not initialized Then
        initialized = True

        If Attributes.ContainsKey(MaxFileSizeMBAttribute) Then
          Dim attrValue = Me.Attributes(MaxFileSizeMBAttribute)

          If Not String.IsNullOrEmpty(attrValue) Then
            Dim intValue As Integer = 0
            If Integer.TryParse(attrValue, intValue) Then
              _MaxFileSizeMB = intValue
            Else
              Throw New ConfigurationErrorsException(String.Format("Trace listener {0} has an unparseable configuration attribute maxFileSizeMB. The value ""{1}"" cannot be parsed.", Name, attrValue))
            End If
          End If
        End If
      End If
    End Sub

    ''' <summary>
    ''' Each trace override follows the same pattern: check the size, then delegate unchanged to the
    ''' base writer.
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

    Public Overrides Sub TraceTransfer(ByVal eventCache As TraceEventCache, ByVal source As String, ByVal id As Integer, ByVal message As String, ByVal relatedActivityId As Guid)
      CheckFileSize(eventCache, source)
      MyBase.TraceTransfer(eventCache, source, id, message, relatedActivityId)
    End Sub


  End Class

  ''' <summary>
  ''' All access to the shared dictionary and the default name happens under _SyncObj, so sources
  ''' can be added and written from several threads.
  ''' </summary>
  Public Class Logger
    Private Shared _DefaultTraceSourceName As String = "DefaultSource"

    Private Shared _SyncObj As New Object
    Private Shared _TraceSourceDict As New Dictionary(Of String, TraceSource)

    ''' <summary>
    ''' Fügt eine neue TraceSource zur internen Verwaltung hinzu und verwaltet zusätzlich 
    ''' noch, welches die jeweilige Default-TraceSource ist.
    ''' </summary>
    ''' <param name="pTraceSource">Die hinzu zufügende TraceSource</param>
    ''' <param name="pbolIsDefault">Flag, ob die TraceSource als Default-TraceSource gelten soll</param>
    Public Shared Sub AddTraceSource(ByVal pTraceSource As TraceSource, ByVal pbolIsDefault As Boolean)
      SyncLock _SyncObj
        If IsNothing(pTraceSource) Then Throw New NullReferenceException("Logger.AddTraceSource: TraceSource darf nicht NULL sein.")
        If String.IsNullOrEmpty(pTraceSource.Name) Then
          Throw New InvalidOperationException("Logger.AddTraceSource: TraceSource-Name darf nicht leer sein.")
        End If

        ' The indexer replaces an existing source that has the same name instead of throwing.
        _TraceSourceDict(pTraceSource.Name) = pTraceSource

        If pbolIsDefault Then _DefaultTraceSourceName = pTraceSource.Name
      End SyncLock
    End Sub
    ''' <summary>
    ''' Closes each registered source but leaves it in the dictionary, where WriteEntry will still
    ''' find it.
    ''' </summary>
    Public Shared Sub CloseTraceSources()
      SyncLock _SyncObj
        For Each source In _TraceSourceDict.Values
          source.Close()
        Next
      End SyncLock
    End Sub

    ''' <summary>
    ''' An empty name selects the current default, which is "DefaultSource" until a source is added
    ''' as the default. An unknown name creates a TraceSource with that name and caches it for later
    ''' calls.
    ''' </summary>
    Public Shared Sub WriteEntry(ByVal pstrMessage As String, ByVal penuSeverity As TraceEventType, Optional ByVal pstrTraceSourceName As String = "")
      SyncLock _SyncObj
        Dim strTraceSourceName As String = If(Not String.IsNullOrEmpty(pstrTraceSourceName), pstrTraceSourceName, _DefaultTraceSourceName)

        Dim oTraceSource As TraceSource = Nothing
        _TraceSourceDict.TryGetValue(strTraceSourceName, oTraceSource)

        If IsNothing(oTraceSource) Then
          oTraceSource = New TraceSource(strTraceSourceName)
          _TraceSourceDict.Add(strTraceSourceName, oTraceSource)
        End If

        ' The severity is also passed as the event id, so a Warning entry carries id 4.
        oTraceSource.TraceEvent(penuSeverity, penuSeverity, pstrMessage)

      End SyncLock
    End Sub
  End Class

  Public Class TraceSourceHelper
    ''' <summary>
    ''' Builds a source whose switch level comes from pstrDefaultSwitchValue, for example "Warning".
    ''' By default it removes the listener named "Default", so output goes only to the listeners
    ''' that are added.
    ''' </summary>
    Public Shared Function CreateTraceSource(ByVal pstrTraceSourceName As String, ByVal pstrSwitchName As String, ByVal pstrDefaultSwitchValue As String, Optional ByVal pbolRemoveDefaultTraceListener As Boolean = True) As TraceSource
      Dim oTraceSource As New TraceSource(pstrTraceSourceName) With {
        .Switch = New SourceSwitch(pstrSwitchName, pstrDefaultSwitchValue)
      }
      If pbolRemoveDefaultTraceListener Then oTraceSource.Listeners.Remove("Default")

      Return oTraceSource
    End Function
  End Class
End Namespace
