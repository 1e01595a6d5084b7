' Keeps a fixed set of named fields for one address record and fills their Result values from
' string-keyed dictionaries. The constructor calls Init, which creates one DataField per
' EnumDataField member with a Name and a DisplayName. Callers then call ClearResults and the
' Insert methods. Each Insert method reads fixed keys, converts each value with CStr and writes it
' into the Result of the DataField found through the default property. The DataField objects stay
' in place for the life of the repository; only their Result values change.
Namespace Classes
''' <summary>
''' Holds one DataField per EnumDataField value, keyed by the enum. The Insert methods fill each
''' field's Result, and ClearResults resets all of them.
''' </summary>
Public Class DataFieldsRepository

    ''' <summary>
    ''' Lookup goes by key, so reordering the members does not change which DataField a member
    ''' finds. The 47 members get the implicit values 0 to 46, so Adressanrede is 0 and
    ''' StraßeOderPostfach is 46.
    ''' </summary>
    Public Enum EnumDataField
        Adressanrede
        Name1
        Name2
        Name3
        Name4
        Straße
        PLZ
        Ort
        Telefon1
        Telefon2
        MobilTelefon1
        MobilTelefon2
        Telefax
        NKZ
        Kundennr
        BriefAnsprechpartner
        Postfach
        Branche
        Notizen
        AnzahlBaustellen
        Anredezeile
        EMail
        Homepage
        EigenKundenNr
        BenutzerName
        BenutzerTel
        BenutzerFax
        BenutzerHandy
        BenutzereMail
        BenutzerHomepage
        BenutzerAbteilung1
        BenutzerAbteilung2
        BenutzerAbteilung3
        BenutzerKurzzeichen
        Projektnummer
        ProjektSuchwort
        ProjektBezeichnung
        ProjektAngAdr
        ProjektAufAdr
        ProjektRechAdr
        ProjektArchAdr
        ProjektBauAdr
        ProjektBauTel
        ProjektBestellz
        Briefansprech
        Ansprech
        StraßeOderPostfach
    End Enum

    ''' <summary>
    ''' Init creates this field and fills it with exactly one entry per enum member. Later calls
    ''' never replace or remove entries; they only change the Result of the stored objects.
    ''' </summary>
    Private _DataFieldsDict As Dictionary(Of EnumDataField, DataField)
    ''' <summary>
    ''' Returns Nothing for a value missing from the dictionary, because TryGetValue leaves result
    ''' at Nothing. Init adds every enum member, so a new member needs an entry there too. Otherwise
    ''' the Insert methods fail with a null reference when they set .Result.
    ''' </summary>
    Default Public ReadOnly Property DataField(penuDataField As EnumDataField) As DataField
        Get
            DataField = Nothing
            Dim result As DataField = Nothing
            _DataFieldsDict.TryGetValue(penuDataField, result)
            DataField = result
        End Get
    End Property
    ''' <summary>
    ''' Its items are the same objects the default property returns. ClearResults relies on this to
    ''' reset Result through the list.
    ''' </summary>
    Public ReadOnly Property DataFieldsList As List(Of DataField)
        Get
            ' Builds a new list on each call, so adding to or removing from it does not change the
            ' repository.
            Return _DataFieldsDict.ToList.Select(Function(kvp) kvp.Value).ToList
        End Get
    End Property

    ''' <summary>
    ''' Once New returns, all 47 keys are present, so the default property returns a DataField for
    ''' every defined member.
    ''' </summary>
    Public Sub New()
        Init()
    End Sub
    Private Sub Init()
        ' The dictionary is created only when it is missing, so a repeat call keeps the same
        ' instance and refills it.
        If IsNothing(_DataFieldsDict) Then
            _DataFieldsDict = New Dictionary(Of EnumDataField, DataField)
        End If

        ' Clearing first lets Init run more than once. Dictionary.Add throws on a key that is
        ' already present.
        _DataFieldsDict.Clear()

        ' Every Name here repeats the text of its enum member, except StraßeOderPostfach. Name is
        ' not the key the Insert methods read: Name1, for example, is filled from
        ' "Name1VornameVorNachname".
        _DataFieldsDict.Add(EnumDataField.Adressanrede, New DataField() With {.Name = "Adressanrede", .DisplayName = "Anrede"})
        _DataFieldsDict.Add(EnumDataField.Name1, New DataField() With {.Name = "Name1", .DisplayName = "Namenszeile 1"})
        _DataFieldsDict.Add(EnumDataField.Name2, New DataField() With {.Name = "Name2", .DisplayName = "Namenszeile 2"})
        _DataFieldsDict.Add(EnumDataField.Name3, New DataField() With {.Name = "Name3", .DisplayName = "Namenszeile 3"})
        _DataFieldsDict.Add(EnumDataField.Name4, New DataField() With {.Name = "Name4", .DisplayName = "Namenszeile 4"})
        _DataFieldsDict.Add(EnumDataField.Straße, New DataField() With {.Name = "Straße", .DisplayName = "Straße"})
        _DataFieldsDict.Add(EnumDataField.PLZ, New DataField() With {.Name = "PLZ", .DisplayName = "PLZ"})
        _DataFieldsDict.Add(EnumDataField.Ort, New DataField() With {.Name = "Ort", .DisplayName = "Ort"})
        _DataFieldsDict.Add(EnumDataField.Telefon1, New DataField() With {.Name = "Telefon1", .DisplayName = "Telefon"})
        _DataFieldsDict.Add(EnumDataField.Telefon2, New DataField() With {.Name = "Telefon2", .DisplayName = "Telefon 2"})
        _DataFieldsDict.Add(EnumDataField.MobilTelefon1, New DataField() With {.Name = "MobilTelefon1", .DisplayName = "Mobiltelefon"})
        _DataFieldsDict.Add(EnumDataField.MobilTelefon2, New DataField() With {.Name = "MobilTelefon2", .DisplayName = "Mobiltelefon 2"})
        _DataFieldsDict.Add(EnumDataField.Telefax, New DataField() With {.Name = "Telefax", .DisplayName = "Fax"})
        _DataFieldsDict.Add(EnumDataField.NKZ, New DataField() With {.Name = "NKZ", .DisplayName = "NKZ"})
        _DataFieldsDict.Add(EnumDataField.Kundennr, New DataField() With {.Name = "Kundennr", .DisplayName = "Kundennummer"})
        _DataFieldsDict.Add(EnumDataField.BriefAnsprechpartner, New DataField() With {.Name = "BriefAnsprechpartner", .DisplayName = "zu Händen von"})
        _DataFieldsDict.Add(EnumDataField.Postfach, New DataField() With {.Name = "Postfach", .DisplayName = "Postfach"})
        _DataFieldsDict.Add(EnumDataField.Branche, New DataField() With {.Name = "Branche", .DisplayName = "Branche"})
        _DataFieldsDict.Add(EnumDataField.Notizen, New DataField() With {.Name = "Notizen", .DisplayName = "Notizen"})
        _DataFieldsDict.Add(EnumDataField.AnzahlBaustellen, New DataField() With {.Name = "AnzahlBaustellen", .DisplayName = "Anz. Baustellen"})
        _DataFieldsDict.Add(EnumDataField.Anredezeile, New DataField() With {.Name = "Anredezeile", .DisplayName = "Brief Anrede"})
        _DataFieldsDict.Add(EnumDataField.EMail, New DataField() With {.Name = "EMail", .DisplayName = "E-Mail"})
        _DataFieldsDict.Add(EnumDataField.Homepage, New DataField() With {.Name = "Homepage", .DisplayName = "Homepage"})
        _DataFieldsDict.Add(EnumDataField.EigenKundenNr, New DataField() With {.Name = "EigenKundenNr", .DisplayName = "Eigene Kundennr."})

        '** WD-Benutzer
        _DataFieldsDict.Add(EnumDataField.BenutzerName, New DataField() With {.Name = "BenutzerName", .DisplayName = "Name (Benutzer)"})
        _DataFieldsDict.Add(EnumDataField.BenutzerTel, New DataField() With {.Name = "BenutzerTel", .DisplayName = "Telefon (Benutzer)"})
        _DataFieldsDict.Add(EnumDataField.BenutzerFax, New DataField() With {.Name = "BenutzerFax", .DisplayName = "Fax (Benutzer)"})
        _DataFieldsDict.Add(EnumDataField.BenutzerHandy, New DataField() With {.Name = "BenutzerHandy", .DisplayName = "Handy (Benutzer)"})
        _DataFieldsDict.Add(EnumDataField.BenutzereMail, New DataField() With {.Name = "BenutzereMail", .DisplayName = "E-Mail (Benutzer)"})
        _DataFieldsDict.Add(EnumDataField.BenutzerHomepage, New DataField() With {.Name = "BenutzerHomepage", .DisplayName = "Homepage (Benutzer)"})
        _DataFieldsDict.Add(EnumDataField.BenutzerAbteilung1, New DataField() With {.Name = "BenutzerAbteilung1", .DisplayName = "Abteilung 1 (Benutzer)"})
        _DataFieldsDict.Add(EnumDataField.BenutzerAbteilung2, New DataField() With {.Name = "BenutzerAbteilung2", .DisplayName = "Abteilung 2 (Benutzer)"})
        _DataFieldsDict.Add(EnumDataField.BenutzerAbteilung3, New DataField() With {.Name = "BenutzerAbteilung3", .DisplayName = "Abteilung 3 (Benutzer)"})
        _DataFieldsDict.Add(EnumDataField.BenutzerKurzzeichen, New DataField() With {.Name = "BenutzerKurzzeichen", .DisplayName = "Kurzzeichen (Benutzer)"})

        '** Projektfelder
        _DataFieldsDict.Add(EnumDataField.Projektnummer, New DataField() With {.Name = "Projektnummer", .DisplayName = "Projektnummer (Projekt)"})
        _DataFieldsDict.Add(EnumDataField.ProjektSuchwort, New DataField() With {.Name = "ProjektSuchwort", .DisplayName = "Suchbegriff (Projekt)"})
        _DataFieldsDict.Add(EnumDataField.ProjektBezeichnung, New DataField() With {.Name = "ProjektBezeichnung", .DisplayName = "Bezeichnung (Projekt)"})
        _DataFieldsDict.Add(EnumDataField.ProjektAngAdr, New DataField() With {.Name = "ProjektAngAdr", .DisplayName = "Angebotsadresse (Projekt)"})
        _DataFieldsDict.Add(EnumDataField.ProjektAufAdr, New DataField() With {.Name = "ProjektAufAdr", .DisplayName = "Auftragsbestätigungsadresse (Projekt)"})
        _DataFieldsDict.Add(EnumDataField.ProjektRechAdr, New DataField() With {.Name = "ProjektRechAdr", .DisplayName = "Rechnungsadresse (Projekt)"})
        _DataFieldsDict.Add(EnumDataField.ProjektArchAdr, New DataField() With {.Name = "ProjektArchAdr", .DisplayName = "Architektadresse (Projekt)"})
        _DataFieldsDict.Add(EnumDataField.ProjektBauAdr, New DataField() With {.Name = "ProjektBauAdr", .DisplayName = "Baustellenadresse (Projekt)"})
        _DataFieldsDict.Add(EnumDataField.ProjektBauTel, New DataField() With {.Name = "ProjektBauTel", .DisplayName = "Baustellen-Telefon (Projekt)"})
        _DataFieldsDict.Add(EnumDataField.ProjektBestellz, New DataField() With {.Name = "ProjektBestellz", .DisplayName = "Bestellzeichen (Projekt)"})

        '** Sonstige Felder
        _DataFieldsDict.Add(EnumDataField.Briefansprech, New DataField() With {.Name = "Briefansprech", .DisplayName = "Brief Anredezeile"})
        _DataFieldsDict.Add(EnumDataField.Ansprech, New DataField() With {.Name = "Ansprech", .DisplayName = "z.Hd. von Ansprechpartner"})
        ' Holds its own Result because it is keyed by its own enum value, even though its Name
        ' equals the Name of the Straße entry.
        _DataFieldsDict.Add(EnumDataField.StraßeOderPostfach, New DataField() With {.Name = "Straße", .DisplayName = "Straße oder Postfach"})

    End Sub

    ''' <summary>
    ''' Covers every field, including the ones no Insert method writes, such as EMail, Homepage,
    ''' MobilTelefon1 and the Projekt fields. Call it before inserting a new record, or values from
    ''' the previous record remain.
    ''' </summary>
    Public Sub ClearResults()
        ' This sets Result to Nothing on each of the 47 DataField objects, since each list item is
        ' the object stored in the dictionary.
        Me.DataFieldsList.ForEach(Sub(df) df.Result = Nothing)
    End Sub

    ''' <summary>
    ''' Every key read here must be present in pdicAddressData. CStr accepts Nothing but throws
    ''' InvalidCastException on DBNull. Fields not listed here keep their earlier Result.
    ''' </summary>
    Public Sub InsertAddressData(pdicAddressData As IDictionary(Of String, Object))
        ' The writes run top to bottom and stop at the first key that cannot be read or converted.
        ' If "Postfach" is missing, Adressanrede through StraßeOderPostfach already hold new
        ' values, while NKZ through Notizen keep their old ones. A numeric value such as the
        ' Integer 1234 becomes the String "1234".
        Me.DataField(DataFieldsRepository.EnumDataField.Adressanrede).Result = CStr(pdicAddressData("AdressAnrede"))
        ' Briefansprech takes the value of key "BriefAnredezeile". The separate Anredezeile entry
        ' is not written here or in the other Insert methods.
        Me.DataField(DataFieldsRepository.EnumDataField.Briefansprech).Result = CStr(pdicAddressData("BriefAnredezeile"))
        Me.DataField(DataFieldsRepository.EnumDataField.Kundennr).Result = CStr(pdicAddressData("KundenNr"))
        ' Only Name1 reads a key that differs from its Name. Name2 to Name4 read keys equal to
        ' their Names.
        Me.DataField(DataFieldsRepository.EnumDataField.Name1).Result = CStr(pdicAddressData("Name1VornameVorNachname"))
        Me.DataField(DataFieldsRepository.EnumDataField.Name2).Result = CStr(pdicAddressData("Name2"))
        Me.DataField(DataFieldsRepository.EnumDataField.Name3).Result = CStr(pdicAddressData("Name3"))
        Me.DataField(DataFieldsRepository.EnumDataField.Name4).Result = CStr(pdicAddressData("Name4"))
        ' The Straße entry and the StraßeOderPostfach entry both have the Name "Straße", but they
        ' read different keys. For example, "Straße" can hold a street while "StraßeOderPostfach"
        ' holds a post-box line, and each keeps its own Result.
        Me.DataField(DataFieldsRepository.EnumDataField.Straße).Result = CStr(pdicAddressData("Straße"))
        Me.DataField(DataFieldsRepository.EnumDataField.StraßeOderPostfach).Result = CStr(pdicAddressData("StraßeOderPostfach"))
        Me.DataField(DataFieldsRepository.EnumDataField.Postfach).Result = CStr(pdicAddressData("Postfach"))
        Me.DataField(DataFieldsRepository.EnumDataField.NKZ).Result = CStr(pdicAddressData("NKZ"))
        ' PLZ, Ort and the phone fields read keys spelled exactly like their Names.
        Me.DataField(DataFieldsRepository.EnumDataField.PLZ).Result = CStr(pdicAddressData("PLZ"))
        Me.DataField(DataFieldsRepository.EnumDataField.Ort).Result = CStr(pdicAddressData("Ort"))
        Me.DataField(DataFieldsRepository.EnumDataField.Telefon1).Result = CStr(pdicAddressData("Telefon1"))
        Me.DataField(DataFieldsRepository.EnumDataField.Telefon2).Result = CStr(pdicAddressData("Telefon2"))
        Me.DataField(DataFieldsRepository.EnumDataField.Telefax).Result = CStr(pdicAddressData("Telefax"))
        Me.DataField(DataFieldsRepository.EnumDataField.Branche).Result = CStr(pdicAddressData("Branche"))
        Me.DataField(DataFieldsRepository.EnumDataField.Notizen).Result = CStr(pdicAddressData("Notizen"))
    End Sub

    ''' <summary>
    ''' Sets only Ansprech. BriefAnsprechpartner is not written by any Insert method.
    ''' </summary>
    Sub InsertContactPersonData(pdicContactPersonData As IDictionary(Of String, Object))
        ' The dictionary needs only the key "ZuHaenden". No other field changes, so a call with a
        ' one-entry dictionary is enough.
        Me.DataField(DataFieldsRepository.EnumDataField.Ansprech).Result = CStr(pdicContactPersonData("ZuHaenden"))
    End Sub

    ''' <summary>
    ''' The keys are case-sensitive as written, so "eMail" is spelled with a lower-case e.
    ''' </summary>
    Sub InsertWDUserData(pdicWDUserData As IDictionary(Of String, Object))
        ' The source keys drop the Benutzer prefix, so BenutzerName reads "Name" and BenutzerTel
        ' reads "Tel". Only the key names line this up with an address dictionary, whose "Name2"
        ' key would go unread here.
        Me.DataField(DataFieldsRepository.EnumDataField.BenutzerName).Result = CStr(pdicWDUserData("Name"))
        Me.DataField(DataFieldsRepository.EnumDataField.BenutzerTel).Result = CStr(pdicWDUserData("Tel"))
        Me.DataField(DataFieldsRepository.EnumDataField.BenutzerFax).Result = CStr(pdicWDUserData("Fax"))
        Me.DataField(DataFieldsRepository.EnumDataField.BenutzerHandy).Result = CStr(pdicWDUserData("Handy"))
        ' This fills BenutzerHomepage, not the Homepage entry. Homepage is not written by any
        ' Insert method.
        Me.DataField(DataFieldsRepository.EnumDataField.BenutzerHomepage).Result = CStr(pdicWDUserData("Homepage"))
        Me.DataField(DataFieldsRepository.EnumDataField.BenutzereMail).Result = CStr(pdicWDUserData("eMail"))
        ' The three department fields map one to one, Abteilung1 to BenutzerAbteilung1 and so on.
        ' If a key is missing, the fields above it already hold new values and the ones below keep
        ' their old values.
        Me.DataField(DataFieldsRepository.EnumDataField.BenutzerAbteilung1).Result = CStr(pdicWDUserData("Abteilung1"))
        Me.DataField(DataFieldsRepository.EnumDataField.BenutzerAbteilung2).Result = CStr(pdicWDUserData("Abteilung2"))
        Me.DataField(DataFieldsRepository.EnumDataField.BenutzerAbteilung3).Result = CStr(pdicWDUserData("Abteilung3"))
        ' This is the last write, so when this line runs, all ten Benutzer fields have been
        ' updated from the same dictionary.
        Me.DataField(DataFieldsRepository.EnumDataField.BenutzerKurzzeichen).Result = CStr(pdicWDUserData("Kurzzeichen"))
    End Sub

End Class
End Namespace
