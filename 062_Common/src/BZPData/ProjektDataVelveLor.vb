Imports System.Data.SqlClient

Namespace BZPData
Partial Public Class ProjektData

    ''' <summary>
    ''' The phases of a VelveLor project for the import: its positions (Projek_Position2, variant pintVariante) summed per
    ''' Bauphase (labour minutes, 8-hour days, pintAnzahlMitarbeiter persons, at least 1). The keys of the supplement
    ''' positions read go to plstNachtragSchlüssel. Nothing (and the error in pstrRet) when the read fails.
    ''' </summary>
    Public Shared Function GetDataVelveLorProjekt(pstrPrjNr As String, pintVariante As Integer, ByRef pstrRet As String,
                                                  plstNachtragSchlüssel As List(Of String), pintAnzahlMitarbeiter As Integer,
                                                  pstrSuchbegriff As String, pstrHName1 As String) As List(Of DataObjects.ProjektPositionVelveLor)
        Try
            Dim dtPos As New DataTable
            Using cnDB As New SqlConnection(AppSettings.ConnectionString_SQLClient)
                Dim cmdDB As New SqlCommand("SELECT PosNr, Lohnminuten, Bauphase, BauphaseBez, Nachtragstyp, Schluessel FROM Projek_Position2 " &
                                            "WHERE PrjNr = @PrjNr AND ISNULL(Variante, 0) = @Variante", cnDB)
                cmdDB.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
                cmdDB.Parameters.AddWithValue("@Variante", pintVariante)
                Call New SqlDataAdapter(cmdDB).Fill(dtPos)
            End Using
            Dim lstPositionen As New List(Of DataObjects.ProjektPositionVelveLor)
            For Each objRow As DataRow In dtPos.Rows
                Dim intBauphase As Integer = If(IsDBNull(objRow!Bauphase), 0, CInt(objRow!Bauphase))
                Dim objPos = lstPositionen.Find(Function(p) p.Bauphase = intBauphase)
                If IsNothing(objPos) Then
                    objPos = New DataObjects.ProjektPositionVelveLor With {.PrjNr = pstrPrjNr, .Bauphase = intBauphase, .Positionen = "",
                                                                            .BauphaseBez = If(IsDBNull(objRow!BauphaseBez), If(pstrSuchbegriff, pstrHName1), CStr(objRow!BauphaseBez))}
                    lstPositionen.Add(objPos)
                End If
                objPos.Lohnminuten += If(IsDBNull(objRow!Lohnminuten), 0L, CLng(objRow!Lohnminuten))
                objPos.Positionen &= If(objPos.Positionen = "", "", ";") & If(IsDBNull(objRow!PosNr), "", CStr(objRow!PosNr))
                If Not IsDBNull(objRow!Nachtragstyp) AndAlso CInt(objRow!Nachtragstyp) <> 0 AndAlso Not IsDBNull(objRow!Schluessel) Then plstNachtragSchlüssel?.Add(CStr(objRow!Schluessel))
            Next
            lstPositionen.Sort(Function(a, b) a.Bauphase.CompareTo(b.Bauphase))
            lstPositionen.ForEach(Sub(p) SetArbeitszeit(p, pintAnzahlMitarbeiter))
            Return lstPositionen
        Catch ex As Exception
            pstrRet = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A repair order for the import: one phase of one working day for one person, named by its search term (the
    ''' planner adjusts it in the import window).
    ''' </summary>
    Public Shared Function GetDataVelveLorReparatur(pstrRepNr As String, ByRef pstrRet As String, pstrSuchbegriff As String) As List(Of DataObjects.ProjektPositionVelveLor)
        Dim objPos As New DataObjects.ProjektPositionVelveLor With {.PrjNr = pstrRepNr, .Bauphase = 0, .BauphaseBez = pstrSuchbegriff, .Positionen = "",
                                                                    .ArbeitsStd = 8, .Arbeitstage = 1, .Personen = 1}
        Return New List(Of DataObjects.ProjektPositionVelveLor) From {objPos}
    End Function

    ''' <summary>Hours and 8-hour days of the labour minutes; Personen last, as its setter computes Dauer.</summary>
    Private Shared Sub SetArbeitszeit(pPos As DataObjects.ProjektPositionVelveLor, pintPersonen As Integer)
        pPos.ArbeitsStd = pPos.Lohnminuten / 60
        pPos.Arbeitstage = Math.Ceiling(pPos.ArbeitsStd / 8)
        pPos.Personen = Math.Max(1, pintPersonen)
    End Sub

End Class
End Namespace
