' Keeps a set of Boolean print switches with change notification from PropertyChangedBase, stores
' them through the ISettings object given to the constructor, and renders them as XML. Every
' setter stores a new value and raises PropertyChanged with the name held in its matching public
' name field, but only when the value really changes. LoadSettings and SaveSettings move thirteen
' of the switches through the store under one section key, using the same name fields as value
' names, while ToXElem writes those thirteen under literal element names. The Enabled flags only
' notify and never reach the store or the XML, and nothing is loaded until LoadSettings is called.
Imports Common.VB.Classes
Imports Common.VB.Extensions

Namespace Classes
Public Class DruckEinstellungen
    Inherits PropertyChangedBase

#Region "Fields"

    ''' <summary>
    ''' Section key shared by every ReadSetting and WriteSetting call, so all thirteen stored
    ''' switches sit under this one key; changing it makes LoadSettings look somewhere other than
    ''' where earlier saves wrote.
    ''' </summary>
    Private Const StorageKey = "InfoCenter_DruckEinstellungen"

    ''' <summary>
    ''' The name fields are public instance fields, not constants, and each serves as the
    ''' PropertyChanged name; the non-Enabled ones also serve as value names in the store.
    ''' Reassigning one at run time therefore changes what listeners receive and, for stored
    ''' switches, where LoadSettings and SaveSettings look, while ToXElem keeps its literal element
    ''' names. Enabled name fields are used only for notification.
    ''' </summary>
    Public AbgabeDruckenEnabledPropertyName As String = "AbgabeDruckenEnabled"
    Public AbgabeDruckenPropertyName As String = "AbgabeDrucken"
    Public AppProjekteDruckenEnabledPropertyName As String = "AppProjekteDruckenEnabled"
    Public AppProjekteDruckenPropertyName As String = "AppProjekteDrucken"
    Public AuftragsBeginnDruckenEnabledPropertyName As String = "AuftragsBeginnDruckenEnabled"
    Public AuftragsBeginnDruckenPropertyName As String = "AuftragsBeginnDrucken"
    Public AuftragsEndeDruckenEnabledPropertyName As String = "AuftragsEndeDruckenEnabled"
    Public AuftragsEndeDruckenPropertyName As String = "AuftragsEndeDrucken"
    Public ErinnerungenDruckenEnabledPropertyName As String = "ErinnerungenDruckenEnabled"
    Public ErinnerungenDruckenPropertyName As String = "ErinnerungenDrucken"
    Public GeburtstageDruckenEnabledPropertyName As String = "GeburtstageDruckenEnabled"
    Public GeburtstageDruckenPropertyName As String = "GeburtstageDrucken"
    Public MahnungenDruckenEnabledPropertyName As String = "MahnungenDruckenEnabled"
    Public MahnungenDruckenPropertyName As String = "MahnungenDrucken"
    ''' <summary>
    ''' SeitenumbruchEinfuegen and UeberschriftDrucken have no Enabled partner; the other eleven
    ''' switches each come as a value and Enabled pair.
    ''' </summary>
    Public SeitenumbruchEinfuegenPropertyName As String = "SeitenumbruchEinfuegen"
    Public TermineDruckenEnabledPropertyName As String = "TermineDruckenEnabled"
    Public TermineDruckenPropertyName As String = "TermineDrucken"
    Public UeberschriftDruckenPropertyName As String = "UeberschriftDrucken"
    Public WartungenDruckenEnabledPropertyName As String = "WartungenDruckenEnabled"
    Public WartungenDruckenPropertyName As String = "WartungenDrucken"
    Public WiedervorlageDruckenEnabledPropertyName As String = "WiedervorlageDruckenEnabled"
    Public WiedervorlageDruckenPropertyName As String = "WiedervorlageDrucken"
    Public ZuschlagDruckenEnabledPropertyName As String = "ZuschlagDruckenEnabled"
    Public ZuschlagDruckenPropertyName As String = "ZuschlagDrucken"

    ''' <summary>
    ''' Backing fields start False, so a switch with no stored value and every Enabled flag stays
    ''' False until something assigns it.
    ''' </summary>
    Private _AbgabeDrucken As Boolean
    Private _AbgabeDruckenEnabled As Boolean
    Private _AppProjekteDrucken As Boolean
    Private _AppProjekteDruckenEnabled As Boolean
    Private _AuftragsBeginnDrucken As Boolean
    Private _AuftragsBeginnDruckenEnabled As Boolean
    Private _AuftragsEndeDrucken As Boolean
    Private _AuftragsEndeDruckenEnabled As Boolean
    Private _ErinnerungenDrucken As Boolean
    Private _ErinnerungenDruckenEnabled As Boolean
    Private _GeburtstageDrucken As Boolean
    Private _GeburtstageDruckenEnabled As Boolean
    Private _MahnungenDrucken As Boolean
    Private _MahnungenDruckenEnabled As Boolean
    Private _SeitenumbruchEinfuegen As Boolean
    Private _TermineDrucken As Boolean
    Private _TermineDruckenEnabled As Boolean
    Private _UeberschriftDrucken As Boolean
    ''' <summary>
    ''' Set only in the constructor and read only by LoadSettings and SaveSettings, through the
    ''' private UserSettings property.
    ''' </summary>
    Private _UserSettings As Common.VB.Interfaces.ISettings
    Private _WartungenDrucken As Boolean
    Private _WartungenDruckenEnabled As Boolean
    Private _WiedervorlageDrucken As Boolean
    Private _WiedervorlageDruckenEnabled As Boolean
    Private _ZuschlagDrucken As Boolean
    Private _ZuschlagDruckenEnabled As Boolean

