Imports Common.VB.Classes

Namespace Common.VB.Data.Entities
''' <summary>
''' Liste der Kundendaten welchen Zugriff auf die Web Datenbank haben.
''' Alle Spalten die nicht NULL sind, sind durch ein vorangestelltes * innerhalb der Summary gekennzeichnet
''' </summary>
Public Class WebKunde
    Inherits PropertyChangedBase


#Region "Column-Length constants"
    ''' <summary>
    ''' Maximale Lange der EMailAdresse Feldinhalte
    ''' </summary>
    Public Const EMailAdresseMaxLen As Integer = 150
#End Region

#Region "Property names"
    ''' <summary>
    ''' Namen der Spalten
    ''' </summary>
    Public Const AblaufDatumKundePropertyName As String = "AblaufDatumKunde"
    ''' <summary>
    ''' Each name constant is passed to OnPropertyChanged by the matching setter. It must stay
    ''' spelled exactly like its property, or listeners bound to the property miss the change.
    ''' </summary>
    Public Const AblaufDatumPropertyName As String = "AblaufDatum"
    Public Const BearbeitetAmPropertyName As String = "BearbeitetAm"
    Public Const BearbeitetVonPropertyName As String = "BearbeitetVon"
    ''' <summary>
    ''' The length limits sit among the names. Each one caps its setter through Left, so a longer
    ''' value is cut, not rejected. BearbeitetVon keeps at most 10 characters.
    ''' </summary>
    Public Const BearbeitetVonMaxLen As Integer = 10
    Public Const BemerkungPropertyName As String = "Bemerkung"
    Public Const EMailAdressePropertyName As String = "EMailAdresse"
    Public Const ErmittlungsPhaseAblaufDatumPropertyName As String = "ErmittlungsPhaseAblaufDatum"
    Public Const HatInteresseArchivDMSPropertyName As String = "HatInteresseArchivDMS"
    Public Const ID_KundePropertyName As String = "ID_Kunde"
    Public Const IstSchulePropertyName As String = "IstSchule"
    Public Const IstSQLServerPropertyName As String = "IstSQLServer"
    Public Const KundeGUIDPropertyName As String = "KundeGUID"
    Public Const KundeLfdNrPropertyName As String = "KundeLfdNr"
    Public Const KundeNrPropertyName As String = "KundeNr"
    Public Const LizenzAlarmPropertyName As String = "LizenzAlarm"
    Public Const MailAnKBGesendetAmPropertyName As String = "MailAnKBGesendetAm"
    Public Const MailAnKundeGesendetAmPropertyName As String = "MailAnKundeGesendetAm"
    Public Const Name1PropertyName As String = "Name1"
    Public Const Name2PropertyName As String = "Name2"
    Public Const Name3PropertyName As String = "Name3"
    Public Const Name4PropertyName As String = "Name4"
    Public Const OrtPropertyName As String = "Ort"
    Public Const PLZPropertyName As String = "PLZ"
    Public Const RegistriertAmPropertyName As String = "RegistriertAm"
    Public Const StrassePropertyName As String = "Strasse"
    Public Const SetupBerechtigungPropertyName As String = "SetupBerechtigung"

    Public Const BauAppLizenzApprovalErstellDatumPropertyName As String = "BauAppLizenzApprovalErstellDatum"
    Public Const BauAppLizenzAbgelaufenPropertyName As String = "BauAppLizenzAbgelaufen"
    ''' <summary>
    ''' 36 is the length of a GUID written as 32 hex digits with four hyphens. WebModulLizenz and
    ''' WebProgramm use the same limit. If one limit changed, the same GUID could be cut differently
    ''' and the records would no longer match.
    ''' </summary>
    Public Const KundeGUIDMaxLen As Integer = 36
    Public Const KundeNrMaxLen As Integer = 10
    Public Const Name1MaxLen As Integer = 50
    Public Const Name2MaxLen As Integer = 50
    Public Const Name3MaxLen As Integer = 50
    Public Const Name4MaxLen As Integer = 50
    Public Const OrtMaxLen As Integer = 50
    ''' <summary>
    ''' Five characters, so a postal code entered as "123456" is stored as "12345".
    ''' </summary>
    Public Const PLZMaxLen As Integer = 5
    Public Const StrasseMaxLen As Integer = 50
#End Region

