' Exposes a set of search dialogs to COM callers through one object that owns a single settings
' instance and one helper per search kind. The connection, company and theme properties read and
' write that settings instance, which is created on first access. Each helper is also created on
' first use and receives that same instance in its constructor. Each public search method passes
' every argument unchanged to its helper and returns the helper's string result. It then copies
' the helper's LastError, so LastError describes the last search call that returned normally.
Imports SuchMasken.Interfaces
Imports SuchMasken.Classes

Namespace SuchMasken
''' <summary>
''' The ComClass attribute makes the public members of this class callable from COM. It uses the
''' three GUID constants below for the class, its default interface and its event interface.
''' </summary>
<ComClass(SuchMaske.ClassId, SuchMaske.InterfaceId, SuchMaske.EventsId)>
Public Class SuchMaske

#Region "COM Support"
    ''' <summary>
    ''' COM clients identify the class and its interfaces by these values, so changing any of them
    ''' breaks existing registrations and callers.
    ''' </summary>
    Public Const ClassId As String = "881a912e-3d76-4a31-9d21-5d51c9634b9a"
    Public Const EventsId As String = "4fa77ecc-e27c-4746-8c15-33ff9ddec5fb"
    Public Const InterfaceId As String = "ff45c2d9-baf0-4fcc-a4ff-37e7b8933a13"
