' Holds one contact person's data as settable properties. Text fields default to empty strings, so
' unset fields are never Nothing. The group name and short code are worked out from Adressgruppe
' on each read, and the short code comes from Adresse.GetAdressgruppeKuerzel. Notizen normalises
' line breaks when it is assigned.
Namespace SuchMasken.Classes
    Public Class Ansprechpartner
#Region "Properties"
        Public Property Abteilung As String = ""

        Public Property Adressgruppe As EnumAdressgruppe

        Public Property Anrede As String = ""

        Public Property Autotelefon As String = ""

        Public Property eMail As String = ""

        Public Property Erreichbar As String = ""

        ''' <summary>
        ''' Nullable, so an unknown birthday stays Nothing instead of being given a default date.
        ''' </summary>
        Public Property Geburtstag As Date? = Nothing

        Public Property KundenName As String = ""

        Public Property KundenNr As String = ""

        Public Property Name As String = ""

        Public Property Name2 As String = ""

        Public Property Name3 As String = ""

        Public Property Name4 As String = ""

        Public Property NKZ As String = ""

        Public Property Ort As String = ""

        Public Property PLZ As String = ""

        Public Property RecordNr As Integer = 0

        Public Property Straße As String = ""

        Public Property Telefax As String = ""

        Public Property Telefon As String = ""

        Public Property Titel As String = ""

        Public ReadOnly Property AdressgruppeBez As String
            Get
                Return Adressgruppe.ToString
            End Get
        End Property

        Public ReadOnly Property AdressgruppeKuerzel As String
            Get
                Return Adresse.GetAdressgruppeKuerzel(Adressgruppe)
            End Get
        End Property

        Private _Notizen As String = ""
        Public Property Notizen As String
            Get
                Return _Notizen
            End Get
            Set(value As String)
                ' Nothing becomes "". CRLF is replaced before a lone LF so that one CRLF becomes
                ' one CR and not two. For example, "a" CRLF "b" LF becomes "a" CR "b" CR, and Trim
                ' then strips only the outer CRs to give "a" CR "b". Spaces are kept.
                _Notizen = If(value, "").Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Trim(CChar(vbCr))
            End Set
        End Property

#End Region
    End Class
End Namespace
