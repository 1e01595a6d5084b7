' Holds one record with length-limited text fields, two nullable dates, Latitude and Longitude as
' Double, a Boolean, and an unlimited ZusatzInfo text. Each setter normalizes the incoming value
' and returns early when it equals the stored one. Otherwise it stores the value and calls the
' inherited OnPropertyChanged with the property's name constant. Most text properties are cut with
' Left to their MaxLen constant, while ZusatzInfo only replaces Nothing with an empty string.
Namespace Common.VB.Data.Entities
    Public Class VelvelorImportPhotoApp
        Inherits Common.VB.Classes.PropertyChangedBase

        Public Const AufnahmeDatumPropertyName As String = "AufnahmeDatum"
        Public Const FileNameMaxLen As Integer = 255
        Public Const FileNamePropertyName As String = "FileName"
        Public Const GeraeteNameMaxLen As Integer = 255
        Public Const GeraeteNamePropertyName As String = "GeraeteName"
        Public Const ImportDatumPropertyName As String = "ImportDatum"
        Public Const KundeNameMaxLen As Integer = 50
        Public Const KundeNamePropertyName As String = "KundeName"
        ''' <summary>
        ''' KundeNr is text limited to 10 characters, so leading zeros are kept and an 11-character
        ''' value loses its last character.
        ''' </summary>
        Public Const KundeNrMaxLen As Integer = 10
        Public Const KundeNrPropertyName As String = "KundeNr"
        Public Const LatitudePropertyName As String = "Latitude"
        Public Const LongitudePropertyName As String = "Longitude"
        Public Const PrjNrMaxLen As Integer = 8
        Public Const PrjNrPropertyName As String = "PrjNr"
        Public Const PrjSuchbegriffMaxLen As Integer = 50
        Public Const PrjSuchbegriffPropertyName As String = "PrjSuchbegriff"
        Public Const ReparaturPropertyName As String = "Reparatur"
        ''' <summary>
        ''' ZusatzInfo has no MaxLen constant, matching its setter, which applies no length limit.
        ''' </summary>
        Public Const ZusatzInfoPropertyName As String = "ZusatzInfo"

        Private _AufnahmeDatum? As Date = Nothing
        Public Property AufnahmeDatum As Date?
            Get
                Return _AufnahmeDatum
            End Get
            Set(value As Date?)
                Dim newValue? As Date = value
                ' As a nullable comparison, two equal dates exit early, but an assignment with
                ' Nothing on either side always stores the value and notifies, even Nothing over
                ' Nothing.
                If newValue = _AufnahmeDatum Then
                    Exit Property
                End If

                _AufnahmeDatum = newValue
                OnPropertyChanged(AufnahmeDatumPropertyName)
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

        Private _GeraeteName As String = ""
        Public Property GeraeteName As String
            Get
                Return _GeraeteName
            End Get
            Set(value As String)
                ' GeraeteName allows 255 characters, unlike the 50 of KundeName.
                Dim newValue As String = Left(value, GeraeteNameMaxLen)
                If String.Equals(newValue, _GeraeteName) Then
                    Exit Property
                End If

                _GeraeteName = newValue
                OnPropertyChanged(GeraeteNamePropertyName)
            End Set
        End Property

        Private _ImportDatum? As Date = Nothing
        Public Property ImportDatum As Date?
            Get
                Return _ImportDatum
            End Get
            Set(value As Date?)
                Dim newValue? As Date = value
                ' Same nullable comparison as AufnahmeDatum: assigning Nothing again still raises
                ' OnPropertyChanged.
                If newValue = _ImportDatum Then
                    Exit Property
                End If

                _ImportDatum = newValue
                OnPropertyChanged(ImportDatumPropertyName)
            End Set
        End Property

        Private _KundeName As String = ""
        Public Property KundeName As String
            Get
                Return _KundeName
            End Get
            Set(value As String)
                Dim newValue As String = Left(value, KundeNameMaxLen)
                If String.Equals(newValue, _KundeName) Then
                    Exit Property
                End If

                _KundeName = newValue
                OnPropertyChanged(KundeNamePropertyName)
            End Set
        End Property

        Private _KundeNr As String = ""
        Public Property KundeNr As String
            Get
                Return _KundeNr
            End Get
            Set(value As String)
                Dim newValue As String = Left(value, KundeNrMaxLen)
                If String.Equals(newValue, _KundeNr) Then
                    Exit Property
                End If

                _KundeNr = newValue
                OnPropertyChanged(KundeNrPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Latitude and Longitude start at 0 and have no range check, so any Double is stored as
        ''' given.
        ''' </summary>
        Private _Latitude As Double = 0
        Public Property Latitude As Double
            Get
                Return _Latitude
            End Get
            Set(value As Double)
                Dim newValue As Double = value
                ' Double equality lets -0.0 over 0 exit early because the two compare equal, while
                ' NaN never equals itself, so each NaN assignment notifies again.
                If newValue = _Latitude Then
                    Exit Property
                End If

                _Latitude = newValue
                OnPropertyChanged(LatitudePropertyName)
            End Set
        End Property

        Private _Longitude As Double = 0
        Public Property Longitude As Double
            Get
                Return _Longitude
            End Get
            Set(value As Double)
                Dim newValue As Double = value
                If newValue = _Longitude Then
                    Exit Property
                End If

                _Longitude = newValue
                OnPropertyChanged(LongitudePropertyName)
            End Set
        End Property

        Private _PrjNr As String = ""
        Public Property PrjNr As String
            Get
                Return _PrjNr
            End Get
            Set(value As String)
                ' Cut to 8 characters, the same limit as PrjNr in the document record.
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
                ' Truncated to 50 before comparing, so text differing only after the 50th
                ' character counts as unchanged.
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
                ' Reparatur starts False, so only a True assignment to a fresh instance notifies.
                If newValue = _Reparatur Then
                    Exit Property
                End If

                _Reparatur = newValue
                OnPropertyChanged(ReparaturPropertyName)
            End Set
        End Property

        Private _ZusatzInfo As String = ""
        Public Property ZusatzInfo As String
            Get
                Return _ZusatzInfo
            End Get
            Set(value As String)
                ' If(value, "") replaces only Nothing; an empty or whitespace string, or text of
                ' any length, is kept exactly, so this field is never truncated.
                Dim newValue As String = If(value, "")
                ' Assigning Nothing while the field is empty exits early, because Nothing was
                ' turned into an empty string first.
                If String.Equals(newValue, _ZusatzInfo) Then
                    Exit Property
                End If

                _ZusatzInfo = newValue
                OnPropertyChanged(ZusatzInfoPropertyName)
            End Set
        End Property


    End Class

End Namespace
