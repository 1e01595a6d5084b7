' Models a node in a tree of groups: each node holds length-limited text fields, a link to its
' parent in HauptWLGruppe and its children in UnterWLGruppen, and raises change notifications
' through the inherited OnPropertyChanged. String setters turn null into an empty string and cut
' the value to the matching MaxLen constant. They notify only when the stored value actually
' changes. A search first goes up, with GetRootWLGruppe following parent links to a node with an
' empty Gruppe, and then GetWLGruppenByLINQ walks down from there recursively, filtering at every
' level. The image path is also offered with its drive letter replaced by that of a server path,
' which is read once from the registry and shared by all instances.
Imports System.Linq.Expressions
Imports Common.Classes

Namespace Entities
    Partial Public Class WLGruppe
        Inherits PropertyChangedBase

#Region " Properties "

        Public Const BezeichnungMaxLen As Integer = 255
        Public Const BezeichnungPropertyName As String = "Bezeichnung"
        Private _Bezeichnung As String = ""
        Public Property Bezeichnung As String
            Get
                Return _Bezeichnung
            End Get
            Set(ByVal value As String)
                ' Null becomes an empty string and characters past 255 are dropped, so a
                ' 300-character value is stored as its first 255; an equal value returns before
                ' notifying, so bindings see no change event.
                Dim myValue As String = Left(If(value, ""), BezeichnungMaxLen)
                If String.Equals(myValue, _Bezeichnung) Then
                    Return
                End If
                _Bezeichnung = myValue
                OnPropertyChanged(BezeichnungPropertyName)
            End Set
        End Property

        Public Const BildMaxLen As Integer = 255
        Public Const BildPropertyName As String = "Bild"
        Private _Bild As String = ""
        Public Property Bild As String
            Get
                Return _Bild
            End Get
            Set(ByVal value As String)
                Dim myValue As String = Left(If(value, ""), BildMaxLen)
                If String.Equals(myValue, _Bild) Then
                    Return
                End If
                _Bild = myValue
                OnPropertyChanged(BildPropertyName)
                ' BildPfadKorrigiert is computed from Bild and has no setter of its own, so its
                ' listeners must be told here.
                OnPropertyChanged(BildPfadKorrigiertPropertyName)
            End Set
        End Property

        Public Const BildPfadKorrigiertPropertyName As String = "BildPfadKorrigiert"
        Public ReadOnly Property BildPfadKorrigiert As String
            Get
                Dim strVelvelorPathServer As String = VelvelorPathServer
                Dim myValue As String = Me.Bild
                ' The swap only happens when both strings begin with a drive letter and colon
                ' (colon at index 1); UNC or relative paths, or an empty server path, pass through
                ' unchanged.
                If Not String.IsNullOrEmpty(strVelvelorPathServer) _
                    AndAlso strVelvelorPathServer.IndexOf(":") = 1 _
                    AndAlso Not String.IsNullOrEmpty(myValue) _
                    AndAlso myValue.IndexOf(":") = 1 Then
                    ' Mid is 1-based, so this keeps the server's drive letter plus everything of
                    ' Bild from its colon on: with server path "E:\x" and Bild "C:\Bilder\a.jpg"
                    ' the result is "E:\Bilder\a.jpg".
                    myValue = Left(strVelvelorPathServer, 1) & Mid(myValue, 2)
                End If
                Return myValue
            End Get
        End Property

        Public Const GruppeMaxLen As Integer = 20
        Public Const GruppePropertyName As String = "Gruppe"
        Private _Gruppe As String = ""
        Public Property Gruppe As String
            Get
                Return _Gruppe
            End Get
            Set(ByVal value As String)
                ' Gruppe holds at most 20 characters; an empty Gruppe is what marks a node as the
                ' root for GetRootWLGruppe.
                Dim myValue As String = Left(If(value, ""), GruppeMaxLen)
                If String.Equals(myValue, _Gruppe) Then
                    Return
                End If
                _Gruppe = myValue
                OnPropertyChanged(GruppePropertyName)
            End Set
        End Property

        Public Const HauptgruppeMaxLen As Integer = 10
        Public Const HauptgruppePropertyName As String = "Hauptgruppe"
        Private _Hauptgruppe As String = ""
        Public Property Hauptgruppe As String
            Get
                Return _Hauptgruppe
            End Get
            Set(ByVal value As String)
                Dim myValue As String = Left(If(value, ""), HauptgruppeMaxLen)
                If String.Equals(myValue, _Hauptgruppe) Then
                    Return
                End If
                _Hauptgruppe = myValue
                OnPropertyChanged(HauptgruppePropertyName)
            End Set
        End Property

        Public Const HauptWLGruppePropertyName As String = "HauptWLGruppe"
        Private _HauptWLGruppe As WLGruppe
        Public Property HauptWLGruppe As WLGruppe
            Get
                Return _HauptWLGruppe
            End Get
            Set(ByVal value As WLGruppe)
                ' Unlike the string setters this one notifies on every assignment, and it does not
                ' add this node to the parent's UnterWLGruppen.
                _HauptWLGruppe = value
                OnPropertyChanged(HauptWLGruppePropertyName)
            End Set
        End Property

        Public Const LieferantNrMaxLen As Integer = 7
        Public Const LieferantNrPropertyName As String = "LieferantNr"
        Private _LieferantNr As String = ""
        Public Property LieferantNr As String
            Get
                Return _LieferantNr
            End Get
            Set(ByVal value As String)
                Dim myValue As String = Left(If(value, ""), LieferantNrMaxLen)
                If String.Equals(myValue, _LieferantNr) Then
                    Return
                End If
                _LieferantNr = myValue
                OnPropertyChanged(LieferantNrPropertyName)
            End Set
        End Property

        Public Const UntergruppenPropertyName As String = "Untergruppen"
        Private _Untergruppen As Boolean = False
        Public Property Untergruppen As Boolean
            Get
                Return _Untergruppen
            End Get
            Set(value As Boolean)
                If value = _Untergruppen Then Return
                _Untergruppen = value
                OnPropertyChanged(UntergruppenPropertyName)
            End Set
        End Property

        Public Const UnterWLGruppenPropertyName As String = "UnterWLGruppen"
        Private _UnterWLGruppen As New List(Of WLGruppe)
        Public Property UnterWLGruppen As List(Of WLGruppe)
            Get
                Return _UnterWLGruppen
            End Get
            Set(ByVal value As List(Of WLGruppe))
                ' Only replacing the whole list notifies; Add or Remove on the existing list raise
                ' no event.
                _UnterWLGruppen = value
                OnPropertyChanged(UnterWLGruppenPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Shared by all instances; Nothing means the registry has not been read yet.
        ''' </summary>
        Private Shared _VelvelorPathServer As String = Nothing
        Private Shared ReadOnly Property VelvelorPathServer As String
            Get
                If IsNothing(_VelvelorPathServer) Then
                    _VelvelorPathServer = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)
                    ' A missing registry value is stored as an empty string, so the registry is
                    ' not read again after the first lookup and the drive swap is then skipped.
                    _VelvelorPathServer = If(_VelvelorPathServer, "")
                End If
                Return _VelvelorPathServer
            End Get
        End Property

        Public Const ZaehlerPropertyName As String = "Zaehler"
        Private _Zaehler As Integer = 0
        Public Property Zaehler As Integer
            Get
                Return _Zaehler
            End Get
            Set(value As Integer)
                If value = _Zaehler Then Return
                _Zaehler = value
                OnPropertyChanged(ZaehlerPropertyName)
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Walks up HauptWLGruppe links until a node with an empty Gruppe is reached and returns
        ''' it; such a node returns itself, and if the chain ends without one the result is Nothing.
        ''' </summary>
        Public Function GetRootWLGruppe() As WLGruppe

            Dim pRootWLGruppe As WLGruppe = Me
            Do While Not IsNothing(pRootWLGruppe) AndAlso Not String.IsNullOrEmpty(pRootWLGruppe.Gruppe)
                pRootWLGruppe = pRootWLGruppe.HauptWLGruppe
            Loop
            Return pRootWLGruppe

        End Function

        ''' <summary>
        ''' Returns the descendants of pWLGruppe that match pFilter, never pWLGruppe itself:
        ''' matching direct children come first, then the matches from each child's subtree in child
        ''' order; AsQueryable runs the expression in memory over the list.
        ''' </summary>
        Private Shared Function GetWLGruppenByLINQ(pWLGruppe As WLGruppe, pFilter As Expression(Of Func(Of WLGruppe, Boolean))) As List(Of WLGruppe)

            If IsNothing(pWLGruppe) OrElse IsNothing(pWLGruppe.UnterWLGruppen) Then
                Return New List(Of WLGruppe)
            End If
            Dim pFilteredWLGruppen As List(Of WLGruppe) =
                (From myGruppe As WLGruppe In pWLGruppe.UnterWLGruppen.AsQueryable.Where(pFilter)).ToList
            For Each pUnterWLGruppe As WLGruppe In pWLGruppe.UnterWLGruppen
                pFilteredWLGruppen.AddRange(GetWLGruppenByLINQ(pUnterWLGruppe, pFilter))
            Next
            Return pFilteredWLGruppen

        End Function

        ''' <summary>
        ''' Starts at the root, so calling it on any node of the same tree gives the same list.
        ''' </summary>
        Public Function GetWLGruppenByLINQ(pFilter As Expression(Of Func(Of WLGruppe, Boolean))) As List(Of WLGruppe)

            ' Root-WLGruppe ermitteln
            Dim pRootWLGruppe As WLGruppe = GetRootWLGruppe()
            ' Nothing here means no ancestor has an empty Gruppe.
            If IsNothing(pRootWLGruppe) Then
                Return New List(Of WLGruppe)
            End If
            ' mit Filter suchen
            Return GetWLGruppenByLINQ(pRootWLGruppe, pFilter)

        End Function

    End Class
End Namespace
