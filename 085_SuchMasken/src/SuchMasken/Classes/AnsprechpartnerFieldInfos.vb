' Exposes per-column display and filter switches for a contact-person search list as bindable
' Boolean properties, all backed by one list of FindListUserControl.FieldInfo entries.
' GetFieldInfos builds that list once, on the first access to FieldInfos. The private
' FieldInfoHelper is created over that list on the first use of any switch, and every getter and
' setter then goes through it, keyed by column name. Each column has an Anzeigen property for
' visibility and a Suchen property for filtering. Setting Anzeigen also assigns the same value to
' the matching Suchen and raises two change notifications, while setting Suchen alone assigns no
' other switch.
Imports Common.VB.Classes
Imports Common.VB.UserControls
Imports System.Collections.Generic

Namespace SuchMasken.Classes
''' <summary>
''' Every setter calls OnPropertyChanged with the PropertyName constant declared under it, and does
''' so even when the value does not change; each constant's text equals its property's name, so the
''' two must be renamed together.
''' </summary>
Public Class AnsprechpartnerFieldInfos

    Inherits PropertyChangedBase

#Region "Properties"

    ''' <summary>
    ''' Abteilung starts visible; the setter writes visibility first, notifies, then assigns
    ''' AbteilungSuchen, so hiding this column also switches its filter off and showing it switches
    ''' the filter on.
    ''' </summary>
    Public Property AbteilungAnzeigen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsVisible("Abteilung")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsVisible("Abteilung", value)
            OnPropertyChanged(AbteilungAnzeigenPropertyName)
            ' Assigning through the property rather than calling the helper directly makes
            ' AbteilungSuchen raise its own notification, so bindings to both switches refresh.
            Me.AbteilungSuchen = value
        End Set
    End Property
    Public Const AbteilungAnzeigenPropertyName As String = "AbteilungAnzeigen"

    ''' <summary>
    ''' Writes only the filter flag; Abteilung has no IsFilterActive in GetFieldInfos, so before any
    ''' setter runs this reflects whatever default FieldInfo gives that flag.
    ''' </summary>
    Public Property AbteilungSuchen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsFilterActive("Abteilung")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsFilterActive("Abteilung", value)
            OnPropertyChanged(AbteilungSuchenPropertyName)
        End Set
    End Property
    Public Const AbteilungSuchenPropertyName As String = "AbteilungSuchen"

    ''' <summary>
    ''' Anrede starts visible with no explicit filter flag; as with every Anzeigen setter, assigning
    ''' it also overwrites AnredeSuchen with the same value.
    ''' </summary>
    Public Property AnredeAnzeigen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsVisible("Anrede")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsVisible("Anrede", value)
            OnPropertyChanged(AnredeAnzeigenPropertyName)
            Me.AnredeSuchen = value
        End Set
    End Property
    Public Const AnredeAnzeigenPropertyName As String = "AnredeAnzeigen"

    ''' <summary>
    ''' Clearing this keeps the Anrede column on screen but out of filtering; the next
    ''' AnredeAnzeigen assignment overwrites it again.
    ''' </summary>
    Public Property AnredeSuchen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsFilterActive("Anrede")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsFilterActive("Anrede", value)
            OnPropertyChanged(AnredeSuchenPropertyName)
        End Set
    End Property
    Public Const AnredeSuchenPropertyName As String = "AnredeSuchen"

    ''' <summary>
    ''' Autotelefon starts visible; like Telefon and Telefax it has no explicit filter flag in
    ''' GetFieldInfos.
    ''' </summary>
    Public Property AutotelefonAnzeigen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsVisible("Autotelefon")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsVisible("Autotelefon", value)
            OnPropertyChanged(AutotelefonAnzeigenPropertyName)
            Me.AutotelefonSuchen = value
        End Set
    End Property
    Public Const AutotelefonAnzeigenPropertyName As String = "AutotelefonAnzeigen"

    Public Property AutotelefonSuchen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsFilterActive("Autotelefon")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsFilterActive("Autotelefon", value)
            OnPropertyChanged(AutotelefonSuchenPropertyName)
        End Set
    End Property
    Public Const AutotelefonSuchenPropertyName As String = "AutotelefonSuchen"

    ''' <summary>
    ''' The key is the FieldName eMail, not the Header E-Mail shown to the user; the column starts
    ''' hidden with its filter explicitly off.
    ''' </summary>
    Public Property eMailAnzeigen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsVisible("eMail")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsVisible("eMail", value)
            OnPropertyChanged(eMailAnzeigenPropertyName)
            Me.eMailSuchen = value
        End Set
    End Property
    Public Const eMailAnzeigenPropertyName As String = "eMailAnzeigen"

    Public Property eMailSuchen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsFilterActive("eMail")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsFilterActive("eMail", value)
            OnPropertyChanged(eMailSuchenPropertyName)
        End Set
    End Property
    Public Const eMailSuchenPropertyName As String = "eMailSuchen"

    ''' <summary>
    ''' Erreichbar starts visible; showing or hiding it resets ErreichbarSuchen to the same value,
    ''' discarding any filter choice made separately.
    ''' </summary>
    Public Property ErreichbarAnzeigen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsVisible("Erreichbar")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsVisible("Erreichbar", value)
            OnPropertyChanged(ErreichbarAnzeigenPropertyName)
            Me.ErreichbarSuchen = value
        End Set
    End Property
    Public Const ErreichbarAnzeigenPropertyName As String = "ErreichbarAnzeigen"

    Public Property ErreichbarSuchen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsFilterActive("Erreichbar")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsFilterActive("Erreichbar", value)
            OnPropertyChanged(ErreichbarSuchenPropertyName)
        End Set
    End Property
    Public Const ErreichbarSuchenPropertyName As String = "ErreichbarSuchen"

    ''' <summary>
    ''' Backing field for the helper; it stays Nothing until the first switch is read or written.
    ''' </summary>
    Private _FieldInfoHelper As FieldInfoHelper
    ''' <summary>
    ''' Private gateway used by every Anzeigen and Suchen accessor; it is constructed from the
    ''' FieldInfos list, so the switches address the columns that GetFieldInfos defined.
    ''' </summary>
    Private ReadOnly Property FieldInfoHelper As FieldInfoHelper
        Get
            If IsNothing(_FieldInfoHelper) Then
                ' Reading Me.FieldInfos here makes GetFieldInfos run first if the list does not
                ' exist yet, so the list is always built before the helper.
                _FieldInfoHelper = New FieldInfoHelper(Me.FieldInfos)
            End If
            Return _FieldInfoHelper
        End Get
    End Property

    Private _FieldInfos As List(Of FindListUserControl.FieldInfo)
    ''' <summary>
    ''' Built once by GetFieldInfos and then returned as the same instance on every call; changes
    ''' made to its entries through this reference are seen by every later reader.
    ''' </summary>
    Public ReadOnly Property FieldInfos As List(Of FindListUserControl.FieldInfo)
        Get
            If IsNothing(_FieldInfos) Then
                _FieldInfos = GetFieldInfos()
            End If
            Return _FieldInfos
        End Get
    End Property

    ''' <summary>
    ''' Geburtstag starts hidden with its filter off and is shown with DataFormatString dd.MM.yyyy,
    ''' that is, two-digit day and month and a four-digit year separated by dots.
    ''' </summary>
    Public Property GeburtstagAnzeigen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsVisible("Geburtstag")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsVisible("Geburtstag", value)
            OnPropertyChanged(GeburtstagAnzeigenPropertyName)
            Me.GeburtstagSuchen = value
        End Set
    End Property
    Public Const GeburtstagAnzeigenPropertyName As String = "GeburtstagAnzeigen"

    Public Property GeburtstagSuchen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsFilterActive("Geburtstag")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsFilterActive("Geburtstag", value)
            OnPropertyChanged(GeburtstagSuchenPropertyName)
        End Set
    End Property
    Public Const GeburtstagSuchenPropertyName As String = "GeburtstagSuchen"

    ''' <summary>
    ''' KundenName starts visible but with IsFilterActive explicitly False, a combination this
    ''' setter never produces, because GetFieldInfos sets both flags directly instead of going
    ''' through these properties; it is also the first sort key, ascending.
    ''' </summary>
    Public Property KundenNameAnzeigen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsVisible("KundenName")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsVisible("KundenName", value)
            OnPropertyChanged(KundenNameAnzeigenPropertyName)
            Me.KundenNameSuchen = value
        End Set
    End Property
    Public Const KundenNameAnzeigenPropertyName As String = "KundenNameAnzeigen"

    ''' <summary>
    ''' Filters on the customer's name, which the repository query takes from Name1 of the joined
    ''' address table rather than from the contact row.
    ''' </summary>
    Public Property KundenNameSuchen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsFilterActive("KundenName")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsFilterActive("KundenName", value)
            OnPropertyChanged(KundenNameSuchenPropertyName)
        End Set
    End Property
    Public Const KundenNameSuchenPropertyName As String = "KundenNameSuchen"

    ''' <summary>
    ''' KundenNr starts visible with no explicit filter flag; it is also the column on which the
    ''' repository joins contacts to addresses.
    ''' </summary>
    Public Property KundenNrAnzeigen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsVisible("KundenNr")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsVisible("KundenNr", value)
            OnPropertyChanged(KundenNrAnzeigenPropertyName)
            Me.KundenNrSuchen = value
        End Set
    End Property
    Public Const KundenNrAnzeigenPropertyName As String = "KundenNrAnzeigen"

    Public Property KundenNrSuchen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsFilterActive("KundenNr")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsFilterActive("KundenNr", value)
            OnPropertyChanged(KundenNrSuchenPropertyName)
        End Set
    End Property
    Public Const KundenNrSuchenPropertyName As String = "KundenNrSuchen"

    ''' <summary>
    ''' Name2, Name3 and Name4 all start hidden with their filters explicitly off, so setting one of
    ''' them to True here is also what first turns its filter on.
    ''' </summary>
    Public Property Name2Anzeigen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsVisible("Name2")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsVisible("Name2", value)
            OnPropertyChanged(Name2AnzeigenPropertyName)
            Me.Name2Suchen = value
        End Set
    End Property
    Public Const Name2AnzeigenPropertyName As String = "Name2Anzeigen"

    Public Property Name2Suchen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsFilterActive("Name2")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsFilterActive("Name2", value)
            OnPropertyChanged(Name2SuchenPropertyName)
        End Set
    End Property
    Public Const Name2SuchenPropertyName As String = "Name2Suchen"

    ''' <summary>
    ''' Same defaults as Name2: hidden and unfiltered until this setter runs with True.
    ''' </summary>
    Public Property Name3Anzeigen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsVisible("Name3")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsVisible("Name3", value)
            OnPropertyChanged(Name3AnzeigenPropertyName)
            Me.Name3Suchen = value
        End Set
    End Property
    Public Const Name3AnzeigenPropertyName As String = "Name3Anzeigen"

    Public Property Name3Suchen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsFilterActive("Name3")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsFilterActive("Name3", value)
            OnPropertyChanged(Name3SuchenPropertyName)
        End Set
    End Property
    Public Const Name3SuchenPropertyName As String = "Name3Suchen"

    ''' <summary>
    ''' Last of the extra name lines; it starts out exactly like Name2 and Name3.
    ''' </summary>
    Public Property Name4Anzeigen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsVisible("Name4")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsVisible("Name4", value)
            OnPropertyChanged(Name4AnzeigenPropertyName)
            Me.Name4Suchen = value
        End Set
    End Property
    Public Const Name4AnzeigenPropertyName As String = "Name4Anzeigen"

    Public Property Name4Suchen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsFilterActive("Name4")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsFilterActive("Name4", value)
            OnPropertyChanged(Name4SuchenPropertyName)
        End Set
    End Property
    Public Const Name4SuchenPropertyName As String = "Name4Suchen"

    ''' <summary>
    ''' Name starts visible and carries SortOrder 1, ascending, which places it after KundenName
    ''' with SortOrder 0 among the default sort keys.
    ''' </summary>
    Public Property NameAnzeigen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsVisible("Name")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsVisible("Name", value)
            OnPropertyChanged(NameAnzeigenPropertyName)
            Me.NameSuchen = value
        End Set
    End Property
    Public Const NameAnzeigenPropertyName As String = "NameAnzeigen"

    Public Property NameSuchen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsFilterActive("Name")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsFilterActive("Name", value)
            OnPropertyChanged(NameSuchenPropertyName)
        End Set
    End Property
    Public Const NameSuchenPropertyName As String = "NameSuchen"

    ''' <summary>
    ''' NKZ starts hidden with its filter off and has the narrowest width in the list, 33.
    ''' </summary>
    Public Property NKZAnzeigen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsVisible("NKZ")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsVisible("NKZ", value)
            OnPropertyChanged(NKZAnzeigenPropertyName)
            Me.NKZSuchen = value
        End Set
    End Property
    Public Const NKZAnzeigenPropertyName As String = "NKZAnzeigen"

    Public Property NKZSuchen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsFilterActive("NKZ")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsFilterActive("NKZ", value)
            OnPropertyChanged(NKZSuchenPropertyName)
        End Set
    End Property
    Public Const NKZSuchenPropertyName As String = "NKZSuchen"

    ''' <summary>
    ''' Notizen starts visible with width 200, the same as KundenName and the widest in the list.
    ''' </summary>
    Public Property NotizenAnzeigen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsVisible("Notizen")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsVisible("Notizen", value)
            OnPropertyChanged(NotizenAnzeigenPropertyName)
            Me.NotizenSuchen = value
        End Set
    End Property
    Public Const NotizenAnzeigenPropertyName As String = "NotizenAnzeigen"

    Public Property NotizenSuchen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsFilterActive("Notizen")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsFilterActive("Notizen", value)
            OnPropertyChanged(NotizenSuchenPropertyName)
        End Set
    End Property
    Public Const NotizenSuchenPropertyName As String = "NotizenSuchen"

    ''' <summary>
    ''' Ort starts hidden and unfiltered, like the other address fields Straße and PLZ.
    ''' </summary>
    Public Property OrtAnzeigen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsVisible("Ort")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsVisible("Ort", value)
            OnPropertyChanged(OrtAnzeigenPropertyName)
            Me.OrtSuchen = value
        End Set
    End Property
    Public Const OrtAnzeigenPropertyName As String = "OrtAnzeigen"

    Public Property OrtSuchen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsFilterActive("Ort")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsFilterActive("Ort", value)
            OnPropertyChanged(OrtSuchenPropertyName)
        End Set
    End Property
    Public Const OrtSuchenPropertyName As String = "OrtSuchen"

    ''' <summary>
    ''' PLZ starts out like Ort; showing it turns PLZSuchen on as well.
    ''' </summary>
    Public Property PLZAnzeigen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsVisible("PLZ")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsVisible("PLZ", value)
            OnPropertyChanged(PLZAnzeigenPropertyName)
            Me.PLZSuchen = value
        End Set
    End Property
    Public Const PLZAnzeigenPropertyName As String = "PLZAnzeigen"

    Public Property PLZSuchen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsFilterActive("PLZ")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsFilterActive("PLZ", value)
            OnPropertyChanged(PLZSuchenPropertyName)
        End Set
    End Property
    Public Const PLZSuchenPropertyName As String = "PLZSuchen"

    ''' <summary>
    ''' The key is RecordNr while the header reads Nr; the column starts visible with no explicit
    ''' filter flag.
    ''' </summary>
    Public Property RecordNrAnzeigen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsVisible("RecordNr")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsVisible("RecordNr", value)
            OnPropertyChanged(RecordNrAnzeigenPropertyName)
            Me.RecordNrSuchen = value
        End Set
    End Property
    Public Const RecordNrAnzeigenPropertyName As String = "RecordNrAnzeigen"

    Public Property RecordNrSuchen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsFilterActive("RecordNr")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsFilterActive("RecordNr", value)
            OnPropertyChanged(RecordNrSuchenPropertyName)
        End Set
    End Property
    Public Const RecordNrSuchenPropertyName As String = "RecordNrSuchen"

    ''' <summary>
    ''' The key contains the character ß and must be written with the same character as the
    ''' FieldName in GetFieldInfos and the column Straße selected by the repository.
    ''' </summary>
    Public Property StraßeAnzeigen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsVisible("Straße")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsVisible("Straße", value)
            OnPropertyChanged(StraßeAnzeigenPropertyName)
            Me.StraßeSuchen = value
        End Set
    End Property
    Public Const StraßeAnzeigenPropertyName As String = "StraßeAnzeigen"

    Public Property StraßeSuchen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsFilterActive("Straße")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsFilterActive("Straße", value)
            OnPropertyChanged(StraßeSuchenPropertyName)
        End Set
    End Property
    Public Const StraßeSuchenPropertyName As String = "StraßeSuchen"

    ''' <summary>
    ''' Telefax starts visible with no explicit filter flag.
    ''' </summary>
    Public Property TelefaxAnzeigen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsVisible("Telefax")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsVisible("Telefax", value)
            OnPropertyChanged(TelefaxAnzeigenPropertyName)
            Me.TelefaxSuchen = value
        End Set
    End Property
    Public Const TelefaxAnzeigenPropertyName As String = "TelefaxAnzeigen"

    Public Property TelefaxSuchen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsFilterActive("Telefax")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsFilterActive("Telefax", value)
            OnPropertyChanged(TelefaxSuchenPropertyName)
        End Set
    End Property
    Public Const TelefaxSuchenPropertyName As String = "TelefaxSuchen"

    ''' <summary>
    ''' Telefon starts visible; assigning it copies the value into TelefonSuchen after notifying.
    ''' </summary>
    Public Property TelefonAnzeigen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsVisible("Telefon")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsVisible("Telefon", value)
            OnPropertyChanged(TelefonAnzeigenPropertyName)
            Me.TelefonSuchen = value
        End Set
    End Property
    Public Const TelefonAnzeigenPropertyName As String = "TelefonAnzeigen"

    Public Property TelefonSuchen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsFilterActive("Telefon")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsFilterActive("Telefon", value)
            OnPropertyChanged(TelefonSuchenPropertyName)
        End Set
    End Property
    Public Const TelefonSuchenPropertyName As String = "TelefonSuchen"

    ''' <summary>
    ''' Titel starts hidden with its filter off, even though it sits between the visible Anrede and
    ''' Name entries in GetFieldInfos.
    ''' </summary>
    Public Property TitelAnzeigen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsVisible("Titel")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsVisible("Titel", value)
            OnPropertyChanged(TitelAnzeigenPropertyName)
            Me.TitelSuchen = value
        End Set
    End Property
    Public Const TitelAnzeigenPropertyName As String = "TitelAnzeigen"

    Public Property TitelSuchen As Boolean
        Get
            Return Me.FieldInfoHelper.GetIsFilterActive("Titel")
        End Get
        Set(value As Boolean)
            Me.FieldInfoHelper.SetIsFilterActive("Titel", value)
            OnPropertyChanged(TitelSuchenPropertyName)
        End Set
    End Property
    Public Const TitelSuchenPropertyName As String = "TitelSuchen"

