' Wraps either a Projekt or a Reparatur so that both kinds of record can be read through one
' shared set of read-only properties. Each constructor stores exactly one of the two objects and
' leaves the other field Nothing, and no other code in the class assigns either field. Every
' combined property checks the Projekt first, then the Reparatur where that type has a matching
' member, and otherwise falls back to a default. The default is an empty string, zero, a null date
' or EnumProjektStatus.Kein. Several properties keep the Projekt-side name while reading a
' differently named Reparatur member, for example PrjNr reading RepNr.
Namespace SuchMasken.Classes

    ''' <summary>
    ''' At most one of _Projekt and _Reparatur is ever non-Nothing. The Projekt-first order in the
    ''' getters therefore only decides which member is read, never which of two live objects wins.
    ''' </summary>
    Public Class ProjektReparatur
        ''' <summary>
        ''' Set only by the Projekt constructor. It stays Nothing for a wrapped Reparatur, and the
        ''' getters below test it to choose their branch.
        ''' </summary>
        Private _Projekt As Projekt
        Public ReadOnly Property Projekt As Projekt
            Get
                Return _Projekt
            End Get
        End Property

        ''' <summary>
        ''' Set only by the Reparatur constructor. It is Nothing whenever a Projekt is wrapped.
        ''' </summary>
        Private _Reparatur As Reparatur
        Public ReadOnly Property Reparatur As Reparatur
            Get
                Return _Reparatur
            End Get
        End Property

#Region "Konstruktor"
        ''' <summary>
        ''' Leaves _Reparatur as Nothing, so Reparatur-only properties such as Bemerkung and Endwert
        ''' return empty or zero for this row. If pProjekt is Nothing, both fields are empty and
        ''' every property returns its fallback.
        ''' </summary>
        Public Sub New(pProjekt As Projekt)
            _Projekt = pProjekt
        End Sub

        ''' <summary>
        ''' Leaves _Projekt as Nothing, so every property that reads only the Projekt returns its
        ''' default for this row.
        ''' </summary>
        Public Sub New(pReparatur As Reparatur)
            _Reparatur = pReparatur
        End Sub
#End Region

