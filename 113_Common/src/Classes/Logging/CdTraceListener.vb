Imports System.IO

Namespace Classes.Logging
    ''' <remarks>
    ''' Eigen Implementierung eines TraceListeners:
    ''' - Erstellt Verzeichnisse automatisch, sofern noch nicht vorhanden
    ''' - Erstellt automatisch Backup der Protokoll-Datei, falls die maximal zulässige Größe überschritten wird
    ''' </remarks>
    Public Class CdTraceListener
        Inherits XmlWriterTraceListener

        ''' <summary>
        ''' Name of the config attribute; GetSupportedAttributes must list it, or the configuration
        ''' system rejects it on the listener element.
        ''' </summary>
        Private Const MaxFileSizeMBAttribute As String = "maxFileSizeMB"

        ''' <summary>
        ''' Erstellt eine neue Instanz eines CdTraceListener Objekts.
        ''' </summary>
        ''' <param name="filename">Der Name der Datei</param>
        Public Sub New(ByVal filename As String)
            ' The base gets no file name; the writer assigned below supplies the stream. Only the
            ' lowercase token "%temp%" is replaced, and the trailing separator is trimmed, so
            ' "%temp%\app.xml" becomes "C:\Temp\app.xml" without a doubled backslash.
            MyBase.New(String.Empty)
            'Der Name der Datei.
            'Hinweis1: %temp% im Dateinamen wird durch den TEMP-Ordner des aktuellen Benutzers aufgelöst.
            'Hinweis2: Wird keine Datei angegeben, so ist der Listener auch nicht einsatzfähig.

            'Datei-Stream öffnen
            Dim _FileStr As String = filename.Replace("%temp%", Path.GetTempPath().TrimEnd("\"c))
            ' CreateDirectory also creates any missing parent folders.
            Dim _FileDirStr As String = Path.GetDirectoryName(_FileStr)
            Dim _FileStrm As FileStream
            If Not String.IsNullOrEmpty(_FileDirStr) AndAlso Not Directory.Exists(_FileDirStr) Then
                Directory.CreateDirectory(_FileDirStr)
            End If
            ' Append keeps earlier entries; FileShare.ReadWrite lets other processes keep reading
            ' and writing the same file while it is open.
            _FileStrm = New FileStream(_FileStr, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)

            'Writer basteln
            Me.Writer = New StreamWriter(_FileStrm) With {.AutoFlush = True}
        End Sub

        '''<summary>
        ''' Einstellungsmöglichkeit für die max. erlaubte Größe der Protokolldatei zur Laufzeit
        '''</summary>
        Public Property MaxFileSizeMB As Integer = 0


        '''<summary>
        ''' Diese Procedure (re-)öffnet den Datei-Stream oder erstellt die Datei neu
        ''' sofern die Protokolldatei größer ist, als die über die options erlaubte
        ''' max. Größe der Protokolldatei.
        '''</summary>
        Private Sub CheckFileSize(ByVal eventCache As TraceEventCache, ByVal source As String)
            ' Static locals in an instance method are kept per instance, so the size check runs
            ' only on the first trace call of this listener; a file that grows later is not
            ' rotated until a new listener is created.
            Static _ProcessedAlready As Boolean = False
            Dim _BackupFileStr As String = String.Empty

            ' Attributes are filled from configuration after construction, so they are read here
            ' rather than in the constructor.
            LoadAttributes()

            If Not _ProcessedAlready Then
                _ProcessedAlready = True

                Dim _StrmWriter As StreamWriter = DirectCast(Me.Writer, StreamWriter)
                Dim _FileStrm As FileStream = DirectCast(_StrmWriter.BaseStream, FileStream)
                Dim _CurrFileStr As String = _FileStrm.Name

                ' Zero, the default, turns rotation off.
                If File.Exists(_CurrFileStr) And _MaxFileSizeMB > 0 Then
                    ' Example: 5 MB gives 5 * 1024 * 1024 = 5,242,880 bytes; only a file strictly
                    ' larger than that is rotated.
                    Dim _MaxFileSize As Long = CLng(_MaxFileSizeMB) * 1024 * 1024
                    Dim _CurrFileInfo As New FileInfo(_CurrFileStr)
                    If _CurrFileInfo.Length > _MaxFileSize Then
                        'Backup der Protokolldatei erstellen
                        _BackupFileStr = Path.GetDirectoryName(_CurrFileStr) & "\" & Path.GetFileNameWithoutExtension(_CurrFileStr) &
                                                                           ".bak" & Path.GetExtension(_CurrFileStr)
                        ' The copy goes next to the log, e.g. C:\Logs\app.xml to
                        ' C:\Logs\app.bak.xml, and overwrites any earlier backup, so only one
                        ' generation is kept.
                        File.Copy(_CurrFileStr, _BackupFileStr, True)

                        'Datei schließen
                        _FileStrm.Close()

                        'Datei neu öffnen (ersetzen)
                        _FileStrm = New FileStream(_CurrFileStr, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                        ' FileMode.Create above truncates the log to zero length; this happens
                        ' only after the backup copy exists.
                        Me.Writer = New StreamWriter(_FileStrm) With {.AutoFlush = True}

                        'Meldung in neuer Protokolldatei schreiben für den Fall, daß Logging in eine gemeinsame Datei erfolgt.
                        Dim _Msg As String = "Protokolldatei am: " & DateTime.Today.ToString("dd.MM.yyyy") & " geleert, da max. Größe (" & _MaxFileSizeMB.ToString() & " KB) überschritten war."
                        ' Goes through MyBase so the note does not re-enter CheckFileSize; id 8 is
                        ' the numeric value of TraceEventType.Information.
                        MyBase.TraceEvent(eventCache, source, TraceEventType.Information, 8, _Msg)

                        'Datei schließen
                        _FileStrm.Close()

                        'Datei neu öffnen
                        _FileStrm = New FileStream(_CurrFileStr, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
                        ' Reopened in Append mode, as in the constructor, so later entries follow
                        ' the note.
                        Me.Writer = New StreamWriter(_FileStrm) With {.AutoFlush = True}
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the custom attributes supported by the Cd XmlWriterTraceListener
        ''' </summary>
        Protected Overrides Function GetSupportedAttributes() As String()
            Return New String() {MaxFileSizeMBAttribute}
        End Function

        ''' <summary>
        ''' Lädt die Custom Attributes
        ''' </summary>
        Private Sub LoadAttributes()
            ' Per instance and only once, so a later change to Attributes is not picked up.
            Static _AttributesLoaded As Boolean = False
            If Not _AttributesLoaded Then
                _AttributesLoaded = True
                ' A missing or empty attribute leaves MaxFileSizeMB unchanged, so a value set at
                ' runtime before the first trace survives; a parsed value overwrites it.
                If Me.Attributes.ContainsKey(MaxFileSizeMBAttribute) AndAlso Not String.IsNullOrEmpty(Me.Attributes(MaxFileSizeMBAttribute)) Then
                    Dim _MaxFileSizeMBStr As String = Me.Attributes(MaxFileSizeMBAttribute)
                    Dim _MaxFileSizeMBVal As Integer = 0

                    If Integer.TryParse(_MaxFileSizeMBStr, _MaxFileSizeMBVal) Then
                        _MaxFileSizeMB = _MaxFileSizeMBVal
                    Else
                        ' A non-numeric value such as "10MB" fails the first trace call instead of
                        ' being ignored.
                        Throw New System.Configuration.ConfigurationErrorsException(
                            String.Format("Trace listener {0} has an unparseable configuration attribute maxFileSizeMB. The value ""{1}"" cannot be parsed.", Me.Name, _MaxFileSizeMBStr))
                    End If
                End If
            End If
        End Sub


#Region "Base Class Method Overrides"
        ''' <summary>
        ''' Every write entry point checks the size first, so rotation happens before the entry that
        ''' triggers it is written.
        ''' </summary>
        Public Overrides Sub TraceData(ByVal eventCache As TraceEventCache, ByVal source As String, ByVal eventType As Global.System.Diagnostics.TraceEventType, ByVal id As Integer, ByVal data As Object)
            CheckFileSize(eventCache, source)
            MyBase.TraceData(eventCache, source, eventType, id, data)
        End Sub

        Public Overrides Sub TraceData(ByVal eventCache As TraceEventCache, ByVal source As String, ByVal eventType As Global.System.Diagnostics.TraceEventType, ByVal id As Integer, ByVal ParamArray data() As Object)
            CheckFileSize(eventCache, source)
            MyBase.TraceData(eventCache, source, eventType, id, data)
        End Sub

        Public Overrides Sub TraceEvent(ByVal eventCache As TraceEventCache, ByVal source As String, ByVal eventType As Global.System.Diagnostics.TraceEventType, ByVal id As Integer)
            CheckFileSize(eventCache, source)
            MyBase.TraceEvent(eventCache, source, eventType, id)
        End Sub

        Public Overrides Sub TraceEvent(ByVal eventCache As TraceEventCache, ByVal source As String, ByVal eventType As Global.System.Diagnostics.TraceEventType, ByVal id As Integer, ByVal format As String, ByVal ParamArray args() As Object)
            CheckFileSize(eventCache, source)
            MyBase.TraceEvent(eventCache, source, eventType, id, format, args)
        End Sub

        Public Overrides Sub TraceEvent(ByVal eventCache As TraceEventCache, ByVal source As String, ByVal eventType As Global.System.Diagnostics.TraceEventType, ByVal id As Integer, ByVal message As String)
            CheckFileSize(eventCache, source)
            MyBase.TraceEvent(eventCache, source, eventType, id, message)
        End Sub

        Public Overrides Sub TraceTransfer(ByVal eventCache As TraceEventCache, ByVal source As String, ByVal id As Integer, ByVal message As String, ByVal relatedActivityId As Guid)
            CheckFileSize(eventCache, source)
            MyBase.TraceTransfer(eventCache, source, id, message, relatedActivityId)
        End Sub
#End Region
    End Class
End Namespace
