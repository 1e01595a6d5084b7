' Holds the values a report header shows: the current date in long form, a logo path beside the
' application, tenant, user and greeting texts, and a three-day weather block. Each settable
' property stores its value in a private field, and all except PLZ and NKZ raise PropertyChanged
' under their own name so that bound views refresh as data arrives. The text, low, high and
' precipitation setters also announce Wetter1, Wetter2 or Wetter3. Those read-only properties
' combine the four values of one day into a single display string. The constructor calls Clear,
' which puts the bound strings into a known state with a loading text for day one. FromXElem then
' overwrites the settable values from one XML element whose children carry the property names.
Imports System.ComponentModel
Imports System.Web
Imports System.Xml.Linq
Namespace Classes.Reports.IxtaRex.Classes
Public Class GeneralData
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Raised from the setters with the property name as argument, on every assignment even when
    ''' the value is unchanged; the weather text, low, high and precipitation setters raise it
    ''' twice.
    ''' </summary>
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

#Region "Allgemeine Felder"
    ''' <summary>
    ''' Recomputed from the system clock on every read and formatted with the current culture's long
    ''' date pattern; no change notification is raised for it, so a bound view keeps the date it
    ''' first read.
    ''' </summary>
    Public ReadOnly Property Datum() As String
        Get
            Datum = Now.ToLongDateString
        End Get
    End Property

    ''' <summary>
    ''' Built by plain string concatenation onto the application base directory; whether the file
    ''' exists is not checked here.
    ''' </summary>
    Public ReadOnly Property LogoFilename() As String
        Get
            LogoFilename = AppDomain.CurrentDomain.BaseDirectory + "Logo.jpg"
        End Get
    End Property

#End Region

