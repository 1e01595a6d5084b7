' Trace listener that writes its base class's XML trace output to a file named by a path with
' placeholders, and keeps that file from growing past a configured size. The constructor expands
' the placeholders, creates the folder and opens the file for appending. The shared AppPath and
' VelvelorPathServer properties supply two of the placeholder values and cache them. Every
' overridden trace call runs CheckFileSize before the base writes, and CheckFileSize first runs
' LoadAttributes. As a result, the maxFileSizeMB attribute is read and the size is checked once
' per instance, at its first trace call.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Diagnostics
Imports System.IO
Imports System.Reflection

Namespace Common.VB.Classes.Logging
    ''' <summary>
    ''' XML trace listener that writes to a file whose path may contain %temp%, %velvelor%,
    ''' %computer%, %user% and %apppath%. At the first trace call of each instance, a file larger
    ''' than maxFileSizeMB is copied to a .bak file and then emptied.
    ''' </summary>
    Public Class CdTraceListener
        Inherits XmlWriterTraceListener

        Private Const MaxFileSizeMBAttribute As String = "maxFileSizeMB"
        Private Shared _AppPath As String = ""
        Private Shared _VelvelorPathServer As String = ""
        ''' <summary>
        ''' Folder of the entry assembly, or of the assembly holding this class when there is no
        ''' entry assembly; cached in a shared field, though an empty result is worked out again on
        ''' the next read.
        ''' </summary>
        Private Shared ReadOnly Property AppPath As String
            Get
                If (String.IsNullOrEmpty(_AppPath)) Then
                    Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetEntryAssembly()
                    If IsNothing(asm) Then
                        asm = System.Reflection.Assembly.GetExecutingAssembly()
                    End If
                    _AppPath = If(asm IsNot Nothing, System.IO.Path.GetDirectoryName(asm.Location), String.Empty)
                End If
                Return _AppPath
            End Get
        End Property

        ''' <summary>
        ''' Zero or a negative value turns the size check off; LoadAttributes overwrites it at the
        ''' first trace call when the maxFileSizeMB attribute holds a number.
        ''' </summary>
        Private _MaxFileSizeMB As Integer = 0
        Public Property MaxFileSizeMB As Integer
            Get
                Return _MaxFileSizeMB
            End Get
            Set(value As Integer)
                _MaxFileSizeMB = value
            End Set
        End Property

        ''' <summary>
        ''' A missing registry value is stored as an empty string. That value is looked up again on
        ''' the next call and makes %velvelor% expand to nothing.
        ''' </summary>
        Private Shared ReadOnly Property VelvelorPathServer As String
            Get
                If (String.IsNullOrEmpty(_VelvelorPathServer)) Then
                    ' A Nothing result becomes an empty string so that TrimEnd and Replace in the
                    ' constructor always get a string.
                    _VelvelorPathServer = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)
                    If (_VelvelorPathServer Is Nothing) Then
                        _VelvelorPathServer = ""
                    End If
                End If
                Return _VelvelorPathServer
            End Get
        End Property

        Public Sub New(filename As String)
            MyBase.New(String.Empty)
            Dim Writer As TextWriter = Nothing
            ' String.Replace matches case-sensitively, so %TEMP% stays as written; trailing
            ' backslashes are trimmed so "%temp%\app.log" gets one separator. Each value is
            ' computed before its Replace runs, so the registry and assembly lookups happen even
            ' when the name has no such placeholder.
            Dim strFilePath As String = filename.Replace("%temp%", System.IO.Path.GetTempPath.TrimEnd("\"c))
            strFilePath = strFilePath.Replace("%velvelor%", VelvelorPathServer.TrimEnd("\"c))
            strFilePath = strFilePath.Replace("%computer%", Environment.MachineName)
            strFilePath = strFilePath.Replace("%user%", Environment.UserName)
            strFilePath = strFilePath.Replace("%apppath%", AppPath.TrimEnd("\"c))
            ' A bare file name has no folder part, so nothing is created and the file opens
            ' relative to the current directory.
            Dim strDir As String = System.IO.Path.GetDirectoryName(strFilePath)
            If Not String.IsNullOrEmpty(strDir) AndAlso Not (System.IO.Directory.Exists(strDir)) Then
                System.IO.Directory.CreateDirectory(strDir)
            End If
            ' FileShare.ReadWrite lets the backup copy in CheckFileSize and other readers open the
            ' file while this stream holds it; AutoFlush writes each entry through at once.
            Dim fileStream As New FileStream(strFilePath, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
            Writer = New StreamWriter(fileStream) With {.AutoFlush = True}
            Me.Writer = Writer
        End Sub

        Private Sub CheckFileSize(eventCache As System.Diagnostics.TraceEventCache, source As String)
            ' A Static local in an instance method is kept per instance, so each listener checks
            ' its file only once; growth after that first trace call is not checked.
            Static blnChecked As Boolean = False
            ' The configuration system fills Attributes after the constructor has run, so the
            ' limit must be loaded here before it is compared.
            LoadAttributes()
            If Not (blnChecked) Then
                blnChecked = True
                Dim fileStream As System.IO.FileStream = DirectCast(DirectCast(Me.Writer, StreamWriter).BaseStream, FileStream)
                Dim strFileName As String = fileStream.Name
                If ((File.Exists(strFileName)) And (_MaxFileSizeMB > 0)) Then
                    ' CLng before multiplying keeps the arithmetic in Long: 5 gives 5 * 1024 *
                    ' 1024 = 5,242,880 bytes, while 2048 or more would overflow Integer.
                    Dim lngMaxFileSizeBytes As Long = (CLng(_MaxFileSizeMB) * 1024 * 1024)
                    Dim fi As New System.IO.FileInfo(strFileName)
                    If (fi.Length > lngMaxFileSizeBytes) Then
                        ' ".bak" goes before the extension, so C:\Logs\app.log becomes
                        ' C:\Logs\app.bak.log; FileMode.Create replaces an older backup.
                        Dim strBACK As String = System.IO.Path.GetDirectoryName(strFileName) & "\" & System.IO.Path.GetFileNameWithoutExtension(strFileName) & ".bak" & System.IO.Path.GetExtension(strFileName)
                        ' The source needs FileShare.ReadWrite because the listener's own stream
                        ' still has the file open for writing.
                        Using objSource As New FileStream(strFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite),
                              objTarget As New FileStream(strBACK, FileMode.Create, FileAccess.Write)
                            objSource.CopyTo(objTarget)
                        End Using
                        fileStream.Close()
                        ' FileMode.Create truncates the log, and the note below is the first entry
                        ' in the emptied file.
                        fileStream = New FileStream(strFileName, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                        Me.Writer = New StreamWriter(fileStream) With {.AutoFlush = True}
                        Dim strLogMsg As String = "Protokolldatei am: " & System.DateTime.Today.ToString("dd.MM.yyyy") & " geleert, da max. Größe" & " (" & _MaxFileSizeMB.ToString & " MB) überschritten war."
                        ' Calling MyBase directly writes the note without passing through this
                        ' class's overrides.
                        MyBase.TraceEvent(eventCache, source, TraceEventType.Information, CInt(TraceEventType.Information), strLogMsg)
                        fileStream.Close()
                        fileStream = New FileStream(strFileName, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
                        Me.Writer = New StreamWriter(fileStream) With {.AutoFlush = True}
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Listing the attribute lets configuration set maxFileSizeMB on this listener; the base
        ''' class rejects attributes that are not listed.
        ''' </summary>
        Protected Overrides Function GetSupportedAttributes() As String()
            'Supported attributes "maxFileSizeMB".
            Return New String() {MaxFileSizeMBAttribute}
        End Function

        Private Sub LoadAttributes()
            Static blnLoaded As Boolean = False
            If Not (blnLoaded) Then
                blnLoaded = True
                'Load custom attributes.
                If ((Me.Attributes.ContainsKey(MaxFileSizeMBAttribute)) AndAlso (Not (String.IsNullOrEmpty(Me.Attributes(MaxFileSizeMBAttribute))))) Then
                    Dim strMaxFileSizeMB As String = Me.Attributes(MaxFileSizeMBAttribute)
                    Dim lngMaxFileSizeMB As Integer = 0
                    ' Only whole numbers parse: "5" gives 5, while "5MB" or "2.5" raises a
                    ' configuration error from the first trace call.
                    If Int32.TryParse(strMaxFileSizeMB, lngMaxFileSizeMB) Then
                        Me._MaxFileSizeMB = lngMaxFileSizeMB
                    Else
                        Throw New System.Configuration.ConfigurationErrorsException(String.Format("Trace listener {0} has an unparseable configuration " & _
                            "attribute maxFileSizeMB. The value ""{1}"" cannot be parsed.", Me.Name, strMaxFileSizeMB))
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' This and each trace entry point below run the one-time size check, then pass the call
        ''' unchanged to the base listener.
        ''' </summary>
        Public Overrides Sub TraceData(eventCache As System.Diagnostics.TraceEventCache, source As String, eventType As System.Diagnostics.TraceEventType, id As Integer, data As Object)
            CheckFileSize(eventCache, source)
            MyBase.TraceData(eventCache, source, eventType, id, data)
        End Sub

        Public Overrides Sub TraceData(eventCache As System.Diagnostics.TraceEventCache, source As String, eventType As System.Diagnostics.TraceEventType, id As Integer, ParamArray data() As Object)
            CheckFileSize(eventCache, source)
            MyBase.TraceData(eventCache, source, eventType, id, data)
        End Sub

        Public Overrides Sub TraceEvent(eventCache As System.Diagnostics.TraceEventCache, source As String, eventType As System.Diagnostics.TraceEventType, id As Integer)
            CheckFileSize(eventCache, source)
            MyBase.TraceEvent(eventCache, source, eventType, id)
        End Sub

        Public Overrides Sub TraceEvent(eventCache As System.Diagnostics.TraceEventCache, source As String, eventType As System.Diagnostics.TraceEventType, id As Integer, format As String, ParamArray args() As Object)
            CheckFileSize(eventCache, source)
            MyBase.TraceEvent(eventCache, source, eventType, id, format, args)
        End Sub

        Public Overrides Sub TraceEvent(eventCache As System.Diagnostics.TraceEventCache, source As String, eventType As System.Diagnostics.TraceEventType, id As Integer, message As String)
            CheckFileSize(eventCache, source)
            MyBase.TraceEvent(eventCache, source, eventType, id, message)
        End Sub

        Public Overrides Sub TraceTransfer(eventCache As System.Diagnostics.TraceEventCache, source As String, id As Integer, message As String, relatedActivityId As System.Guid)
            CheckFileSize(eventCache, source)
            MyBase.TraceTransfer(eventCache, source, id, message, relatedActivityId)
        End Sub

    End Class
End Namespace
