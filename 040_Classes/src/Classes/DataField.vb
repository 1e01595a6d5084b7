' Describes one field of a data record: its kind, a delimiter choice, a display label, a name and
' a result text. The constructor runs Clear, so a new instance starts blank. Copy overwrites every
' value from another instance, so one object can be reused.
Namespace Classes

    Public Class DataField

        ''' <summary>
        ''' None is 0, the default of the backing field, so an unset type already reads as None
        ''' before Clear runs.
        ''' </summary>
        Public Enum EnumDataFieldType
            None = 0
            MailMergeField = 1
            FormField = 2
        End Enum

        ''' <summary>
        ''' As with the field type, None is 0, so a fresh backing field already holds it.
        ''' </summary>
        Public Enum EnumDelimiter
            None = 0
            Space = 1
            Linebreak = 2
        End Enum

        Private _DataFieldType As EnumDataFieldType
        Public Property DataFieldType As EnumDataFieldType
            Get
                Return _DataFieldType
            End Get
            Set(value As EnumDataFieldType)
                _DataFieldType = value
            End Set
        End Property

        Private _Delimiter As EnumDelimiter
        Public Property Delimiter As EnumDelimiter
            Get
                Return _Delimiter
            End Get
            Set(value As EnumDelimiter)
                _Delimiter = value
            End Set
        End Property

        Private _DisplayName As String
        Public Property DisplayName As String
            Get
                Return _DisplayName
            End Get
            Set(value As String)
                _DisplayName = value
            End Set
        End Property

        Private _Name As String
        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
            End Set
        End Property

        Private _Result As String
        Public Property Result As String
            Get
                Return _Result
            End Get
            Set(value As String)
                _Result = value
            End Set
        End Property

        ''' <summary>
        ''' Calling Clear here makes the three strings start empty rather than Nothing.
        ''' </summary>
        Sub New()
            Clear()
        End Sub

        Public Sub Clear()
            DataFieldType = EnumDataFieldType.None
            Delimiter = EnumDelimiter.None
            DisplayName = ""
            Name = ""
            Result = ""
        End Sub

        ''' <summary>
        ''' Overwrites all five values with those of pSource, which must not be Nothing. Strings are
        ''' shared but immutable, so a later edit to either object does not affect the other.
        ''' </summary>
        Public Sub Copy(pSource As DataField)
            DataFieldType = pSource.DataFieldType
            Delimiter = pSource.Delimiter
            DisplayName = pSource.DisplayName
            Name = pSource.Name
            Result = pSource.Result
        End Sub

    End Class

End Namespace