#Region "Wetterinfos"

    Private MyPLZ As String
    ''' <summary>
    ''' The PLZ setter raises no PropertyChanged, so a binding shows a new value only when it reads
    ''' the property again.
    ''' </summary>
    Public Property PLZ() As String
        Get
            Return MyPLZ
        End Get
        Set(ByVal value As String)
            MyPLZ = value
        End Set
    End Property


    Private MyNKZ As String
    ''' <summary>
    ''' Like PLZ, the NKZ setter raises no PropertyChanged; NKZ is also not reset by Clear.
    ''' </summary>
    Public Property NKZ() As String
        Get
            Return MyNKZ
        End Get
        Set(ByVal value As String)
            MyNKZ = value
        End Set
    End Property

    Private MyOrt As String
    Public Property Ort() As String
        Get
            Return MyOrt
        End Get
        Set(ByVal value As String)
            MyOrt = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Ort"))
        End Set
    End Property

    Private MyWetterText1 As String
    ''' <summary>
    ''' Besides its own name the setter announces Wetter1, because that combined property reads this
    ''' value; every low, high and precipitation setter pairs with its day in the same way, and an
    ''' input added to a Wetter property without this second event would leave the combined text
    ''' stale.
    ''' </summary>
    Public Property WetterText1() As String
        Get
            Return MyWetterText1
        End Get
        Set(ByVal value As String)
            MyWetterText1 = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("WetterText1"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Wetter1"))
        End Set
    End Property

    Private MyWetterText2 As String
    Public Property WetterText2() As String
        Get
            Return MyWetterText2
        End Get
        Set(ByVal value As String)
            MyWetterText2 = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("WetterText2"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Wetter2"))
        End Set
    End Property

    Private MyWetterText3 As String
    Public Property WetterText3() As String
        Get
            Return MyWetterText3
        End Get
        Set(ByVal value As String)
            MyWetterText3 = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("WetterText3"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Wetter3"))
        End Set
    End Property

    Private MyWetterIcon1 As String
    ''' <summary>
    ''' Icons and day labels announce only their own names, since none of Wetter1 to Wetter3 reads
    ''' them.
    ''' </summary>
    Public Property WetterIcon1() As String
        Get
            Return MyWetterIcon1
        End Get
        Set(ByVal value As String)
            MyWetterIcon1 = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("WetterIcon1"))
        End Set
    End Property


    Private MyWetterIcon2 As String
    Public Property WetterIcon2() As String
        Get
            Return MyWetterIcon2
        End Get
        Set(ByVal value As String)
            MyWetterIcon2 = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("WetterIcon2"))
        End Set
    End Property

    Private MyWetterIcon3 As String
    Public Property WetterIcon3() As String
        Get
            Return MyWetterIcon3
        End Get
        Set(ByVal value As String)
            MyWetterIcon3 = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("WetterIcon3"))
        End Set
    End Property

    ''' <summary>
    ''' Low, high and precipitation are stored as bare text without unit; the Wetter properties
    ''' append °C or the percent sign and the word Niederschlag.
    ''' </summary>
    Private MyWetterLow1 As String
    Public Property WetterLow1() As String
        Get
            Return MyWetterLow1
        End Get
        Set(ByVal value As String)
            MyWetterLow1 = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("WetterLow1"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Wetter1"))
        End Set
    End Property

    Private MyWetterLow2 As String
    Public Property WetterLow2() As String
        Get
            Return MyWetterLow2
        End Get
        Set(ByVal value As String)
            MyWetterLow2 = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("WetterLow2"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Wetter2"))
        End Set
    End Property

    Private MyWetterLow3 As String
    Public Property WetterLow3() As String
        Get
            Return MyWetterLow3
        End Get
        Set(ByVal value As String)
            MyWetterLow3 = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("WetterLow3"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Wetter3"))
        End Set
    End Property

    Private MyWetterHigh1 As String
    Public Property WetterHigh1() As String
        Get
            Return MyWetterHigh1
        End Get
        Set(ByVal value As String)
            MyWetterHigh1 = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("WetterHigh1"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Wetter1"))
        End Set
    End Property

    Private MyWetterHigh2 As String
    Public Property WetterHigh2() As String
        Get
            Return MyWetterHigh2
        End Get
        Set(ByVal value As String)
            MyWetterHigh2 = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("WetterHigh2"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Wetter2"))
        End Set
    End Property

    Private MyWetterHigh3 As String
    Public Property WetterHigh3() As String
        Get
            Return MyWetterHigh3
        End Get
        Set(ByVal value As String)
            MyWetterHigh3 = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("WetterHigh3"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Wetter3"))
        End Set
    End Property

    Private MyWetterTag1 As String
    Public Property WetterTag1() As String
        Get
            Return MyWetterTag1
        End Get
        Set(ByVal value As String)
            MyWetterTag1 = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("WetterTag1"))
        End Set
    End Property

    Private MyWetterTag2 As String
    Public Property WetterTag2() As String
        Get
            Return MyWetterTag2
        End Get
        Set(ByVal value As String)
            MyWetterTag2 = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("WetterTag2"))
        End Set
    End Property

    Private MyWetterTag3 As String
    Public Property WetterTag3() As String
        Get
            Return MyWetterTag3
        End Get
        Set(ByVal value As String)
            MyWetterTag3 = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("WetterTag3"))
        End Set
    End Property

    Private MyWetterNiederschlag1 As String
    Public Property WetterNiederschlag1() As String
        Get
            Return MyWetterNiederschlag1
        End Get
        Set(ByVal value As String)
            MyWetterNiederschlag1 = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("WetterNiederschlag1"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Wetter1"))
        End Set
    End Property

    Private MyWetterNiederschlag2 As String
    Public Property WetterNiederschlag2() As String
        Get
            Return MyWetterNiederschlag2
        End Get
        Set(ByVal value As String)
            MyWetterNiederschlag2 = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("WetterNiederschlag2"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Wetter2"))
        End Set
    End Property

    Private MyWetterNiederschlag3 As String
    Public Property WetterNiederschlag3() As String
        Get
            Return MyWetterNiederschlag3
        End Get
        Set(ByVal value As String)
            MyWetterNiederschlag3 = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("WetterNiederschlag3"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Wetter3"))
        End Set
    End Property


#End Region

#Region "Wetter"

    ''' <summary>
    ''' Joins a description part and a data part for day one with one line break, skipping inputs
    ''' that are Nothing or empty. Example: text Sonnig, low 3, high 9, precipitation 20 gives
    ''' Sonnig, line break, 3°C / 9°C, line break, 20% Niederschlag.
    ''' </summary>
    Public ReadOnly Property Wetter1() As String
        Get
            ' erst die Standardwerte aufbereiten
            Dim MyText As String = ""
            Dim MyData As String = ""
            If (WetterText1 IsNot Nothing) Then
                If (WetterText1.ToString.Length > 0) Then
                    MyText = WetterText1
                End If
            End If

            If (WetterLow1 IsNot Nothing) Then
                If (WetterLow1.ToString.Length > 0) Then
                    ' The trailing space separates low from the following slash; with no high
                    ' value the space stays at the end, e.g. "3°C ".
                    MyData = WetterLow1 + "°C "
                End If
            End If
            If (WetterHigh1 IsNot Nothing) Then
                If (WetterHigh1.Length > 0) Then
                    ' The slash is inserted only when a low value came first, so a high value
                    ' alone gives "9°C".
                    If (MyData.Length > 0) Then
                        MyData = MyData + "/ "
                    End If
                    MyData = MyData + WetterHigh1 + "°C"
                End If
            End If
            If (WetterNiederschlag1 IsNot Nothing) Then
                If (WetterNiederschlag1.Length > 0) Then
                    ' Precipitation goes on its own line when temperature data exists, otherwise
                    ' it starts the data part.
                    If (MyData.Length > 0) Then
                        MyData = MyData + vbNewLine
                    End If
                    MyData = MyData + WetterNiederschlag1 + "% Niederschlag"
                End If
            End If
            ' The line break is added unconditionally, so with every input empty the result is
            ' just the line break, and an empty description leaves a blank first line.
            Return MyText + vbNewLine + MyData
        End Get
    End Property

    ''' <summary>
    ''' Same construction as Wetter1 on the day-two fields; any format change must be made in all
    ''' three properties alike.
    ''' </summary>
    Public ReadOnly Property Wetter2() As String
        Get
            ' erst die Standardwerte aufbereiten
            Dim MyText As String = ""
            Dim MyData As String = ""
            If (WetterText2 IsNot Nothing) Then
                If (WetterText2.ToString.Length > 0) Then
                    MyText = WetterText2
                End If
            End If

            If (WetterLow2 IsNot Nothing) Then
                If (WetterLow2.ToString.Length > 0) Then
                    MyData = WetterLow2 + "°C "
                End If
            End If
            If (WetterHigh2 IsNot Nothing) Then
                If (WetterHigh2.Length > 0) Then
                    If (MyData.Length > 0) Then
                        MyData = MyData + "/ "
                    End If
                    MyData = MyData + WetterHigh2 + "°C"
                End If
            End If
            If (WetterNiederschlag2 IsNot Nothing) Then
                If (WetterNiederschlag2.Length > 0) Then
                    If (MyData.Length > 0) Then
                        MyData = MyData + vbNewLine
                    End If
                    MyData = MyData + WetterNiederschlag2 + "% Niederschlag"
                End If
            End If
            Return MyText + vbNewLine + MyData
        End Get
    End Property

    ''' <summary>
    ''' Same construction as Wetter1 on the day-three fields.
    ''' </summary>
    Public ReadOnly Property Wetter3() As String
        Get
            ' erst die Standardwerte aufbereiten
            Dim MyText As String = ""
            Dim MyData As String = ""
            If (WetterText3 IsNot Nothing) Then
                If (WetterText3.ToString.Length > 0) Then
                    MyText = WetterText3
                End If
            End If

            If (WetterLow3 IsNot Nothing) Then
                If (WetterLow3.ToString.Length > 0) Then
                    MyData = WetterLow3 + "°C "
                End If
            End If
            If (WetterHigh3 IsNot Nothing) Then
                If (WetterHigh3.Length > 0) Then
                    If (MyData.Length > 0) Then
                        MyData = MyData + "/ "
                    End If
                    MyData = MyData + WetterHigh3 + "°C"
                End If
            End If
            If (WetterNiederschlag3 IsNot Nothing) Then
                If (WetterNiederschlag3.Length > 0) Then
                    If (MyData.Length > 0) Then
                        MyData = MyData + vbNewLine
                    End If
                    MyData = MyData + WetterNiederschlag3 + "% Niederschlag"
                End If
            End If
            Return MyText + vbNewLine + MyData
        End Get
    End Property


#End Region

    ''' <summary>
    ''' Clear goes through the setters, so every property it covers holds a non-Nothing string
    ''' afterwards; the events it raises reach no handler, since none can be attached during
    ''' construction.
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Resets through the setters rather than the fields so that bound views get change
    ''' notifications, including the combined Wetter1 to Wetter3. NKZ is not touched and keeps its
    ''' current value, which is Nothing on a fresh instance.
    ''' </summary>
    Public Sub Clear()
        ' Day one gets a loading text instead of an empty string, so Wetter1 shows "...wird
        ' geladen" plus a line break until real data arrives, while Wetter2 and Wetter3 show only
        ' a line break.
        WetterText1 = "...wird geladen"
        WetterText2 = ""
        WetterText3 = ""
        Greeting = ""
        Mandant = ""
        Ort = ""
        PLZ = ""
        Username = ""
        WetterHigh1 = ""
        WetterHigh2 = ""
        WetterHigh3 = ""
        WetterIcon1 = ""
        WetterIcon2 = ""
        WetterIcon3 = ""
        WetterLow1 = ""
        WetterLow2 = ""
        WetterLow3 = ""
        WetterNiederschlag1 = ""
        WetterNiederschlag2 = ""
        WetterNiederschlag3 = ""
        WetterTag1 = ""
        WetterTag2 = ""
        WetterTag3 = ""
    End Sub

