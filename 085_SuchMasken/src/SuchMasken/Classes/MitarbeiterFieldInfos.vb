' Exposes the visibility and filter switch of each staff search list column as a bindable Boolean
' property pair, backed by one list of FieldInfo entries. The list comes from GetFieldInfos on the
' first read of FieldInfos. The first access to any Anzeigen or Suchen property builds that list
' indirectly, through the lazily created FieldInfoHelper. Every accessor looks up its entry in the
' helper by a literal field name. An Anzeigen setter writes visibility, notifies, then assigns its
' Suchen partner, which writes the filter flag and notifies in turn, so one visibility change
' yields two events.
Imports Common.VB.UserControls.FindListUserControl

Namespace SuchMasken.Classes

''' <summary>
''' Column settings for the staff search list. Each Anzeigen/Suchen property pair reads and writes
''' the FieldInfo entry whose FieldName is the string used in that property. Those strings and the
''' FieldName values in GetFieldInfos must stay identical, including "Straße" with ß.
''' </summary>
Public Class MitarbeiterFieldInfos
  Inherits Common.VB.Classes.PropertyChangedBase

  ''' <summary>
  ''' These constants are passed to OnPropertyChanged, so each must equal its property name exactly.
  ''' WPF bindings match by name and would not refresh after a typo.
  ''' </summary>
  Public Const DatumAustrittAnzeigenPropertyName As String = "DatumAustrittAnzeigen"
  ''' <summary>
  ''' There are 34 constants, one Anzeigen and one Suchen for each of the 17 fields, matching the 17
  ''' property pairs below and the 17 entries built in GetFieldInfos.
  ''' </summary>
  Public Const DatumAustrittSuchenPropertyName As String = "DatumAustrittSuchen"
  Public Const DatumEintrittAnzeigenPropertyName As String = "DatumEintrittAnzeigen"
  Public Const DatumEintrittSuchenPropertyName As String = "DatumEintrittSuchen"
  Public Const Mobil1AnzeigenPropertyName As String = "Mobil1Anzeigen"
  Public Const Mobil1SuchenPropertyName As String = "Mobil1Suchen"
  Public Const Mobil2AnzeigenPropertyName As String = "Mobil2Anzeigen"
  Public Const Mobil2SuchenPropertyName As String = "Mobil2Suchen"
  Public Const Name1AnzeigenPropertyName As String = "Name1Anzeigen"
  Public Const Name1SuchenPropertyName As String = "Name1Suchen"
  Public Const Name2AnzeigenPropertyName As String = "Name2Anzeigen"
  Public Const Name2SuchenPropertyName As String = "Name2Suchen"
  Public Const Name3AnzeigenPropertyName As String = "Name3Anzeigen"
  Public Const Name3SuchenPropertyName As String = "Name3Suchen"
  Public Const Name4AnzeigenPropertyName As String = "Name4Anzeigen"
  Public Const Name4SuchenPropertyName As String = "Name4Suchen"
  Public Const NKZAnzeigenPropertyName As String = "NKZAnzeigen"
  Public Const NKZSuchenPropertyName As String = "NKZSuchen"
  Public Const NotizenAdresseAnzeigenPropertyName As String = "NotizenAdresseAnzeigen"
  Public Const NotizenAdresseSuchenPropertyName As String = "NotizenAdresseSuchen"
  Public Const NummerAnzeigenPropertyName As String = "NummerAnzeigen"
  Public Const NummerSuchenPropertyName As String = "NummerSuchen"
  Public Const OrtAnzeigenPropertyName As String = "OrtAnzeigen"
  Public Const OrtSuchenPropertyName As String = "OrtSuchen"
  Public Const PLZ1AnzeigenPropertyName As String = "PLZ1Anzeigen"
  Public Const PLZ1SuchenPropertyName As String = "PLZ1Suchen"
  Public Const PostfachAnzeigenPropertyName As String = "PostfachAnzeigen"
  Public Const PostfachSuchenPropertyName As String = "PostfachSuchen"
  ''' <summary>
  ''' Both the constant value and the property name keep the ß; writing ss in only one of them would
  ''' make the notification name differ from the property name.
  ''' </summary>
  Public Const StraßeAnzeigenPropertyName As String = "StraßeAnzeigen"
  Public Const StraßeSuchenPropertyName As String = "StraßeSuchen"
  Public Const Telefon1AnzeigenPropertyName As String = "Telefon1Anzeigen"
  Public Const Telefon1SuchenPropertyName As String = "Telefon1Suchen"
  Public Const Telefon2AnzeigenPropertyName As String = "Telefon2Anzeigen"
  Public Const Telefon2SuchenPropertyName As String = "Telefon2Suchen"

  ''' <summary>
  ''' Assigned once and never cleared in this class, so every property accessor of an instance
  ''' shares the same helper.
  ''' </summary>
  Private _FieldInfoHelper As FieldInfoHelper
  ''' <summary>
  ''' Created on first use from FieldInfos, which itself builds the list on first use. GetFieldInfos
  ''' therefore runs once per instance, and the helper is constructed from that cached list.
  ''' </summary>
  Private ReadOnly Property FieldInfoHelper As FieldInfoHelper
    Get
      If IsNothing(_FieldInfoHelper) Then
        ' Reading FieldInfos here is what runs GetFieldInfos on the very first property access, so
        ' callers need not touch FieldInfos beforehand.
        _FieldInfoHelper = New FieldInfoHelper(FieldInfos)
      End If

      ' Every Anzeigen and Suchen accessor goes through this getter, so the first binding read on
      ' a new instance pays for building all 17 column entries at once.
      Return _FieldInfoHelper
    End Get
  End Property

  Public Property DatumAustrittAnzeigen As Boolean
    Get
      ' Reads the DatumAustritt entry's visibility; on a fresh instance GetFieldInfos sets it to
      ' True, with the filter also on.
      Return FieldInfoHelper.GetIsVisible("DatumAustritt")
    End Get
    Set(value As Boolean)
      ' The setter does not compare against the current value, so assigning the same value still
      ' calls the helper and raises both notifications.
      FieldInfoHelper.SetIsVisible("DatumAustritt", value)
      ' When this notification fires, the filter flag still holds its old value, because the
      ' Suchen assignment below runs only after it; handlers reading DatumAustrittSuchen at this
      ' point see the state before the change.
      OnPropertyChanged(DatumAustrittAnzeigenPropertyName)
      ' Showing a column also switches its filter on, and hiding it switches the filter off. This
      ' raises a second change notification for the Suchen property.
      DatumAustrittSuchen = value
    End Set
  End Property

  Public Property DatumAustrittSuchen As Boolean
    Get
      ' Reads IsFilterActive of the same entry that DatumAustrittAnzeigen reads for visibility, so
      ' both properties depend on the literal DatumAustritt matching a FieldName.
      Return FieldInfoHelper.GetIsFilterActive("DatumAustritt")
    End Get
    Set(value As Boolean)
      ' Setting the filter alone never changes visibility, so a visible column can have its filter
      ' off and a hidden one can have it on. Only the Anzeigen setter keeps the two in step.
      FieldInfoHelper.SetIsFilterActive("DatumAustritt", value)
      ' Raised after the helper write, so a handler that re-reads DatumAustrittSuchen gets the new
      ' value.
      OnPropertyChanged(DatumAustrittSuchenPropertyName)
    End Set
  End Property

  ''' <summary>
  ''' Example: on a fresh instance DatumEintritt is visible with its filter on. Setting
  ''' DatumEintrittSuchen to False leaves it visible; a later DatumEintrittAnzeigen = True then
  ''' turns the filter back on, although visibility was already True.
  ''' </summary>
  Public Property DatumEintrittAnzeigen As Boolean
    Get
      Return FieldInfoHelper.GetIsVisible("DatumEintritt")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsVisible("DatumEintritt", value)
      OnPropertyChanged(DatumEintrittAnzeigenPropertyName)
      ' Assigning the property rather than calling the helper directly is what raises the
      ' DatumEintrittSuchen notification as well.
      DatumEintrittSuchen = value
    End Set
  End Property

  Public Property DatumEintrittSuchen As Boolean
    Get
      ' DatumEintritt and DatumAustritt are the only entries that GetFieldInfos starts with
      ' IsFilterActive = True, and the only ones with a DataFormatString, dd.MM.yyyy.
      Return FieldInfoHelper.GetIsFilterActive("DatumEintritt")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsFilterActive("DatumEintritt", value)
      OnPropertyChanged(DatumEintrittSuchenPropertyName)
    End Set
  End Property

  ''' <summary>
  ''' Written only by the FieldInfos getter and only while still Nothing, so the list built by
  ''' GetFieldInfos is kept for the life of the instance.
  ''' </summary>
  Private _FieldInfos As List(Of FieldInfo)

  ''' <summary>
  ''' Built lazily and then cached, so repeated reads return the same list instance rather than
  ''' fresh defaults.
  ''' </summary>
  Public ReadOnly Property FieldInfos As List(Of FieldInfo)
    Get
      ' The getter returns the cached list itself, not a copy; a caller that changes IsVisible or
      ' IsFilterActive on an entry directly gets no PropertyChanged event for the matching
      ' Anzeigen or Suchen property.
      If IsNothing(_FieldInfos) Then _FieldInfos = GetFieldInfos()
      Return _FieldInfos
    End Get
  End Property

  ''' <summary>
  ''' Example: on a fresh instance Mobil1 starts hidden with its filter off, so both properties read
  ''' False; setting Mobil1Anzeigen to True raises Mobil1Anzeigen, then Mobil1Suchen, and leaves
  ''' both True.
  ''' </summary>
  Public Property Mobil1Anzeigen As Boolean
    Get
      Return FieldInfoHelper.GetIsVisible("Mobil1")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsVisible("Mobil1", value)
      OnPropertyChanged(Mobil1AnzeigenPropertyName)
      ' Setting Mobil1Anzeigen to False also switches off a filter that was turned on separately
      ' through Mobil1Suchen.
      Mobil1Suchen = value
    End Set
  End Property

  Public Property Mobil1Suchen As Boolean
    Get
      Return FieldInfoHelper.GetIsFilterActive("Mobil1")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsFilterActive("Mobil1", value)
      OnPropertyChanged(Mobil1SuchenPropertyName)
    End Set
  End Property

  ''' <summary>
  ''' Mobil2 shares Mobil1's defaults: hidden, filter off, width 127.
  ''' </summary>
  Public Property Mobil2Anzeigen As Boolean
    Get
      Return FieldInfoHelper.GetIsVisible("Mobil2")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsVisible("Mobil2", value)
      OnPropertyChanged(Mobil2AnzeigenPropertyName)
      Mobil2Suchen = value
    End Set
  End Property

  Public Property Mobil2Suchen As Boolean
    Get
      Return FieldInfoHelper.GetIsFilterActive("Mobil2")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsFilterActive("Mobil2", value)
      OnPropertyChanged(Mobil2SuchenPropertyName)
    End Set
  End Property

  ''' <summary>
  ''' Name1 is the only entry that GetFieldInfos gives a SortDirection (ascending); neither property
  ''' here touches that sort setting, so hiding the column does not clear it in this class.
  ''' </summary>
  Public Property Name1Anzeigen As Boolean
    Get
      Return FieldInfoHelper.GetIsVisible("Name1")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsVisible("Name1", value)
      OnPropertyChanged(Name1AnzeigenPropertyName)
      ' The cascade goes one way only: Name1Suchen never assigns Name1Anzeigen, so the two setters
      ' do not call each other in a loop.
      Name1Suchen = value
    End Set
  End Property

  Public Property Name1Suchen As Boolean
    Get
      Return FieldInfoHelper.GetIsFilterActive("Name1")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsFilterActive("Name1", value)
      OnPropertyChanged(Name1SuchenPropertyName)
    End Set
  End Property

  Public Property Name2Anzeigen As Boolean
    Get
      Return FieldInfoHelper.GetIsVisible("Name2")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsVisible("Name2", value)
      OnPropertyChanged(Name2AnzeigenPropertyName)
      Name2Suchen = value
    End Set
  End Property

  Public Property Name2Suchen As Boolean
    Get
      Return FieldInfoHelper.GetIsFilterActive("Name2")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsFilterActive("Name2", value)
      OnPropertyChanged(Name2SuchenPropertyName)
    End Set
  End Property

  ''' <summary>
  ''' Name3, Name4, NKZ, Telefon2, Mobil1 and Mobil2 are the six entries that start hidden with
  ''' IsFilterActive explicitly False.
  ''' </summary>
  Public Property Name3Anzeigen As Boolean
    Get
      Return FieldInfoHelper.GetIsVisible("Name3")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsVisible("Name3", value)
      OnPropertyChanged(Name3AnzeigenPropertyName)
      Name3Suchen = value
    End Set
  End Property

  Public Property Name3Suchen As Boolean
    Get
      Return FieldInfoHelper.GetIsFilterActive("Name3")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsFilterActive("Name3", value)
      OnPropertyChanged(Name3SuchenPropertyName)
    End Set
  End Property

  Public Property Name4Anzeigen As Boolean
    Get
      Return FieldInfoHelper.GetIsVisible("Name4")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsVisible("Name4", value)
      OnPropertyChanged(Name4AnzeigenPropertyName)
      Name4Suchen = value
    End Set
  End Property

  Public Property Name4Suchen As Boolean
    Get
      Return FieldInfoHelper.GetIsFilterActive("Name4")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsFilterActive("Name4", value)
      OnPropertyChanged(Name4SuchenPropertyName)
    End Set
  End Property

  ''' <summary>
  ''' The lookup key is the FieldName; for NKZ it equals the Header, but GetFieldInfos sets the two
  ''' separately, and only FieldName matters here.
  ''' </summary>
  Public Property NKZAnzeigen As Boolean
    Get
      Return FieldInfoHelper.GetIsVisible("NKZ")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsVisible("NKZ", value)
      OnPropertyChanged(NKZAnzeigenPropertyName)
      NKZSuchen = value
    End Set
  End Property

  Public Property NKZSuchen As Boolean
    Get
      Return FieldInfoHelper.GetIsFilterActive("NKZ")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsFilterActive("NKZ", value)
      OnPropertyChanged(NKZSuchenPropertyName)
    End Set
  End Property

  Public Property NotizenAdresseAnzeigen As Boolean
    Get
      ' The key is the FieldName NotizenAdresse, not the column's Header text Notizen; renaming
      ' the header does not affect this lookup.
      Return FieldInfoHelper.GetIsVisible("NotizenAdresse")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsVisible("NotizenAdresse", value)
      OnPropertyChanged(NotizenAdresseAnzeigenPropertyName)
      NotizenAdresseSuchen = value
    End Set
  End Property

  Public Property NotizenAdresseSuchen As Boolean
    Get
      Return FieldInfoHelper.GetIsFilterActive("NotizenAdresse")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsFilterActive("NotizenAdresse", value)
      OnPropertyChanged(NotizenAdresseSuchenPropertyName)
    End Set
  End Property

  Public Property NummerAnzeigen As Boolean
    Get
      Return FieldInfoHelper.GetIsVisible("Nummer")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsVisible("Nummer", value)
      OnPropertyChanged(NummerAnzeigenPropertyName)
      NummerSuchen = value
    End Set
  End Property

  Public Property NummerSuchen As Boolean
    Get
      ' Before any setter runs, this returns FieldInfo's own default for IsFilterActive.
      ' GetFieldInfos does not set that flag for Nummer, nor for the other columns that start
      ' visible, apart from the two date columns.
      Return FieldInfoHelper.GetIsFilterActive("Nummer")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsFilterActive("Nummer", value)
      OnPropertyChanged(NummerSuchenPropertyName)
    End Set
  End Property

  Public Property OrtAnzeigen As Boolean
    Get
      Return FieldInfoHelper.GetIsVisible("Ort")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsVisible("Ort", value)
      OnPropertyChanged(OrtAnzeigenPropertyName)
      OrtSuchen = value
    End Set
  End Property

  Public Property OrtSuchen As Boolean
    Get
      Return FieldInfoHelper.GetIsFilterActive("Ort")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsFilterActive("Ort", value)
      OnPropertyChanged(OrtSuchenPropertyName)
    End Set
  End Property

  Public Property PLZ1Anzeigen As Boolean
    Get
      ' Looked up as PLZ1, the FieldName, while the column header reads PLZ.
      Return FieldInfoHelper.GetIsVisible("PLZ1")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsVisible("PLZ1", value)
      OnPropertyChanged(PLZ1AnzeigenPropertyName)
      PLZ1Suchen = value
    End Set
  End Property

  Public Property PLZ1Suchen As Boolean
    Get
      Return FieldInfoHelper.GetIsFilterActive("PLZ1")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsFilterActive("PLZ1", value)
      OnPropertyChanged(PLZ1SuchenPropertyName)
    End Set
  End Property

  Public Property PostfachAnzeigen As Boolean
    Get
      Return FieldInfoHelper.GetIsVisible("Postfach")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsVisible("Postfach", value)
      OnPropertyChanged(PostfachAnzeigenPropertyName)
      PostfachSuchen = value
    End Set
  End Property

  Public Property PostfachSuchen As Boolean
    Get
      Return FieldInfoHelper.GetIsFilterActive("Postfach")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsFilterActive("Postfach", value)
      OnPropertyChanged(PostfachSuchenPropertyName)
    End Set
  End Property

  Public Property StraßeAnzeigen As Boolean
    Get
      Return FieldInfoHelper.GetIsVisible("Straße")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsVisible("Straße", value)
      OnPropertyChanged(StraßeAnzeigenPropertyName)
      StraßeSuchen = value
    End Set
  End Property

  Public Property StraßeSuchen As Boolean
    Get
      Return FieldInfoHelper.GetIsFilterActive("Straße")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsFilterActive("Straße", value)
      OnPropertyChanged(StraßeSuchenPropertyName)
    End Set
  End Property

  Public Property Telefon1Anzeigen As Boolean
    Get
      ' The key is Telefon1 without a space, while its header is Telefon 1.
      Return FieldInfoHelper.GetIsVisible("Telefon1")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsVisible("Telefon1", value)
      OnPropertyChanged(Telefon1AnzeigenPropertyName)
      Telefon1Suchen = value
    End Set
  End Property

  Public Property Telefon1Suchen As Boolean
    Get
      Return FieldInfoHelper.GetIsFilterActive("Telefon1")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsFilterActive("Telefon1", value)
      OnPropertyChanged(Telefon1SuchenPropertyName)
    End Set
  End Property

  ''' <summary>
  ''' Telefon2 starts hidden with its filter off while Telefon1 starts visible, though both have
  ''' width 127.
  ''' </summary>
  Public Property Telefon2Anzeigen As Boolean
    Get
      Return FieldInfoHelper.GetIsVisible("Telefon2")
    End Get
    Set(value As Boolean)
      FieldInfoHelper.SetIsVisible("Telefon2", value)
      OnPropertyChanged(Telefon2AnzeigenPropertyName)
      ' Last of the 17 cascades; adding a new column means adding an entry in GetFieldInfos, two
      ' constants and a property pair written the same way.
      Telefon2Suchen = value
    End Set
  End Property

  Public Property Telefon2Suchen As Boolean
    Get
      Return FieldInfoHelper.GetIsFilterActive("Telefon2")
    End Get
    Set(value As Boolean)
      ' Like every Suchen setter, this notifies only its own property; no Anzeigen notification is
      ' raised when the filter changes.
      FieldInfoHelper.SetIsFilterActive("Telefon2", value)
      OnPropertyChanged(Telefon2SuchenPropertyName)
    End Set
  End Property

  ''' <summary>
  ''' Defaults for a new instance. FieldName values equal the Mitarbeiter property names filled by
  ''' MitarbeiterRepository.GetList. RecordNr is loaded there but has no entry here.
  ''' </summary>
  Private Function GetFieldInfos() As List(Of FieldInfo)
    'return list        
    Return New List(Of FieldInfo) From {
   New FieldInfo With {.FieldName = "Nummer",
                     .Header = "Nr.",
                     .IsReadOnly = True,
                     .IsSortable = True,
                     .IsVisible = True,
                     .Width = 55},
   New FieldInfo With {.FieldName = "Name1",
                     .Header = "Name1",
                     .IsReadOnly = True,
                     .IsSortable = True,
                     .IsVisible = True,
                     .SortDirection = System.ComponentModel.ListSortDirection.Ascending,
                     .Width = 211},
   New FieldInfo With {.FieldName = "Name2",
                     .Header = "Name2",
                     .IsReadOnly = True,
                     .IsSortable = True,
                     .IsVisible = True,
                     .Width = 146},
   New FieldInfo With {.FieldName = "Name3",
                     .Header = "Name3",
                     .IsReadOnly = True,
                     .IsSortable = True,
                     .IsVisible = False,
                     .IsFilterActive = False,
                     .Width = 127},
   New FieldInfo With {.FieldName = "Name4",
                     .Header = "Name4",
                     .IsReadOnly = True,
                     .IsSortable = True,
                     .IsVisible = False,
                     .IsFilterActive = False,
                     .Width = 102},
   New FieldInfo With {.FieldName = "Straße",
                     .Header = "Straße",
                     .IsReadOnly = True,
                     .IsSortable = True,
                     .IsVisible = True,
                     .Width = 205},
   New FieldInfo With {.FieldName = "NKZ",
                     .Header = "NKZ",
                     .IsReadOnly = True,
                     .IsSortable = True,
                     .IsVisible = False,
                     .IsFilterActive = False,
                     .Width = 33},
   New FieldInfo With {.FieldName = "PLZ1",
                     .Header = "PLZ",
                     .IsReadOnly = True,
                     .IsSortable = True,
                     .IsVisible = True,
                     .Width = 51},
   New FieldInfo With {.FieldName = "Ort",
                     .Header = "Ort",
                     .IsReadOnly = True,
                     .IsSortable = True,
                     .IsVisible = True,
                     .Width = 202},
   New FieldInfo With {.FieldName = "Postfach",
                     .Header = "Postfach",
                     .IsReadOnly = True,
                     .IsSortable = True,
                     .IsVisible = True,
                     .Width = 59},
   New FieldInfo With {.FieldName = "Telefon1",
                     .Header = "Telefon 1",
                     .IsReadOnly = True,
                     .IsSortable = True,
                     .IsVisible = True,
                     .Width = 127},
   New FieldInfo With {.FieldName = "Telefon2",
                     .Header = "Telefon 2",
                     .IsReadOnly = True,
                     .IsSortable = True,
                     .IsVisible = False,
                     .IsFilterActive = False,
                     .Width = 127},
   New FieldInfo With {.FieldName = "Mobil1",
                     .Header = "Mobil 1",
                     .IsReadOnly = True,
                     .IsSortable = True,
                     .IsVisible = False,
                     .IsFilterActive = False,
                     .Width = 127},
   New FieldInfo With {.FieldName = "Mobil2",
                     .Header = "Mobil 2",
                     .IsReadOnly = True,
                     .IsSortable = True,
                     .IsVisible = False,
                     .IsFilterActive = False,
                     .Width = 127},
   New FieldInfo With {.FieldName = "NotizenAdresse",
                     .Header = "Notizen",
                     .IsReadOnly = True,
                     .IsSortable = True,
                     .IsVisible = True,
                     .Width = 387},
   New FieldInfo With {.FieldName = "DatumEintritt",
                     .Header = "Eintrittsdatum",
                     .IsReadOnly = True,
                     .IsSortable = True,
                     .IsVisible = True,
                     .IsFilterActive = True,
                     .Width = 90,
                     .DataFormatString = "dd.MM.yyyy"},
   New FieldInfo With {.FieldName = "DatumAustritt",
                     .Header = "Austrittsdatum",
                     .IsReadOnly = True,
                     .IsSortable = True,
                     .IsVisible = True,
                     .IsFilterActive = True,
                     .Width = 90,
                     .DataFormatString = "dd.MM.yyyy"}}
  End Function

End Class

End Namespace