#Region "Projekt + Reparatur"
        ''' <summary>
        ''' Only a Projekt supplies this value.
        ''' </summary>
        Public ReadOnly Property AktVariante() As Integer
            Get
                If Not IsNothing(_Projekt) Then Return _Projekt.AktVariante
                ' Returning Nothing from an Integer property yields 0, not a null value. A
                ' Reparatur row therefore reports 0 here, and callers cannot tell it apart from a
                ' Projekt whose value is 0.
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property AngebotAdresse() As String
            Get
                If Not IsNothing(_Projekt) Then Return _Projekt.AngebotAdresse
                Return String.Empty
            End Get
        End Property
        ''' <summary>
        ''' For a Reparatur the Double fallback Nothing becomes 0.0. The same holds for every other
        ''' Double property in this class that reads only the Projekt.
        ''' </summary>
        Public ReadOnly Property Angebotssumme() As Double
            Get
                If Not IsNothing(_Projekt) Then Return _Projekt.Angebotssumme
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property ArchAdresse() As String
            Get
                If Not IsNothing(_Projekt) Then Return _Projekt.ArchAdresse
                Return String.Empty
            End Get
        End Property
        ''' <summary>
        ''' Only the Reparatur has this member, so a Projekt row always gets an empty string here.
        ''' </summary>
        Public ReadOnly Property AuszuführendeArbeiten() As String
            Get
                If Not IsNothing(_Reparatur) Then Return _Reparatur.AuszuführendeArbeiten
                Return String.Empty
            End Get
        End Property
        ''' <summary>
        ''' Both types expose a member with the same name, so the value comes from whichever object
        ''' was wrapped.
        ''' </summary>
        Public ReadOnly Property BAdresse() As String
            Get
                If Not IsNothing(_Projekt) Then
                    Return _Projekt.BAdresse
                ElseIf Not IsNothing((_Reparatur)) Then
                    Return _Reparatur.BAdresse
                Else
                    Return String.Empty
                End If
            End Get
        End Property
        Public ReadOnly Property Bemerkung() As String
            Get
                ' Reparatur-only. Projekt rows get an empty string.
                If Not IsNothing(_Reparatur) Then Return _Reparatur.Bemerkung
                Return String.Empty
            End Get
        End Property
        ''' <summary>
        ''' A Projekt row reads Projekt.Bestellzeichen and a Reparatur row reads
        ''' Reparatur.Bestellzeichen. The final empty-string return is reached only when neither
        ''' object was supplied.
        ''' </summary>
        Public ReadOnly Property Bestellzeichen() As String
            Get
                If Not IsNothing(_Projekt) Then
                    Return _Projekt.Bestellzeichen
                ElseIf Not IsNothing(_Reparatur) Then
                    Return _Reparatur.Bestellzeichen
                End If
                Return String.Empty
            End Get
        End Property
        ''' <summary>
        ''' Reparatur-only. A Projekt row yields 0.0 because Nothing converts to the Double default.
        ''' </summary>
        Public ReadOnly Property Endwert() As Double
            Get
                If Not IsNothing(_Reparatur) Then Return _Reparatur.Endwert
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property GutschriftNr() As String
            Get
                If Not IsNothing(_Projekt) Then
                    Return _Projekt.GutschriftNr
                ElseIf Not IsNothing(_Reparatur) Then
                    Return _Reparatur.GutschriftNr
                End If
                Return String.Empty
            End Get
        End Property
        Public ReadOnly Property HEMail() As String
            Get
                If Not IsNothing(_Projekt) Then Return _Projekt.HEMail
                Return String.Empty
            End Get
        End Property
        Public ReadOnly Property HMobil() As String
            Get
                If Not IsNothing(_Projekt) Then Return _Projekt.HMobil
                Return String.Empty
            End Get
        End Property
        Public ReadOnly Property HMobil2() As String
            Get
                If Not IsNothing(_Projekt) Then Return _Projekt.HMobil2
                Return String.Empty
            End Get
        End Property
        ''' <summary>
        ''' This and the HName2, HNr, HOrt and HPLZ properties below follow the same pattern: the
        ''' Projekt member first, then the Reparatur member of the same name, then an empty string.
        ''' </summary>
        Public ReadOnly Property HName1() As String
            Get
                If Not IsNothing(_Projekt) Then
                    Return _Projekt.HName1
                ElseIf Not IsNothing(_Reparatur) Then
                    Return _Reparatur.HName1
                End If
                Return String.Empty
            End Get
        End Property
        Public ReadOnly Property HName2() As String
            Get
                If Not IsNothing(_Projekt) Then
                    Return _Projekt.HName2
                ElseIf Not IsNothing(_Reparatur) Then
                    Return _Reparatur.HName2
                End If
                Return String.Empty
            End Get
        End Property
        Public ReadOnly Property HNr() As String
            Get
                If Not IsNothing(_Projekt) Then
                    Return _Projekt.HNr
                ElseIf Not IsNothing(_Reparatur) Then
                    Return _Reparatur.HNr
                End If
                Return String.Empty
            End Get
        End Property
        Public ReadOnly Property HOrt() As String
            Get
                If Not IsNothing(_Projekt) Then
                    Return _Projekt.HOrt
                ElseIf Not IsNothing(_Reparatur) Then
                    Return _Reparatur.HOrt
                End If
                Return String.Empty
            End Get
        End Property
        Public ReadOnly Property HPLZ() As String
            Get
                If Not IsNothing(_Projekt) Then
                    Return _Projekt.HPLZ
                ElseIf Not IsNothing(_Reparatur) Then
                    Return _Reparatur.HPLZ
                End If
                Return String.Empty
            End Get
        End Property
        ''' <summary>
        ''' The Reparatur side reads its single HTelefon member. A Reparatur row therefore shows its
        ''' one number under HTelefon1.
        ''' </summary>
        Public ReadOnly Property HTelefon1() As String
            Get
                If Not IsNothing(_Projekt) Then
                    Return _Projekt.HTelefon1
                ElseIf Not IsNothing(_Reparatur) Then
                    Return _Reparatur.HTelefon
                End If
                Return String.Empty
            End Get
        End Property
        ''' <summary>
        ''' There is no Reparatur branch, so a Reparatur row gets an empty string here, even though
        ''' HTelefon1 does fall back to the Reparatur.
        ''' </summary>
        Public ReadOnly Property HTelefon2() As String
            Get
                If Not IsNothing(_Projekt) Then
                    Return _Projekt.HTelefon2
                End If
                Return String.Empty
            End Get
        End Property
        ''' <summary>
        ''' Ist_ and Soll_ values come only from the Projekt. A Reparatur row reports 0.0 for all
        ''' six of them.
        ''' </summary>
        Public ReadOnly Property Ist_Ausloese() As Double
            Get
                If Not IsNothing(_Projekt) Then Return _Projekt.Ist_Ausloese
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property Ist_GewinnGesamt() As Double
            Get
                If Not IsNothing(_Projekt) Then Return _Projekt.Ist_GewinnGesamt
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property Ist_KostenGesamt() As Double
            Get
                If Not IsNothing(_Projekt) Then Return _Projekt.Ist_KostenGesamt
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property Notizen() As String
            Get
                If Not IsNothing(_Projekt) Then Return _Projekt.Notizen
                Return String.Empty
            End Get
        End Property
        Public ReadOnly Property PauschPreis() As Double
            Get
                If Not IsNothing(_Projekt) Then Return _Projekt.PauschPreis
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' Unlike the Double properties, the return type is nullable. Here Nothing really means "no
        ''' date", and a Reparatur row supplies RepBDatum instead.
        ''' </summary>
        Public ReadOnly Property PrjBDatum() As Date?
            Get
                If Not IsNothing(_Projekt) Then
                    Return _Projekt.PrjBDatum
                ElseIf Not IsNothing(_Reparatur) Then
                    Return _Reparatur.RepBDatum
                Else
                    ' Reached only when both fields are Nothing. The result is a null Date? rather
                    ' than a default date.
                    Return Nothing
                End If
            End Get
        End Property
        Public ReadOnly Property PrjBezeichnung() As String
            Get
                If Not IsNothing(_Projekt) Then Return _Projekt.PrjBezeichnung
                Return String.Empty
            End Get
        End Property
        ''' <summary>
        ''' Maps to RepBName on the Reparatur, keeping the Prj-prefixed name for both row kinds.
        ''' </summary>
        Public ReadOnly Property PrjBName() As String
            Get
                If Not IsNothing(_Projekt) Then
                    Return _Projekt.PrjBName
                ElseIf Not IsNothing(_Reparatur) Then
                    Return _Reparatur.RepBName
                End If
                Return String.Empty
            End Get
        End Property
        ''' <summary>
        ''' Same mapping as PrjBDatum, but for the E date, which falls back to RepEDatum.
        ''' </summary>
        Public ReadOnly Property PrjEDatum() As Date?
            Get
                If Not IsNothing(_Projekt) Then
                    Return _Projekt.PrjEDatum
                ElseIf Not IsNothing(_Reparatur) Then
                    Return _Reparatur.RepEDatum
                Else
                    Return Nothing
                End If
            End Get
        End Property
        ''' <summary>
        ''' Falls back to RepEName when a Reparatur is wrapped.
        ''' </summary>
        Public ReadOnly Property PrjEName() As String
            Get
                If Not IsNothing(_Projekt) Then
                    Return _Projekt.PrjEName
                ElseIf Not IsNothing(_Reparatur) Then
                    Return _Reparatur.RepEName
                End If
                Return String.Empty
            End Get
        End Property
        ''' <summary>
        ''' A Reparatur row exposes its RepNr under this name, so both kinds of number appear in one
        ''' place.
        ''' </summary>
        Public ReadOnly Property PrjNr() As String
            Get
                If Not IsNothing(_Projekt) Then
                    Return _Projekt.PrjNr
                ElseIf Not IsNothing(_Reparatur) Then
                    Return _Reparatur.RepNr
                End If
                Return String.Empty
            End Get
        End Property
        ''' <summary>
        ''' Falls back to RepSuchbegriff, so a search on this property covers both record types.
        ''' </summary>
        Public ReadOnly Property PrjSuchbegriff() As String
            Get
                If Not IsNothing(_Projekt) Then
                    Return _Projekt.PrjSuchbegriff
                ElseIf Not IsNothing(_Reparatur) Then
                    Return _Reparatur.RepSuchbegriff
                End If
                Return String.Empty
            End Get
        End Property
        ''' <summary>
        ''' Both types carry a ProjektStatus of the same enum type. EnumProjektStatus.Kein is
        ''' returned only when neither object was supplied.
        ''' </summary>
        Public ReadOnly Property ProjektStatus() As EnumProjektStatus
            Get
                If Not IsNothing(_Projekt) Then
                    Return _Projekt.ProjektStatus
                ElseIf Not IsNothing(_Reparatur) Then
                    Return _Reparatur.ProjektStatus
                End If
                Return EnumProjektStatus.Kein
            End Get
        End Property
        Public ReadOnly Property RechnungsAdresse() As String
            Get
                If Not IsNothing(_Projekt) Then Return _Projekt.RechnungsAdresse
                Return String.Empty
            End Get
        End Property
        ''' <summary>
        ''' Read from whichever object is wrapped, unlike Rechnungssumme below, which is
        ''' Projekt-only.
        ''' </summary>
        Public ReadOnly Property RechnungsNr() As String
            Get
                If Not IsNothing(_Projekt) Then
                    Return _Projekt.RechnungsNr
                ElseIf Not IsNothing(_Reparatur) Then
                    Return _Reparatur.RechnungsNr
                End If
                Return String.Empty
            End Get
        End Property
        ''' <summary>
        ''' Reparatur rows report 0.0 here. Their amount is exposed through Endwert instead.
        ''' </summary>
        Public ReadOnly Property Rechnungssumme() As Double
            Get
                If Not IsNothing(_Projekt) Then Return _Projekt.Rechnungssumme
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' Reads RecordNr from either type. Returns 0 through the Integer conversion of Nothing
        ''' only when no object was supplied.
        ''' </summary>
        Public ReadOnly Property RecordNr() As Integer
            Get
                If Not IsNothing(_Projekt) Then
                    Return _Projekt.RecordNr
                ElseIf Not IsNothing(_Reparatur) Then
                    Return _Reparatur.RecordNr
                End If
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property Soll_Ausloese() As Double
            Get
                If Not IsNothing(_Projekt) Then Return _Projekt.Soll_Ausloese
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property Soll_GewinnGesamt() As Double
            Get
                If Not IsNothing(_Projekt) Then Return _Projekt.Soll_GewinnGesamt
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property Soll_KostenGesamt() As Double
            Get
                If Not IsNothing(_Projekt) Then Return _Projekt.Soll_KostenGesamt
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' Passes through the Status string of whichever object is wrapped, separately from the
        ''' enum value in ProjektStatus.
        ''' </summary>
        Public ReadOnly Property Status() As String
            Get
                If Not IsNothing(_Projekt) Then
                    Return _Projekt.Status
                ElseIf Not IsNothing(_Reparatur) Then
                    Return _Reparatur.Status
                End If
                Return String.Empty
            End Get
        End Property

#End Region

    End Class

End Namespace