#Region "Dateneigenschaften"

    Private MyMandant As String
    Public Property Mandant() As String
        Get
            Return MyMandant
        End Get
        Set(ByVal value As String)
            MyMandant = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Mandant"))
        End Set
    End Property

    Private MyUsername As String
    Public Property Username() As String
        Get
            Return MyUsername
        End Get
        Set(ByVal value As String)
            MyUsername = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Username"))
        End Set
    End Property

    Private MyGreeting As String
    Public Property Greeting() As String
        Get
            Return MyGreeting
        End Get
        Set(ByVal value As String)
            MyGreeting = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Greeting"))
        End Set
    End Property

    ''' <summary>
    ''' Copies every settable property from the child element of the same name; names must match
    ''' exactly and carry no XML namespace. An empty child gives an empty string. A missing child
    ''' makes Element return Nothing and the following .Value throw a NullReferenceException,
    ''' leaving the properties assigned before it already changed.
    ''' </summary>
    Public Sub FromXElem(pXElem As XElement)
        Greeting = pXElem.Element("Greeting").Value
        Mandant = pXElem.Element("Mandant").Value
        NKZ = pXElem.Element("NKZ").Value
        Ort = pXElem.Element("Ort").Value
        PLZ = pXElem.Element("PLZ").Value
        Username = pXElem.Element("Username").Value
        WetterHigh1 = pXElem.Element("WetterHigh1").Value
        WetterHigh2 = pXElem.Element("WetterHigh2").Value
        WetterHigh3 = pXElem.Element("WetterHigh3").Value
        WetterIcon1 = pXElem.Element("WetterIcon1").Value
        WetterIcon2 = pXElem.Element("WetterIcon2").Value
        WetterIcon3 = pXElem.Element("WetterIcon3").Value
        WetterLow1 = pXElem.Element("WetterLow1").Value
        WetterLow2 = pXElem.Element("WetterLow2").Value
        WetterLow3 = pXElem.Element("WetterLow3").Value
        WetterNiederschlag1 = pXElem.Element("WetterNiederschlag1").Value
        WetterNiederschlag2 = pXElem.Element("WetterNiederschlag2").Value
        WetterNiederschlag3 = pXElem.Element("WetterNiederschlag3").Value
        WetterTag1 = pXElem.Element("WetterTag1").Value
        WetterTag2 = pXElem.Element("WetterTag2").Value
        WetterTag3 = pXElem.Element("WetterTag3").Value
        ' WetterText1 is assigned last, so Wetter1 keeps the loading text from Clear as its
        ' description until this line replaces it; each assignment here still raises its own
        ' Wetter notifications.
        WetterText1 = pXElem.Element("WetterText1").Value
        WetterText2 = pXElem.Element("WetterText2").Value
        WetterText3 = pXElem.Element("WetterText3").Value
    End Sub

#End Region

End Class

End Namespace
