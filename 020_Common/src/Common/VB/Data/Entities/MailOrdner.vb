' Describes one mail folder entry as a change-notifying entity. It holds a record number, the
' folder's long name, the computer user it belongs to, display and role flags, and who changed it
' and when. Each setter raises the inherited OnPropertyChanged with its name constant only when
' the value actually changes. String setters turn Nothing into an empty string and cut the text to
' the matching MaxLen constant before comparing. The properties share no state, and each notifies
' only its own name.
Namespace Common.VB.Data.Entities
    Public Class MailOrdner
        Inherits Common.VB.Classes.PropertyChangedBase

        Public Const AbgeschlosseneProjekteOrdnerPropertyName As String = "AbgeschlosseneProjekteOrdner"
        Public Const AnzeigenPropertyName As String = "Anzeigen"
        ''' <summary>
        ''' The MaxLen constants cap the stored text: ComputerUser and GeaendertWer keep 100
        ''' characters, and OrdnerName keeps 200.
        ''' </summary>
        Public Const ComputerUserMaxLen As Integer = 100
        Public Const ComputerUserPropertyName As String = "ComputerUser"
        Public Const DefaultOrdnerPropertyName As String = "DefaultOrdner"
        Public Const GeaendertWannPropertyName As String = "GeaendertWann"
        Public Const GeaendertWerMaxLen As Integer = 100
        Public Const GeaendertWerPropertyName As String = "GeaendertWer"
        Public Const OrdnerNameMaxLen As Integer = 200
        Public Const OrdnerNamePropertyName As String = "OrdnerName"
        Public Const RecordNrPropertyName As String = "RecordNr"
        Public Const UeberwachungsOrdnerPropertyName As String = "UeberwachungsOrdner"

        ''' <summary>
        ''' Flags start False, strings start empty and GeaendertWann starts as Nothing, so a new
        ''' instance has Anzeigen and DefaultOrdner off and no change stamp.
        ''' </summary>
        Private _AbgeschlosseneProjekteOrdner As Boolean = False
        Private _Anzeigen As Boolean = False
        Private _ComputerUser As String = ""
        Private _DefaultOrdner As Boolean = False
        Private _GeaendertWann As Nullable(Of Date) = Nothing
        Private _GeaendertWer As String = ""
        Private _OrdnerName As String = ""
        Private _RecordNr As Integer = 0
        Private _UeberwachungsOrdner As Boolean = False

#Region "Properties"

        Public Property RecordNr As Integer
            Get
                Return _RecordNr
            End Get
            Set(value As Integer)
                ' A RecordNr of 0 is only the field default; the setter treats it like any other
                ' number and notifies only when the value differs.
                If value <> _RecordNr Then
                    _RecordNr = value
                    OnPropertyChanged(RecordNrPropertyName)
                End If
            End Set
        End Property

        ''' <summary>Langname des Ordners z.B. "Mandant 1\Posteingang"</summary>
        Public Property OrdnerName As String
            Get
                Return _OrdnerName
            End Get
            Set(value As String)
                ' Example: a 250-character path keeps its first 200 characters. Because the cut
                ' value is what gets compared, re-setting a name that differs only after character
                ' 200 raises no event.
                Dim neuerWert As String = Left(If(value, ""), OrdnerNameMaxLen)
                If Not String.Equals(neuerWert, _OrdnerName) Then
                    _OrdnerName = neuerWert
                    OnPropertyChanged(OrdnerNamePropertyName)
                End If
            End Set
        End Property

        ''' <summary>Indikator welcher Benutzer die MailOrdner angelegt hat.
        ''' Kann nicht automatisch festgestellt werden da bei Vertheterbetrieb ein Mitarbeiter eine Zeile für alle anlegt.</summary>
        Public Property ComputerUser As String
            Get
                Return _ComputerUser
            End Get
            Set(value As String)
                ' Nothing is stored as an empty string. String.Equals is ordinal, so a change in
                ' letter case alone is reported as a change.
                Dim neuerWert As String = Left(If(value, ""), ComputerUserMaxLen)
                If Not String.Equals(neuerWert, _ComputerUser) Then
                    _ComputerUser = neuerWert
                    OnPropertyChanged(ComputerUserPropertyName)
                End If
            End Set
        End Property

        ''' <summary>Indikator, ob der Eintrag über die Ordnerauswahl des aktuellen Benutzers sichtbar ist.</summary>
        Public Property Anzeigen As Boolean
            Get
                Return _Anzeigen
            End Get
            Set(value As Boolean)
                If value <> _Anzeigen Then
                    _Anzeigen = value
                    OnPropertyChanged(AnzeigenPropertyName)
                End If
            End Set
        End Property

        ''' <summary>Indikator, ob die Mail zwar archiviert wird, aber keine Sync.Anlage machen soll, z.b. für nur KonfigHelpdesk Anmeldungen</summary>
        Public Property UeberwachungsOrdner As Boolean
            Get
                Return _UeberwachungsOrdner
            End Get
            Set(value As Boolean)
                If value <> _UeberwachungsOrdner Then
                    _UeberwachungsOrdner = value
                    OnPropertyChanged(UeberwachungsOrdnerPropertyName)
                End If
            End Set
        End Property

        ''' <summary>Wer die Datensatzgruppe als letztes geändert hat. </summary>
        Public Property GeaendertWer As String
            Get
                Return _GeaendertWer
            End Get
            Set(value As String)
                ' Same coercion and 100-character cap as ComputerUser; the value is stored as
                ' given and is not filled in automatically here.
                Dim neuerWert As String = Left(If(value, ""), GeaendertWerMaxLen)
                If Not String.Equals(neuerWert, _GeaendertWer) Then
                    _GeaendertWer = neuerWert
                    OnPropertyChanged(GeaendertWerPropertyName)
                End If
            End Set
        End Property

        ''' <summary>Wann die Datensatzgruppe als letztes geändert wurde  </summary>
        Public Property GeaendertWann As Nullable(Of Date)
            Get
                Return _GeaendertWann
            End Get
            Set(value As Nullable(Of Date))
                ' Nullable.Equals treats two Nothings as equal, so setting Nothing again does not
                ' notify.
                If Not Nullable.Equals(value, _GeaendertWann) Then
                    _GeaendertWann = value
                    OnPropertyChanged(GeaendertWannPropertyName)
                End If
            End Set
        End Property

        ''' <summary>Kennzeichen, ob es der standard Eingangsordner ist.  </summary>
        Public Property DefaultOrdner As Boolean
            Get
                Return _DefaultOrdner
            End Get
            Set(value As Boolean)
                ' Setting this to True on one entry does not clear DefaultOrdner on any other
                ' MailOrdner instance; keeping a single default is left to callers.
                If value <> _DefaultOrdner Then
                    _DefaultOrdner = value
                    OnPropertyChanged(DefaultOrdnerPropertyName)
                End If
            End Set
        End Property

        ''' <summary>Kennzeichnen, ob es sich um den Ordnder mit abgeschlossenen Projekten handelt</summary>
        Public Property AbgeschlosseneProjekteOrdner As Boolean
            Get
                Return _AbgeschlosseneProjekteOrdner
            End Get
            Set(value As Boolean)
                ' Like the other flags, this notifies only on a real transition between True and
                ' False.
                If value <> _AbgeschlosseneProjekteOrdner Then
                    _AbgeschlosseneProjekteOrdner = value
                    OnPropertyChanged(AbgeschlosseneProjekteOrdnerPropertyName)
                End If
            End Set
        End Property

#End Region

    End Class

End Namespace
