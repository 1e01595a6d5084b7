' Holds the raw fields of one phone-book entry as strings and builds display texts from them on
' each read: the name block, the street line, the postcode line and the phone block. Every
' combined property goes through Verbinden, so an empty or missing part disappears together with
' its separator. Nothing is cached, so a changed field shows at the next read.
Option Explicit On

''' <summary>
''' One phone-book entry as frmSuche reads it from the library (fields 0 to 22 and the numbers of the
''' subrecords). The grid shows the four combined properties at the end; btnOK_Click writes the others.
''' </summary>
Public Class clsAnschluss

    Public Property Nachname As String
    Public Property Vorname As String
    Public Property Namenszusatz As String
    Public Property Beruf As String
    Public Property Verbindungswort12 As String
    Public Property Nachname2 As String
    Public Property Vorname2 As String
    Public Property Namenszusatz2 As String
    Public Property Beruf2 As String
    Public Property Verbindungswort23 As String
    Public Property Nachname3 As String
    Public Property Vorname3 As String
    Public Property Namenszusatz3 As String
    Public Property Beruf3 As String
    Public Property WeitererText As String
    Public Property Strasse As String
    Public Property Hausnummer As String
    Public Property PLZ As String
    Public Property Ort As String
    Public Property Vorwahl As String
    Public Property Rufnummer As String
    Public Property Vorwahl2 As String
    Public Property Rufnummer2 As String
    Public Property VorwahlFax As String
    Public Property Faxnummer As String
    Public Property VorwahlMobil As String
    Public Property Mobilnummer As String
    Public Property Mail As String
    Public Property Homepage As String

    Public ReadOnly Property NameKomplett As String
        Get
            ' Each of up to three persons becomes one line of its non-empty name parts, with its
            ' Beruf on its own line after it, and WeitererText closes the block. Example: Nachname
            ' "X", Vorname "Y", Beruf "Z" and everything else empty give "X Y", a line break, then
            ' "Z".
            Return Verbinden(vbNewLine, Verbinden(" ", Nachname, Vorname, Namenszusatz), Beruf,
                             Verbinden(" ", Verbindungswort12, Nachname2, Vorname2, Namenszusatz2), Beruf2,
                             Verbinden(" ", Verbindungswort23, Nachname3, Vorname3, Namenszusatz3), Beruf3, WeitererText)
        End Get
    End Property

    Public ReadOnly Property StrasseHausnummer As String
        Get
            Return Verbinden(" ", Strasse, Hausnummer)
        End Get
    End Property

    Public ReadOnly Property PLZOrt As String
        Get
            Return Verbinden(" ", PLZ, Ort)
        End Get
    End Property

    Public ReadOnly Property TelnummernKomplett As String
        Get
            ' Example: Vorwahl "030", Rufnummer "123", VorwahlFax empty and Faxnummer "456" give
            ' "030/123", a line break, then "Fax 456". A fax or mobile area code without a number
            ' gives no line, because the label is added only when the number is set.
            Return Verbinden(vbNewLine, Verbinden("/", Vorwahl, Rufnummer), Verbinden("/", Vorwahl2, Rufnummer2),
                             If(Faxnummer <> "", "Fax " & Verbinden("/", VorwahlFax, Faxnummer), ""),
                             If(Mobilnummer <> "", "Mobil " & Verbinden("/", VorwahlMobil, Mobilnummer), ""))
        End Get
    End Property

    ''' <summary>Joins the parts that are not empty.</summary>
    Private Shared Function Verbinden(ByVal Trenner As String, ByVal ParamArray Teile() As String) As String
        ' Nothing and "" parts are both dropped, and when every part is dropped the result is "".
        Return String.Join(Trenner, Teile.Where(Function(t) Not String.IsNullOrEmpty(t)))
    End Function

End Class
