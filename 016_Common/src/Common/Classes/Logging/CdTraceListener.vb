' Writes XML trace output through the base XmlWriterTraceListener into a file whose path is
' expanded from placeholders in the constructor. The file is opened for appending with read and
' write sharing. Each of the six trace overrides first calls CheckFileSize. On its first call per
' instance, CheckFileSize loads the maxFileSizeMB attribute through LoadAttributes; if the file is
' over the limit, it copies the file to a .bak file, empties it, writes a notice and reopens it
' for appending. The application folder and the Velvelor server path are cached in shared fields.
Imports System.Configuration
Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports Common

Namespace Common.Classes.Logging

    ''' <summary>
    ''' XML trace listener whose file name may contain %temp%, %velvelor%, %computer%, %user% and
    ''' %apppath%. If maxFileSizeMB is configured, it backs up and empties an oversized file on the
    ''' first trace call of each instance.
    ''' </summary>
    Public Class CdTraceListener
        Inherits XmlWriterTraceListener

        ''' <summary>
        ''' This name must match the attribute in the listener's configuration element.
        ''' GetSupportedAttributes returns it so that the configuration accepts it.
        ''' </summary>
        Private Const MaxFileSizeMBAttribute As String = "maxFileSizeMB"

        Private Shared _AppPath As String = ""
        ''' <summary>
        ''' Returns the folder of the entry assembly, or of this library when there is no entry
        ''' assembly. The result is cached once it is non-empty.
        ''' </summary>
        Private Shared ReadOnly Property AppPath As String
            Get
                If String.IsNullOrEmpty(_AppPath) Then
                    Dim assembly As Assembly = Assembly.GetEntryAssembly
                    If IsNothing(assembly) Then
                        assembly = Assembly.GetExecutingAssembly
                    End If
                    _AppPath = If(IsNothing(assembly), String.Empty, Path.GetDirectoryName(assembly.Location))
                End If
                Return _AppPath
            End Get
        End Property

        Private _MaxFileSizeMB As Integer = 0
        ''' <summary>
        ''' Zero disables the size check. A maxFileSizeMB attribute overwrites this value on the
        ''' first trace call. Setting it after that call has no effect, because the check runs only
        ''' once per instance.
        ''' </summary>
        Public Property MaxFileSizeMB As Integer
            Get
                Return _MaxFileSizeMB
            End Get
            Set(value As Integer)
                _MaxFileSizeMB = value
            End Set
        End Property

        Private Shared _VelvelorPathServer As String = ""
        Private Shared ReadOnly Property VelvelorPathServer As String
            Get
                ' An empty result does not count as cached here, so a missing registry value is
                ' looked up again on each access.
                If String.IsNullOrEmpty(_VelvelorPathServer) Then
                    Dim strPath = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Calvario\Pfade", "Velvelor", False)
                    _VelvelorPathServer = If(strPath Is Nothing, "", strPath)
                End If
                Return _VelvelorPathServer
            End Get
        End Property

        Public Sub New(filename As String)
            ' The base receives an empty file name; the Writer assigned below is what the base
            ' writes to.
            MyBase.New(String.Empty)

            ' Placeholders are replaced case-sensitively, one after another. For example,
            ' "%velvelor%\Logs\%computer%.xml" with path "D:\Velvelor\" and machine PC01 gives
            ' "D:\Velvelor\Logs\PC01.xml".
            Dim ReplStrTemp As String = filename.Replace("%temp%", Path.GetTempPath.TrimEnd("\"c))
            Dim ReplStrVelvelor As String = ReplStrTemp.Replace("%velvelor%", VelvelorPathServer.TrimEnd("\"c))
            Dim ReplStrComputer As String = ReplStrVelvelor.Replace("%computer%", Environment.MachineName)
            Dim ReplStrUser As String = ReplStrComputer.Replace("%user%", Environment.UserName)
            Dim ReplStrAppPath As String = ReplStrUser.Replace("%apppath%", AppPath.TrimEnd("\"c))

            Dim fileName_replaced As String = ReplStrAppPath

            Dim strDirectory As String = Path.GetDirectoryName(fileName_replaced)
            ' Creates the log folder when it is missing. A bare file name has no folder part and
            ' opens relative to the current directory.
            If Not String.IsNullOrEmpty(strDirectory) AndAlso Not Directory.Exists(strDirectory) Then Directory.CreateDirectory(strDirectory)

            ' Append keeps output from earlier runs, and FileShare.ReadWrite lets other writers
            ' and readers open the same file. AutoFlush pushes each entry to disk at once.
            Dim stream As FileStream = New FileStream(fileName_replaced, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
            Me.Writer = New StreamWriter(stream) With {.AutoFlush = True}
        End Sub

        Private Sub CheckFileSize(eventCache As TraceEventCache, source As String)
            ' A Static local in an instance method is kept per instance, so the size check runs
            ' once for each listener object, on its first trace call.
            Static bolReady As Boolean = False

            ' Attributes are read here rather than in the constructor, because the configuration
            ' system assigns them after it constructs the listener.
            LoadAttributes()

            If bolReady = False Then
                bolReady = True

                ' The file name is recovered from the stream opened in the constructor, so Writer
                ' must remain a StreamWriter over a FileStream.
                Dim sw As StreamWriter = DirectCast(MyBase.Writer, System.IO.StreamWriter)
                Dim fs As FileStream = DirectCast(sw.BaseStream, System.IO.FileStream)
                Dim filename As String = fs.Name

                If System.IO.File.Exists(filename) And _MaxFileSizeMB > 0 Then
                    ' Converting to Long before multiplying avoids Int32 overflow: 5 MB gives
                    ' 5,242,880 bytes, and 2048 MB gives 2,147,483,648, which does not fit in an
                    ' Integer.
                    Dim maxFileSize As Long = CLng(_MaxFileSizeMB) * 1024 * 1024

                    Dim fi As New System.IO.FileInfo(filename)

                    If fi.Length > maxFileSize Then
                        'Kopieren des alten Protokolls
                        Dim newbackupfile As String = System.IO.Path.GetDirectoryName(filename) & "\" & _
                            System.IO.Path.GetFileNameWithoutExtension(filename) & ".bak" & System.IO.Path.GetExtension(filename)
                        ' For C:\Logs\app.xml the backup is C:\Logs\app.bak.xml. An older backup
                        ' is overwritten, so only one generation is kept.
                        System.IO.File.Copy(sourceFileName:=filename, destFileName:=newbackupfile, overwrite:=True)

                        'Neue Datei anlegen
                        fs.Close()
                        ' FileMode.Create truncates the existing file, which empties the log
                        ' before the notice is written.
                        fs = New FileStream(filename, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                        Me.Writer = New StreamWriter(fs) With {.AutoFlush = True}

                        Dim strMsg As String = "Protokolldatei am: " & Date.Today.ToString("dd.MM.yyyy") & " geleert, da max. Größe (" & _MaxFileSizeMB.ToString & " MB) überschritten war."
                        ' Calls the base directly, so the notice does not pass through
                        ' CheckFileSize again; it becomes the first entry in the emptied file.
                        MyBase.TraceEvent(eventCache, source, TraceEventType.Information, 8, strMsg)
                        fs.Close() 'Neue Datei zum Schreiben öffnen
                        ' Reopening in Append mode restores the constructor's mode, so later
                        ' entries follow the notice instead of overwriting it.
                        fs = New FileStream(filename, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
                        Me.Writer = New StreamWriter(fs) With {.AutoFlush = True}
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Without this list the configuration system rejects maxFileSizeMB as an unknown attribute
        ''' on the listener element.
        ''' </summary>
        Protected Overrides Function GetSupportedAttributes() As String()
            Return New String() {MaxFileSizeMBAttribute}
        End Function

        Private Sub LoadAttributes()
            ' This flag is also kept per instance. It is set before parsing, so an unparseable
            ' value throws only on the first call.
            Static bolReady As Boolean = False
            If bolReady = False Then
                bolReady = True
                ' An absent or empty attribute leaves _MaxFileSizeMB unchanged. Values of 0 or
                ' below turn the check off, because CheckFileSize requires a value above zero.
                If Me.Attributes.ContainsKey(MaxFileSizeMBAttribute) AndAlso String.IsNullOrEmpty(Me.Attributes.Item(MaxFileSizeMBAttribute)) = False Then
                    Dim SizeAttrValStr As String = Me.Attributes.Item(MaxFileSizeMBAttribute)

                    Dim sizeMBInt As Integer = 0
                    If Integer.TryParse(SizeAttrValStr, sizeMBInt) = True Then
                        _MaxFileSizeMB = sizeMBInt
                    Else
                        ' This exception leaves the trace call before CheckFileSize sets its own
                        ' flag. On the next call LoadAttributes does nothing, the size stays 0 and
                        ' the check is skipped.
                        Throw New ConfigurationErrorsException(String.Format("Trace listener {0} has an unparseable configuration attribute maxFileSizeMB. The value " + """{1}"" cannot be parsed.", Name, SizeAttrValStr))
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Each override below runs the size check and then passes the call unchanged to the base.
        ''' Write and WriteLine are not overridden, so output that arrives only through them does
        ''' not trigger the check.
        ''' </summary>
        Public Overrides Sub TraceData(eventCache As TraceEventCache, source As String, eventType As TraceEventType, id As Integer, data As Object)
            CheckFileSize(eventCache, source)
            MyBase.TraceData(eventCache, source, eventType, id, data)
        End Sub
        Public Overrides Sub TraceData(eventCache As TraceEventCache, source As String, eventType As TraceEventType, id As Integer, ParamArray data() As Object)
            CheckFileSize(eventCache, source)
            MyBase.TraceData(eventCache, source, eventType, id, data)
        End Sub
        Public Overrides Sub TraceEvent(eventCache As TraceEventCache, source As String, eventType As TraceEventType, id As Integer)
            CheckFileSize(eventCache, source)
            MyBase.TraceEvent(eventCache, source, eventType, id)
        End Sub
        Public Overrides Sub TraceEvent(eventCache As TraceEventCache, source As String, eventType As TraceEventType, id As Integer, format As String, ParamArray args() As Object)
            CheckFileSize(eventCache, source)
            MyBase.TraceEvent(eventCache, source, eventType, id, format, args)
        End Sub
        Public Overrides Sub TraceEvent(eventCache As TraceEventCache, source As String, eventType As TraceEventType, id As Integer, message As String)
            CheckFileSize(eventCache, source)
            MyBase.TraceEvent(eventCache, source, eventType, id, message)
        End Sub
        Public Overrides Sub TraceTransfer(eventCache As TraceEventCache, source As String, id As Integer, message As String, relatedActivityId As Guid)
            CheckFileSize(eventCache, source)
            MyBase.TraceTransfer(eventCache, source, id, message, relatedActivityId)
        End Sub

    End Class

End Namespace
