' Holds one address record with its names, phone numbers, location, address group and notes, and
' maps the address group to a one-letter code. The AdressgruppeKuerzel property gets its letter
' from the shared GetAdressgruppeKuerzel lookup, and the KZL constants hold the same letters.
' Notes are normalized when they are assigned.
Imports Common.VB.Classes


Namespace SuchMasken.Classes
Public Class Adresse


    ''' <summary>
    ''' Any group without its own Case, and any undefined enum value, falls through to "M". Sonstige
    ''' maps to "H", not "M", so Architekt gives "A" and Sonstige gives "H".
    ''' </summary>
    Public Shared Function GetAdressgruppeKuerzel(penuAdressgruppe As EnumAdressgruppe) As String
        Dim strReturn As String = "M" 'Sonstige/Manuell

        Select Case penuAdressgruppe
            Case EnumAdressgruppe.Kunde
                strReturn = "K"
            Case EnumAdressgruppe.Interessent
                strReturn = "I"
            Case EnumAdressgruppe.Lieferant
                strReturn = "L"
            Case EnumAdressgruppe.Architekt
                strReturn = "A"
            Case EnumAdressgruppe.Sonstige
                strReturn = "H"
            Case Else
                strReturn = "M"
        End Select

        Return strReturn
    End Function


#Region "Const for Adressgruppe-Abk"
    ''' <summary>
    ''' These repeat the letters returned by GetAdressgruppeKuerzel, so a change in one place must
    ''' be made in the other or the two will disagree.
    ''' </summary>
    Public Const KZLKUNDE As String = "K"
    Public Const KZLINTER As String = "I"
    Public Const KZLLIEFE As String = "L"
    Public Const KZLARCHI As String = "A"
    Public Const KZLSONST As String = "H"
    Public Const KZLMANUE As String = "M"
#End Region

#Region "Public Propertys"
    Private _Notizen As String = ""
    Public Property Adressgruppe As EnumAdressgruppe
    ''' <summary>
    ''' Has no initializer, so it stays Nothing until assigned, unlike the string properties, which
    ''' start empty.
    ''' </summary>
    Public Property Ansprechpartner As List(Of Ansprechpartner)
    Public Property Branche As String = ""
    Public Property Mobil1 As String = ""
    Public Property Mobil2 As String = ""
    Public Property Name1 As String = ""
    Public Property Name2 As String = ""
    Public Property Name3 As String = ""
    Public Property Name4 As String = ""
    Public Property NKZ As String = ""
    Public Property KundenNr As String = ""
    Public Property Ort As String = ""
    Public Property PLZ1 As String = ""
    Public Property Postfach As String = ""
    Public Property RecordNr As Integer
    Public Property Straße As String = ""
    Public Property Telefax As String = ""
    Public Property Telefon1 As String = ""
    Public Property Telefon2 As String = ""
#End Region

#Region "Public ReadOnly Propertys"
    Public ReadOnly Property AdressgruppeBez As String
        Get
            ' Gives the enum member name, such as "Kunde", or the plain number as text for an
            ' undefined value.
            Return Adressgruppe.ToString()
        End Get
    End Property
#End Region

    Public ReadOnly Property AdressgruppeKuerzel As String
        Get
            Return GetAdressgruppeKuerzel(Adressgruppe)
        End Get
    End Property

#Region "Anderweitig benötigte Propertys"
    Public Property Notizen As String
        Get
            Return _Notizen
        End Get
        Set(value As String)
            ' Nothing becomes "". CRLF is replaced before lone LF so each pair collapses to one
            ' CR, not two, and edge CRs are then trimmed: "a\r\nb\n" becomes "a\rb".
            _Notizen = (If(value, "")).Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Trim(vbCr)
        End Set
    End Property

#End Region

End Class
End Namespace
