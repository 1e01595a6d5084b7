' Holds one record with four length-limited text fields, a nullable ImportDatum and a Boolean
' Reparatur. Each setter calls the inherited OnPropertyChanged only when the stored value changes.
' The text setters cut with Left and compare ordinally after truncation, while the other two
' compare with the = operator.
Namespace Common.VB.Data.Entities
    Public Class VelvelorImportDokuApp
        Inherits Common.VB.Classes.PropertyChangedBase

        Public Const DokuBezeichnungMaxLen As Integer = 50
        Public Const DokuBezeichnungPropertyName As String = "DokuBezeichnung"
        Public Const FileNameMaxLen As Integer = 255
        Public Const FileNamePropertyName As String = "FileName"
        Public Const ImportDatumPropertyName As String = "ImportDatum"
        ''' <summary>
        ''' PrjNr allows only 8 characters, so 123456789 is stored as 12345678.
        ''' </summary>
        Public Const PrjNrMaxLen As Integer = 8
        Public Const PrjNrPropertyName As String = "PrjNr"
        Public Const PrjSuchbegriffMaxLen As Integer = 50
        Public Const PrjSuchbegriffPropertyName As String = "PrjSuchbegriff"
        Public Const ReparaturPropertyName As String = "Reparatur"

        Private _DokuBezeichnung As String = ""
        Public Property DokuBezeichnung As String
            Get
                Return _DokuBezeichnung
            End Get
            Set(value As String)
                ' A 51-character description keeps its first 50 characters.
                Dim newValue As String = Left(value, DokuBezeichnungMaxLen)
                If String.Equals(newValue, _DokuBezeichnung) Then
                    Exit Property
                End If

                _DokuBezeichnung = newValue
                OnPropertyChanged(DokuBezeichnungPropertyName)
            End Set
        End Property

        Private _FileName As String = ""
        Public Property FileName As String
            Get
                Return _FileName
            End Get
            Set(value As String)
                Dim newValue As String = Left(value, FileNameMaxLen)
                If String.Equals(newValue, _FileName) Then
                    Exit Property
                End If

                _FileName = newValue
                OnPropertyChanged(FileNamePropertyName)
            End Set
        End Property

        ''' <summary>
        ''' ImportDatum starts as Nothing rather than a default Date, so an instance that was never
        ''' assigned can be told apart from one holding a date.
        ''' </summary>
        Private _ImportDatum? As Date = Nothing
        Public Property ImportDatum As Date?
            Get
                Return _ImportDatum
            End Get
            Set(value As Date?)
                Dim newValue? As Date = value
                ' With a nullable Date, = yields Nothing when either side is Nothing, and If
                ' treats that as False. Any assignment with Nothing on either side therefore
                ' stores the value and calls OnPropertyChanged, even Nothing over Nothing. Two
                ' equal dates do exit early.
                If newValue = _ImportDatum Then
                    Exit Property
                End If

                _ImportDatum = newValue
                OnPropertyChanged(ImportDatumPropertyName)
            End Set
        End Property

        Private _PrjNr As String = ""
        Public Property PrjNr As String
            Get
                Return _PrjNr
            End Get
            Set(value As String)
                Dim newValue As String = Left(value, PrjNrMaxLen)
                If String.Equals(newValue, _PrjNr) Then
                    Exit Property
                End If

                _PrjNr = newValue
                OnPropertyChanged(PrjNrPropertyName)
            End Set
        End Property

        Private _PrjSuchbegriff As String = ""
        Public Property PrjSuchbegriff As String
            Get
                Return _PrjSuchbegriff
            End Get
            Set(value As String)
                Dim newValue As String = Left(value, PrjSuchbegriffMaxLen)
                If String.Equals(newValue, _PrjSuchbegriff) Then
                    Exit Property
                End If

                _PrjSuchbegriff = newValue
                OnPropertyChanged(PrjSuchbegriffPropertyName)
            End Set
        End Property

        Private _Reparatur As Boolean = False
        Public Property Reparatur As Boolean
            Get
                Return _Reparatur
            End Get
            Set(value As Boolean)
                Dim newValue As Boolean = value
                ' Reparatur starts False, so assigning False to a fresh instance raises nothing.
                If newValue = _Reparatur Then
                    Exit Property
                End If

                _Reparatur = newValue
                OnPropertyChanged(ReparaturPropertyName)
            End Set
        End Property


    End Class

End Namespace
