' Holds one reminder record as a change-notifying entity: a single date, an integer reminder type
' and a few reference fields. Each stored property's setter compares the incoming value with its
' backing field and calls the inherited OnPropertyChanged only when they differ. String setters
' first replace Nothing with an empty string and cut the text to the matching MaxLen constant. The
' date views in the region at the end hold no state of their own: each reads Datum and returns it
' only when Erinnerungsart matches one enum member. For that reason the Datum and Erinnerungsart
' setters also raise change events for those views by name.
Namespace Common.VB.Data.Entities
    Public Class Erinnerung
        Inherits Common.VB.Classes.PropertyChangedBase

        ''' <summary>
        ''' These names are passed to OnPropertyChanged. The names of the derived date views are
        ''' raised from the Datum and Erinnerungsart setters, since those views have no setters of
        ''' their own.
        ''' </summary>
        Public Const AbgabedatumPropertyName As String = "Abgabedatum"
        ''' <summary>
        ''' Each MaxLen constant is the number of characters the matching string setter keeps via
        ''' Left; longer input is cut without error, never rejected.
        ''' </summary>
        Public Const AnruflisteGUIDMaxLen As Integer = 36
        Public Const AnruflisteGUIDPropertyName As String = "AnruflisteGUID"
        Public Const AuftragsbeginnPropertyName As String = "Auftragsbeginn"
        Public Const AuftragsendePropertyName As String = "Auftragsende"
        Public Const DatumPropertyName As String = "Datum"
        Public Const ErinnerungsartEnumPropertyName As String = "ErinnerungsartEnum"
        Public Const ErinnerungsartPropertyName As String = "Erinnerungsart"
        Public Const MitarbeiterMaxLen As Integer = 50
        Public Const MitarbeiterPropertyName As String = "Mitarbeiter"
        Public Const ProjektNrMaxLen As Integer = 8
        Public Const ProjektNrPropertyName As String = "ProjektNr"
        Public Const RecNrTaetigkeitenPropertyName As String = "RecNrTaetigkeiten"
        Public Const ReparaturPropertyName As String = "Reparatur"
        Public Const TatNrPropertyName As String = "TatNr"
        Public Const WartungsterminPropertyName As String = "Wartungstermin"
        Public Const WiedervorlagedatumPropertyName As String = "Wiedervorlagedatum"
        Public Const WinArchivWiedervorlagedatumPropertyName As String = "WinArchivWiedervorlagedatum"
        Public Const ZuschlagsfristPropertyName As String = "Zuschlagsfrist"

        ''' <summary>
        ''' String fields start empty rather than Nothing, and the setters turn Nothing into an
        ''' empty string, so these getters never return Nothing.
        ''' </summary>
        Private _AnruflisteGUID As String = ""
        Private _Datum As Nullable(Of Date) = Nothing
        Private _Erinnerungsart As Integer = 0
        Private _Mitarbeiter As String = ""
        Private _ProjektNr As String = ""
        Private _RecNrTaetigkeiten As Integer = 0
        Private _Reparatur As Boolean = False
        Private _TatNr As Integer = 0

        Public Property AnruflisteGUID As String
            Get
                Return _AnruflisteGUID
            End Get
            Set(value As String)
                ' Example: a 40-character value keeps its first 36 characters, and Nothing becomes
                ' an empty string. The comparison below runs on the cut value, so re-setting text
                ' that differs only after character 36 raises no event.
                Dim neuerWert As String = Left(If(value, ""), AnruflisteGUIDMaxLen)
                ' String.Equals compares ordinally and case-sensitively, so a change in letter
                ' case alone counts as a change.
                If Not String.Equals(neuerWert, _AnruflisteGUID) Then
                    _AnruflisteGUID = neuerWert
                    OnPropertyChanged(AnruflisteGUIDPropertyName)
                End If
            End Set
        End Property

        Public Property Datum As Nullable(Of Date)
            Get
                Return _Datum
            End Get
            Set(value As Nullable(Of Date))
                ' The lifted = yields Nothing when either side is Nothing, and GetValueOrDefault
                ' turns that into False. The block therefore runs for any assignment involving
                ' Nothing, including Nothing over Nothing, and otherwise only when the two dates
                ' differ.
                If Not (value = _Datum).GetValueOrDefault() Then
                    _Datum = value
                    ' The derived date views below all read Datum, so their listeners are told to
                    ' refresh here; the calls come after the field is updated so handlers read the
                    ' new value.
                    OnPropertyChanged(DatumPropertyName)
                    OnPropertyChanged(WiedervorlagedatumPropertyName)
                    OnPropertyChanged(AbgabedatumPropertyName)
                    OnPropertyChanged(ZuschlagsfristPropertyName)
                    OnPropertyChanged(AuftragsendePropertyName)
                    OnPropertyChanged(AuftragsbeginnPropertyName)
                    OnPropertyChanged(WinArchivWiedervorlagedatumPropertyName)
                    OnPropertyChanged(WartungsterminPropertyName)
                End If
            End Set
        End Property

        Public Property Erinnerungsart As Integer
            Get
                Return _Erinnerungsart
            End Get
            Set(value As Integer)
                ' This is a plain integer comparison; values that are not enum members are stored
                ' as given, and only ErinnerungsartEnum maps them.
                If value <> _Erinnerungsart Then
                    _Erinnerungsart = value
                    OnPropertyChanged(ErinnerungsartPropertyName)
                    ' The enum view and the type-filtered date views depend on this value, so they
                    ' are re-announced here even though Datum itself has not changed.
                    OnPropertyChanged(ErinnerungsartEnumPropertyName)
                    OnPropertyChanged(AbgabedatumPropertyName)
                    OnPropertyChanged(ZuschlagsfristPropertyName)
                    OnPropertyChanged(AuftragsendePropertyName)
                    OnPropertyChanged(AuftragsbeginnPropertyName)
                    OnPropertyChanged(WinArchivWiedervorlagedatumPropertyName)
                    OnPropertyChanged(WartungsterminPropertyName)
                End If
            End Set
        End Property

        Public Property Mitarbeiter As String
            Get
                Return _Mitarbeiter
            End Get
            Set(value As String)
                ' Same Nothing-to-empty coercion and cut-before-compare order as AnruflisteGUID,
                ' with a limit of 50 characters.
                Dim neuerWert As String = Left(If(value, ""), MitarbeiterMaxLen)
                If Not String.Equals(neuerWert, _Mitarbeiter) Then
                    _Mitarbeiter = neuerWert
                    OnPropertyChanged(MitarbeiterPropertyName)
                End If
            End Set
        End Property

        Public Property ProjektNr As String
            Get
                Return _ProjektNr
            End Get
            Set(value As String)
                ' At most 8 characters are kept: setting "123456789" stores "12345678", and if
                ' that value is already stored, no event is raised.
                Dim neuerWert As String = Left(If(value, ""), ProjektNrMaxLen)
                If Not String.Equals(neuerWert, _ProjektNr) Then
                    _ProjektNr = neuerWert
                    OnPropertyChanged(ProjektNrPropertyName)
                End If
            End Set
        End Property

        Public Property RecNrTaetigkeiten As Integer
            Get
                Return _RecNrTaetigkeiten
            End Get
            Set(value As Integer)
                ' Events fire only on an actual change, so assigning the current number again
                ' stays silent.
                If value <> _RecNrTaetigkeiten Then
                    _RecNrTaetigkeiten = value
                    OnPropertyChanged(RecNrTaetigkeitenPropertyName)
                End If
            End Set
        End Property

        Public Property Reparatur As Boolean
            Get
                Return _Reparatur
            End Get
            Set(value As Boolean)
                If value <> _Reparatur Then
                    _Reparatur = value
                    OnPropertyChanged(ReparaturPropertyName)
                End If
            End Set
        End Property

        Public Property TatNr As Integer
            Get
                Return _TatNr
            End Get
            Set(value As Integer)
                If value <> _TatNr Then
                    _TatNr = value
                    OnPropertyChanged(TatNrPropertyName)
                End If
            End Set
        End Property

#Region "EnumProperties (gibt an, ob entsprechendes Datum leer (=Nothing) ist)"

        ''' <summary>Gibt die Art der Fristerinnerung per Enum zurück, bzw setzt sie</summary>
        Public Property ErinnerungsartEnum As EnumErinnerungsart
            Get
                ' An integer that is not a member of EnumErinnerungsart, such as 999 if no member
                ' has that value, reads back as Keine instead of an unnamed enum value. The raw
                ' integer in Erinnerungsart is left untouched.
                If [Enum].IsDefined(GetType(EnumErinnerungsart), Erinnerungsart) Then
                    Return CType(Erinnerungsart, EnumErinnerungsart)
                Else
                    Return EnumErinnerungsart.Keine
                End If
            End Get
            Set(value As EnumErinnerungsart)
                ' This goes through the Erinnerungsart setter, so its change check and all its
                ' notifications apply; the event for this property's own name is sent from there.
                Erinnerungsart = value
            End Set
        End Property

        ''' <summary>Wiedervorlage. Gibt nur dann ein Datum zurück, wenn in der Datenbank ein Datum hinterlegt ist und es sich um eine Wiedervorlage Erinnerung handelt.</summary>
        Public ReadOnly Property Wiedervorlagedatum As Nullable(Of Date)
            Get
                ' Nothing is returned both for other reminder types and when Datum is empty, so a
                ' caller cannot tell these two cases apart from the result alone.
                If Erinnerungsart = EnumErinnerungsart.Wiedervorlage Then
                    Return Datum
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>Zuschlagsfrist. Gibt nur dann ein Datum zurück, wenn in der Datenbank ein Datum hinterlegt ist und es sich um eine Zuschlagsfrist Erinnerung handelt.</summary>
        Public ReadOnly Property Zuschlagsfrist As Nullable(Of Date)
            Get
                If Erinnerungsart = EnumErinnerungsart.Zuschlag Then
                    Return Datum
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>Abgabedatum. Gibt nur dann ein Datum zurück, wenn in der Datenbank ein Datum hinterlegt ist und es sich um eine Abgabedatum Erinnerung handelt.</summary>
        Public ReadOnly Property Abgabedatum As Nullable(Of Date)
            Get
                If Erinnerungsart = EnumErinnerungsart.Abgabe Then
                    Return Datum
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>Auftragsende. Gibt nur dann ein Datum zurück, wenn in der Datenbank ein Datum hinterlegt ist und es sich um eine Auftragsende Erinnerung handelt.</summary>
        Public ReadOnly Property Auftragsende As Nullable(Of Date)
            Get
                If Erinnerungsart = EnumErinnerungsart.Auftragsende Then
                    Return Datum
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>Auftragsbeginn. Gibt nur dann ein Datum zurück, wenn in der Datenbank ein Datum hinterlegt ist und es sich um eine Auftragsbeginn-Erinnerung handelt.</summary>
        Public ReadOnly Property Auftragsbeginn As Nullable(Of Date)
            Get
                If Erinnerungsart = EnumErinnerungsart.Auftragsbeginn Then
                    Return Datum
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>WinArchivWiedervorlage. Gibt nur dann ein Datum zurück, wenn in der Datenbank ein Datum hinterlegt ist und es sich um eine WinArchiv-Wiedervorlage Erinnerung handelt.</summary>
        Public ReadOnly Property WinArchivWiedervorlagedatum As Nullable(Of Date)
            Get
                ' This tests the same Wiedervorlage member as Wiedervorlagedatum, so for any
                ' record both views return the same value.
                If Erinnerungsart = EnumErinnerungsart.Wiedervorlage Then
                    Return Datum
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>Wartungstermin. Gibt nur dann ein Datum zurück, wenn in der Datenbank ein Datum hinterlegt ist und es sich um eine Wartungstermin Erinnerung handelt.</summary>
        Public ReadOnly Property Wartungstermin As Nullable(Of Date)
            Get
                If Erinnerungsart = EnumErinnerungsart.Wartung Then
                    Return Datum
                Else
                    Return Nothing
                End If
            End Get
        End Property

#End Region

    End Class

End Namespace
