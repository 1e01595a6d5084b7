' Holds one settings record as an object that announces its own changes, and each setter notifies
' only when the stored value really changes. Einstellung and Wert accept text of any length and
' only replace Nothing with an empty string. GeändertWer and UserID are cut to 100 characters with
' Left. GeändertWann is a nullable date compared with VB's lifted = operator.
Namespace Common.VB.Data.Entities

    Public Class Einstellung
        Inherits Classes.PropertyChangedBase

        ''' <summary>
        ''' These are the names passed to OnPropertyChanged. Only GeändertWer and UserID have a
        ''' MaxLen, both 100.
        ''' </summary>
        Public Const EinstellungPropertyName As String = "Einstellung"
        Public Const GeändertWannPropertyName As String = "GeändertWann"
        Public Const GeändertWerMaxLen As Integer = 100
        Public Const GeändertWerPropertyName As String = "GeändertWer"
        Public Const RecordNrPropertyName As String = "RecordNr"
        Public Const UserIDMaxLen As Integer = 100
        Public Const UserIDPropertyName As String = "UserID"
        Public Const WertPropertyName As String = "Wert"

        Private _Einstellung As String = ""
        ''' <summary>
        ''' This field starts as Nothing, so an unset change time differs from every real date.
        ''' </summary>
        Private _GeändertWann As Date? = Nothing
        Private _GeändertWer As String = ""
        Private _RecordNr As Integer = 0
        Private _UserID As String = ""
        Private _Wert As String = ""

        Public Property Einstellung As String
            Get
                Return _Einstellung
            End Get
            Set(value As String)
                ' Concatenating "" turns Nothing into "". There is no length limit, and
                ' notifications go out under the property's own name.
                value = value & ""
                If String.Equals(value, _Einstellung) Then
                    Return
                End If
                _Einstellung = value
                OnPropertyChanged(NameOf(Einstellung))
            End Set
        End Property

        Public Property GeändertWann As Date?
            Get
                Return _GeändertWann
            End Get
            Set(value As Date?)
                ' The lifted = on Date? gives Nothing when either side is Nothing, and If treats
                ' that as False, so assigning Nothing always stores the value and notifies.
                If value = _GeändertWann Then
                    Return
                End If
                _GeändertWann = value
                OnPropertyChanged(GeändertWannPropertyName)
            End Set
        End Property

        Public Property GeändertWer As String
            Get
                Return _GeändertWer
            End Get
            Set(value As String)
                ' Left cuts the value to 100 characters and maps Nothing to an empty string before
                ' the comparison.
                Value = Left(value, Einstellung.GeändertWerMaxLen)
                If String.Equals(value, _GeändertWer) Then
                    Return
                End If
                _GeändertWer = value
                OnPropertyChanged(GeändertWerPropertyName)
            End Set
        End Property

        Public Property RecordNr As Integer
            Get
                Return _RecordNr
            End Get
            Set(value As Integer)
                If value = _RecordNr Then
                    Return
                End If
                _RecordNr = value
                OnPropertyChanged(RecordNrPropertyName)
            End Set
        End Property

        Public Property UserID As String
            Get
                Return _UserID
            End Get
            Set(value As String)
                ' UserID follows the same rule: at most 100 characters and never Nothing, so a
                ' 120-character ID is stored as its first 100.
                Value = Left(value, Einstellung.UserIDMaxLen)
                If String.Equals(value, _UserID) Then
                    Return
                End If
                _UserID = value
                OnPropertyChanged(UserIDPropertyName)
            End Set
        End Property

        Public Property Wert As String
            Get
                Return _Wert
            End Get
            Set(value As String)
                ' Like Einstellung, Wert has no length limit, so assigning Nothing while Wert is
                ' already empty compares "" with "" and raises nothing.
                value = value & ""
                If String.Equals(value, _Wert) Then
                    Return
                End If
                _Wert = value
                OnPropertyChanged(WertPropertyName)
            End Set
        End Property


    End Class

End Namespace