#End Region    ' Fields

#Region "Properties"

    ''' <summary>
    ''' Pattern shared by every switch: compare, store, then notify, so assigning the current value
    ''' does nothing and raises no PropertyChanged. The reported name comes from
    ''' AbgabeDruckenPropertyName, not from the property itself, so the two stay linked only while
    ''' that field keeps its initial text.
    ''' </summary>
    Public Property AbgabeDrucken() As Boolean
        Get
            Return _AbgabeDrucken
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _AbgabeDrucken Then
                _AbgabeDrucken = Value
                OnPropertyChanged(AbgabeDruckenPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Held in memory only: LoadSettings, SaveSettings and ToXElem never touch it, so a new
    ''' instance starts with False and keeps only what callers assign to that instance.
    ''' </summary>
    Public Property AbgabeDruckenEnabled() As Boolean
        Get
            Return _AbgabeDruckenEnabled
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _AbgabeDruckenEnabled Then
                _AbgabeDruckenEnabled = Value
                OnPropertyChanged(AbgabeDruckenEnabledPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored under AppProjekteDruckenPropertyName but serialized as the literal
    ''' AppProjekteDrucken; the store name and the XML name match only while the field holds its
    ''' initial text.
    ''' </summary>
    Public Property AppProjekteDrucken() As Boolean
        Get
            Return _AppProjekteDrucken
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _AppProjekteDrucken Then
                _AppProjekteDrucken = Value
                OnPropertyChanged(AppProjekteDruckenPropertyName)
            End If
        End Set
    End Property

    Public Property AppProjekteDruckenEnabled() As Boolean
        Get
            Return _AppProjekteDruckenEnabled
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _AppProjekteDruckenEnabled Then
                _AppProjekteDruckenEnabled = Value
                OnPropertyChanged(AppProjekteDruckenEnabledPropertyName)
            End If
        End Set
    End Property

    Public Property AuftragsBeginnDrucken() As Boolean
        Get
            Return _AuftragsBeginnDrucken
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _AuftragsBeginnDrucken Then
                _AuftragsBeginnDrucken = Value
                OnPropertyChanged(AuftragsBeginnDruckenPropertyName)
            End If
        End Set
    End Property

    Public Property AuftragsBeginnDruckenEnabled() As Boolean
        Get
            Return _AuftragsBeginnDruckenEnabled
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _AuftragsBeginnDruckenEnabled Then
                _AuftragsBeginnDruckenEnabled = Value
                OnPropertyChanged(AuftragsBeginnDruckenEnabledPropertyName)
            End If
        End Set
    End Property

    Public Property AuftragsEndeDrucken() As Boolean
        Get
            Return _AuftragsEndeDrucken
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _AuftragsEndeDrucken Then
                _AuftragsEndeDrucken = Value
                OnPropertyChanged(AuftragsEndeDruckenPropertyName)
            End If
        End Set
    End Property

    Public Property AuftragsEndeDruckenEnabled() As Boolean
        Get
            Return _AuftragsEndeDruckenEnabled
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _AuftragsEndeDruckenEnabled Then
                _AuftragsEndeDruckenEnabled = Value
                OnPropertyChanged(AuftragsEndeDruckenEnabledPropertyName)
            End If
        End Set
    End Property

    Public Property ErinnerungenDrucken() As Boolean
        Get
            Return _ErinnerungenDrucken
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _ErinnerungenDrucken Then
                _ErinnerungenDrucken = Value
                OnPropertyChanged(ErinnerungenDruckenPropertyName)
            End If
        End Set
    End Property

    Public Property ErinnerungenDruckenEnabled() As Boolean
        Get
            Return _ErinnerungenDruckenEnabled
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _ErinnerungenDruckenEnabled Then
                _ErinnerungenDruckenEnabled = Value
                OnPropertyChanged(ErinnerungenDruckenEnabledPropertyName)
            End If
        End Set
    End Property

    Public Property GeburtstageDrucken() As Boolean
        Get
            Return _GeburtstageDrucken
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _GeburtstageDrucken Then
                _GeburtstageDrucken = Value
                OnPropertyChanged(GeburtstageDruckenPropertyName)
            End If
        End Set
    End Property

    Public Property GeburtstageDruckenEnabled() As Boolean
        Get
            Return _GeburtstageDruckenEnabled
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _GeburtstageDruckenEnabled Then
                _GeburtstageDruckenEnabled = Value
                OnPropertyChanged(GeburtstageDruckenEnabledPropertyName)
            End If
        End Set
    End Property

    Public Property MahnungenDrucken() As Boolean
        Get
            Return _MahnungenDrucken
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _MahnungenDrucken Then
                _MahnungenDrucken = Value
                OnPropertyChanged(MahnungenDruckenPropertyName)
            End If
        End Set
    End Property

    Public Property MahnungenDruckenEnabled() As Boolean
        Get
            Return _MahnungenDruckenEnabled
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _MahnungenDruckenEnabled Then
                _MahnungenDruckenEnabled = Value
                OnPropertyChanged(MahnungenDruckenEnabledPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read first in LoadSettings and written first in SaveSettings, but placed eighth in ToXElem,
    ''' which orders its elements alphabetically except for TermineDrucken.
    ''' </summary>
    Public Property SeitenumbruchEinfuegen() As Boolean
        Get
            Return _SeitenumbruchEinfuegen
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _SeitenumbruchEinfuegen Then
                _SeitenumbruchEinfuegen = Value
                OnPropertyChanged(SeitenumbruchEinfuegenPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Loaded and saved between MahnungenDrucken and WartungenDrucken, yet it is the last element
    ''' ToXElem writes.
    ''' </summary>
    Public Property TermineDrucken() As Boolean
        Get
            Return _TermineDrucken
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _TermineDrucken Then
                _TermineDrucken = Value
                OnPropertyChanged(TermineDruckenPropertyName)
            End If
        End Set
    End Property

    Public Property TermineDruckenEnabled() As Boolean
        Get
            Return _TermineDruckenEnabled
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _TermineDruckenEnabled Then
                _TermineDruckenEnabled = Value
                OnPropertyChanged(TermineDruckenEnabledPropertyName)
            End If
        End Set
    End Property

    Public Property UeberschriftDrucken() As Boolean
        Get
            Return _UeberschriftDrucken
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _UeberschriftDrucken Then
                _UeberschriftDrucken = Value
                OnPropertyChanged(UeberschriftDruckenPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Private and without a setter, and nothing in the class reassigns _UserSettings after
    ''' construction, so one instance always talks to the same store.
    ''' </summary>
    Private ReadOnly Property UserSettings() As Common.VB.Interfaces.ISettings
        Get
            Return _UserSettings
        End Get
    End Property

    Public Property WartungenDrucken() As Boolean
        Get
            Return _WartungenDrucken
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _WartungenDrucken Then
                _WartungenDrucken = Value
                OnPropertyChanged(WartungenDruckenPropertyName)
            End If
        End Set
    End Property

    Public Property WartungenDruckenEnabled() As Boolean
        Get
            Return _WartungenDruckenEnabled
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _WartungenDruckenEnabled Then
                _WartungenDruckenEnabled = Value
                OnPropertyChanged(WartungenDruckenEnabledPropertyName)
            End If
        End Set
    End Property

    Public Property WiedervorlageDrucken() As Boolean
        Get
            Return _WiedervorlageDrucken
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _WiedervorlageDrucken Then
                _WiedervorlageDrucken = Value
                OnPropertyChanged(WiedervorlageDruckenPropertyName)
            End If
        End Set
    End Property

    Public Property WiedervorlageDruckenEnabled() As Boolean
        Get
            Return _WiedervorlageDruckenEnabled
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _WiedervorlageDruckenEnabled Then
                _WiedervorlageDruckenEnabled = Value
                OnPropertyChanged(WiedervorlageDruckenEnabledPropertyName)
            End If
        End Set
    End Property

    Public Property ZuschlagDrucken() As Boolean
        Get
            Return _ZuschlagDrucken
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _ZuschlagDrucken Then
                _ZuschlagDrucken = Value
                OnPropertyChanged(ZuschlagDruckenPropertyName)
            End If
        End Set
    End Property

    Public Property ZuschlagDruckenEnabled() As Boolean
        Get
            Return _ZuschlagDruckenEnabled
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _ZuschlagDruckenEnabled Then
                _ZuschlagDruckenEnabled = Value
                OnPropertyChanged(ZuschlagDruckenEnabledPropertyName)
            End If
        End Set
    End Property

#End Region    ' Properties

#Region "Ctor"

    ''' <summary>
    ''' The only constructor, so every instance needs an ISettings; it is stored as given without a
    ''' null check, and a Nothing store fails only later, with NullReferenceException on the first
    ''' LoadSettings or SaveSettings call. The constructor loads nothing, so all switches are False
    ''' until LoadSettings runs.
    ''' </summary>
    Public Sub New(pUserSettings As Common.VB.Interfaces.ISettings)
        _UserSettings = pUserSettings
    End Sub

#End Region    ' Ctor

#Region "Methods"

    ''' <summary>
    ''' Reads each of the thirteen stored switches with Boolean as the requested type; a Nothing
    ''' result means no stored value, and the property keeps its current value instead of being
    ''' reset. Every assignment goes through the property setter, so only values that differ raise
    ''' PropertyChanged. Example: stored True for AbgabeDrucken while the field is False sets it and
    ''' notifies with AbgabeDruckenPropertyName; stored False leaves it unchanged and silent.
    ''' </summary>
    Public Sub LoadSettings()

        ' Reused for every read; each ReadSetting result overwrites it before the Nothing check,
        ' so a missing value never picks up the previous read.
        Dim objReadVal As Object = Nothing

        objReadVal = UserSettings.ReadSetting(StorageKey, SeitenumbruchEinfuegenPropertyName, GetType(Boolean))
        If Not IsNothing(objReadVal) Then
            ' CBool converts whatever ReadSetting returns; a Boolean or a string such as "True"
            ' converts, while a value CBool cannot convert throws InvalidCastException and ends
            ' the load, leaving earlier switches applied and later ones unchanged.
            SeitenumbruchEinfuegen = CBool(objReadVal)
        End If

        ' No setter reads any other switch, so the read order only fixes the order of
        ' PropertyChanged notifications during a load.
        objReadVal = UserSettings.ReadSetting(StorageKey, UeberschriftDruckenPropertyName, GetType(Boolean))
        If Not IsNothing(objReadVal) Then
            UeberschriftDrucken = CBool(objReadVal)
        End If

        ' The eleven paired switches follow in alphabetical order; a new stored switch needs its
        ' own read block here, a write in SaveSettings and an element in ToXElem.
        objReadVal = UserSettings.ReadSetting(StorageKey, AbgabeDruckenPropertyName, GetType(Boolean))
        If Not IsNothing(objReadVal) Then
            AbgabeDrucken = CBool(objReadVal)
        End If

        objReadVal = UserSettings.ReadSetting(StorageKey, AppProjekteDruckenPropertyName, GetType(Boolean))
        If Not IsNothing(objReadVal) Then
            AppProjekteDrucken = CBool(objReadVal)
        End If

        objReadVal = UserSettings.ReadSetting(StorageKey, AuftragsBeginnDruckenPropertyName, GetType(Boolean))
        If Not IsNothing(objReadVal) Then
            AuftragsBeginnDrucken = CBool(objReadVal)
        End If

        objReadVal = UserSettings.ReadSetting(StorageKey, AuftragsEndeDruckenPropertyName, GetType(Boolean))
        If Not IsNothing(objReadVal) Then
            AuftragsEndeDrucken = CBool(objReadVal)
        End If

        objReadVal = UserSettings.ReadSetting(StorageKey, ErinnerungenDruckenPropertyName, GetType(Boolean))
        If Not IsNothing(objReadVal) Then
            ErinnerungenDrucken = CBool(objReadVal)
        End If

        objReadVal = UserSettings.ReadSetting(StorageKey, GeburtstageDruckenPropertyName, GetType(Boolean))
        If Not IsNothing(objReadVal) Then
            GeburtstageDrucken = CBool(objReadVal)
        End If

        objReadVal = UserSettings.ReadSetting(StorageKey, MahnungenDruckenPropertyName, GetType(Boolean))
        If Not IsNothing(objReadVal) Then
            MahnungenDrucken = CBool(objReadVal)
        End If

        objReadVal = UserSettings.ReadSetting(StorageKey, TermineDruckenPropertyName, GetType(Boolean))
        If Not IsNothing(objReadVal) Then
            TermineDrucken = CBool(objReadVal)
        End If

        objReadVal = UserSettings.ReadSetting(StorageKey, WartungenDruckenPropertyName, GetType(Boolean))
        If Not IsNothing(objReadVal) Then
            WartungenDrucken = CBool(objReadVal)
        End If

        objReadVal = UserSettings.ReadSetting(StorageKey, WiedervorlageDruckenPropertyName, GetType(Boolean))
        If Not IsNothing(objReadVal) Then
            WiedervorlageDrucken = CBool(objReadVal)
        End If

        objReadVal = UserSettings.ReadSetting(StorageKey, ZuschlagDruckenPropertyName, GetType(Boolean))
        If Not IsNothing(objReadVal) Then
            ZuschlagDrucken = CBool(objReadVal)
        End If
    End Sub

    ''' <summary>
    ''' Writes the thirteen switch values under StorageKey with the same name fields LoadSettings
    ''' reads, so a later load asks for exactly the names written here as long as the fields are not
    ''' changed in between. Whether and when the writes become durable is left to the ISettings
    ''' implementation; nothing here flushes or checks a result.
    ''' </summary>
    Public Sub SaveSettings()

        ' Values go to the store as Boolean; the Enabled flags are not written, so they are not
        ' kept across instances.
        UserSettings.WriteSetting(StorageKey, SeitenumbruchEinfuegenPropertyName, SeitenumbruchEinfuegen)
        UserSettings.WriteSetting(StorageKey, UeberschriftDruckenPropertyName, UeberschriftDrucken)
        UserSettings.WriteSetting(StorageKey, AbgabeDruckenPropertyName, AbgabeDrucken)
        UserSettings.WriteSetting(StorageKey, AppProjekteDruckenPropertyName, AppProjekteDrucken)
        UserSettings.WriteSetting(StorageKey, AuftragsBeginnDruckenPropertyName, AuftragsBeginnDrucken)
        UserSettings.WriteSetting(StorageKey, AuftragsEndeDruckenPropertyName, AuftragsEndeDrucken)
        UserSettings.WriteSetting(StorageKey, ErinnerungenDruckenPropertyName, ErinnerungenDrucken)
        UserSettings.WriteSetting(StorageKey, GeburtstageDruckenPropertyName, GeburtstageDrucken)
        UserSettings.WriteSetting(StorageKey, MahnungenDruckenPropertyName, MahnungenDrucken)
        UserSettings.WriteSetting(StorageKey, TermineDruckenPropertyName, TermineDrucken)
        UserSettings.WriteSetting(StorageKey, WartungenDruckenPropertyName, WartungenDrucken)
        UserSettings.WriteSetting(StorageKey, WiedervorlageDruckenPropertyName, WiedervorlageDrucken)
        UserSettings.WriteSetting(StorageKey, ZuschlagDruckenPropertyName, ZuschlagDrucken)

    End Sub

    ''' <summary>
    ''' Builds one element named pstrElemName with thirteen children, each holding one switch as
    ''' XmlConvert text. Child names are the prefix plus a literal property name, independent of the
    ''' name fields. Example: with prefix Druck_ and AbgabeDrucken True, the first child is named
    ''' Druck_AbgabeDrucken and holds true. A prefix that makes an invalid XML name makes the
    ''' XElement constructor throw.
    ''' </summary>
    Public Function ToXElem(Optional pstrElemName As String = "DruckEinstellungen",
                            Optional pstrSubElemNamePrefix As String = "") As XElement

        Dim xElem As New XElement(pstrElemName)
        Dim strValue As String

        ' XmlConvert.ToString gives lowercase true or false, the XML Schema form, not the True or
        ' False of Boolean.ToString.
        strValue = Xml.XmlConvert.ToString(AbgabeDrucken)
        xElem.Add(New XElement(pstrSubElemNamePrefix & "AbgabeDrucken", strValue))

        strValue = Xml.XmlConvert.ToString(AppProjekteDrucken)
        xElem.Add(New XElement(pstrSubElemNamePrefix & "AppProjekteDrucken", strValue))

        strValue = Xml.XmlConvert.ToString(AuftragsBeginnDrucken)
        xElem.Add(New XElement(pstrSubElemNamePrefix & "AuftragsBeginnDrucken", strValue))

        strValue = Xml.XmlConvert.ToString(AuftragsEndeDrucken)
        xElem.Add(New XElement(pstrSubElemNamePrefix & "AuftragsEndeDrucken", strValue))

        strValue = Xml.XmlConvert.ToString(ErinnerungenDrucken)
        xElem.Add(New XElement(pstrSubElemNamePrefix & "ErinnerungenDrucken", strValue))

        strValue = Xml.XmlConvert.ToString(GeburtstageDrucken)
        xElem.Add(New XElement(pstrSubElemNamePrefix & "GeburtstageDrucken", strValue))

        strValue = Xml.XmlConvert.ToString(MahnungenDrucken)
        xElem.Add(New XElement(pstrSubElemNamePrefix & "MahnungenDrucken", strValue))

        strValue = Xml.XmlConvert.ToString(SeitenumbruchEinfuegen)
        xElem.Add(New XElement(pstrSubElemNamePrefix & "SeitenumbruchEinfuegen", strValue))

        strValue = Xml.XmlConvert.ToString(UeberschriftDrucken)
        xElem.Add(New XElement(pstrSubElemNamePrefix & "UeberschriftDrucken", strValue))

        strValue = Xml.XmlConvert.ToString(WartungenDrucken)
        xElem.Add(New XElement(pstrSubElemNamePrefix & "WartungenDrucken", strValue))

        strValue = Xml.XmlConvert.ToString(WiedervorlageDrucken)
        xElem.Add(New XElement(pstrSubElemNamePrefix & "WiedervorlageDrucken", strValue))

        strValue = Xml.XmlConvert.ToString(ZuschlagDrucken)
        xElem.Add(New XElement(pstrSubElemNamePrefix & "ZuschlagDrucken", strValue))

        ' Appended last, after ZuschlagDrucken, so readers that take children by position must
        ' expect it at the end; reading by name is unaffected.
        strValue = Xml.XmlConvert.ToString(TermineDrucken)
        xElem.Add(New XElement(pstrSubElemNamePrefix & "TermineDrucken", strValue))

        ' A new element is built on each call and not cached, so later switch changes appear only
        ' in a later call.
        Return xElem

    End Function   ' ToXElem()

#End Region    ' Methods

End Class   ' DruckEinstellungen
End Namespace
