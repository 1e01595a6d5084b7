' Writes trace output as XML to a file whose name may contain placeholders, and empties that file
' once it has grown past a configured size. The constructor resolves the placeholders, creates the
' folder and installs its own shared-access append stream as the base class Writer. Every trace
' override calls CheckFileSize before delegating to the base class; on the first such call of an
' instance it reads maxFileSizeMB through LoadAttributes and, if the file is too large, backs it
' up and truncates it. AppPath and VelvelorPathServer are resolved lazily and cached in Shared
' fields used by all instances.
Option Explicit On

Imports System.IO

Namespace Classes.Logging

    Public Class CdTraceListener
        Inherits XmlWriterTraceListener

#Region "Constants"

        ''' <summary>
        ''' Name of the configuration attribute; GetSupportedAttributes must return it or the
        ''' configuration system rejects it on the listener element.
        ''' </summary>
        Const MaxFileSizeMBAttribute As String = "maxFileSizeMB"

#End Region

#Region "Variables"

        Private Shared _AppPath As String = ""
        Private Shared _VelvelorPathServer As String = ""

        ''' <summary>
        ''' Size limit in megabytes; zero or a negative value disables the check in CheckFileSize.
        ''' </summary>
        Private _MaxFileSizeMB As Integer = 0

#End Region

#Region "Properties"

        ''' <summary>
        ''' Uses the entry assembly's folder, falling back to the assembly holding this code when
        ''' there is no entry assembly. An empty result is not kept, so resolution repeats on the
        ''' next access.
        ''' </summary>
        Private Shared ReadOnly Property AppPath As String
            Get
                Dim _asmInfo As System.Reflection.Assembly

                If String.IsNullOrEmpty(_AppPath) Then

                    'Try Entry Assembly
                    _asmInfo = System.Reflection.Assembly.GetEntryAssembly

                    'Falls nicht geht, dann executing aufrufen
                    If IsNothing(_asmInfo) Then _asmInfo = System.Reflection.Assembly.GetExecutingAssembly

                    'Pfad auflösen falls noch nicht nothing
                    _AppPath = If(IsNothing(_asmInfo), String.Empty, System.IO.Path.GetDirectoryName(_asmInfo.Location))
                End If

                Return _AppPath
            End Get
        End Property

        ''' <summary>
        ''' A value set here before the first trace call is overwritten by LoadAttributes when the
        ''' configuration supplies a non-empty maxFileSizeMB.
        ''' </summary>
        Public Property MaxFileSizeMB As Integer
            Get
                Return _MaxFileSizeMB
            End Get
            Set(value As Integer)
                _MaxFileSizeMB = value
            End Set
        End Property

        Private Shared ReadOnly Property VelvelorPathServer As String
            Get

                If String.IsNullOrEmpty(_VelvelorPathServer) Then

                    'Velvelor-Pfad auflösen
                    _VelvelorPathServer = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)

                    ' Nothing becomes "" so that the caller's TrimEnd and Replace work. With no
                    ' registry value, %velvelor% resolves to an empty string and the registry is
                    ' read again on each access.
                    If _VelvelorPathServer Is Nothing Then
                        _VelvelorPathServer = ""
                    End If

                End If

                Return _VelvelorPathServer
            End Get
        End Property

#End Region

