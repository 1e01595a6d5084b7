' Holds the display and behaviour settings for an info center and moves them between two ISettings
' stores under one section key. The constructor receives both stores, LoadSettings replaces the
' built-in defaults with whatever values it finds, and SaveSettings writes every value back. Each
' public property raises a change notification through the base class only when its value actually
' changes, so a load that finds values equal to the current ones raises nothing. The property-name
' fields serve both as notification names and as storage keys, which ties saved data to the names
' used in change events.
Imports Common.VB.CdUtilities
Imports Common.VB.Classes
Imports Common.VB.Interfaces

Namespace Classes
  Public Class InfoCenterEinstellungen
    Inherits PropertyChangedBase

    ''' <summary>
    ''' Section name under which every value is read and written in both stores; changing it means
    ''' values saved under the old name are no longer read.
    ''' </summary>
    Private Const StorageKey As String = "InfoCenter_Einstellungen"

#Region "property-names"

    ''' <summary>
    ''' Each of these strings is passed to OnPropertyChanged and used as the key in ReadSetting and
    ''' WriteSetting. They are public mutable fields, so reassigning one changes both the event name
    ''' and the storage key for that property at once.
    ''' </summary>
    Public DisplayAbwesenheitPropertyName As String = "DisplayAbwesenheit"
    Public DisplayAppsPropertyName As String = "DisplayApps"
    Public DisplayArchivPropertyName As String = "DisplayArchiv"
    Public DisplayMitarbeiterPropertyName As String = "DisplayMitarbeiter"
    Public DisplayNewsletterPropertyName As String = "DisplayNewsletter"
    Public DisplayOPPropertyName As String = "DisplayOP"
    Public DisplayPrjRepPropertyName As String = "DisplayPrjRep"
    Public DisplayRechPruefPropertyName As String = "DisplayRechPruef"
    Public DisplayTerminePropertyName As String = "DisplayTermine"
    Public DisplayWartungPropertyName As String = "DisplayWartung"
    Public ErinnerungenLoeschenErlaubenPropertyName As String = "ErinnerungenLoeschenErlauben"
    Public MinTimeRulerExtentPropertyName As String = "MinTimeRulerExtent"

#End Region ' property-names

#Region "private fields"

    ''' <summary>
    ''' Both store references are set only in the constructor and read only through the private
    ''' properties further down.
    ''' </summary>
    Private _ComputerUserSettings As ISettings
    ''' <summary>
    ''' These defaults apply until LoadSettings finds a stored value, and they are also what
    ''' SaveSettings writes when nothing was loaded or changed.
    ''' </summary>
    Private _DisplayAbwesenheit As Integer = 6
    Private _DisplayApps As Integer = 2
    Private _DisplayArchiv As Integer = 7
    Private _DisplayMitarbeiter As Integer = 4
    Private _DisplayNewsletter As Integer = 0
    Private _DisplayOP As Integer = 3
    Private _DisplayPrjRep As Integer = 0
    Private _DisplayRechPruef As Integer = 8
    Private _DisplayTermine As Integer = 5
    Private _DisplayWartung As Integer = 1
    Private _ErinnerungenLoeschenErlauben As Boolean = False
    ''' <summary>
    ''' Default for MinTimeRulerExtent, kept as a Double and read and written as Double as well.
    ''' </summary>
    Private _MinTimeRulerExtent As Double = 800
    Private _VelvelorUserSettings As ISettings

#End Region ' private fields

