' Holds general strings (Greeting, Mandant, Username, Ort, PLZ, NKZ) plus the current date and a
' logo path, and exports the strings as XML. Setting Greeting, Mandant, Ort or Username raises
' PropertyChanged with that property's name, so bound views refresh. PLZ and NKZ change without
' notification.
Imports System.Xml.Linq
Imports System.ComponentModel

Namespace Classes
Public Class GeneralData
    Implements INotifyPropertyChanged
    Public ReadOnly Property Datum() As String
        Get
            ' Evaluated on every read, so the text follows the current date in the current
            ' culture's long date format.
            Return Now.ToLongDateString
        End Get
    End Property

    Public ReadOnly Property LogoFilename() As String
        Get
            ' The file name is concatenated rather than combined, so this relies on BaseDirectory
            ' ending with a path separator.
            Return System.AppDomain.CurrentDomain.BaseDirectory + "Logo.jpg"
        End Get
    End Property
    Private MyPLZ As String
    Public Property PLZ() As String
        Get
            Return MyPLZ
        End Get
        Set(ByVal value As String)
            MyPLZ = value
        End Set
    End Property

    Private MyNKZ As String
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

    ''' <summary>
    ''' Clear sets five of the strings to empty. NKZ is not touched and stays Nothing until it is
    ''' assigned.
    ''' </summary>
    Sub New()
        Clear()
    End Sub

    Public Sub Clear()
        Greeting = ""
        Mandant = ""
        Ort = ""
        PLZ = ""
        Username = ""
    End Sub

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

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' pstrSubElemNamePrefix is put in front of every child name; for example, prefix G gives
    ''' GGreeting. An NKZ still Nothing is written as an empty element.
    ''' </summary>
    Public Function ToXElem(Optional ByVal pstrElemName As String = "GeneralData",
                            Optional ByVal pstrSubElemNamePrefix As String = "") As XElement
        Dim xelem As New XElement(pstrElemName)

        Dim txt As String = Greeting
        xelem.Add(New XElement(pstrSubElemNamePrefix + "Greeting", txt))

        txt = Mandant
        xelem.Add(New XElement(pstrSubElemNamePrefix + "Mandant", txt))
        txt = NKZ
        xelem.Add(New XElement(pstrSubElemNamePrefix + "NKZ", txt))
        txt = Ort
        xelem.Add(New XElement(pstrSubElemNamePrefix + "Ort", txt))
        txt = PLZ
        xelem.Add(New XElement(pstrSubElemNamePrefix + "PLZ", txt))

        txt = Username
        xelem.Add(New XElement(pstrSubElemNamePrefix + "Username", txt))


        Return xelem
    End Function

End Class
End Namespace
