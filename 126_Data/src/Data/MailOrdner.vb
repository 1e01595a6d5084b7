' Represents one row of the Archiv_MailOrdner table as an entity that reports its own changes.
' Every setter compares the incoming value with its backing field. Only when the two differ does
' it store the value and call the inherited OnPropertyChanged with the matching name constant. The
' three string properties are normalised before that comparison: Nothing becomes an empty string
' and the text is cut to its MaxLen constant, so stored values never exceed 100 or 200 characters.
' The repository fills new instances from data rows and reads them back into SQL parameters.
Namespace Data
    Friend Class MailOrdner
        Inherits Helpers.PropertyChangedBase

        Public Const AbgeschlosseneProjekteOrdnerPropertyName As String = "AbgeschlosseneProjekteOrdner"
        Public Const AnzeigenPropertyName As String = "Anzeigen"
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
        ''' A Boolean initialised to Nothing holds False, as do the other flag fields, so a new
        ''' instance starts with every flag off and assigning False first raises no notification.
        ''' </summary>
        Private _AbgeschlosseneProjekteOrdner As Boolean = Nothing

        Public Property AbgeschlosseneProjekteOrdner As Boolean
            Get
                Return _AbgeschlosseneProjekteOrdner
            End Get
            Set
                ' Assigning the value a property already has leaves the field alone and raises
                ' nothing; every setter here uses the same guard.
                If Value <> _AbgeschlosseneProjekteOrdner Then
                    _AbgeschlosseneProjekteOrdner = Value
                    OnPropertyChanged(AbgeschlosseneProjekteOrdnerPropertyName)
                End If
            End Set
        End Property

        Private _Anzeigen As Boolean = Nothing

        Public Property Anzeigen As Boolean
            Get
                Return _Anzeigen
            End Get
            Set
                If Value <> _Anzeigen Then
                    _Anzeigen = Value
                    OnPropertyChanged(AnzeigenPropertyName)
                End If
            End Set
        End Property

        Private _ComputerUser As String = ""

        Public Property ComputerUser As String
            Get
                Return _ComputerUser
            End Get
            Set
                ' Nothing becomes an empty string and the text is cut to 100 characters before the
                ' comparison. Left returns shorter text unchanged, so a 130-character user name is
                ' stored as its first 100 characters. Assigning a value whose first 100 characters
                ' equal the current one is silent.
                Dim strNewValueL As String = Left(If(Value, ""), ComputerUserMaxLen)
                ' String.Equals compares ordinally and case-sensitively, so a change of letter
                ' case alone counts as a change.
                If Not String.Equals(strNewValueL, _ComputerUser) Then
                    _ComputerUser = strNewValueL
                    OnPropertyChanged(ComputerUserPropertyName)
                End If
            End Set
        End Property

        Private _DefaultOrdner As Boolean = Nothing

        Public Property DefaultOrdner As Boolean
            Get
                Return _DefaultOrdner
            End Get
            Set
                If Value <> _DefaultOrdner Then
                    _DefaultOrdner = Value
                    OnPropertyChanged(DefaultOrdnerPropertyName)
                End If
            End Set
        End Property

        Private _GeaendertWann As Date? = Nothing

        Public Property GeaendertWann As Date?
            Get
                Return _GeaendertWann
            End Get
            Set
                ' Nullable.Equals treats two nulls as equal and a null and a date as different,
                ' so going from null to a date or from a date to null raises PropertyChanged,
                ' while null to null does not.
                If Not Nullable.Equals(Value, _GeaendertWann) Then
                    _GeaendertWann = Value
                    OnPropertyChanged(GeaendertWannPropertyName)
                End If
            End Set
        End Property

        Private _GeaendertWer As String = ""

        Public Property GeaendertWer As String
            Get
                Return _GeaendertWer
            End Get
            Set
                ' Same handling as ComputerUser with a 100-character cap; Nothing and an empty
                ' string compare equal once normalised.
                Dim strNewValueL As String = Left(If(Value, ""), GeaendertWerMaxLen)
                If Not String.Equals(strNewValueL, _GeaendertWer) Then
                    _GeaendertWer = strNewValueL
                    OnPropertyChanged(GeaendertWerPropertyName)
                End If
            End Set
        End Property

        Private _OrdnerName As String = ""

        Public Property OrdnerName As String
            Get
                Return _OrdnerName
            End Get
            Set
                ' Folder names are capped at 200 characters, so a 250-character name keeps its
                ' first 200 and the rest is dropped without an error.
                Dim strNewValueL As String = Left(If(Value, ""), OrdnerNameMaxLen)
                If Not String.Equals(strNewValueL, _OrdnerName) Then
                    _OrdnerName = strNewValueL
                    OnPropertyChanged(OrdnerNamePropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Starts at 0 because Integer's Nothing is 0; the repository leaves RecordNr out of
        ''' inserts and uses it only to find the row for updates, deletes and lookups.
        ''' </summary>
        Private _RecordNr As Integer = Nothing

        Public Property RecordNr As Integer
            Get
                Return _RecordNr
            End Get
            Set
                If Value <> _RecordNr Then
                    _RecordNr = Value
                    OnPropertyChanged(RecordNrPropertyName)
                End If
            End Set
        End Property

        Private _UeberwachungsOrdner As Boolean = Nothing

        Public Property UeberwachungsOrdner As Boolean
            Get
                Return _UeberwachungsOrdner
            End Get
            Set
                If Value <> _UeberwachungsOrdner Then
                    _UeberwachungsOrdner = Value
                    OnPropertyChanged(UeberwachungsOrdnerPropertyName)
                End If
            End Set
        End Property

    End Class
End Namespace