#End Region

#Region "Methods"

    ''' <summary> Liefert die Liste der FieldInfos, z.B. für die Übergabe an das FindList-UserControl </summary>
    Private Function GetFieldInfos() As List(Of FindListUserControl.FieldInfo)

        ' Builds 21 entries, one per Anzeigen/Suchen pair above, all read-only and sortable.
        ' Eleven start visible and ten hidden; every hidden one also sets IsFilterActive False,
        ' and among the visible ones only KundenName sets that flag. KundenName (SortOrder 0) and
        ' Name (SortOrder 1) are the only entries with a sort, both ascending. Each call creates a
        ' new list, but FieldInfos calls this only once.
        Return New List(Of FindListUserControl.FieldInfo) _
            From {New FindListUserControl.FieldInfo With {.FieldName = "RecordNr", .Header = "Nr", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = 41},
                  New FindListUserControl.FieldInfo With {.FieldName = "KundenNr", .Header = "Kundennr", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = 61},
                  New FindListUserControl.FieldInfo With {.FieldName = "KundenName", .Header = "Kundenname", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .IsFilterActive = False, .SortDirection = System.ComponentModel.ListSortDirection.Ascending, .SortOrder = 0, .Width = 200},
                  New FindListUserControl.FieldInfo With {.FieldName = "Anrede", .Header = "Anrede", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = 48},
                  New FindListUserControl.FieldInfo With {.FieldName = "Titel", .Header = "Titel", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .Width = 48},
                  New FindListUserControl.FieldInfo With {.FieldName = "Name", .Header = "Name", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .SortDirection = System.ComponentModel.ListSortDirection.Ascending, .SortOrder = 1, .Width = 105},
                  New FindListUserControl.FieldInfo With {.FieldName = "Name2", .Header = "Name2", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .Width = 105},
                  New FindListUserControl.FieldInfo With {.FieldName = "Name3", .Header = "Name3", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .Width = 105},
                  New FindListUserControl.FieldInfo With {.FieldName = "Name4", .Header = "Name4", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .Width = 105},
                  New FindListUserControl.FieldInfo With {.FieldName = "Straße", .Header = "Straße", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .Width = 105},
                  New FindListUserControl.FieldInfo With {.FieldName = "PLZ", .Header = "PLZ", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .Width = 51},
                  New FindListUserControl.FieldInfo With {.FieldName = "Ort", .Header = "Ort", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .Width = 158},
                  New FindListUserControl.FieldInfo With {.FieldName = "NKZ", .Header = "NKZ", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .Width = 33},
                  New FindListUserControl.FieldInfo With {.FieldName = "Abteilung", .Header = "Abteilung", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = 105},
                  New FindListUserControl.FieldInfo With {.FieldName = "Telefon", .Header = "Telefon", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = 105},
                  New FindListUserControl.FieldInfo With {.FieldName = "Telefax", .Header = "Telefax", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = 105},
                  New FindListUserControl.FieldInfo With {.FieldName = "Autotelefon", .Header = "Autotelefon", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = 105},
                  New FindListUserControl.FieldInfo With {.FieldName = "Erreichbar", .Header = "Erreichbar", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = 105},
                  New FindListUserControl.FieldInfo With {.FieldName = "eMail", .Header = "E-Mail", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .Width = 105},
                  New FindListUserControl.FieldInfo With {.FieldName = "Geburtstag", .Header = "Geburtstag", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .Width = 68, .DataFormatString = "dd.MM.yyyy"},
                  New FindListUserControl.FieldInfo With {.FieldName = "Notizen", .Header = "Notizen", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = 200}}


    End Function

#End Region

End Class
End Namespace