#End Region

    ''' <summary>
    ''' Like the other public settings properties, this only passes through to the shared settings
    ''' object, so even reading it creates that object if it does not exist yet.
    ''' </summary>
    Public Property DatabasePath As String
        Get
            Return Me.Einstellungen.DatabasePath
        End Get
        Set(value As String)
            Me.Einstellungen.DatabasePath = value
        End Set
    End Property
    ''' <summary>
    ''' Created on first read rather than in a constructor, so a COM client can create this class
    ''' and set properties in any order. Every later read returns the same instance, which is the
    ''' one handed to every helper.
    ''' </summary>
    Private ReadOnly Property Einstellungen As SuchMaskenEinstellungen
        Get
            If IsNothing(Me._Einstellungen) Then
                Me._Einstellungen = New SuchMaskenEinstellungen
            End If
            Return Me._Einstellungen
        End Get
    End Property
    Private _Einstellungen As SuchMaskenEinstellungen
    Public Property FirmenNr As Integer
        Get
            Return Me.Einstellungen.FirmenNr
        End Get
        Set(value As Integer)
            Me.Einstellungen.FirmenNr = value
        End Set
    End Property
    ''' <summary>
    ''' Overwritten after each search call with the LastError of the helper that handled it, and
    ''' empty before the first call. If a helper throws, the exception leaves the search method
    ''' before the copy, so the value from the previous call remains.
    ''' </summary>
    Public ReadOnly Property LastError As String
        Get
            Return Me._LastError
        End Get
    End Property
    Private _LastError As String = String.Empty
    Public Property SQLPassword As String
        Get
            Return Me.Einstellungen.SQLPassword
        End Get
        Set(value As String)
            Me.Einstellungen.SQLPassword = value
        End Set
    End Property
    Public Property SQLServer As String
        Get
            Return Me.Einstellungen.SQLServer
        End Get
        Set(value As String)
            Me.Einstellungen.SQLServer = value
        End Set
    End Property
    Public Property SQLUser As String
        Get
            Return Me.Einstellungen.SQLUser
        End Get
        Set(value As String)
            Me.Einstellungen.SQLUser = value
        End Set
    End Property
    ''' <summary>
    ''' Each helper is built once per instance of this class and reused for later calls, so any
    ''' state a helper keeps, including its LastError, carries over between calls of the same
    ''' search.
    ''' </summary>
    Private ReadOnly Property SuchMaskeAdressen As SuchMaskeAdressen
        Get
            If IsNothing(Me._SuchMaskeAdressen) Then
                Me._SuchMaskeAdressen = New SuchMaskeAdressen(Me.Einstellungen)
            End If
            Return Me._SuchMaskeAdressen
        End Get
    End Property
    Private _SuchMaskeAdressen As SuchMaskeAdressen
    Private ReadOnly Property SuchMaskeAnsprechpartner As SuchMaskeAnsprechpartner
        Get
            If IsNothing(Me._SuchMaskeAnsprechpartner) Then
                Me._SuchMaskeAnsprechpartner = New SuchMaskeAnsprechpartner(Me.Einstellungen)
            End If
            Return Me._SuchMaskeAnsprechpartner
        End Get
    End Property
    Private _SuchMaskeAnsprechpartner As SuchMaskeAnsprechpartner
    Private ReadOnly Property SuchMaskeArtikelLeistungen As SuchMaskeArtikelLeistungen
        Get
            If IsNothing(Me._SuchMaskeArtikelLeistungen) Then
                Me._SuchMaskeArtikelLeistungen = New SuchMaskeArtikelLeistungen(Me.Einstellungen)
            End If
            Return Me._SuchMaskeArtikelLeistungen
        End Get
    End Property
    Private _SuchMaskeArtikelLeistungen As SuchMaskeArtikelLeistungen
    Private ReadOnly Property SuchMaskeDokumente As SuchMaskeDokumente
        Get
            If IsNothing(Me._SuchMaskeDokumente) Then
                Me._SuchMaskeDokumente = New SuchMaskeDokumente(Me.Einstellungen)
            End If
            Return Me._SuchMaskeDokumente
        End Get
    End Property
    Private _SuchMaskeDokumente As SuchMaskeDokumente
    Private ReadOnly Property SuchMaskeMitarbeiter As SuchMaskeMitarbeiter
        Get
            If IsNothing(Me._SuchMaskeMitarbeiter) Then
                Me._SuchMaskeMitarbeiter = New SuchMaskeMitarbeiter(Me.Einstellungen)
            End If
            Return Me._SuchMaskeMitarbeiter
        End Get
    End Property
    Private _SuchMaskeMitarbeiter As SuchMaskeMitarbeiter
    Private ReadOnly Property SuchMaskeProjekteReparaturen As SuchMaskeProjekteReparaturen
        Get
            If IsNothing(Me._SuchMaskeProjekteReparaturen) Then
                Me._SuchMaskeProjekteReparaturen = New SuchMaskeProjekteReparaturen(Me.Einstellungen)
            End If
            Return Me._SuchMaskeProjekteReparaturen
        End Get
    End Property
    Private _SuchMaskeProjekteReparaturen As SuchMaskeProjekteReparaturen

    ''' <summary>
    ''' When the caller omits pintHwndParent it defaults to 0, and that 0 is forwarded like any
    ''' other value. Assigning to the function name sets the return value before LastError is
    ''' copied.
    ''' </summary>
    Public Function AdressSuche(ByVal penuSettingsDB As EnumSettingsDB, ByVal pstrDatenbanken As String, ByVal pstrTitle As String, ByVal pbolMutliSelection As Boolean, ByVal pstrSuchbegriff As String, ByVal pstrInfotext As String, ByVal pintBenutzerNr As Integer, ByVal pbolAnsprechpartnerSuche As Boolean, Optional ByVal pintHwndParent As Integer = 0) As String
        AdressSuche = Me.SuchMaskeAdressen.AdressSuche(penuSettingsDB, pstrDatenbanken, pstrTitle, pbolMutliSelection, pstrSuchbegriff, pstrInfotext, pintBenutzerNr, pbolAnsprechpartnerSuche, pintHwndParent)
        Me._LastError = Me.SuchMaskeAdressen.LastError

    End Function

    ''' <summary>
    ''' The parameters match the helper method's order exactly and are passed positionally, so
    ''' adding or reordering one here must be mirrored in the call below.
    ''' </summary>
    Public Function AnsprechpartnerSuche(ByVal penuSettingsDB As EnumSettingsDB, ByVal pstrDatenbanken As String, ByVal pstrTitle As String, ByVal pbolMutliSelection As Boolean, ByVal pstrSuchbegriff As String, ByVal pstrInfotext As String, ByVal pintBenutzerNr As Integer, ByVal pstrAdressgruppeKuerzel As String, ByVal pstrKundenNr As String, ByVal pbolNurFürAktKunde As Boolean, ByVal pbolDirektAnzeigen As Boolean, Optional ByVal pintHwndParent As Integer = 0) As String
        AnsprechpartnerSuche = Me.SuchMaskeAnsprechpartner.AnsprechpartnerSuche(penuSettingsDB, pstrDatenbanken, pstrTitle, pbolMutliSelection, pstrSuchbegriff, pstrInfotext, pintBenutzerNr, pstrAdressgruppeKuerzel, pstrKundenNr, pbolNurFürAktKunde, pbolDirektAnzeigen, pintHwndParent)
        Me._LastError = Me.SuchMaskeAnsprechpartner.LastError

    End Function

    Public Function ArtikelLeistungsSuche(ByVal penuSettingsDB As EnumSettingsDB, ByVal pstrTitle As String, ByVal pbolMutliSelection As Boolean, ByVal pstrSuchbegriff As String, ByVal pstrInfotext As String, ByVal pbolArtikelSuche As Boolean, ByVal pbolLeistungsSuche As Boolean, ByVal pbolArtikelLeistungWahl As Boolean, ByVal pintBenutzerNr As Integer, Optional ByVal pintHwndParent As Integer = 0) As String
        ArtikelLeistungsSuche = Me.SuchMaskeArtikelLeistungen.ArtikelLeistungsSuche(penuSettingsDB, pstrTitle, pbolMutliSelection, pstrSuchbegriff, pstrInfotext, pbolArtikelSuche, pbolLeistungsSuche, pbolArtikelLeistungWahl, pintBenutzerNr, pintHwndParent)
        Me._LastError = Me.SuchMaskeArtikelLeistungen.LastError

    End Function

    Public Function DokumentSuche(ByVal penuSettingsDB As EnumSettingsDB, ByVal pstrTitle As String, ByVal pbolMutliSelection As Boolean, ByVal pstrSuchbegriff As String, ByVal pstrInfotext As String, Optional ByVal pintHwndParent As Integer = 0) As String
        DokumentSuche = Me.SuchMaskeDokumente.DokumentSuche(penuSettingsDB, pstrTitle, pbolMutliSelection, pstrSuchbegriff, pstrInfotext, pintHwndParent)
        Me._LastError = Me.SuchMaskeDokumente.LastError

    End Function

    Public Function MitarbeiterSuche(ByVal penuSettingsDB As EnumSettingsDB, ByVal pstrTitle As String, ByVal pbolMutliSelection As Boolean, ByVal pstrSuchbegriff As String, ByVal pstrInfotext As String, ByVal pintBenutzerNr As Integer, ByVal pbolDirektAnzeigen As Boolean, Optional ByVal pintHwndParent As Integer = 0) As String
        MitarbeiterSuche = Me.SuchMaskeMitarbeiter.MitarbeiterSuche(penuSettingsDB, pstrTitle, pbolMutliSelection, pstrSuchbegriff, pstrInfotext, pintBenutzerNr, pbolDirektAnzeigen, pintHwndParent)
        Me._LastError = Me.SuchMaskeMitarbeiter.LastError

    End Function

    ''' <summary>
    ''' prefbolPosErfAufrufen is ByRef and is passed straight on. If the helper also takes it ByRef,
    ''' whatever the helper stores there comes back to the COM caller after the search.
    ''' </summary>
    Public Function ProjektReparaturSuche(ByVal penuSettingsDB As EnumSettingsDB, ByVal pstrTitle As String, ByVal pbolMutliSelection As Boolean, ByVal pstrSuchbegriff As String, ByVal pstrInfotext As String, ByVal pbolProjektSuche As Boolean, ByVal pbolReparaturSuche As Boolean, ByVal pbolProjektReparaturWahl As Boolean, ByRef prefbolPosErfAufrufen As Boolean, ByVal pintBenutzerNr As Integer, ByVal pstrAdressgruppeKuerzel As String, ByVal pstrKundenNr As String, ByVal pbolNurFürAktKunde As Boolean, ByVal pbolDirektAnzeigen As Boolean, Optional ByVal pintHwndParent As Integer = 0) As String
        ProjektReparaturSuche = Me.SuchMaskeProjekteReparaturen.ProjektReparaturSuche(penuSettingsDB, pstrTitle, pbolMutliSelection, pstrSuchbegriff, pstrInfotext, pbolProjektSuche, pbolReparaturSuche, pbolProjektReparaturWahl, prefbolPosErfAufrufen, pintBenutzerNr, pstrAdressgruppeKuerzel, pstrKundenNr, pbolNurFürAktKunde, pbolDirektAnzeigen, pintHwndParent)
        Me._LastError = Me.SuchMaskeProjekteReparaturen.LastError

    End Function


    ''' <summary>
    ''' Kept in the same shared settings object as the connection values, which every helper
    ''' receives.
    ''' </summary>
    Public Property TelerikTheme As String
        Get
            Return Me.Einstellungen.TelerikTheme
        End Get
        Set(value As String)
            Me.Einstellungen.TelerikTheme = value
        End Set
    End Property

End Class
End Namespace