#Region "public properties"

    ''' <summary>
    ''' Every property in this region follows the same pattern: the getter returns the backing
    ''' field, and the setter returns early on an equal value, otherwise stores it and calls
    ''' OnPropertyChanged with the matching name field.
    ''' </summary>
    Public Property DisplayAbwesenheit As Integer
      Get
        Return _DisplayAbwesenheit
      End Get
      Set(value As Integer)
        ' The early return keeps a no-op assignment, including one from LoadSettings, from raising
        ' PropertyChanged.
        If value = _DisplayAbwesenheit Then Return
        _DisplayAbwesenheit = value
        ' nun verständigen wir den Rest der Welt - PropertyChanged ist wohl das Beste (MSDN kennt oder erwähnt es aber noch nicht)
        OnPropertyChanged(DisplayAbwesenheitPropertyName)
      End Set
    End Property

    Public Property DisplayApps As Integer
      Get
        Return _DisplayApps
      End Get
      Set(value As Integer)
        If value = _DisplayApps Then Return
        _DisplayApps = value
        OnPropertyChanged(DisplayAppsPropertyName)
      End Set
    End Property

    Public Property DisplayArchiv As Integer
      Get
        Return _DisplayArchiv
      End Get
      Set(value As Integer)
        If value = _DisplayArchiv Then Return
        _DisplayArchiv = value
        OnPropertyChanged(DisplayArchivPropertyName)
      End Set
    End Property

    Public Property DisplayMitarbeiter As Integer
      Get
        Return _DisplayMitarbeiter
      End Get
      Set(value As Integer)
        If value = _DisplayMitarbeiter Then Return
        _DisplayMitarbeiter = value
        OnPropertyChanged(DisplayMitarbeiterPropertyName)
      End Set
    End Property

    Public Property DisplayNewsletter As Integer
      Get
        Return _DisplayNewsletter
      End Get
      Set(value As Integer)
        If value = _DisplayNewsletter Then Return
        _DisplayNewsletter = value
        OnPropertyChanged(DisplayNewsletterPropertyName)
      End Set
    End Property

    Public Property DisplayOP As Integer
      Get
        Return _DisplayOP
      End Get
      Set(value As Integer)
        If value = _DisplayOP Then Return
        _DisplayOP = value
        OnPropertyChanged(DisplayOPPropertyName)
      End Set
    End Property

    Public Property DisplayPrjRep As Integer
      Get
        Return _DisplayPrjRep
      End Get
      Set(value As Integer)
        If value = _DisplayPrjRep Then Return
        _DisplayPrjRep = value
        OnPropertyChanged(DisplayPrjRepPropertyName)
      End Set
    End Property

    Public Property DisplayRechPruef As Integer
      Get
        Return _DisplayRechPruef
      End Get
      Set(value As Integer)
        If value = _DisplayRechPruef Then Return
        _DisplayRechPruef = value
        OnPropertyChanged(DisplayRechPruefPropertyName)
      End Set
    End Property

    Public Property DisplayTermine As Integer
      Get
        Return _DisplayTermine
      End Get
      Set(value As Integer)
        If value = _DisplayTermine Then Return
        _DisplayTermine = value
        OnPropertyChanged(DisplayTerminePropertyName)
      End Set
    End Property

    Public Property DisplayWartung As Integer
      Get
        Return _DisplayWartung
      End Get
      Set(value As Integer)
        If value = _DisplayWartung Then Return
        _DisplayWartung = value
        OnPropertyChanged(DisplayWartungPropertyName)
      End Set
    End Property

    ''' <summary>
    ''' Unlike the others, this value is loaded from and saved to the second store.
    ''' </summary>
    Public Property ErinnerungenLoeschenErlauben As Boolean
      Get
        Return _ErinnerungenLoeschenErlauben
      End Get
      Set(value As Boolean)
        If value = _ErinnerungenLoeschenErlauben Then Return
        _ErinnerungenLoeschenErlauben = value
        OnPropertyChanged(ErinnerungenLoeschenErlaubenPropertyName)
      End Set
    End Property

    Public Property MinTimeRulerExtent As Double
      Get
        Return _MinTimeRulerExtent
      End Get
      Set(value As Double)
        ' The comparison is an exact Double comparison, so a loaded value that differs from the
        ' current one only in its last digits still counts as a change and notifies.
        If value = _MinTimeRulerExtent Then Return
        _MinTimeRulerExtent = value
        OnPropertyChanged(MinTimeRulerExtentPropertyName)
      End Set
    End Property