#Region "Konstruktor"

        ''' <summary>
        ''' Replaces %temp%, %velvelor%, %computer%, %user% and %apppath% case-sensitively. Trailing
        ''' backslashes are trimmed so that "%temp%\x.svclog" gets exactly one separator.
        ''' </summary>
        Public Sub New(filename As String)
            ' The base class gets no file name; its Writer is assigned at the end of this
            ' constructor instead.
            MyBase.New(String.Empty)

            Dim aktPath As String, folderPath As String
            Dim var As FileStream

            'Platzhalter auflösen
            aktPath = filename.Replace("%temp%", System.IO.Path.GetTempPath.TrimEnd("\")).Replace("%velvelor%", VelvelorPathServer.TrimEnd("\")).Replace("%computer%", System.Environment.MachineName).Replace("%user%", System.Environment.UserName)
            aktPath = aktPath.Replace("%apppath%", AppPath.TrimEnd("\"))

            'Ordner auflösen
            folderPath = System.IO.Path.GetDirectoryName(aktPath)

            'Prüfen, ob das Verzeichnis des Filename vorhanden ist => Erstellen, wenn nicht
            If Not String.IsNullOrEmpty(folderPath) AndAlso Not Directory.Exists(folderPath) Then Directory.CreateDirectory(folderPath)

            'Neuen Filestream öffnen wegen Sharing, da microsoft selber als FileStreamOptions kein Feature dafür implementiert hat in den BaseClassen *seufz*
            var = New FileStream(aktPath, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)

            'Writer initialisieren in Appendmode
            Me.Writer = New StreamWriter(var) With {.AutoFlush = True}
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' The Static flags here and in LoadAttributes belong to each listener instance. The flag
        ''' is set before any work, so the size is examined only on the first trace call of an
        ''' instance, and a trace call made during the check, such as the base call below, does not
        ''' start another check.
        ''' </summary>
        Private Sub CheckFileSize(eventCache As TraceEventCache, source As String)
            'Variables
            Dim varFS As FileStream
            Dim currFname As String
            Dim aktFSW As StreamWriter
            Dim aktFInfo As FileInfo
            Dim maxbytes As Long
            Dim bakfilename As String
            Dim logmessage As String

            'Semaphore - Dateigröße nur einmal prüfen, ansonsten haut er uns beim eigenen TraceEvent in den Stackoverflow
            Static bSWCheckedFileSize As Boolean = False

            'Attributes nachladen
            LoadAttributes()

            'Dateigrösse überprüfen
            If Not bSWCheckedFileSize Then

                'Semaphore setzen
                bSWCheckedFileSize = True

                'Aktueller Filestream abrufen
                aktFSW = Me.Writer
                varFS = aktFSW.BaseStream
                currFname = varFS.Name

                'Existiert die Datei und ist ein Größenlimit gesetzt?
                If File.Exists(currFname) And _MaxFileSizeMB > 0 Then
                    ' CLng first keeps the arithmetic in Long: 5 MB gives 5242880 bytes, while
                    ' 2048 MB gives 2147483648, which would overflow Integer.
                    maxbytes = CLng(_MaxFileSizeMB) * 1024 * 1024
                    aktFInfo = New FileInfo(currFname)
                    If aktFInfo.Length > maxbytes Then
                        'Bak File wegschreiben und alte löschen
                        bakfilename = System.IO.Path.GetDirectoryName(currFname) & "\" & System.IO.Path.GetFileNameWithoutExtension(currFname) & ".bak" & System.IO.Path.GetExtension(currFname)
                        IO.File.Copy(currFname, bakfilename, True)

                        'Aktuelles File löschen und neu initialisieren
                        varFS.Close()
                        varFS = New FileStream(currFname, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                        Me.Writer = New StreamWriter(varFS) With {.AutoFlush = True}

                        'Info, dass File neu gestartet wurde :-)
                        logmessage = "Protokolldatei am: " & DateTime.Today.ToString("dd.MM.yyyy") & " geleert, da max. Größe (" & _MaxFileSizeMB.ToString() & " MB) überschritten war."
                        ' Written through the base class with event id 8, as the first entry of
                        ' the emptied file.
                        MyBase.TraceEvent(eventCache, source, TraceEventType.Information, 8, logmessage)

                        ' Reopened in Append mode so later writes behave like the stream opened by
                        ' the constructor.
                        varFS.Close()
                        varFS = New FileStream(currFname, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
                        Me.Writer = New StreamWriter(varFS) With {.AutoFlush = True}
                    End If
                End If
            End If
        End Sub

        Protected Overrides Function GetSupportedAttributes() As String()
            Return {MaxFileSizeMBAttribute}
        End Function

        ''' <summary>
        ''' Attributes are read at the first trace call rather than in the constructor because
        ''' configuration fills them only after the listener is built. A missing or empty attribute
        ''' leaves _MaxFileSizeMB unchanged; an unparsable value throws out of that trace call, and
        ''' as the flag is already set, later calls do not retry.
        ''' </summary>
        Private Sub LoadAttributes()
            'Semaphore
            Static bAttributesLoaded As Boolean = False
            Dim traceSizeAttr As String = ""
            Dim traceSize As Integer = 0

            If Not bAttributesLoaded Then
                bAttributesLoaded = True
                'Attribute abholen
                If Me.Attributes.ContainsKey(MaxFileSizeMBAttribute) Then
                    If Not String.IsNullOrEmpty(Me.Attributes(MaxFileSizeMBAttribute)) Then
                        traceSizeAttr = Me.Attributes(MaxFileSizeMBAttribute)
                        traceSize = 0
                        If Integer.TryParse(traceSizeAttr, traceSize) Then
                            _MaxFileSizeMB = traceSize
                        Else
                            Throw New System.Configuration.ConfigurationErrorsException(String.Format("Trace listener {0} has an unparseable configuration attribute maxFileSizeMB. The value ""{1}"" cannot be parsed.", Me.Name, traceSizeAttr))
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Each trace entry point below runs CheckFileSize first, so any truncation happens before
        ''' the entry is written.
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

#End Region

    End Class


End Namespace
