''' <summary>
''' Holds the column layouts of the planning database tables in memory and turns a named layout into
''' the column list of a CREATE TABLE statement. SetTableDefinitions fills the shared Tables list
''' with Table entries, and each entry carries an ordered list of Field records giving column name,
''' SQL type text and nullability. GetTableDefinition finds a table in that list by name and joins
''' its fields into one parenthesized string. SetTableDefinitions must run first, because Tables
''' stays Nothing until then. All state is Shared, so every caller in the process reads the same
''' list.
''' </summary>
Public Class TableDefinitions
    ''' <summary>
    ''' Nothing until SetTableDefinitions runs. Tables appear in the order they are added, and
    ''' GetTableDefinition uses the first one whose name matches.
    ''' </summary>
    Public Shared Property Tables As List(Of Table)

    Public Shared Property Fields_Nachka_Lohnarten As List(Of Field)
    Public Shared Property Fields_Plan_BZP_Bauphasen As List(Of Field)
    Public Shared Property Fields_Plan_BZP_Projekte As List(Of Field)
    Public Shared Property Fields_Plan_BZP_ProjekteVordefiniert As List(Of Field)
    Public Shared Property Fields_Plan_FahrzeugeMaschinen As List(Of Field)
    Public Shared Property Fields_Plan_Kolonne As List(Of Field)
    Public Shared Property Fields_Plan_Kolonne_Mitarbeiter As List(Of Field)
    Public Shared Property Fields_Plan_Projektdaten As List(Of Field)
    Public Shared Property Fields_Plan_StdLohnart As List(Of Field)
    Public Shared Property Fields_SMitarb_Stammdaten As List(Of Field)


    Public Shared Sub SetTableDefinitions()

        ' A fresh list is made on every call, so running SetTableDefinitions twice replaces the
        ' definitions instead of appending a second copy of every table. Code still holding the
        ' old list keeps the old list.
        Tables = New List(Of Table)

        ' This one variable is reused for every table, which is why it is reassigned to a New list
        ' before each later block. Reusing the same instance would make every Table point at a
        ' single, ever-growing field list.
        Dim listFields As New List(Of Field)

        With listFields
            ' The order of the Add calls is the column order in the generated definition. Typ is
            ' copied into the output verbatim, so it must be valid SQL type text such as
            ' "varchar(8)".
            .Add(New Field With {.Name = "PrjNr", .Typ = "varchar(8)", .Null = False})
            .Add(New Field With {.Name = "Bauphase", .Typ = "bigint", .Null = False})
            .Add(New Field With {.Name = "Bezeichnung", .Typ = "varchar(100)", .Null = True})
            .Add(New Field With {.Name = "Dauer", .Typ = "bigint", .Null = False})
            .Add(New Field With {.Name = "MitarbeiterAnzahl", .Typ = "bigint", .Null = False})
            .Add(New Field With {.Name = "Aufwand", .Typ = "bigint", .Null = False})
            .Add(New Field With {.Name = "Beginn", .Typ = "datetime", .Null = False})
            .Add(New Field With {.Name = "VorgängerBauphase", .Typ = "bigint", .Null = True})
            .Add(New Field With {.Name = "Verzug", .Typ = "smallint", .Null = True})
            .Add(New Field With {.Name = "MitarbeiterNachkalk", .Typ = "varchar(300)", .Null = True})
            .Add(New Field With {.Name = "FahrzeugeMaschinen", .Typ = "varchar(100)", .Null = True})
            .Add(New Field With {.Name = "Bemerkung", .Typ = "varchar(255)", .Null = True})
            .Add(New Field With {.Name = "UnterbrechungGUID", .Typ = "varchar(50)", .Null = True})
            .Add(New Field With {.Name = "SamstagArbeit", .Typ = "bit", .Null = True})
            .Add(New Field With {.Name = "Fremdleistung", .Typ = "bit", .Null = True})
            .Add(New Field With {.Name = "Reparatur", .Typ = "bit", .Null = True})
            .Add(New Field With {.Name = "BZPGUID", .Typ = "varchar(50)", .Null = True})
            .Add(New Field With {.Name = "PA_Index", .Typ = "bigint", .Null = True})
            .Add(New Field With {.Name = "KO_Index", .Typ = "bigint", .Null = True})
            .Add(New Field With {.Name = "Gerüst", .Typ = "bit", .Null = True})
            .Add(New Field With {.Name = "ArbeitsStd", .Typ = "float", .Null = True})
        End With
        ' The Name given here is the exact string that GetTableDefinition compares against the
        ' requested table name.
        Tables.Add(New Table With {.Name = "Plan_BZP_Bauphasen", .Fields = listFields})

        ' This reassignment detaches the previous table's field list from the variable, so that
        ' table keeps its own columns.
        listFields = New List(Of Field)
        With listFields
            .Add(New Field With {.Name = "PrjNr", .Typ = "varchar(8)", .Null = False})
            .Add(New Field With {.Name = "PrjBezeichnung", .Typ = "varchar(255)", .Null = False})
            .Add(New Field With {.Name = "PrjBeginn", .Typ = "datetime", .Null = True})
            .Add(New Field With {.Name = "PrjEndeKalk", .Typ = "datetime", .Null = True})
            .Add(New Field With {.Name = "PrjEndeFix", .Typ = "datetime", .Null = True})
            .Add(New Field With {.Name = "Kunde", .Typ = "varchar(50)", .Null = True})
            .Add(New Field With {.Name = "KundenNr", .Typ = "varchar(10)", .Null = True})
            .Add(New Field With {.Name = "Suchbegriff", .Typ = "varchar(50)", .Null = True})
            .Add(New Field With {.Name = "Telefon", .Typ = "varchar(50)", .Null = True})
            .Add(New Field With {.Name = "Aktiviert", .Typ = "bit", .Null = False})
            .Add(New Field With {.Name = "Reparatur", .Typ = "bit", .Null = False})
            .Add(New Field With {.Name = "BauleiterPersNr", .Typ = "varchar(8)", .Null = True})
            .Add(New Field With {.Name = "LKZ", .Typ = "varchar(5)", .Null = True})
            .Add(New Field With {.Name = "PLZ", .Typ = "varchar(5)", .Null = True})
            ' DefaultValue is set only on this field and the next one. GetTableDefinition never
            ' writes DefaultValue into the column text, so these defaults do not reach the
            ' generated definition.
            .Add(New Field With {.Name = "Synchronisierung", .Typ = "bit", .Null = True, .DefaultValue = "0"})
            .Add(New Field With {.Name = "Sonderfall", .Typ = "int", .Null = True, .DefaultValue = "0"})
            .Add(New Field With {.Name = "InAktivGültigAb", .Typ = "datetime", .Null = True})
            .Add(New Field With {.Name = "NachtragSchlüssel", .Typ = "ntext", .Null = True})
            .Add(New Field With {.Name = "StundenImport", .Typ = "float", .Null = True})
            .Add(New Field With {.Name = "Pinned", .Typ = "bit", .Null = True})
            .Add(New Field With {.Name = "Arbeitsauftrag", .Typ = "bit", .Null = True})
        End With

        Tables.Add(New Table With {.Name = "Plan_BZP_Projekte", .Fields = listFields})

        listFields = New List(Of Field)
        With listFields
            ' Only PrjNr-style key text and names are stored here. No Field in this method sets
            ' Identity, so no column produced from these tables carries IDENTITY(1,1).
            .Add(New Field With {.Name = "StdPrjIndex", .Typ = "bigint", .Null = True})
            .Add(New Field With {.Name = "Bezeichnung", .Typ = "varchar(40)", .Null = False})
            .Add(New Field With {.Name = "KurzBezeichnung", .Typ = "varchar(5)", .Null = False})
            .Add(New Field With {.Name = "GültigMitarbeiter", .Typ = "bit", .Null = True})
            .Add(New Field With {.Name = "GültigFahrzeugGerät", .Typ = "bit", .Null = True})
            .Add(New Field With {.Name = "Fix", .Typ = "bit", .Null = False})
            .Add(New Field With {.Name = "LA_Nummer", .Typ = "varchar(4)", .Null = True})
        End With
        Tables.Add(New Table With {.Name = "Plan_BZP_ProjekteStandard", .Fields = listFields})

        listFields = New List(Of Field)
        With listFields
            .Add(New Field With {.Name = "Name", .Typ = "varchar(100)", .Null = False})
            .Add(New Field With {.Name = "lfdNr", .Typ = "bigint", .Null = False})
            .Add(New Field With {.Name = "Bezeichnung", .Typ = "varchar(100)", .Null = False})
            .Add(New Field With {.Name = "Dauer", .Typ = "bigint", .Null = False})
            .Add(New Field With {.Name = "VorgängerBauphase", .Typ = "bigint", .Null = True})
        End With
        Tables.Add(New Table With {.Name = "Plan_BZP_ProjekteVordefiniert", .Fields = listFields})

        listFields = New List(Of Field)
        With listFields
            ' The nvarchar types in this table are passed through unchanged, just as varchar is.
            ' The string itself selects the Unicode column type.
            .Add(New Field With {.Name = "GUID", .Typ = "nvarchar(50)", .Null = True})
            .Add(New Field With {.Name = "PrjNr", .Typ = "varchar(8)", .Null = False})
            .Add(New Field With {.Name = "Datum", .Typ = "datetime", .Null = False})
            .Add(New Field With {.Name = "FM_Index", .Typ = "bigint", .Null = True})
            .Add(New Field With {.Name = "Nummer", .Typ = "varchar(10)", .Null = True})
            .Add(New Field With {.Name = "Dauer", .Typ = "int", .Null = False})
            .Add(New Field With {.Name = "BL", .Typ = "bit", .Null = False})
            .Add(New Field With {.Name = "TL", .Typ = "bit", .Null = False})
            .Add(New Field With {.Name = "VM", .Typ = "bit", .Null = False})
            .Add(New Field With {.Name = "NM", .Typ = "bit", .Null = False})
            .Add(New Field With {.Name = "Typ", .Typ = "nvarchar(1)", .Null = False})
            .Add(New Field With {.Name = "BZPGUID", .Typ = "nvarchar(50)", .Null = True})
            .Add(New Field With {.Name = "Bezeichnung", .Typ = "nvarchar(100)", .Null = True})
            .Add(New Field With {.Name = "Reparatur", .Typ = "bit", .Null = False})
            .Add(New Field With {.Name = "PlanerEdit", .Typ = "datetime", .Null = True})
            .Add(New Field With {.Name = "StdPrjIndex", .Typ = "bigint", .Null = True})
        End With
        Tables.Add(New Table With {.Name = "Plan_Projektdaten", .Fields = listFields})

        listFields = New List(Of Field)
        With listFields
            .Add(New Field With {.Name = "GUID", .Typ = "nvarchar(50)", .Null = True})
            .Add(New Field With {.Name = "FM_Index", .Typ = "bigint", .Null = True})
            .Add(New Field With {.Name = "Nummer", .Typ = "varchar(10)", .Null = True})
            .Add(New Field With {.Name = "CheckOut", .Typ = "datetime", .Null = True})
            .Add(New Field With {.Name = "CheckIn", .Typ = "datetime", .Null = True})
            .Add(New Field With {.Name = "PrjNr", .Typ = "varchar(8)", .Null = True})
            .Add(New Field With {.Name = "Reparatur", .Typ = "bit", .Null = True})
            .Add(New Field With {.Name = "Notizen", .Typ = "nvarchar(100)", .Null = True})
            .Add(New Field With {.Name = "Sperre", .Typ = "bit", .Null = False})
            .Add(New Field With {.Name = "Alarm", .Typ = "datetime", .Null = True})
            .Add(New Field With {.Name = "Auftrag", .Typ = "nvarchar(15)", .Null = True})
        End With
        ' The table name contains "ä", so a lookup succeeds only if the caller passes the same
        ' character.
        Tables.Add(New Table With {.Name = "Plan_Geräteverwaltung", .Fields = listFields})

        listFields = New List(Of Field)
        With listFields
            ' FM_Index is "int" here but "bigint" in Plan_Projektdaten and Plan_Geräteverwaltung.
            ' Each table uses exactly the type text written in its own block.
            .Add(New Field With {.Name = "FM_Index", .Typ = "int", .Null = False})
            .Add(New Field With {.Name = "Bezeichnung", .Typ = "nvarchar(40)", .Null = False})
            .Add(New Field With {.Name = "FahrerNummer", .Typ = "nvarchar(4)", .Null = True})
            .Add(New Field With {.Name = "TomTomID", .Typ = "nvarchar(4)", .Null = True})
            .Add(New Field With {.Name = "Anzeigen", .Typ = "bit", .Null = False})
            .Add(New Field With {.Name = "Nummer", .Typ = "int", .Null = True})
            .Add(New Field With {.Name = "Notizen", .Typ = "ntext", .Null = True})
            .Add(New Field With {.Name = "Defekt", .Typ = "bit", .Null = True})
            .Add(New Field With {.Name = "Erinnerung", .Typ = "datetime", .Null = True})
            .Add(New Field With {.Name = "BildPfad", .Typ = "nvarchar(255)", .Null = True})
            .Add(New Field With {.Name = "Anschaffungsdatum", .Typ = "datetime", .Null = True})
            .Add(New Field With {.Name = "SerienNr", .Typ = "nvarchar(80)", .Null = True})
            .Add(New Field With {.Name = "BezugsQuelle", .Typ = "nvarchar(50)", .Null = True})
            .Add(New Field With {.Name = "GarantieEnde", .Typ = "datetime", .Null = True})
            .Add(New Field With {.Name = "Zubehör", .Typ = "nvarchar(100)", .Null = True})
        End With
        Tables.Add(New Table With {.Name = "Plan_Fahrzeuge_Maschinen", .Fields = listFields})

        listFields = New List(Of Field)
        With listFields
            .Add(New Field With {.Name = "Datum", .Typ = "datetime", .Null = False})
            .Add(New Field With {.Name = "Notizen", .Typ = "ntext", .Null = True})
        End With
        ' With two fields, this definition becomes "(Datum datetime NOT NULL,Notizen ntext)" once
        ' the trailing comma is trimmed.
        Tables.Add(New Table With {.Name = "Plan_Notizen", .Fields = listFields})

        listFields = New List(Of Field)
        With listFields
            .Add(New Field With {.Name = "Pause_1", .Typ = "nvarchar(5)", .Null = True})
            .Add(New Field With {.Name = "Pause_2", .Typ = "nvarchar(5)", .Null = True})
            .Add(New Field With {.Name = "Pause_3", .Typ = "nvarchar(5)", .Null = True})
            .Add(New Field With {.Name = "Pause_4", .Typ = "nvarchar(5)", .Null = True})
            .Add(New Field With {.Name = "Pause_1_Dauer", .Typ = "int", .Null = True})
            .Add(New Field With {.Name = "Pause_2_Dauer", .Typ = "int", .Null = True})
            .Add(New Field With {.Name = "Pause_3_Dauer", .Typ = "int", .Null = True})
            .Add(New Field With {.Name = "Pause_4_Dauer", .Typ = "int", .Null = True})
            .Add(New Field With {.Name = "ArbeitszeitSommerMo", .Typ = "float", .Null = True})
            .Add(New Field With {.Name = "ArbeitszeitSommerDi", .Typ = "float", .Null = True})
            .Add(New Field With {.Name = "ArbeitszeitSommerMi", .Typ = "float", .Null = True})
            .Add(New Field With {.Name = "ArbeitszeitSommerDo", .Typ = "float", .Null = True})
            .Add(New Field With {.Name = "ArbeitszeitSommerFr", .Typ = "float", .Null = True})
            .Add(New Field With {.Name = "ArbeitszeitSommerSa", .Typ = "float", .Null = True})
            .Add(New Field With {.Name = "ArbeitszeitWinterMo", .Typ = "float", .Null = True})
            .Add(New Field With {.Name = "ArbeitszeitWinterDi", .Typ = "float", .Null = True})
            .Add(New Field With {.Name = "ArbeitszeitWinterMi", .Typ = "float", .Null = True})
            .Add(New Field With {.Name = "ArbeitszeitWinterDo", .Typ = "float", .Null = True})
            .Add(New Field With {.Name = "ArbeitszeitWinterFr", .Typ = "float", .Null = True})
            .Add(New Field With {.Name = "ArbeitszeitWinterSa", .Typ = "float", .Null = True})
            .Add(New Field With {.Name = "SommerStart", .Typ = "datetime", .Null = True})
            .Add(New Field With {.Name = "SommerEnde", .Typ = "datetime", .Null = True})
        End With
        ' Every one of these 22 fields has Null = True, so the generated text for this table
        ' contains no NOT NULL at all.
        Tables.Add(New Table With {.Name = "Nachka_PlanStunden", .Fields = listFields})

        listFields = New List(Of Field)
        With listFields
            .Add(New Field With {.Name = "Personalnummer", .Typ = "varchar(10)", .Null = False})
            .Add(New Field With {.Name = "Datum", .Typ = "datetime", .Null = False})
            .Add(New Field With {.Name = "Stunden", .Typ = "float", .Null = False})
            .Add(New Field With {.Name = "PrjNr", .Typ = "varchar(8)", .Null = False})
        End With
        ' Every column of this table is NOT NULL, so each of its four entries in the output ends
        ' with " NOT NULL".
        Tables.Add(New Table With {.Name = "Plan_StdLohnart", .Fields = listFields})

        listFields = New List(Of Field)
        With listFields
            .Add(New Field With {.Name = "KO_Index", .Typ = "bigint", .Null = False})
            .Add(New Field With {.Name = "Bezeichnung", .Typ = "nvarchar(40)", .Null = False})
            .Add(New Field With {.Name = "Kurzbezeichnung", .Typ = "nvarchar(3)", .Null = False})
            .Add(New Field With {.Name = "Farbe", .Typ = "nvarchar(20)", .Null = True})
        End With
        ' KO_Index here shares its name and bigint type with Plan_Kolonne_Mitarbeiter and with the
        ' nullable KO_Index column in Plan_BZP_Bauphasen.
        Tables.Add(New Table With {.Name = "Plan_Kolonne", .Fields = listFields})

        listFields = New List(Of Field)
        With listFields
            .Add(New Field With {.Name = "KO_Index", .Typ = "bigint", .Null = False})
            .Add(New Field With {.Name = "Nummer", .Typ = "varchar(10)", .Null = True})
            .Add(New Field With {.Name = "Bau_Leiter", .Typ = "bit", .Null = False})
            .Add(New Field With {.Name = "Techn_Leiter", .Typ = "bit", .Null = False})
        End With
        Tables.Add(New Table With {.Name = "Plan_Kolonne_Mitarbeiter", .Fields = listFields})

        listFields = New List(Of Field)
        With listFields
            .Add(New Field With {.Name = "PA_Index", .Typ = "bigint", .Null = False})
            .Add(New Field With {.Name = "Bezeichnung", .Typ = "varchar(40)", .Null = True})
            .Add(New Field With {.Name = "Farbe", .Typ = "varchar(20)", .Null = True})
        End With
        ' This table is registered under the name "Projek_Arten", and lookups must use that
        ' spelling.
        Tables.Add(New Table With {.Name = "Projek_Arten", .Fields = listFields})

        listFields = New List(Of Field)
        With listFields
            .Add(New Field With {.Name = "Datum", .Typ = "datetime", .Null = False})
            .Add(New Field With {.Name = "PrjNr", .Typ = "varchar(8)", .Null = False})
            .Add(New Field With {.Name = "Wetter", .Typ = "ntext", .Null = True})
            .Add(New Field With {.Name = "Notizen", .Typ = "ntext", .Null = True})
            .Add(New Field With {.Name = "ZusatzInfoboard", .Typ = "varchar(100)", .Null = True})
            .Add(New Field With {.Name = "ArbeitsNotizen", .Typ = "ntext", .Null = True})
        End With
        Tables.Add(New Table With {.Name = "Plan_Zusatz_Info", .Fields = listFields})

        listFields = New List(Of Field)
        With listFields
            .Add(New Field With {.Name = "Nummer", .Typ = "nvarchar(4)", .Null = False})
            .Add(New Field With {.Name = "UnterrichtForm", .Typ = "bigint", .Null = False})
            .Add(New Field With {.Name = "UnterrichtZeit", .Typ = "ntext", .Null = True})
        End With
        Tables.Add(New Table With {.Name = "Plan_Ausbildung", .Fields = listFields})

        listFields = New List(Of Field)
        With listFields
            .Add(New Field With {.Name = "PrjNr", .Typ = "varchar(8)", .Null = False})
            .Add(New Field With {.Name = "Reparatur", .Typ = "bit", .Null = False})
            .Add(New Field With {.Name = "NotizenBildDoku", .Typ = "ntext", .Null = True})
        End With
        ' PrjNr and Reparatur are both NOT NULL here, while NotizenBildDoku is the only nullable
        ' column.
        Tables.Add(New Table With {.Name = "Plan_RTF", .Fields = listFields})

        listFields = New List(Of Field)
        With listFields
            .Add(New Field With {.Name = "DatumZeit", .Typ = "datetime", .Null = False})
            .Add(New Field With {.Name = "PrjNr", .Typ = "varchar(8)", .Null = False})
            .Add(New Field With {.Name = "Reparatur", .Typ = "bit", .Null = False})
        End With
        ' This is the last of the 17 tables the method registers.
        Tables.Add(New Table With {.Name = "Plan_ProjektStart", .Fields = listFields})

    End Sub

    ''' <summary>
    ''' Builds the result in the function-name variable. For a matched table it appends "name type[
    ''' IDENTITY(1,1)][ NOT NULL]," per field, then drops the final comma and closes the
    ''' parenthesis. If Tables is Nothing because SetTableDefinitions has not run, the For Each
    ''' throws a NullReferenceException.
    ''' </summary>
    Public Shared Function GetTableDefinition(pstrTableName As String) As String

        ' The opening parenthesis is the first character of the accumulator. The trim on the
        ' return line therefore removes it whenever no field text was appended: for an unknown
        ' name, or a table with no fields, "(" becomes "" and the result is just ")".
        GetTableDefinition = "("
        For Each oTable As Table In Tables
            ' Names are compared with the = operator on strings, so a caller must pass the name
            ' exactly as it was registered.
            If oTable.Name = pstrTableName Then
                For Each oField As Field In oTable.Fields
                    ' A nullable field contributes no modifier at all, which leaves the database's
                    ' default nullability in effect. Names are concatenated without quoting or
                    ' brackets. For example, Plan_StdLohnart's first field yields "Personalnummer
                    ' varchar(10) NOT NULL,".
                    GetTableDefinition += oField.Name + " " + oField.Typ + If(oField.Identity, " IDENTITY(1,1)", "") + If(oField.[Null], "", " NOT NULL") + ","
                Next
                ' Stops at the first matching table, so if a name were registered twice, the later
                ' definition would be ignored.
                Exit For
            End If
        Next
        ' Removes the single trailing comma. For Plan_Notizen, "(Datum datetime NOT NULL,Notizen
        ' ntext," becomes "(Datum datetime NOT NULL,Notizen ntext" and then gets ")" appended.
        Return GetTableDefinition.Substring(0, GetTableDefinition.Length - 1) + ")"

    End Function

    ''' <summary>
    ''' One table layout: the name used for lookup and the ordered fields that become its columns.
    ''' </summary>
    Public Class Table
        Public Property Name As String
        Public Property Fields As List(Of Field)
    End Class

    ''' <summary>
    ''' One column: Name and Typ are emitted as written, Null and Identity choose the modifiers, and
    ''' DefaultValue is only carried along.
    ''' </summary>
    Public Class Field
        Public Property Name As String
        Public Property Typ As String
        ''' <summary>
        ''' True means the column may hold NULL and receives no modifier. False makes
        ''' GetTableDefinition append " NOT NULL".
        ''' </summary>
        Public Property Null As Boolean
        ''' <summary>
        ''' When True, GetTableDefinition adds " IDENTITY(1,1)" right after the type, which makes
        ''' the column a counter starting at 1 with step 1.
        ''' </summary>
        Public Property Identity As Boolean

        ''' <summary>
        ''' Stored as text, such as "0". Nothing in this class turns it into a DEFAULT clause.
        ''' </summary>
        Public Property DefaultValue As String

    End Class

    ''' <summary>
    ''' Holds four project values whose names match columns of Plan_BZP_Projekte. PrjBeginn is a
    ''' non-nullable Date here, although the matching column is declared nullable.
    ''' </summary>
    Public Class Projekt
        Public Property PrjNr As String
        Public Property PrjBezeichnung As String
        Public Property PrjBeginn As Date
        Public Property Aktiviert As Boolean
    End Class

End Class
