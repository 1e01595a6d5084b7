' Bundles eight collections behind plain settable properties and writes them as one XML element
' whose children come from each collection's own ToXElem. The class creates none of them: callers
' assign every property, and ToXElem then calls into each in a fixed order. Prj and Wart share the
' Projekte type but are independent properties with separate backing fields.
Namespace Classes
Public Class Gesamt           'Allgemeines Objekt für alle Tabellen

    Private MyPrj As Projekte
    Private MyWart As Projekte
    Private MyApp As AppProjekte
    Private MyOP As Buchungen
    Private MyErinner As Erinnerungen
    Private MyGeb As Geburtstage
    Private MyTermin As Termine
    Private MyWetter As WetterInfos

    Public Property Prj() As Projekte
        Get
            Return MyPrj
        End Get
        Set(ByVal Value As Projekte)
            MyPrj = Value
        End Set
    End Property

    Public Property Wart() As Projekte
        Get
            Return MyWart
        End Get
        Set(ByVal Value As Projekte)
            MyWart = Value
        End Set
    End Property

    Public Property AppPrj() As AppProjekte
        Get
            Return MyApp
        End Get
        Set(ByVal Value As AppProjekte)
            MyApp = Value
        End Set
    End Property

    Public Property OP() As Buchungen
        Get
            Return MyOP
        End Get
        Set(ByVal Value As Buchungen)
            MyOP = Value
        End Set
    End Property

    Public Property Erinner() As Erinnerungen
        Get
            Return MyErinner
        End Get
        Set(ByVal Value As Erinnerungen)
            MyErinner = Value
        End Set
    End Property

    Public Property Geb() As Geburtstage
        Get
            Return MyGeb
        End Get
        Set(ByVal Value As Geburtstage)
            MyGeb = Value
        End Set
    End Property

    Public Property Outlook() As Termine
        Get
            Return MyTermin
        End Get
        Set(ByVal Value As Termine)
            MyTermin = Value
        End Set
    End Property

    Public Property Wetter() As WetterInfos
        Get
            Return MyWetter
        End Get
        Set(ByVal Value As WetterInfos)
            MyWetter = Value
        End Set
    End Property

    ''' <summary>
    ''' Every property must be assigned before this runs: each child call dereferences its
    ''' collection, and a Nothing one raises NullReferenceException with no result returned.
    ''' Children are added alphabetically by property name, and each collection is passed its
    ''' property name as the element name, so AppPrj yields an element named AppPrj.
    ''' </summary>
    Public Function ToXElem(Optional pstrElemName As String = "Gesamt") As XElement

        ' Assigning to the function name sets the return value, so the element built here is what
        ' the caller receives.
        ToXElem = New XElement(pstrElemName)
        ToXElem.Add(AppPrj.ToXElem("AppPrj"))
        ToXElem.Add(Erinner.ToXElem("Erinner"))
        ToXElem.Add(Geb.ToXElem("Geb"))
        ToXElem.Add(OP.ToXElem("OP"))
        ToXElem.Add(Outlook.ToXElem("Outlook"))
        ToXElem.Add(Prj.ToXElem("Prj"))
        ToXElem.Add(Wart.ToXElem("Wart"))
        ToXElem.Add(Wetter.ToXElem("Wetter"))

    End Function

End Class
End Namespace
