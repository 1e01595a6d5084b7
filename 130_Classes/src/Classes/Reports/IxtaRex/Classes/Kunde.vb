' Holds one customer's number, type, names, street, postal code, town and phone numbers, and
' renders them as a short or a full multi-line address block. Every field starts as an empty
' string, and both address properties depend on that, because they call Length on each value
' without checking for Nothing. Values come either from the nine-argument constructor or from
' FromXElem, which reads one child element per property.
Imports System.Xml.Linq
Namespace Classes.Reports.IxtaRex.Classes
Public Class Kunde
    Private MyKNr As String = ""
    Public Property KundeNr() As String
        Get
            Return MyKNr
        End Get
        Set(ByVal value As String)
            MyKNr = value
        End Set
    End Property


    ''' <summary>
    ''' Art is set only by FromXElem; the constructor leaves it empty.
    ''' </summary>
    Private MyArt As String = ""
    Public Property Art() As String
        Get
            Return MyArt
        End Get
        Set(ByVal value As String)
            MyArt = value
        End Set
    End Property

    Private MyName1 As String = ""
    Public Property KundeName1() As String
        Get
            Return MyName1
        End Get
        Set(ByVal value As String)
            MyName1 = value
        End Set
    End Property

    Private MyName2 As String = ""
    Public Property KundeName2() As String
        Get
            Return MyName2
        End Get
        Set(ByVal value As String)
            MyName2 = value
        End Set
    End Property

    Private MyStrasse As String = ""
    Public Property KundeStrasse() As String
        Get
            Return MyStrasse
        End Get
        Set(ByVal value As String)
            MyStrasse = value
        End Set
    End Property

    Private MyPLZ As String = ""
    Public Property KundePLZ() As String
        Get
            Return MyPLZ
        End Get
        Set(ByVal value As String)
            MyPLZ = value
        End Set
    End Property

    Private MyOrt As String = ""
    Public Property KundeOrt() As String
        Get
            Return MyOrt
        End Get
        Set(ByVal value As String)
            MyOrt = value
        End Set
    End Property

    Private MyTel1 As String = ""
    Public Property KundeTelefon1() As String
        Get
            Return MyTel1
        End Get
        Set(ByVal value As String)
            MyTel1 = value
        End Set
    End Property

    ''' <summary>
    ''' KundeTelefon2 is stored and loaded, but neither address property includes it.
    ''' </summary>
    Private MyTel2 As String = ""
    Public Property KundeTelefon2() As String
        Get
            Return MyTel2
        End Get
        Set(ByVal value As String)
            MyTel2 = value
        End Set
    End Property

    Private MyMobil As String = ""
    Public Property KundeMobil() As String
        Get
            Return MyMobil
        End Get
        Set(ByVal value As String)
            MyMobil = value
        End Set
    End Property

    ''' <summary>
    ''' Short form: name, postal code with town, first phone and mobile, each on its own line,
    ''' leaving out Name2 and street. Empty parts are skipped, and one trailing line break is
    ''' removed at the end.
    ''' </summary>
    Public ReadOnly Property KundenAdresseKurz() As String
        Get
            Dim MyAdr As String = ""
            If KundeName1.Length > 0 Then
                MyAdr = KundeName1 + vbNewLine
            End If
            ' A postal code without a town leaves a trailing space, e.g. "12345 ", which the
            ' line-break trim below does not remove.
            If KundePLZ.Length > 0 Then
                MyAdr += KundePLZ + " "
            End If
            If KundeOrt.Length > 0 Then
                MyAdr += KundeOrt + vbNewLine
            End If
            ' The phone is shown only when it has at least two characters. With the » marker
            ' (Chr(187)), only the part after the marker is printed: "12 »34" gives "Tel: 34".
            If KundeTelefon1.Length > 1 Then
                If KundeTelefon1.IndexOf(Chr(187)) < 0 Then               ' wir übernehmen aus ZeitDat hier immer auch die Nummer für Outlook, so wie OL sie erwartet mit Name an » angehangen
                    MyAdr += "Tel: " + KundeTelefon1 + vbNewLine
                Else
                    MyAdr += "Tel: " + KundeTelefon1.Substring(KundeTelefon1.IndexOf(Chr(187)) + 1) + vbNewLine
                End If
            End If
            If KundeMobil.Length > 0 Then
                MyAdr += "Mobil: " + KundeMobil + vbNewLine
            End If

            ' Every piece appended above is at least two characters long, so a non-empty result is
            ' never one character and Substring(Length - 2) cannot fail; only one trailing CR LF
            ' is stripped.
            If (MyAdr.Length > 0) Then
                ' hier sehen wir, ob am Ende überhaupt ein NewLine kommt
                If MyAdr.Substring(MyAdr.Length - 2) = vbNewLine Then
                    ' am Ende ein NewLine, dann das entfernen.
                    MyAdr = MyAdr.Substring(0, MyAdr.Length - 2)
                End If
            End If
            Return MyAdr
        End Get
    End Property

    ''' <summary>
    ''' Full form adds Name2 and the street, and for a phone with the » marker prints both sides of
    ''' it; mobile comes last without a line break.
    ''' </summary>
    Public ReadOnly Property KundenAdresse() As String
        Get
            Dim MyAdr As String = ""
            If KundeName1.Length > 0 Then
                MyAdr = KundeName1 + vbNewLine
            End If
            If KundeName2.Length > 0 Then
                MyAdr += KundeName2 + vbNewLine
            End If
            If KundeStrasse.Length > 0 Then
                MyAdr += KundeStrasse + vbNewLine
            End If
            If KundePLZ.Length > 0 Then
                MyAdr += KundePLZ + " "
            End If
            If KundeOrt.Length > 0 Then
                MyAdr += KundeOrt + vbNewLine
            End If
            If KundeTelefon1.Length > 1 Then
                If KundeTelefon1.IndexOf(Chr(187)) < 0 Then               ' wir übernehmen aus ZeitDat hier immer auch die Nummer für Outlook, so wie OL sie erwartet mit Name an » angehangen
                    MyAdr += "Tel: " + KundeTelefon1 + vbNewLine
                Else
                    MyAdr += "Tel: " + KundeTelefon1.Substring(KundeTelefon1.IndexOf(Chr(187)) + 1) + vbNewLine
                    ' Prints the part before the marker as a second phone line, minus the
                    ' character just before the marker: "12 »34" yields "Tel: 34" and then "Tel:
                    ' 12". The > 0 check skips this when » is the first character, where Substring
                    ' would get a negative length.
                    If KundeTelefon1.IndexOf(Chr(187)) > 0 Then               ' wenn auch Telefon1 eine CTI Nummer ist, dann auch das lieber mit übernehmen für das Telefon
                        MyAdr += "Tel: " + KundeTelefon1.Substring(0, KundeTelefon1.IndexOf(Chr(187)) - 1) + vbNewLine
                    End If
                End If
                ' dabei gibt es die CTI Nummer eh fast nur von Telefon1, weil hier das Standardtelefon hereingeschrieben wird.
            End If
            If KundeMobil.Length > 0 Then
                ' Because no line break follows the mobile number, the trim below only takes
                ' effect when KundeMobil is empty.
                MyAdr += "Mobil: " + KundeMobil
            End If

            If (MyAdr.Length > 0) Then
                ' hier sehen wir, ob am Ende überhaupt ein NewLine kommt
                If MyAdr.Substring(MyAdr.Length - 2) = vbNewLine Then
                    ' am Ende ein NewLine, dann das entfernen.
                    MyAdr = MyAdr.Substring(0, MyAdr.Length - 2)
                End If
            End If
            Return MyAdr
        End Get
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Art is not a parameter and stays empty. Passing Nothing for any text argument makes both
    ''' address properties throw when they call Length.
    ''' </summary>
    Public Sub New(ByVal KundenNummer As String, ByVal KundenName1 As String, ByVal KundenName2 As String, ByVal KundenStrasse As String, ByVal KundenPLZ As String, ByVal KundenOrt As String, ByVal KundenTel1 As String, ByVal KundenTel2 As String, ByVal KundenMobil As String)
        KundeNr = KundenNummer
        Me.KundeName1 = KundenName1
        Me.KundeName2 = KundenName2
        Me.KundeStrasse = KundenStrasse
        Me.KundePLZ = KundenPLZ
        Me.KundeOrt = KundenOrt
        Me.KundeTelefon1 = KundenTel1
        Me.KundeTelefon2 = KundenTel2
        Me.KundeMobil = KundenMobil
    End Sub

    ''' <summary>
    ''' Reads all ten properties from child elements of the same name. An empty element gives an
    ''' empty string, which keeps the Length checks in the address properties valid. A missing
    ''' element makes Element return Nothing and .Value throw, leaving the properties read before it
    ''' already changed.
    ''' </summary>
    Public Sub FromXElem(pXElem As XElement)
        Art = pXElem.Element("Art").Value
        KundeMobil = pXElem.Element("KundeMobil").Value
        KundeName1 = pXElem.Element("KundeName1").Value
        KundeName2 = pXElem.Element("KundeName2").Value
        KundeNr = pXElem.Element("KundeNr").Value
        KundeOrt = pXElem.Element("KundeOrt").Value
        KundePLZ = pXElem.Element("KundePLZ").Value
        KundeStrasse = pXElem.Element("KundeStrasse").Value
        KundeTelefon1 = pXElem.Element("KundeTelefon1").Value
        KundeTelefon2 = pXElem.Element("KundeTelefon2").Value
    End Sub
End Class


End Namespace