#End Region ' public properties

    ''' <summary>
    ''' Wraps the field set in the constructor; nothing in this class reassigns it afterwards.
    ''' </summary>
    Private ReadOnly Property ComputerUserSettings As ISettings
      Get
        Return _ComputerUserSettings
      End Get
    End Property

    Private ReadOnly Property VelvelorUserSettings As ISettings
      Get
        Return _VelvelorUserSettings
      End Get
    End Property

    ''' <summary>
    ''' Stores both references without checking them; if either is Nothing, LoadSettings and
    ''' SaveSettings fail with a NullReferenceException the first time they use that store.
    ''' </summary>
    Public Sub New(pComputerUserSettings As ISettings, pVelvelorUserSettings As ISettings)
      _ComputerUserSettings = pComputerUserSettings
      _VelvelorUserSettings = pVelvelorUserSettings
    End Sub

    Public Sub LoadSettings()
      ' -----------------------------------------------------------------
      ' ---                                                           ---
      ' ---      D i s p l a y   M i t t i g       5         2         ---
      ' ---                                                           ---
      ' ---  0       Projektreports                           6         ---
      ' ---  1       Wartungsreports             1         7           ---
      ' ---  2       Applikationen             0       4               ---
      ' ---  3       Offene Punkte                 8                   ---
      ' ---  4       Mitarbeiter                       3               ---
      ' ---  5       Termine                                           ---
      ' ---  6       Abwesenheit                                       ---
      ' ---  7       Archiv                                            ---
      ' ---  8       Rechnungsprüfung                                  ---
      ' ---  9       Newsletter                                        ---
      ' ---                                                           ---
      ' -----------------------------------------------------------------

      Dim objValue As Object = Nothing
      ' A Nothing result leaves the property at its current value, so missing keys keep the
      ' defaults. A found value is converted with CInt and assigned through the property setter,
      ' so subscribers hear about every value that differs.
      objValue = ComputerUserSettings.ReadSetting(StorageKey, DisplayPrjRepPropertyName, GetType(Integer))
      If Not IsNothing(objValue) Then DisplayPrjRep = CInt(objValue)

      ' The reads are independent of each other, so a key missing from the store affects only its
      ' own property, never the ones read after it.
      objValue = ComputerUserSettings.ReadSetting(StorageKey, DisplayWartungPropertyName, GetType(Integer))
      If Not IsNothing(objValue) Then DisplayWartung = CInt(objValue)

      objValue = ComputerUserSettings.ReadSetting(StorageKey, DisplayAppsPropertyName, GetType(Integer))
      If Not IsNothing(objValue) Then DisplayApps = CInt(objValue)

      objValue = ComputerUserSettings.ReadSetting(StorageKey, DisplayOPPropertyName, GetType(Integer))
      If Not IsNothing(objValue) Then DisplayOP = CInt(objValue)

      objValue = ComputerUserSettings.ReadSetting(StorageKey, DisplayMitarbeiterPropertyName, GetType(Integer))
      If Not IsNothing(objValue) Then DisplayMitarbeiter = CInt(objValue)

      objValue = ComputerUserSettings.ReadSetting(StorageKey, DisplayTerminePropertyName, GetType(Integer))
      If Not IsNothing(objValue) Then DisplayTermine = CInt(objValue)

      objValue = ComputerUserSettings.ReadSetting(StorageKey, DisplayAbwesenheitPropertyName, GetType(Integer))
      If Not IsNothing(objValue) Then DisplayAbwesenheit = CInt(objValue)

      objValue = ComputerUserSettings.ReadSetting(StorageKey, DisplayArchivPropertyName, GetType(Integer))
      If Not IsNothing(objValue) Then DisplayArchiv = CInt(objValue)

      objValue = ComputerUserSettings.ReadSetting(StorageKey, DisplayNewsletterPropertyName, GetType(Integer))
      If Not IsNothing(objValue) Then DisplayNewsletter = CInt(objValue)

      objValue = ComputerUserSettings.ReadSetting(StorageKey, DisplayRechPruefPropertyName, GetType(Integer))
      If Not IsNothing(objValue) Then DisplayRechPruef = CInt(objValue)

      ' The value is requested as Double and converted with CDbl to match the property type,
      ' unlike the Integer reads above.
      objValue = ComputerUserSettings.ReadSetting(StorageKey, MinTimeRulerExtentPropertyName, GetType(Double))
      If Not IsNothing(objValue) Then MinTimeRulerExtent = CDbl(objValue)

      ' This value alone comes from VelvelorUserSettings. SaveSettings writes it to the same store,
      ' and both places must stay in step.
      objValue = VelvelorUserSettings.ReadSetting(StorageKey, ErinnerungenLoeschenErlaubenPropertyName, GetType(Boolean))
      ' CBool converts the stored object; if no value is stored, the property keeps its default of
      ' False.
      If Not IsNothing(objValue) Then ErinnerungenLoeschenErlauben = CBool(objValue)
    End Sub

    ''' <summary>
    ''' Writes all twelve values unconditionally, eleven to the computer store and one to the second
    ''' store, in the same key order that LoadSettings reads them.
    ''' </summary>
    Public Sub SaveSettings()
      ComputerUserSettings.WriteSetting(StorageKey, DisplayPrjRepPropertyName, DisplayPrjRep)
      ComputerUserSettings.WriteSetting(StorageKey, DisplayWartungPropertyName, DisplayWartung)
      ComputerUserSettings.WriteSetting(StorageKey, DisplayAppsPropertyName, DisplayApps)
      ComputerUserSettings.WriteSetting(StorageKey, DisplayOPPropertyName, DisplayOP)
      ComputerUserSettings.WriteSetting(StorageKey, DisplayMitarbeiterPropertyName, DisplayMitarbeiter)
      ComputerUserSettings.WriteSetting(StorageKey, DisplayTerminePropertyName, DisplayTermine)
      ComputerUserSettings.WriteSetting(StorageKey, DisplayAbwesenheitPropertyName, DisplayAbwesenheit)
      ComputerUserSettings.WriteSetting(StorageKey, DisplayArchivPropertyName, DisplayArchiv)
      ComputerUserSettings.WriteSetting(StorageKey, DisplayNewsletterPropertyName, DisplayNewsletter)
      ComputerUserSettings.WriteSetting(StorageKey, DisplayRechPruefPropertyName, DisplayRechPruef)
      ComputerUserSettings.WriteSetting(StorageKey, MinTimeRulerExtentPropertyName, MinTimeRulerExtent)
      VelvelorUserSettings.WriteSetting(StorageKey, ErinnerungenLoeschenErlaubenPropertyName, ErinnerungenLoeschenErlauben)
    End Sub

  End Class
End Namespace
