' Bundles the report's data sections into one object that is filled from XML: two project lists,
' app projects, bookings, reminders, birthdays, appointments and weather. Each backing field
' starts as a new instance, so the getters return usable objects before anything is loaded.
' FromXElem replaces every section with a fresh instance and hands it the matching child element,
' leaving all parsing to that section's own FromXElem.
Imports System.Xml.Linq

Namespace Classes.Reports.IxtaRex.Classes
Public Class Gesamt
    ''' <summary>
    ''' Prj and Wart share the type Projekte and differ only in the XML child they are loaded from.
    ''' </summary>
    Private MyPrj As New Projekte
    Private MyWart As New Projekte
    Private MyApp As New AppProjekte
    Private MyOP As New Buchungen
    Private MyErinner As New Erinnerungen
    Private MyGeb As New Geburtstage
    Private MyTermin As New Termine
    Private MyWetter As New WetterInfos

#Region "Prj, Wartung, Programmierung, OP, Erinnerungen, Geburtstage, Termine, Wetter"

    Public Property Prj() As Projekte
        Get
            Return MyPrj
        End Get
        Set(ByVal value As Projekte)
            MyPrj = value
        End Set
    End Property

    Public Property Wart() As Projekte
        Get
            Return MyWart
        End Get
        Set(ByVal value As Projekte)
            MyWart = value
        End Set
    End Property

    Public Property AppPrj() As AppProjekte
        Get
            Return MyApp
        End Get
        Set(ByVal value As AppProjekte)
            MyApp = value
        End Set
    End Property

    Public Property OP() As Buchungen
        Get
            Return MyOP
        End Get
        Set(ByVal value As Buchungen)
            MyOP = value
        End Set
    End Property

    Public Property Erinner() As Erinnerungen
        Get
            Return MyErinner
        End Get
        Set(ByVal value As Erinnerungen)
            MyErinner = value
        End Set
    End Property

    Public Property Geb() As Geburtstage
        Get
            Return MyGeb
        End Get
        Set(ByVal value As Geburtstage)
            MyGeb = value
        End Set
    End Property

    ''' <summary>
    ''' Outlook is backed by MyTermin and is filled from the child element named Outlook.
    ''' </summary>
    Public Property Outlook() As Termine
        Get
            Return MyTermin
        End Get
        Set(ByVal value As Termine)
            MyTermin = value
        End Set
    End Property

    Public Property Wetter() As WetterInfos
        Get
            Return MyWetter
        End Get
        Set(ByVal value As WetterInfos)
            MyWetter = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Each section is assigned before it is loaded. If one loader throws, that property already
    ''' holds the new, partly filled object, and the sections after it keep their previous
    ''' instances. References taken to the old objects do not see the new data. A missing child
    ''' passes Nothing to the loader.
    ''' </summary>
    Public Sub FromXElem(pXElem As XElement)
        AppPrj = New AppProjekte()
        AppPrj.FromXElem(pXElem.Element("AppPrj"))
        Erinner = New Erinnerungen()
        Erinner.FromXElem(pXElem.Element("Erinner"))
        Geb = New Geburtstage()
        Geb.FromXElem(pXElem.Element("Geb"))
        OP = New Buchungen()
        OP.FromXElem(pXElem.Element("OP"))
        Outlook = New Termine()
        Outlook.FromXElem(pXElem.Element("Outlook"))
        Prj = New Projekte()
        Prj.FromXElem(pXElem.Element("Prj"))
        Wart = New Projekte()
        Wart.FromXElem(pXElem.Element("Wart"))
        Wetter = New WetterInfos()
        Wetter.FromXElem(pXElem.Element("Wetter"))
    End Sub

End Class

End Namespace
