' Describes the columns of an address search grid and gives each column one Boolean for whether it
' is shown and one for whether it takes part in the search. GetFieldInfos builds the column list,
' FieldInfos caches it on first read, and the private FieldInfoHelper is built from that cached
' list on first use. The Anzeigen and Suchen properties keep no value of their own; each goes
' through the helper with a field-name literal, so the FieldInfo entries are the only state the
' properties share. An Anzeigen setter writes IsVisible, raises its notification and then assigns
' the matching Suchen property, which writes IsFilterActive and raises a second notification. No
' call order is needed, since whichever read comes first builds the list.
Imports Common.VB.UserControls
Imports Common.VB.Classes

Namespace SuchMasken.Classes
''' <summary>
''' Column definitions for the address grid, plus a show/search Boolean pair per column for binding.
''' Each pair reads and writes the flags of the matching FieldInfo entry.
''' </summary>
Public Class AdresseFieldInfos
    Inherits PropertyChangedBase

    ''' <summary>
    ''' Stays Nothing until the FieldInfoHelper getter first runs. No other code here assigns it, so
    ''' once built it is kept for the life of the instance.
    ''' </summary>
    Private _FieldInfoHelper As FieldInfoHelper
    ''' <summary>
    ''' Holds the one column list of this instance. It is filled by the FieldInfos getter and never
    ''' reassigned here, so every reader of FieldInfos gets the same instance for the object's
    ''' lifetime.
    ''' </summary>
    Private _FieldInfos As List(Of FindListUserControl.FieldInfo)

    ''' <summary>
    ''' Created on first use from FieldInfos, so the first read of any Anzeigen or Suchen property
    ''' also builds the column list.
    ''' </summary>
    Private ReadOnly Property FieldInfoHelper As FieldInfoHelper
        Get
            ' Without this check, every Anzeigen or Suchen access would construct a new helper.
            ' With it, all 36 properties go through one helper.
            If IsNothing(_FieldInfoHelper) Then
                ' Goes through the FieldInfos property rather than _FieldInfos, so the list is
                ' built first if nothing has read it yet. Passing the field directly at that point
                ' would hand the helper Nothing.
                _FieldInfoHelper = New FieldInfoHelper(FieldInfos)
            End If
            Return _FieldInfoHelper
        End Get
    End Property

    ''' <summary>
    ''' Built once and cached, so every caller gets the same list instance, and the helper is
    ''' constructed from it.
    ''' </summary>
    Public ReadOnly Property FieldInfos As List(Of FindListUserControl.FieldInfo)
        Get
            ' Nothing is the only marker for an unbuilt list, so the build happens once per
            ' instance. It runs on the first read, whether that read comes from a caller or from
            ' the helper's construction.
            If IsNothing(_FieldInfos) Then
                ' GetFieldInfos makes new FieldInfo objects on each call, so a second call would
                ' give entries with the start flags again. This getter is its only caller here.
                _FieldInfos = GetFieldInfos()
            End If
            ' The cached instance itself is returned, not a copy. A change a caller makes to the
            ' list, such as removing an entry, is therefore seen by every later reader of
            ' FieldInfos.
            Return _FieldInfos
        End Get
    End Property


    ''' <summary>
    ''' Each FieldName must name a property of Adresse and match the string literals used in the
    ''' properties below. Header is only the caption, e.g. "PLZ" for field PLZ1.
    ''' </summary>
    Private Function GetFieldInfos() As List(Of FindListUserControl.FieldInfo)


        ' Name1 is the only entry with a SortDirection, so it carries the initial ascending sort.
        ' Entries with IsVisible False also set IsFilterActive False, so NKZ, Name3, Name4,
        ' Telefon2, Mobil1 and Mobil2 start hidden and not searched.
        Return New List(Of FindListUserControl.FieldInfo) From {
            New FindListUserControl.FieldInfo With {.FieldName = "AdressgruppeBez",
                                                    .Header = "Adressgruppe",
                                                    .IsReadOnly = True,
                                                    .IsSortable = True,
                                                    .IsVisible = True,
                                                    .Width = 68},
            New FindListUserControl.FieldInfo With {.FieldName = "KundenNr",
                                                    .Header = "Nr.",
                                                    .IsReadOnly = True,
                                                    .IsSortable = True,
                                                    .IsVisible = True,
                                                    .Width = 55},
             New FindListUserControl.FieldInfo With {.FieldName = "Name1",
                                                    .Header = "Name1",
                                                    .IsReadOnly = True,
                                                    .IsSortable = True,
                                                    .IsVisible = True,
                                                    .SortDirection = ComponentModel.ListSortDirection.Ascending,
                                                    .Width = 211},
            New FindListUserControl.FieldInfo With {.FieldName = "Name2",
                                                    .Header = "Name2",
                                                    .IsReadOnly = True,
                                                    .IsSortable = True,
                                                    .IsVisible = True,
                                                    .Width = 146},
             New FindListUserControl.FieldInfo With {.FieldName = "Name3",
                                                    .Header = "Name3",
                                                    .IsReadOnly = True,
                                                    .IsSortable = True,
                                                    .IsVisible = False,
                                                    .IsFilterActive = False,
                                                    .Width = 127},
            New FindListUserControl.FieldInfo With {.FieldName = "Name4",
                                                    .Header = "Name4",
                                                    .IsReadOnly = True,
                                                    .IsSortable = True,
                                                    .IsVisible = False,
                                                    .IsFilterActive = False,
                                                    .Width = 102},
            New FindListUserControl.FieldInfo With {.FieldName = "Straße",
                                                    .Header = "Straße",
                                                    .IsReadOnly = True,
                                                    .IsSortable = True,
                                                    .IsVisible = True,
                                                    .Width = 205},
            New FindListUserControl.FieldInfo With {.FieldName = "NKZ",
                                                    .Header = "NKZ",
                                                    .IsReadOnly = True,
                                                    .IsSortable = True,
                                                    .IsVisible = False,
                                                    .IsFilterActive = False,
                                                    .Width = 33},
            New FindListUserControl.FieldInfo With {.FieldName = "PLZ1",
                                                    .Header = "PLZ",
                                                    .IsReadOnly = True,
                                                    .IsSortable = True,
                                                    .IsVisible = True,
                                                    .Width = 51},
            New FindListUserControl.FieldInfo With {.FieldName = "Ort",
                                                    .Header = "Ort",
                                                    .IsReadOnly = True,
                                                    .IsSortable = True,
                                                    .IsVisible = True,
                                                    .Width = 202},
             New FindListUserControl.FieldInfo With {.FieldName = "Postfach",
                                                    .Header = "Postfach",
                                                    .IsReadOnly = True,
                                                    .IsSortable = True,
                                                    .IsVisible = True,
                                                    .Width = 59},
            New FindListUserControl.FieldInfo With {.FieldName = "Telefon1",
                                                    .Header = "Telefon 1",
                                                    .IsReadOnly = True,
                                                    .IsSortable = True,
                                                    .IsVisible = True,
                                                    .Width = 127},
            New FindListUserControl.FieldInfo With {.FieldName = "Telefon2",
                                                    .Header = "Telefon 2",
                                                    .IsReadOnly = True,
                                                    .IsSortable = True,
                                                    .IsVisible = False,
                                                    .IsFilterActive = False,
                                                    .Width = 127},
            New FindListUserControl.FieldInfo With {.FieldName = "Mobil1",
                                                    .Header = "Mobil 1",
                                                    .IsReadOnly = True,
                                                    .IsSortable = True,
                                                    .IsVisible = False,
                                                    .IsFilterActive = False,
                                                    .Width = 127},
            New FindListUserControl.FieldInfo With {.FieldName = "Mobil2",
                                                    .Header = "Mobil 2",
                                                    .IsReadOnly = True,
                                                    .IsSortable = True,
                                                    .IsVisible = False,
                                                    .IsFilterActive = False,
                                                    .Width = 127},
            New FindListUserControl.FieldInfo With {.FieldName = "Telefax",
                                                    .Header = "Telefax",
                                                    .IsReadOnly = True,
                                                    .IsSortable = True,
                                                    .IsVisible = True,
                                                    .Width = 73},
                                                    New FindListUserControl.FieldInfo With {.FieldName = "Branche",
                                                    .Header = "Branche",
                                                    .IsReadOnly = True,
                                                    .IsSortable = True,
                                                    .IsVisible = True,
                                                    .Width = 69},
           New FindListUserControl.FieldInfo With {.FieldName = "Notizen",
                                                    .Header = "Notizen",
                                                    .IsReadOnly = True,
                                                    .IsSortable = True,
                                                    .IsVisible = True,
                                                    .Width = 387}
                                                    }
    End Function


#Region "Propertys for Anzeigen und Suchen"
    ''' <summary>
    ''' Each constant is passed to OnPropertyChanged and must equal the name of the property it
    ''' reports. If a name does not match, bound controls keep showing the old value.
    ''' </summary>
    Public Const AdressgruppeBezAnzeigenPropertyName As String = "AdressgruppeBezAnzeigen"
    ''' <summary>
    ''' Each field has two constants: the field name plus Anzeigen, and the field name plus Suchen.
    ''' The Suchen one is also raised whenever the matching Anzeigen setter runs, because that
    ''' setter assigns the Suchen property.
    ''' </summary>
    Public Const AdressgruppeBezSuchenPropertyName As String = "AdressgruppeBezSuchen"

    ''' <summary>
    ''' Constants and property pairs are ordered alphabetically by field name. The column order is
    ''' the list order in GetFieldInfos, where Branche is next to last.
    ''' </summary>
    Public Const BrancheAnzeigenPropertyName As String = "BrancheAnzeigen"
    Public Const BrancheSuchenPropertyName As String = "BrancheSuchen"

    ''' <summary>
    ''' Built from the field name KundenNr, not from the header "Nr.", like the property names they
    ''' report.
    ''' </summary>
    Public Const KundenNrAnzeigenPropertyName As String = "KundenNrAnzeigen"
    Public Const KundenNrSuchenPropertyName As String = "KundenNrSuchen"

    Public Const Mobil1AnzeigenPropertyName As String = "Mobil1Anzeigen"
    Public Const Mobil1SuchenPropertyName As String = "Mobil1Suchen"

    Public Const Mobil2AnzeigenPropertyName As String = "Mobil2Anzeigen"
    Public Const Mobil2SuchenPropertyName As String = "Mobil2Suchen"

    ''' <summary>
    ''' Name1 through Name4 each have a pair, even though Name3 and Name4 start hidden. Each of the
    ''' 18 entries in GetFieldInfos has a matching pair in this region.
    ''' </summary>
    Public Const Name1AnzeigenPropertyName As String = "Name1Anzeigen"
    Public Const Name1SuchenPropertyName As String = "Name1Suchen"

    Public Const Name2AnzeigenPropertyName As String = "Name2Anzeigen"
    Public Const Name2SuchenPropertyName As String = "Name2Suchen"

    Public Const Name3AnzeigenPropertyName As String = "Name3Anzeigen"
    Public Const Name3SuchenPropertyName As String = "Name3Suchen"

    Public Const Name4AnzeigenPropertyName As String = "Name4Anzeigen"
    Public Const Name4SuchenPropertyName As String = "Name4Suchen"

    ''' <summary>
    ''' NKZ is the narrowest column, at width 33, and its entry starts hidden.
    ''' </summary>
    Public Const NKZAnzeigenPropertyName As String = "NKZAnzeigen"
    Public Const NKZSuchenPropertyName As String = "NKZSuchen"

    Public Const NotizenAnzeigenPropertyName As String = "NotizenAnzeigen"
    Public Const NotizenSuchenPropertyName As String = "NotizenSuchen"

    Public Const OrtAnzeigenPropertyName As String = "OrtAnzeigen"
    Public Const OrtSuchenPropertyName As String = "OrtSuchen"

    ''' <summary>
    ''' PLZ1 keeps the digit in the constant and property names, even though the column header is
    ''' "PLZ".
    ''' </summary>
    Public Const PLZ1AnzeigenPropertyName As String = "PLZ1Anzeigen"
    Public Const PLZ1SuchenPropertyName As String = "PLZ1Suchen"

    Public Const PostfachAnzeigenPropertyName As String = "PostfachAnzeigen"
    Public Const PostfachSuchenPropertyName As String = "PostfachSuchen"

    ''' <summary>
    ''' These values contain ß and must hold exactly the same characters as the property names
    ''' StraßeAnzeigen and StraßeSuchen.
    ''' </summary>
    Public Const StraßeAnzeigenPropertyName As String = "StraßeAnzeigen"
    Public Const StraßeSuchenPropertyName As String = "StraßeSuchen"

    Public Const TelefaxAnzeigenPropertyName As String = "TelefaxAnzeigen"
    Public Const TelefaxSuchenPropertyName As String = "TelefaxSuchen"

    Public Const Telefon1AnzeigenPropertyName As String = "Telefon1Anzeigen"
    Public Const Telefon1SuchenPropertyName As String = "Telefon1Suchen"

    ''' <summary>
    ''' Telefon1Anzeigen starts True and Telefon2Anzeigen starts False, so the two pairs begin with
    ''' different getter values.
    ''' </summary>
    Public Const Telefon2AnzeigenPropertyName As String = "Telefon2Anzeigen"
    Public Const Telefon2SuchenPropertyName As String = "Telefon2Suchen"

    ''' <summary>
    ''' Setting visibility also sets the search flag to the same value. Hiding a column takes it out
    ''' of the search, and showing it puts it back in. Every Anzeigen property below follows this
    ''' pattern.
    ''' </summary>
    Public Property AdressgruppeBezAnzeigen As Boolean
        Get
            ' There is no backing field; the value is read from the FieldInfo entry on every get.
            ' Changes made to the list directly are seen here but raise no notification.
            Return FieldInfoHelper.GetIsVisible("AdressgruppeBez")
        End Get
        Set(ByVal value As Boolean)
            ' IsVisible is written before the notification, so a handler that reads
            ' AdressgruppeBezAnzeigen in response already gets the new value.
            FieldInfoHelper.SetIsVisible("AdressgruppeBez", value)
            ' The setter does not compare with the old value. It calls OnPropertyChanged every
            ' time, even when the flag is set to the value it already has.
            OnPropertyChanged(AdressgruppeBezAnzeigenPropertyName)
            ' The search flag is assigned through the property, not the helper, so the Suchen
            ' notification is raised as well. One show/hide toggle therefore raises two
            ' notifications.
            AdressgruppeBezSuchen = value
        End Set
    End Property
    ''' <summary>
    ''' Can be set on its own, so a visible column can be left out of the search. Setting it never
    ''' changes visibility.
    ''' </summary>
    Public Property AdressgruppeBezSuchen As Boolean
        Get
            ' Reads IsFilterActive on every call. After AdressgruppeBezAnzeigen is set to False,
            ' this getter therefore also returns False without any separate write.
            Return FieldInfoHelper.GetIsFilterActive("AdressgruppeBez")
        End Get
        Set(ByVal value As Boolean)
            ' Assigning True here while the column is hidden is allowed. The entry then has
            ' IsFilterActive set but IsVisible cleared, and the Anzeigen getter still returns
            ' False.
            FieldInfoHelper.SetIsFilterActive("AdressgruppeBez", value)
            ' Raised only under the Suchen name. No Anzeigen notification follows, because this
            ' setter does not touch visibility.
            OnPropertyChanged(AdressgruppeBezSuchenPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' The literal "Branche" must match the FieldName in GetFieldInfos. The same holds for the
    ''' literal in every property pair below.
    ''' </summary>
    Public Property BrancheAnzeigen As Boolean
        Get
            Return FieldInfoHelper.GetIsVisible("Branche")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsVisible("Branche", value)
            OnPropertyChanged(BrancheAnzeigenPropertyName)
            ' Same order as AdressgruppeBezAnzeigen: IsVisible, its notification, then the search
            ' flag and its notification.
            BrancheSuchen = value
        End Set
    End Property
    ''' <summary>
    ''' Setting BrancheSuchen to False leaves Branche shown but out of the search. A later
    ''' BrancheAnzeigen = True puts it back in and overwrites that choice.
    ''' </summary>
    Public Property BrancheSuchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("Branche")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsFilterActive("Branche", value)
            OnPropertyChanged(BrancheSuchenPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' This column appears under the header "Nr.", but the lookup uses the field name KundenNr.
    ''' </summary>
    Public Property KundenNrAnzeigen As Boolean
        Get
            ' Returns True at start, because the KundenNr entry sets IsVisible True.
            Return FieldInfoHelper.GetIsVisible("KundenNr")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsVisible("KundenNr", value)
            OnPropertyChanged(KundenNrAnzeigenPropertyName)
            ' Example: KundenNrAnzeigen = False writes IsVisible False for KundenNr and notifies
            ' KundenNrAnzeigen. KundenNrSuchen = False then writes IsFilterActive False and
            ' notifies KundenNrSuchen.
            KundenNrSuchen = value
        End Set
    End Property
    Public Property KundenNrSuchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("KundenNr")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsFilterActive("KundenNr", value)
            OnPropertyChanged(KundenNrSuchenPropertyName)
        End Set
    End Property


    ''' <summary>
    ''' Starts hidden and not searched, so both getters return False until a setter runs.
    ''' </summary>
    Public Property Mobil1Anzeigen As Boolean
        Get
            Return FieldInfoHelper.GetIsVisible("Mobil1")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsVisible("Mobil1", value)
            OnPropertyChanged(Mobil1AnzeigenPropertyName)
            ' Example: from the start state, Mobil1Anzeigen = True sets both IsVisible and
            ' IsFilterActive for Mobil1 to True. It raises Mobil1Anzeigen and then Mobil1Suchen.
            Mobil1Suchen = value
        End Set
    End Property
    Public Property Mobil1Suchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("Mobil1")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsFilterActive("Mobil1", value)
            OnPropertyChanged(Mobil1SuchenPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Starts hidden and not searched, like Mobil1.
    ''' </summary>
    Public Property Mobil2Anzeigen As Boolean
        Get
            Return FieldInfoHelper.GetIsVisible("Mobil2")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsVisible("Mobil2", value)
            OnPropertyChanged(Mobil2AnzeigenPropertyName)
            Mobil2Suchen = value
        End Set
    End Property
    ''' <summary>
    ''' Mobil2Suchen = True on its own leaves Mobil2 hidden, so the pair then reads Anzeigen False
    ''' and Suchen True.
    ''' </summary>
    Public Property Mobil2Suchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("Mobil2")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsFilterActive("Mobil2", value)
            OnPropertyChanged(Mobil2SuchenPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Name1 carries the initial sort. Hiding it here changes only IsVisible and the search flag,
    ''' not its SortDirection.
    ''' </summary>
    Public Property Name1Anzeigen As Boolean
        Get
            ' Returns True at start, since the Name1 entry sets IsVisible True. The getter does
            ' not look at SortDirection.
            Return FieldInfoHelper.GetIsVisible("Name1")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsVisible("Name1", value)
            OnPropertyChanged(Name1AnzeigenPropertyName)
            Name1Suchen = value
        End Set
    End Property
    Public Property Name1Suchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("Name1")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsFilterActive("Name1", value)
            OnPropertyChanged(Name1SuchenPropertyName)
        End Set
    End Property


    Public Property Name2Anzeigen As Boolean
        Get
            Return FieldInfoHelper.GetIsVisible("Name2")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsVisible("Name2", value)
            OnPropertyChanged(Name2AnzeigenPropertyName)
            ' Name2 starts visible, so setting Name2Anzeigen to True again raises both
            ' notifications without changing any flag.
            Name2Suchen = value
        End Set
    End Property
    Public Property Name2Suchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("Name2")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsFilterActive("Name2", value)
            OnPropertyChanged(Name2SuchenPropertyName)
        End Set
    End Property


    ''' <summary>
    ''' Starts hidden and not searched.
    ''' </summary>
    Public Property Name3Anzeigen As Boolean
        Get
            Return FieldInfoHelper.GetIsVisible("Name3")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsVisible("Name3", value)
            OnPropertyChanged(Name3AnzeigenPropertyName)
            ' Turning Name3 on makes it both visible and searched in one assignment, so no
            ' separate Name3Suchen = True is needed.
            Name3Suchen = value
        End Set
    End Property
    Public Property Name3Suchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("Name3")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsFilterActive("Name3", value)
            OnPropertyChanged(Name3SuchenPropertyName)
        End Set
    End Property


    ''' <summary>
    ''' Starts hidden and not searched.
    ''' </summary>
    Public Property Name4Anzeigen As Boolean
        Get
            Return FieldInfoHelper.GetIsVisible("Name4")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsVisible("Name4", value)
            OnPropertyChanged(Name4AnzeigenPropertyName)
            Name4Suchen = value
        End Set
    End Property
    Public Property Name4Suchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("Name4")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsFilterActive("Name4", value)
            OnPropertyChanged(Name4SuchenPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Starts hidden and not searched.
    ''' </summary>
    Public Property NKZAnzeigen As Boolean
        Get
            Return FieldInfoHelper.GetIsVisible("NKZ")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsVisible("NKZ", value)
            OnPropertyChanged(NKZAnzeigenPropertyName)
            ' Example: from the start state, NKZAnzeigen = True gives IsVisible True and
            ' IsFilterActive True. NKZSuchen = False then leaves IsVisible True. NKZAnzeigen =
            ' False after that sets both flags back to False.
            NKZSuchen = value
        End Set
    End Property
    Public Property NKZSuchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("NKZ")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsFilterActive("NKZ", value)
            OnPropertyChanged(NKZSuchenPropertyName)
        End Set
    End Property


    ''' <summary>
    ''' Notizen values hold CR-only line breaks because of the setter in Adresse.
    ''' </summary>
    Public Property NotizenAnzeigen As Boolean
        Get
            Return FieldInfoHelper.GetIsVisible("Notizen")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsVisible("Notizen", value)
            OnPropertyChanged(NotizenAnzeigenPropertyName)
            ' Hiding Notizen, the widest column at width 387, also takes it out of the search
            ' through NotizenSuchen.
            NotizenSuchen = value
        End Set
    End Property
    Public Property NotizenSuchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("Notizen")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsFilterActive("Notizen", value)
            OnPropertyChanged(NotizenSuchenPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Ort starts visible. Hiding it through OrtAnzeigen also clears OrtSuchen, and showing it
    ''' again sets OrtSuchen True, even if OrtSuchen was False before the column was hidden.
    ''' </summary>
    Public Property OrtAnzeigen As Boolean
        Get
            Return FieldInfoHelper.GetIsVisible("Ort")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsVisible("Ort", value)
            OnPropertyChanged(OrtAnzeigenPropertyName)
            OrtSuchen = value
        End Set
    End Property
    Public Property OrtSuchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("Ort")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsFilterActive("Ort", value)
            OnPropertyChanged(OrtSuchenPropertyName)
        End Set
    End Property


    ''' <summary>
    ''' The header reads "PLZ", but the literal must be the field name PLZ1.
    ''' </summary>
    Public Property PLZ1Anzeigen As Boolean
        Get
            Return FieldInfoHelper.GetIsVisible("PLZ1")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsVisible("PLZ1", value)
            OnPropertyChanged(PLZ1AnzeigenPropertyName)
            PLZ1Suchen = value
        End Set
    End Property
    ''' <summary>
    ''' Like the other Suchen properties, PLZ1Suchen raises only its own notification, under the
    ''' PLZ1 name and never under a PLZ name.
    ''' </summary>
    Public Property PLZ1Suchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("PLZ1")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsFilterActive("PLZ1", value)
            OnPropertyChanged(PLZ1SuchenPropertyName)
        End Set
    End Property


    ''' <summary>
    ''' All four accessors of this pair must spell Postfach the same way. A typo in one of them
    ''' would pass a name that no entry in GetFieldInfos has.
    ''' </summary>
    Public Property PostfachAnzeigen As Boolean
        Get
            Return FieldInfoHelper.GetIsVisible("Postfach")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsVisible("Postfach", value)
            OnPropertyChanged(PostfachAnzeigenPropertyName)
            PostfachSuchen = value
        End Set
    End Property
    Public Property PostfachSuchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("Postfach")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsFilterActive("Postfach", value)
            OnPropertyChanged(PostfachSuchenPropertyName)
        End Set
    End Property



    ''' <summary>
    ''' The literal contains ß and must match the FieldName and the Adresse property exactly. A
    ''' spelling such as "Strasse" would not match.
    ''' </summary>
    Public Property StraßeAnzeigen As Boolean
        Get
            Return FieldInfoHelper.GetIsVisible("Straße")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsVisible("Straße", value)
            OnPropertyChanged(StraßeAnzeigenPropertyName)
            StraßeSuchen = value
        End Set
    End Property
    ''' <summary>
    ''' StraßeSuchen is also assigned from StraßeAnzeigen, so its notification fires on every show
    ''' or hide of the street column.
    ''' </summary>
    Public Property StraßeSuchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("Straße")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsFilterActive("Straße", value)
            OnPropertyChanged(StraßeSuchenPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Telefax starts visible. Showing or hiding it raises TelefaxAnzeigen and then TelefaxSuchen,
    ''' in that order.
    ''' </summary>
    Public Property TelefaxAnzeigen As Boolean
        Get
            Return FieldInfoHelper.GetIsVisible("Telefax")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsVisible("Telefax", value)
            OnPropertyChanged(TelefaxAnzeigenPropertyName)
            TelefaxSuchen = value
        End Set
    End Property
    Public Property TelefaxSuchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("Telefax")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsFilterActive("Telefax", value)
            OnPropertyChanged(TelefaxSuchenPropertyName)
        End Set
    End Property


    ''' <summary>
    ''' Telefon1 starts visible while Telefon2 starts hidden, though both entries have width 127 and
    ''' otherwise equal settings.
    ''' </summary>
    Public Property Telefon1Anzeigen As Boolean
        Get
            Return FieldInfoHelper.GetIsVisible("Telefon1")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsVisible("Telefon1", value)
            OnPropertyChanged(Telefon1AnzeigenPropertyName)
            Telefon1Suchen = value
        End Set
    End Property
    ''' <summary>
    ''' Telefon1Suchen can take the first phone column out of the search while the column stays
    ''' visible.
    ''' </summary>
    Public Property Telefon1Suchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("Telefon1")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsFilterActive("Telefon1", value)
            OnPropertyChanged(Telefon1SuchenPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Starts hidden and not searched.
    ''' </summary>
    Public Property Telefon2Anzeigen As Boolean
        Get
            Return FieldInfoHelper.GetIsVisible("Telefon2")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsVisible("Telefon2", value)
            OnPropertyChanged(Telefon2AnzeigenPropertyName)
            ' Showing Telefon2 also makes it searched, because this setter assigns Telefon2Suchen
            ' the same value.
            Telefon2Suchen = value
        End Set
    End Property
    ''' <summary>
    ''' Last pair. A new column needs an entry in GetFieldInfos, two constants and a pair like this
    ''' one, all using the same field-name literal.
    ''' </summary>
    Public Property Telefon2Suchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("Telefon2")
        End Get
        Set(ByVal value As Boolean)
            FieldInfoHelper.SetIsFilterActive("Telefon2", value)
            OnPropertyChanged(Telefon2SuchenPropertyName)
        End Set
    End Property

#End Region

End Class
End Namespace
