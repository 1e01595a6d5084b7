' Holds one crew's week row as six per-day project lists, Monday to Saturday, each exposed as a
' display string built by GetProjekteString. The constructor creates all six lists empty, so the
' day properties never receive Nothing. The strings are rebuilt on every read from whatever the
' lists currently contain.
Imports System.Linq

Namespace DataObjects
    Public Class DataObjectKolonnenübersichtWoche

        Public Property Index As Integer
        Public Property MoveToIndex As Integer

        Property IndexKolonne As Integer
        Property Kolonne As String
        Property Mitarbeiter As String
        Property Nummer As String

        Property MontagProjekte As List(Of DataObjectProjekt)
        Property DienstagProjekte As List(Of DataObjectProjekt)
        Property MittwochProjekte As List(Of DataObjectProjekt)
        Property DonnerstagProjekte As List(Of DataObjectProjekt)
        Property FreitagProjekte As List(Of DataObjectProjekt)
        Property SamstagProjekte As List(Of DataObjectProjekt)

        Public Sub New()
            MontagProjekte = New List(Of DataObjectProjekt)
            DienstagProjekte = New List(Of DataObjectProjekt)
            MittwochProjekte = New List(Of DataObjectProjekt)
            DonnerstagProjekte = New List(Of DataObjectProjekt)
            FreitagProjekte = New List(Of DataObjectProjekt)
            SamstagProjekte = New List(Of DataObjectProjekt)
        End Sub

        Public ReadOnly Property Montag() As String
            Get
                Return GetProjekteString(MontagProjekte)
            End Get
        End Property

        Public ReadOnly Property Dienstag() As String
            Get
                Return GetProjekteString(DienstagProjekte)
            End Get
        End Property

        Public ReadOnly Property Mittwoch() As String
            Get
                Return GetProjekteString(MittwochProjekte)
            End Get
        End Property

        Public ReadOnly Property Donnerstag() As String
            Get
                Return GetProjekteString(DonnerstagProjekte)
            End Get
        End Property

        Public ReadOnly Property Freitag() As String
            Get
                Return GetProjekteString(FreitagProjekte)
            End Get
        End Property

        Public ReadOnly Property Samstag() As String
            Get
                Return GetProjekteString(SamstagProjekte)
            End Get
        End Property

        ''' <summary>
        ''' Sorts by start, then project number, and renders each project as up to three lines: the
        ''' number, the search term when it is non-empty, and the start time when set and not
        ''' exactly 00:00. Projects are separated by line breaks. For example, P1 starting at 07:30
        ''' with no search term gives P1, newline, 07:30. Trim strips leading or trailing CR/LF,
        ''' such as when PrjNr is empty.
        ''' </summary>
        Private Function GetProjekteString(plisProjekte As IEnumerable(Of DataObjectProjekt)) As String
            Dim liste = From p In plisProjekte Order By p.PrjStart, p.PrjNr Select (p.PrjNr & If(String.IsNullOrEmpty(p.Suchbegriff), "", vbNewLine & p.Suchbegriff) & If(Not p.PrjStart.HasValue OrElse p.PrjStart.Value.ToString("HH:mm") = "00:00", "", vbNewLine & p.PrjStart.Value.ToString("HH:mm"))).Trim(vbCr, vbLf)
            Return String.Join(vbNewLine, liste)
        End Function

    End Class
End Namespace
