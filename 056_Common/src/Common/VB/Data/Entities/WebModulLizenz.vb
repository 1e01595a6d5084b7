Imports Common.VB.Classes

Namespace Common.VB.Data.Entities
''' <summary>
''' Liste der Kundenlizenzen für jedes Modul
''' Jeder Kunde hat nur 1x die Einträge für jedes Modul. 
''' </summary>
Public Class WebModulLizenz
    Inherits PropertyChangedBase


#Region "Column-Length constants"
    ''' <summary>
    ''' Maximale Lange der ModulName Feldinhalte
    ''' </summary>
    Public Const ModulNameMaxLen As Integer = 100
#End Region

#Region "Property names"
    ''' <summary>
    ''' Namen der Spalten
    ''' </summary>
    Public Const AnzahlLizenzenPropertyName As String = "AnzahlLizenzen"
    ''' <summary>
    ''' Each name goes to OnPropertyChanged and must stay equal to its property's name.
    ''' </summary>
    Public Const ID_ModulLizenzPropertyName As String = "ID_ModulLizenz"
    Public Const IstHauptModulPropertyName As String = "IstHauptModul"
    Public Const KundeGUIDPropertyName As String = "KundeGUID"
    Public Const ModulNamePropertyName As String = "ModulName"
    Public Const ModulNrPropertyName As String = "ModulNr"
    Public Const TestVersionAblaufDatumPropertyName As String = "TestVersionAblaufDatum"

    ''' <summary>
    ''' Same 36-character limit as WebKunde.KundeGUID. Both must stay equal, or a GUID cut in one
    ''' class would not match the other.
    ''' </summary>
    Public Const KundeGUIDMaxLen As Integer = 36
#End Region

#Region "Private properties"
    ''' <summary>
    ''' anzahl der Lizenzen für dieses Modul
    ''' </summary>
    Private _AnzahlLizenzen As Integer = 0

    ''' <summary>
    ''' eindeutige LizenzID
    ''' </summary>
    Private _ID_ModulLizenz As Integer = 0

    ''' <summary>
    ''' zeigt an, ob es sich um das banz App Modul handelt.
    ''' </summary>
    Private _IstHauptModul As Boolean = False

    ''' <summary>
    ''' Kundenbezeichnung. Muss mit der Kunden_Tabelle übereinstimmen.
    ''' </summary>
    Private _KundeGUID As String = ""

    ''' <summary>
    ''' zum Modul zugehörige Kundennummer
    ''' </summary>
    Private _ModulName As String = ""

    ''' <summary>
    ''' Modulnummer, mittels der die Rechte abgefragt werden.
    ''' </summary>
    Private _ModulNr As Integer = 0

    ''' <summary>
    ''' Ablaufdatum Für Testversionen der Module für Kunden mit gemieteter Lizenz
    ''' </summary>
    Private _TestVersionAblaufDatum As DateTime? = Nothing

#End Region


#Region "Public Eigenschaften"
    '''<summary>
    '''anzahl der Lizenzen für dieses Modul
    '''</summary>
    Public Property AnzahlLizenzen() As Integer
        Get
            Return Me._AnzahlLizenzen
        End Get
        Set
            ' Any Integer is accepted here, including zero and negative counts. Only a real change
            ' notifies.
            If Value <> Me._AnzahlLizenzen Then
                Me._AnzahlLizenzen = Value
                OnPropertyChanged(AnzahlLizenzenPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''eindeutige LizenzID
    '''</summary>
    Public Property ID_ModulLizenz() As Integer
        Get
            Return Me._ID_ModulLizenz
        End Get
        Set
            If Value <> Me._ID_ModulLizenz Then
                Me._ID_ModulLizenz = Value
                OnPropertyChanged(ID_ModulLizenzPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''zeigt an, ob es sich um das banz App Modul handelt.
    '''</summary>
    Public Property IstHauptModul() As Boolean
        Get
            Return Me._IstHauptModul
        End Get
        Set
            If Value <> Me._IstHauptModul Then
                Me._IstHauptModul = Value
                OnPropertyChanged(IstHauptModulPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''Kundenbezeichnung. Muss mit der Kunden_Tabelle übereinstimmen.
    '''</summary>
    Public Property KundeGUID() As String
        Get
            Return Me._KundeGUID
        End Get
        Set
            ' Nothing becomes an empty string and the text is cut to 36 characters before the
            ' comparison, so the getter never returns Nothing.
            Value = Left(If(Value, ""), KundeGUIDMaxLen)
            If Not String.Equals(Me._KundeGUID, Value) Then
                Me._KundeGUID = Value
                OnPropertyChanged(KundeGUIDPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''zum Modul zugehörige Kundennummer
    '''</summary>
    Public Property ModulName() As String
        Get
            Return Me._ModulName
        End Get
        Set
            ' Module names longer than 100 characters are cut. Two names that share their first
            ' 100 characters become equal.
            Value = Left(If(Value, ""), ModulNameMaxLen)
            If Not String.Equals(Me._ModulName, Value) Then
                Me._ModulName = Value
                OnPropertyChanged(ModulNamePropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''Modulnummer, mittels der die Rechte abgefragt werden.
    '''</summary>
    Public Property ModulNr() As Integer
        Get
            Return Me._ModulNr
        End Get
        Set
            If Value <> Me._ModulNr Then
                Me._ModulNr = Value
                OnPropertyChanged(ModulNrPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''Ablaufdatum Für Testversionen der Module für Kunden mit gemieteter Lizenz
    '''</summary>
    Public Property TestVersionAblaufDatum() As DateTime?
        Get
            Return Me._TestVersionAblaufDatum
        End Get
        Set
            ' If either date is Nothing, the comparison yields Nothing and GetValueOrDefault gives
            ' False. So the setter assigns and notifies even when both are Nothing.
            If Not (Value = Me._TestVersionAblaufDatum).GetValueOrDefault() Then
                Me._TestVersionAblaufDatum = Value
                OnPropertyChanged(TestVersionAblaufDatumPropertyName)
            End If
        End Set
    End Property
#End Region

End Class
End Namespace
