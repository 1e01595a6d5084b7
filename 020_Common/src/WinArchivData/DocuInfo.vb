' Builds change-notifying descriptions of archived files for display. The shared factory
' CreateDocuInfo is the only way to create one, because the constructor is private. The
' constructor fills name, path, icon, dates and size from the file system. The factory then adds a
' photo note and record date in the Bilder case, or subject, sender, date and an attachment icon
' read from a message file in the Mails case. Every property setter stores a value only when it
' differs and then calls OnPropertyChanged with the matching name constant, so assigning an equal
' value raises no notification.
Imports System.ComponentModel
Imports System.IO
Imports Common.VB.Classes

Namespace WinArchivData
Public Class DocuInfo
    Inherits PropertyChangedBase

    ''' <summary>
    ''' These names are passed to OnPropertyChanged, and each must match its property's name
    ''' exactly, or listeners keyed on the name miss the change.
    ''' </summary>
    Public Const AuthorPropertyName As String = "Author"
    Public Const CreationTimePropertyName As String = "CreationTime"
    Public Const FullNamePropertyName As String = "FullName"
    Public Const ImagePropertyName As String = "Image"
    Public Const IsSelectedPropertyName As String = "IsSelected"
    Public Const LastAccessTimePropertyName As String = "LastAccessTime"
    Public Const LengthPropertyName As String = "Length"
    Public Const NamePropertyName As String = "Name"
    Public Const NotePropertyName As String = "Note"
    Public Const RecordTimePropertyName As String = "RecordTime"

    Private _Author As String = ""
    ''' <summary>
    ''' All three dates start at the same fixed literal, and keep it when the file is missing, a
    ''' file time cannot be read or no record date is found.
    ''' </summary>
    Private _CreationTime As Date = #1/1/2000#
    Private _FullName As String = ""
    Private _Image As String = ""
    Private _IsSelected As Boolean
    Private _LastAccessTime As Date = #1/1/2000#
    ''' <summary>
    ''' The constructor sets this to the byte count divided by 1024 and rounded up; it stays 0 for a
    ''' missing file.
    ''' </summary>
    Private _Length As Long = 0 ' Größe in Kbyte
    Private _Name As String = ""
    Private _Note As String = ""
    Private _RecordTime As Date = #1/1/2000#

    Public Property Author As String
        Get
            Return _Author
        End Get
        Set(value As String)
            ' Nothing is stored as an empty string, so the getter never returns Nothing. The
            ' comparison then suppresses the notification when the text is unchanged, which
            ' includes setting Nothing while the value is already empty.
            Dim strValue As String = If(value, "")
            If Not String.Equals(strValue, _Author) Then
                _Author = strValue
                OnPropertyChanged(AuthorPropertyName)
            End If
        End Set
    End Property

    Public Property CreationTime As Date
        Get
            Return _CreationTime
        End Get
        Set(value As Date)
            ' Date.Compare compares ticks only, so two values with the same time but a different
            ' Kind count as unchanged and raise no notification.
            If Date.Compare(value, _CreationTime) <> 0 Then
                _CreationTime = value
                OnPropertyChanged(CreationTimePropertyName)
            End If
        End Set
    End Property

    Public Property FullName As String
        Get
            Return _FullName
        End Get
        Set(value As String)
            Dim strValue As String = If(value, "")
            If Not String.Equals(strValue, _FullName) Then
                _FullName = strValue
                OnPropertyChanged(FullNamePropertyName)
            End If
        End Set
    End Property

    Public Property Image As String
        Get
            Return _Image
        End Get
        Set(value As String)
            Dim strValue As String = If(value, "")
            If Not String.Equals(strValue, _Image) Then
                _Image = strValue
                OnPropertyChanged(ImagePropertyName)
            End If
        End Set
    End Property

    Public Property IsSelected As Boolean
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            If value <> _IsSelected Then
                _IsSelected = value
                OnPropertyChanged(IsSelectedPropertyName)
            End If
        End Set
    End Property

    Public Property LastAccessTime As Date
        Get
            Return _LastAccessTime
        End Get
        Set(value As Date)
            If Date.Compare(value, _LastAccessTime) <> 0 Then
                _LastAccessTime = value
                OnPropertyChanged(LastAccessTimePropertyName)
            End If
        End Set
    End Property

    Public Property Length As Long
        Get
            Return _Length
        End Get
        Set(value As Long)
            If value <> _Length Then
                _Length = value
                OnPropertyChanged(LengthPropertyName)
            End If
        End Set
    End Property

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            Dim strValue As String = If(value, "")
            If Not String.Equals(strValue, _Name) Then
                _Name = strValue
                OnPropertyChanged(NamePropertyName)
            End If
        End Set
    End Property

    Public Property Note As String
        Get
            Return _Note
        End Get
        Set(value As String)
            Dim strValue As String = If(value, "")
            If Not String.Equals(strValue, _Note) Then
                _Note = strValue
                OnPropertyChanged(NotePropertyName)
            End If
        End Set
    End Property

    Public Property RecordTime As Date
        Get
            Return _RecordTime
        End Get
        Set(value As Date)
            If Date.Compare(value, _RecordTime) <> 0 Then
                _RecordTime = value
                OnPropertyChanged(RecordTimePropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' For an existing file this fills Image, FullName, Name, both file times and Length. Otherwise
    ''' it sets only Image and Name, with Name holding a message and the path on a second line;
    ''' FullName stays empty and the other fields keep their defaults.
    ''' </summary>
    Private Sub New(pstrFilePath As String)
        If File.Exists(pstrFilePath) Then
            Dim fi As New FileInfo(pstrFilePath)
            Me.Image = GlobalFunctions.GetImageSource(fi.Extension)
            Me.FullName = fi.FullName
            Me.Name = fi.Name
            ' The empty Catch blocks leave the default date in place when reading a file time
            ' throws.
            Try
                ' hier kann eine Exception kommen wenn pstrFilePath falsch ist
                Me.CreationTime = fi.CreationTime
            Catch
            End Try
            Try
                ' hier kann eine Exception kommen wenn pstrFilePath falsch ist
                Me.LastAccessTime = fi.LastWriteTime  ' Änderungsdatum entspricht LetzterAufruf
            Catch ex As Exception
            End Try
            ' The / operator yields a Double, which Math.Ceiling rounds up: 1500 bytes gives 1.46
            ' and is stored as 2, 1024 bytes gives exactly 1, and 0 bytes gives 0.
            Me.Length = CLng(Math.Ceiling(fi.Length / 1024))
        Else
            Me.Image = "/WinArchiv;component/Graphics/delete_32.png"
            Me.Name = "Datei liegt nicht vor:" & vbCrLf &
                pstrFilePath
        End If
    End Sub

    ''' <summary>
    ''' Chooses the enrichment by area number. Bilder adds a note and record date, Mails overwrites
    ''' Name, Author and CreationTime and possibly Image from the message, and any other value
    ''' returns the constructor's result unchanged. The existence check is repeated because the
    ''' constructor does not report whether the file was found.
    ''' </summary>
    Public Shared Function CreateDocuInfo(pintBereich As Integer, pstrFilePath As String) As DocuInfo
        Select Case pintBereich
            Case GlobalSettings.BereichDetail.Bilder
                Dim objDocuInfo As New DocuInfo(pstrFilePath)
                If File.Exists(pstrFilePath) Then
                    objDocuInfo.Note = GetPhotoNote(pstrFilePath)
                    ' A missing or unparsable date leaves RecordTime at its default.
                    Dim RecordDate As Date? = GetPhotoRecordDate(pstrFilePath)
                    If RecordDate.HasValue Then
                        objDocuInfo.RecordTime = RecordDate.Value
                    End If
                End If
                Return objDocuInfo
            Case GlobalSettings.BereichDetail.Mails
                Dim objDocuInfo As New DocuInfo(pstrFilePath)
                If File.Exists(pstrFilePath) Then
                    ' Datei der E-Mail lesen um Betreff auszulesen
                    Try
                        ' The message is opened read-only, and Using disposes it even when a later
                        ' line throws.
                        Using objOutlookMsg As New MsgReader.Outlook.Storage.Message(pstrFilePath, IO.FileAccess.Read)
                            ' This replaces the file name set by the constructor; a Nothing
                            ' Subject becomes an empty Name through the setter.
                            objDocuInfo.Name = objOutlookMsg.Subject
                            objDocuInfo.Author = objOutlookMsg.Sender.Email
                            If objOutlookMsg.ReceivedOn.HasValue Then
                                objDocuInfo.CreationTime = objOutlookMsg.ReceivedOn.Value.DateTime
                            End If
                            ' This runs after the ReceivedOn step, so when both times are present
                            ' the sent time wins and the received time is only a fallback.
                            If objOutlookMsg.SentOn.HasValue Then
                                objDocuInfo.CreationTime = objOutlookMsg.SentOn.Value.DateTime
                            End If
                            If objOutlookMsg.Attachments.Count > 0 Then
                                ' This overrides the extension-based icon chosen by the
                                ' constructor.
                                objDocuInfo.Image = "/WinArchiv;component/Graphics/Attach_32.png"
                            End If
                        End Using
                    Catch ex As System.Security.Cryptography.CryptographicException
                        ' Fields assigned before the exception keep their values, but Name is
                        ' reset to the file name without its extension, here with a marker for
                        ' encrypted mail.
                        objDocuInfo.Name = Path.GetFileNameWithoutExtension(pstrFilePath) & " (verschlüsselte E-Mail)"
                    Catch ex As Exception
                        ' Any other read error gives the same file-name fallback without the
                        ' marker.
                        objDocuInfo.Name = Path.GetFileNameWithoutExtension(pstrFilePath)
                    End Try
                End If
                Return objDocuInfo
            Case Else
                Dim objDocuInfo As New DocuInfo(pstrFilePath)
                Return objDocuInfo
        End Select
    End Function

    ''' <summary>
    ''' Looks for a companion text file next to a .jpg by replacing the last four characters with
    ''' .PHOAPP, so photo.jpg is read from photo.PHOAPP. The extension test ignores case. Other
    ''' extensions, including .jpeg, and a missing companion file return an empty string.
    ''' </summary>
    Private Shared Function GetPhotoNote(pstrImageFilePath As String) As String
        Dim strPhotoNote As String = String.Empty
        If Not String.IsNullOrEmpty(pstrImageFilePath) AndAlso pstrImageFilePath.ToUpper.EndsWith(".JPG") Then
            pstrImageFilePath = $"{pstrImageFilePath.Substring(0, pstrImageFilePath.Length - 4)}.PHOAPP"
            If File.Exists(pstrImageFilePath) Then
                FileHelper.ReadAllText(pstrImageFilePath, strPhotoNote)
            End If
        End If
        Return strPhotoNote
    End Function

    ''' <summary>
    ''' Reads the record date from the folder name directly below the last "\Bilder\". The match is
    ''' case-sensitive, and the digits before the first dash are parsed as yyMMdd. Returns Nothing when there
    ''' is no match, no subfolder or no parsable date.
    ''' </summary>
    Private Shared Function GetPhotoRecordDate(pstrImageFilePath As String) As Date?
        If Not String.IsNullOrEmpty(pstrImageFilePath) Then
            Dim strSuchbegriff As String = $"\Bilder\"
            Dim i As Integer = pstrImageFilePath.LastIndexOf(strSuchbegriff)
            If i >= 0 Then
                ' pstrImageFilePath sollte wie folgt aussehen: C:\WinArchiv\Daten\Bilder\160525-100001-001\filename.ext
                Dim strResult As String = pstrImageFilePath.Substring(pstrImageFilePath.LastIndexOf(strSuchbegriff) + strSuchbegriff.Length)
                ' Die nächsten beiden Zeilen schneiden alles ab "\filename.ext" ab
                i = strResult.IndexOf("\")
                ' A file lying directly in the Bilder folder, such as ...\Bilder\x.jpg, leaves
                ' only x.jpg with no backslash, so no date is returned.
                If i >= 0 Then
                    strResult = strResult.Substring(0, i)
                    Dim RecordDate As Date
                    ' Without a dash, Split returns the whole folder name, so a folder named with
                    ' only six digits still parses. The current culture's calendar decides which
                    ' century a two-digit yy falls into.
                    If Date.TryParseExact(strResult.Split("-"c)(0), "yyMMdd", Globalization.CultureInfo.CurrentCulture, Globalization.DateTimeStyles.None, RecordDate) Then
                        Return RecordDate
                    End If
                End If
            End If
        End If
        Return Nothing
    End Function

End Class
End Namespace
