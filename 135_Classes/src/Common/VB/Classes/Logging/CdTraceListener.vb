Imports System.Configuration
Imports System.Diagnostics
Imports System.IO

Namespace Common.VB.Classes.Logging
	''' <summary>Writes to a file in XML Format.</summary>
	Public Class CdTraceListener
		Inherits XmlWriterTraceListener

		Private Shared _AppPath As String = ""
		Private Shared _VelvelorPathServer As String = ""

		''' <summary>
		''' Verzeichnis, in welchem sich die Ausführbare Datei befindet
		''' </summary>
		Private Shared ReadOnly Property AppPath As String
			Get
				If String.IsNullOrEmpty(_AppPath) = True Then
					Dim ass As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly
					If IsNothing(ass) = True Then ass = Reflection.Assembly.GetExecutingAssembly
					_AppPath = If(IsNothing(ass), String.Empty, Path.GetDirectoryName(ass.Location))
				End If
				Return _AppPath
			End Get
		End Property

		''' <summary>
		''' Setting this to a value greater than zero will cause the log file to be automatically purged
		''' if it exceeds the given size (in MB).
		''' </summary>
		Public Property MaxFileSizeMB As Integer = 0

		Private Shared ReadOnly Property VelvelorPathServer As String
			Get
				If String.IsNullOrEmpty(_VelvelorPathServer) = True Then
					Dim NewPath As String = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)
					_VelvelorPathServer = If(NewPath Is Nothing, "", NewPath)
				End If
				Return _VelvelorPathServer
			End Get
		End Property

		''' <summary>
		''' Constructs the trace listener for the given file name.
		''' Supported placeholders for the file name:
		''' %temp% for the system's temporary folder
		''' %velvelor% for the server folder from the registry
		''' %computer% for the computer's name
		''' %user% for the user's name
		''' %apppath% for the current assembly's path
		''' </summary>
		Public Sub New(ByVal filename As String)
			' The base gets an empty name. Its writer is replaced below by one that appends to a
			' shared file.
			MyBase.New(String.Empty)

			'Replace placeholders in the filename with the appropriate values
			Dim actualFilename As String = filename.Replace("%temp%", IO.Path.GetTempPath.TrimEnd("\"c))
			' Placeholders are replaced case-sensitively with trailing backslashes cut. For
			' example, "%temp%\Import\%user%.svclog" becomes "<temp>\Import\<user>.svclog".
			actualFilename = actualFilename.Replace("%velvelor%", CdTraceListener.VelvelorPathServer.TrimEnd("\"c))
			actualFilename = actualFilename.Replace("%computer%", Environment.MachineName)
			actualFilename = actualFilename.Replace("%user%", Environment.UserName)
			actualFilename = actualFilename.Replace("%apppath%", CdTraceListener.AppPath.TrimEnd("\"c))

			'Folder doesn't exist? --> create it.
			Dim actualFolder As String = Path.GetDirectoryName(actualFilename)
			If Not String.IsNullOrEmpty(actualFolder) AndAlso Directory.Exists(actualFolder) = False Then Directory.CreateDirectory(actualFolder)

			' Append keeps earlier entries. ReadWrite sharing lets other processes and listeners
			' open the same file while this one writes.
			Dim fs As IO.FileStream = New IO.FileStream(actualFilename, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.ReadWrite)
			MyBase.Writer = New IO.StreamWriter(fs) With {.AutoFlush = True}
		End Sub

		''' <summary>
		''' Checks whether the log file has become too big, and if so, deletes it.
		''' </summary>
		Private Sub CheckFileSize(ByVal eventCache As TraceEventCache, ByVal source As String)
			'Load attribs if necessary
			Me.LoadAttributes()

			Dim fs As FileStream = CType(CType(Writer, StreamWriter).BaseStream, FileStream)
			Dim filename As String = fs.Name

			If File.Exists(filename) And (Me.MaxFileSizeMB > 0) Then
				' The product is computed as Long, so 10 gives 10,485,760 bytes and values of 2048 or
				' more are allowed.
				Dim maxFileSizeBytes As Long = CLng(Me.MaxFileSizeMB) * 1024 * 1024
				Dim fi As FileInfo = New FileInfo(filename)
				If fi.Length > maxFileSizeBytes Then
					'Datei sichern
					Dim targetFilename As String = Path.GetDirectoryName(filename) & "\" & Path.GetFileNameWithoutExtension(filename) & ".bak" & Path.GetExtension(filename)
					' The previous log is kept as "<name>.bak<ext>", so "import.svclog" becomes
					' "import.bak.svclog". An older backup is overwritten.
					File.Copy(filename, targetFilename, True)
					'Datei leeren
					fs.Close()
					' FileMode.Create truncates the file to zero length.
					fs = New FileStream(filename, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
					Writer = New StreamWriter(fs) With {.AutoFlush = True}
					'Log-Eintrag über das Leeren erzeugen
					Dim Msg As String = "Protokolldatei am: " & Date.Today.ToString("dd.MM.yyyy") & " geleert, da max. Größe (" & Me.MaxFileSizeMB.ToString & " MB) überschritten war."
					' Calls the base method directly, so this entry does not run CheckFileSize
					' again. Id 8 equals TraceEventType.Information, matching the ids Logger uses.
					MyBase.TraceEvent(eventCache, source, TraceEventType.Information, 8, Msg)
					fs.Close()
					' Reopened in Append mode like the constructor, so later writes go to the end
					' of the file.
					fs = New FileStream(filename, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
					Writer = New StreamWriter(fs) With {.AutoFlush = True}
				End If
			End If

		End Sub

		Protected Overrides Function GetSupportedAttributes() As String()
			' Without listing it here, a maxFileSizeMB attribute in the config file is rejected as
			' unsupported.
			Return New String() {MaxFileSizeMBAttribute}
		End Function

		''' <summary>
		''' Attributes are filled from the configuration after construction, so they are read lazily
		''' on the first trace call rather than in the constructor.
		''' </summary>
		Private Sub LoadAttributes()
			' A Static local in an instance method is kept per instance. The flag is set before
			' parsing, so an unparseable value throws once and later calls keep MaxFileSizeMB at
			' 0.
			Static attribsLoaded As Boolean = False
			If attribsLoaded = False Then
				attribsLoaded = True
				If Me.Attributes.ContainsKey(MaxFileSizeMBAttribute) = True AndAlso String.IsNullOrEmpty(Me.Attributes.Item(MaxFileSizeMBAttribute)) = False Then
					Dim s As String = Me.Attributes.Item(MaxFileSizeMBAttribute)
					Dim maxFileSize As Integer = 0
					If Integer.TryParse(s, maxFileSize) Then
						Me.MaxFileSizeMB = maxFileSize
					Else
						Throw New ConfigurationErrorsException(String.Format("Trace listener {0} has an unparseable configuration attribute maxFileSizeMB. The value ""{1}"" cannot be parsed.", Me.Name, s))
					End If
				End If
			End If
		End Sub

		Private Const MaxFileSizeMBAttribute As String = "maxFileSizeMB"

		Public Overrides Sub TraceData(eventCache As TraceEventCache, source As String, eventType As TraceEventType, id As Integer, data As Object)
			' Every trace overload checks the size before writing, so the file can exceed the
			' limit by the entry written just before the check.
			Me.CheckFileSize(eventCache, source)
			MyBase.TraceData(eventCache, source, eventType, id, data)
		End Sub

		Public Overrides Sub TraceData(eventCache As TraceEventCache, source As String, eventType As TraceEventType, id As Integer, ParamArray data As Object())
			Me.CheckFileSize(eventCache, source)
			MyBase.TraceData(eventCache, source, eventType, id, data)
		End Sub

		Public Overrides Sub TraceEvent(eventCache As TraceEventCache, source As String, eventType As TraceEventType, id As Integer)
			Me.CheckFileSize(eventCache, source)
			MyBase.TraceEvent(eventCache, source, eventType, id)
		End Sub

		Public Overrides Sub TraceEvent(eventCache As TraceEventCache, source As String, eventType As TraceEventType, id As Integer, format As String, ParamArray args As Object())
			Me.CheckFileSize(eventCache, source)
			MyBase.TraceEvent(eventCache, source, eventType, id, format, args)
		End Sub

		Public Overrides Sub TraceEvent(eventCache As TraceEventCache, source As String, eventType As TraceEventType, id As Integer, message As String)
			Me.CheckFileSize(eventCache, source)
			MyBase.TraceEvent(eventCache, source, eventType, id, message)
		End Sub

		Public Overrides Sub TraceTransfer(eventCache As TraceEventCache, source As String, id As Integer, message As String, relatedActivityId As Guid)
			Me.CheckFileSize(eventCache, source)
			MyBase.TraceTransfer(eventCache, source, id, message, relatedActivityId)
		End Sub
	End Class
End Namespace