#Region "Private properties"
    ''' <summary>
    ''' Gültig bis Datum für diesen Kunden
    ''' </summary>
    Private _AblaufDatum As DateTime? = Nothing

    ''' <summary>
    ''' Gültig bis Datum für diesen Kunden
    ''' </summary>
    Private _AblaufDatumKunde As DateTime? = Nothing

    ''' <summary>
    ''' warum Datum die Kundendaten bearbeitet worden sind
    ''' </summary>
    Private _BearbeitetAm As DateTime? = Nothing

    ''' <summary>
    ''' durch NAchname Mitarbeiter der die Kundendaten bearbeitet hat
    ''' </summary>
    Private _BearbeitetVon As String = ""

    ''' <summary>
    ''' in WEB sichtbare Kundenbemerkung
    ''' </summary>
    Private _Bemerkung As String = ""

    ''' <summary>
    ''' *E-Mail Adresse für die Signatur des Kunden
    ''' </summary>
    Private _EMailAdresse As String = ""

    ''' <summary>
    ''' ablaufdatum für Ermittungsphase für Kunden mit Kundennummer und Software Testversionen
    ''' </summary>
    Private _ErmittlungsPhaseAblaufDatum As DateTime? = Nothing

    ''' <summary>
    ''' *Kunde hat Interesse an der Archiv DMS
    ''' </summary>
    Private _HatInteresseArchivDMS As Boolean = False

    ''' <summary>
    ''' *eindeutiger Key für identifizieren der Daten
    ''' </summary>
    Private _ID_Kunde As Integer = 0

    ''' <summary>
    ''' Kunde ist eine Schule
    ''' </summary>
    Private _IstSchule As Boolean = False

    ''' <summary>
    ''' *zeigt an, dass es sich um eine SQL-Server Datenbank handelt
    ''' </summary>
    Private _IstSQLServer As Boolean = False

    ''' <summary>
    ''' *WEB GUID der Kunden muss für jeden Kunden eindeutig sein
    ''' </summary>
    Private _KundeGUID As String = ""

    ''' <summary>
    ''' *eindeutig für jeden Kunden. Kann nicht doppelt vorkommen.
    ''' </summary>
    Private _KundeLfdNr As Integer = 0

    ''' <summary>
    ''' *KundenNr des Kunden
    ''' </summary>
    Private _KundeNr As String = ""

    ''' <summary>
    ''' *Darf versendet werden, wenn keine Bestandspflege in Kasse erkannt wird
    ''' </summary>
    Private _LizenzAlarm As Boolean = False

    ''' <summary>
    ''' Datum an dem an die KB gesendet wurde.
    ''' </summary>
    Private _MailAnKBGesendetAm As DateTime? = Nothing

    ''' <summary>
    ''' *dieses Datum wird von WEB_KUNDE_RegisterAppStart_tr bei App Start gesetzt.
    ''' </summary>
    Private _MailAnKundeGesendetAm As DateTime? = Nothing

    ''' <summary>
    ''' Suchname 1 des Kunden
    ''' </summary>
    Private _Name1 As String = ""

    ''' <summary>
    ''' Suchname 2 des Kunden
    ''' </summary>
    Private _Name2 As String = ""

    ''' <summary>
    ''' Suchname 3 des Kunden
    ''' </summary>
    Private _Name3 As String = ""

    ''' <summary>
    ''' Suchname 4 des Kunden
    ''' </summary>
    Private _Name4 As String = ""

    ''' <summary>
    ''' Bezeichnung des Ortes
    ''' </summary>
    Private _Ort As String = ""

    ''' <summary>
    ''' Postleitzahl
    ''' </summary>
    Private _PLZ As String = ""

    ''' <summary>
    ''' *Daten wurden in WEB übertragen
    ''' </summary>
    Private _RegistriertAm As DateTime? = Nothing

    ''' <summary>
    ''' darf für Kunden die Systemregistrierung durchführen
    ''' </summary>
    Private _SetupBerechtigung As Boolean = False

    ''' <summary>
    ''' Strasse
    ''' </summary>
    Private _Strasse As String = ""

    ''' <summary>
    ''' Datum von dem die letzte jährliche Lizenz Datei erstellt wurde.
    ''' </summary>
    Private _BauAppLizenzApprovalErstellDatum As DateTime? = Nothing

    ''' <summary>
    ''' Bau App Lizenz ist abgelaufen für diesen Kunden
    ''' </summary>
    Private _BauAppLizenzAbgelaufen As Boolean = False

