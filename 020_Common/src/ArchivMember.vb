''' <summary>
''' Daten eines Archiv-Ordners
''' </summary>
Public Class ArchivMember
    Private _FolderDate As Date? = Nothing
    ''' <summary>
    ''' A Nothing _FolderDate can mean either "not parsed yet" or "parsed, no date", so this flag
    ''' tells them apart and keeps a failed parse from being repeated.
    ''' </summary>
    Private _FolderDateParsed As Boolean

    Public Property BereichDetail As Integer
    Public Property DokuTyp As String
    ''' <summary>
    ''' Datum des Ordners
    ''' </summary>
    Public ReadOnly Property FolderDate As Date?
        Get
            ' The folder name is parsed once per path; a name that is not a date gives
            ' Nothing.
            If Not _FolderDateParsed Then
                Dim strDate As String = FolderName
                ' Only the text before the first space is parsed: InStr is 1-based, so subtracting
                ' 1 drops the space itself, and a name like "X Y" is read as "X".
                If strDate.Contains(" ") Then
                    strDate = Left(strDate, InStr(strDate, " ") - 1)
                End If
                Dim dt As Date
                ' Parsing follows the date formats of the current culture.
                If Date.TryParse(strDate, dt) Then
                    _FolderDate = dt
                Else
                    _FolderDate = Nothing
                End If
                _FolderDateParsed = True
            End If

            Return _FolderDate
        End Get
    End Property
    ''' <summary>
    ''' Name des Ordners
    ''' </summary>
    Public ReadOnly Property FolderName As String
        Get
            If IsNothing(_FolderName) Then
                ' A Nothing FullPath gives an empty FolderName, which is cached like any other
                ' value.
                Dim s = If(FullPath, "")
                If s.Contains("\") Then
                    ' Mid starts just after the last backslash, so "C:\A\B" gives "B" and a path
                    ' ending in a backslash gives an empty name.
                    s = Mid(s, InStrRev(s, "\") + 1)
                End If

                _FolderName = s
            End If


            Return _FolderName
        End Get
    End Property
    ''' <summary>
    ''' vollständige Dateipfad
    ''' </summary>
    Public Property FullPath As String
        Get
            Return _FullPath
        End Get
        Set(value As String)
            ' Setting a path clears every cached value so FolderName and FolderDate are recomputed
            ' on their next read.
            _FullPath = value
            _FolderName = Nothing
            _FolderDate = Nothing
            _FolderDateParsed = False
        End Set
    End Property
    Private _FolderName As String
    Private _FullPath As String
    Public Property GUID As String
    Public Property Kategorie As WinArchivData.ArchivKategorie
    Public Property PrjRepNr As String
    Public Property Projekt As Boolean
    Public Property Reparatur As Boolean
End Class