#End Region


#Region "Public Eigenschaften"
    '''<summary>
    '''* Gültig bis Datum für diesen Kunden
    '''</summary>
    Public Property AblaufDatum() As DateTime?
        Get
            Return Me._AblaufDatum
        End Get
        Set
            ' Comparing two DateTime? values gives Nothing when either side is Nothing, and
            ' GetValueOrDefault turns that into False. So the value is assigned and a notification
            ' raised whenever the old or new value is Nothing, even when both are. Only two equal
            ' dates skip the notification.
            If Not (Value = Me._AblaufDatum).GetValueOrDefault() Then
                Me._AblaufDatum = Value
                OnPropertyChanged(AblaufDatumPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''* Gültig bis Datum für diesen Kunden
    '''</summary>
    Public Property AblaufDatumKunde() As DateTime?
        Get
            Return Me._AblaufDatumKunde
        End Get
        Set
            ' Same Nothing handling as AblaufDatum: clearing an already empty date still notifies.
            If Not (Value = Me._AblaufDatumKunde).GetValueOrDefault() Then
                Me._AblaufDatumKunde = Value
                OnPropertyChanged(AblaufDatumKundePropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''* warum Datum die Kundendaten bearbeitet worden sind
    '''</summary>
    Public Property BearbeitetAm() As DateTime?
        Get
            Return Me._BearbeitetAm
        End Get
        Set
            ' Same Nothing handling as AblaufDatum.
            If Not (Value = Me._BearbeitetAm).GetValueOrDefault() Then
                Me._BearbeitetAm = Value
                OnPropertyChanged(BearbeitetAmPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''* durch NAchname Mitarbeiter der die Kundendaten bearbeitet hat
    '''</summary>
    Public Property BearbeitetVon() As String
        Get
            Return Me._BearbeitetVon
        End Get
        Set
            ' Nothing becomes an empty string and the text is cut before the comparison. So the
            ' getter never returns Nothing. A longer value whose first 10 characters equal the
            ' stored ones raises no notification.
            Value = Left(If(Value, ""), BearbeitetVonMaxLen)
            ' String.Equals compares ordinally, so a change in letter case alone counts as a
            ' change and notifies.
            If Not String.Equals(Me._BearbeitetVon, Value) Then
                Me._BearbeitetVon = Value
                OnPropertyChanged(BearbeitetVonPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''* in WEB sichtbare Kundenbemerkung
    '''</summary>
    Public Property Bemerkung() As String
        Get
            Return Me._Bemerkung
        End Get
        Set
            ' Only Nothing is mapped to an empty string. Bemerkung has no length limit in this
            ' class, so text of any length is kept.
            Value = If(Value, "")
            If Not String.Equals(Me._Bemerkung, Value) Then
                Me._Bemerkung = Value
                OnPropertyChanged(BemerkungPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''* E-Mail Adresse für die Signatur des Kunden
    '''</summary>
    Public Property EMailAdresse() As String
        Get
            Return Me._EMailAdresse
        End Get
        Set
            ' Addresses longer than 150 characters are cut to their first 150, so the stored
            ' address can differ from the one entered.
            Value = Left(If(Value, ""), EMailAdresseMaxLen)
            If Not String.Equals(Me._EMailAdresse, Value) Then
                Me._EMailAdresse = Value
                OnPropertyChanged(EMailAdressePropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''* ablaufdatum für Ermittungsphase für Kunden mit Kundennummer und Software Testversionen
    '''</summary>
    Public Property ErmittlungsPhaseAblaufDatum() As DateTime?
        Get
            Return Me._ErmittlungsPhaseAblaufDatum
        End Get
        Set
            ' Same Nothing handling as AblaufDatum.
            If Not (Value = Me._ErmittlungsPhaseAblaufDatum).GetValueOrDefault() Then
                Me._ErmittlungsPhaseAblaufDatum = Value
                OnPropertyChanged(ErmittlungsPhaseAblaufDatumPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''* Kunde hat Interesse an der Archiv DMS
    '''</summary>
    Public Property HatInteresseArchivDMS() As Boolean
        Get
            Return Me._HatInteresseArchivDMS
        End Get
        Set
            ' Boolean and Integer setters compare directly and notify only on a real change.
            If Value <> Me._HatInteresseArchivDMS Then
                Me._HatInteresseArchivDMS = Value
                OnPropertyChanged(HatInteresseArchivDMSPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''* eindeutiger Key für identifizieren der Daten
    '''</summary>
    Public Property ID_Kunde() As Integer
        Get
            Return Me._ID_Kunde
        End Get
        Set
            If Value <> Me._ID_Kunde Then
                Me._ID_Kunde = Value
                OnPropertyChanged(ID_KundePropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''Kunde ist eine Schule
    '''</summary>
    Public Property IstSchule() As Boolean
        Get
            Return Me._IstSchule
        End Get
        Set
            If Value <> Me._IstSchule Then
                Me._IstSchule = Value
                OnPropertyChanged(IstSchulePropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''* zeigt an, dass es sich um eine SQL-Server Datenbank handelt
    '''</summary>
    Public Property IstSQLServer() As Boolean
        Get
            Return Me._IstSQLServer
        End Get
        Set
            If Value <> Me._IstSQLServer Then
                Me._IstSQLServer = Value
                OnPropertyChanged(IstSQLServerPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''* WEB GUID der Kunden muss für jeden Kunden eindeutig sein
    '''</summary>
    Public Property KundeGUID() As String
        Get
            Return Me._KundeGUID
        End Get
        Set
            ' A GUID written with braces has 38 characters. It is cut to 36, which keeps the
            ' opening brace and drops the last hex digit and the closing brace.
            Value = Left(If(Value, ""), KundeGUIDMaxLen)
            If Not String.Equals(Me._KundeGUID, Value) Then
                Me._KundeGUID = Value
                OnPropertyChanged(KundeGUIDPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''* eindeutig für jeden Kunden. Kann nicht doppelt vorkommen.
    '''</summary>
    Public Property KundeLfdNr() As Integer
        Get
            Return Me._KundeLfdNr
        End Get
        Set
            If Value <> Me._KundeLfdNr Then
                Me._KundeLfdNr = Value
                OnPropertyChanged(KundeLfdNrPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''* KundenNr des Kunden
    '''</summary>
    Public Property KundeNr() As String
        Get
            Return Me._KundeNr
        End Get
        Set
            ' Customer numbers keep at most 10 characters. A cut number can collide with another
            ' customer's number that shares the same first 10.
            Value = Left(If(Value, ""), KundeNrMaxLen)
            If Not String.Equals(Me._KundeNr, Value) Then
                Me._KundeNr = Value
                OnPropertyChanged(KundeNrPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''* Darf versendet werden, wenn keine Bestandspflege in Kasse erkannt wird
    '''</summary>
    Public Property LizenzAlarm() As Boolean
        Get
            Return Me._LizenzAlarm
        End Get
        Set
            If Value <> Me._LizenzAlarm Then
                Me._LizenzAlarm = Value
                OnPropertyChanged(LizenzAlarmPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''Datum an dem an die KB gesendet wurde.
    '''</summary>
    Public Property MailAnKBGesendetAm() As DateTime?
        Get
            Return Me._MailAnKBGesendetAm
        End Get
        Set
            ' Same Nothing handling as AblaufDatum.
            If Not (Value = Me._MailAnKBGesendetAm).GetValueOrDefault() Then
                Me._MailAnKBGesendetAm = Value
                OnPropertyChanged(MailAnKBGesendetAmPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''* dieses Datum wird von WEB_KUNDE_RegisterAppStart_tr bei App Start gesetzt.
    '''</summary>
    Public Property MailAnKundeGesendetAm() As DateTime?
        Get
            Return Me._MailAnKundeGesendetAm
        End Get
        Set
            ' Same Nothing handling as AblaufDatum.
            If Not (Value = Me._MailAnKundeGesendetAm).GetValueOrDefault() Then
                Me._MailAnKundeGesendetAm = Value
                OnPropertyChanged(MailAnKundeGesendetAmPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''Suchname 1 des Kunden
    '''</summary>
    Public Property Name1() As String
        Get
            Return Me._Name1
        End Get
        Set
            ' Name1 to Name4 each keep at most 50 characters and are cut independently; nothing
            ' moves overflow into the next name field.
            Value = Left(If(Value, ""), Name1MaxLen)
            If Not String.Equals(Me._Name1, Value) Then
                Me._Name1 = Value
                OnPropertyChanged(Name1PropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''Suchname 2 des Kunden
    '''</summary>
    Public Property Name2() As String
        Get
            Return Me._Name2
        End Get
        Set
            Value = Left(If(Value, ""), Name2MaxLen)
            If Not String.Equals(Me._Name2, Value) Then
                Me._Name2 = Value
                OnPropertyChanged(Name2PropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''Suchname 3 des Kunden
    '''</summary>
    Public Property Name3() As String
        Get
            Return Me._Name3
        End Get
        Set
            Value = Left(If(Value, ""), Name3MaxLen)
            If Not String.Equals(Me._Name3, Value) Then
                Me._Name3 = Value
                OnPropertyChanged(Name3PropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''Suchname 4 des Kunden
    '''</summary>
    Public Property Name4() As String
        Get
            Return Me._Name4
        End Get
        Set
            Value = Left(If(Value, ""), Name4MaxLen)
            If Not String.Equals(Me._Name4, Value) Then
                Me._Name4 = Value
                OnPropertyChanged(Name4PropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''Bezeichnung des Ortes
    '''</summary>
    Public Property Ort() As String
        Get
            Return Me._Ort
        End Get
        Set
            ' Cut to 50 characters like the name fields.
            Value = Left(If(Value, ""), OrtMaxLen)
            If Not String.Equals(Me._Ort, Value) Then
                Me._Ort = Value
                OnPropertyChanged(OrtPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''Postleitzahl
    '''</summary>
    Public Property PLZ() As String
        Get
            Return Me._PLZ
        End Get
        Set
            ' Cut to 5 characters, see PLZMaxLen.
            Value = Left(If(Value, ""), PLZMaxLen)
            If Not String.Equals(Me._PLZ, Value) Then
                Me._PLZ = Value
                OnPropertyChanged(PLZPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''* Daten wurden in WEB übertragen
    '''</summary>
    Public Property RegistriertAm() As DateTime?
        Get
            Return Me._RegistriertAm
        End Get
        Set
            ' Same Nothing handling as AblaufDatum: assigning Nothing over Nothing still notifies.
            If Not (Value = Me._RegistriertAm).GetValueOrDefault() Then
                Me._RegistriertAm = Value
                OnPropertyChanged(RegistriertAmPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''darf für Kunden die Systemregistrierung durchführen
    '''</summary>
    Public Property SetupBerechtigung() As Boolean
        Get
            Return Me._SetupBerechtigung
        End Get
        Set
            If Value <> Me._SetupBerechtigung Then
                Me._SetupBerechtigung = Value
                OnPropertyChanged(SetupBerechtigungPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''Strasse
    '''</summary>
    Public Property Strasse() As String
        Get
            Return Me._Strasse
        End Get
        Set
            ' Cut to 50 characters like the name fields.
            Value = Left(If(Value, ""), StrasseMaxLen)
            If Not String.Equals(Me._Strasse, Value) Then
                Me._Strasse = Value
                OnPropertyChanged(StrassePropertyName)
            End If
        End Set
    End Property

    '''<summary>
    ''' Datum von dem die letzte jährliche Lizenz Datei erstellt wurde.
    '''</summary>
    Public Property BauAppLizenzApprovalErstellDatum() As DateTime?
        Get
            Return Me._BauAppLizenzApprovalErstellDatum
        End Get
        Set
            ' Same Nothing handling as AblaufDatum.
            If Not (Value = Me._BauAppLizenzApprovalErstellDatum).GetValueOrDefault() Then
                Me._BauAppLizenzApprovalErstellDatum = Value
                OnPropertyChanged(BauAppLizenzApprovalErstellDatumPropertyName)
            End If
        End Set
    End Property

    '''<summary>
    '''Bau App Lizenz ist abgelaufen für diesen Kunden
    '''</summary>
    Public Property BauAppLizenzAbgelaufen() As Boolean
        Get
            Return Me._BauAppLizenzAbgelaufen
        End Get
        Set
            If Value <> Me._BauAppLizenzAbgelaufen Then
                Me._BauAppLizenzAbgelaufen = Value
                OnPropertyChanged(BauAppLizenzAbgelaufenPropertyName)
            End If
        End Set
    End Property
#End Region

End Class
End Namespace
