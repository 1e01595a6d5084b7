' Checks the archive schema and keeps the internal archive categories in the database in step with
' a fixed list held in code. CheckDBTables asks AppSettings.DataAccess whether one table exists
' and returns the names it did not find, so AppSettings.DataAccess must be set before it is
' called. InterneKategorien builds the shared category list once on first read. UpdateDB reads the
' stored internal categories through ProjektData, compares their count with that list and, on a
' mismatch, hands the whole list to ProjektData to be written. Both public methods are shared, so
' no instance of DBCheck is needed.
Namespace WinArchivData
Public Class DBCheck
    ''' <summary>
    ''' Callers test the returned list's Count. A check that finds every table yields an empty list
    ''' rather than Nothing, so the result can be iterated without a null test.
    ''' </summary>
    Public Shared Function CheckDBTables() As List(Of String)
        Dim tables As New List(Of String)
        ' Collects the names of absent tables in schema-underscore-table form, in the order they
        ' are checked.
        Dim missingTables As New List(Of String)

        Dim b As Boolean
        ' Only this one table is checked. Missing tables are reported as "Schema_Table".
        b = AppSettings.DataAccess.GetTableExists("Archiv", "MailOrdner")
        If Not b Then
            missingTables.Add("Archiv_MailOrdner")
        End If

        ' The list is new on each call, so a caller may change it without affecting later checks.
        Return missingTables
    End Function

#Region "Definition der internen Kategorien"
    ''' <summary>
    ''' Holds Nothing until InterneKategorien is first read. It is shared, so one list serves every
    ''' caller in the process.
    ''' </summary>
    Private Shared _InterneKategorien As List(Of ArchivKategorie)
    ''' <summary>
    ''' Read-only only in the sense that the reference cannot be replaced from outside. The list
    ''' itself and its entries can still be changed through the returned reference.
    ''' </summary>
    Private Shared ReadOnly Property InterneKategorien As List(Of ArchivKategorie)
        Get
            ' The list is built on first access only. After that the same list and the same
            ' objects are returned, so changes made by callers stay for the rest of the process.
            If IsNothing(_InterneKategorien) Then
                _InterneKategorien = New List(Of ArchivKategorie)
                With _InterneKategorien
                    ' Every entry follows the enum. KategorieNr is "I" plus the two-digit enum
                    ' value, and Reihenfolge is 100 plus that value, so Rechnung = 5 gives "I05"
                    ' and 105. Entries 1 to 17 store their files in folders under Preview.
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Preview", .IconPath = "", .Reihenfolge = 100, .Typ = "D", .KategorieNr = "I00", .Ausblenden = False, .Dateiordner = "Preview", .SortierungBarcodeDrucken = 0})
                    ' Traced example: Angebot is entry 1, giving KategorieNr "I01", Reihenfolge
                    ' 101 and the folder Preview\Angebot. The entry I00 above uses the bare
                    ' Preview folder and Typ "D", while each Preview sub folder entry from here to
                    ' I17 uses Typ "T".
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Angebot", .IconPath = "", .Reihenfolge = 101, .Typ = "T", .KategorieNr = "I01", .Ausblenden = False, .Dateiordner = "Preview\Angebot", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Auftragsbestätigung", .IconPath = "", .Reihenfolge = 102, .Typ = "T", .KategorieNr = "I02", .Ausblenden = False, .Dateiordner = "Preview\Auftragsbestätigung", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Arbeitsauftrag", .IconPath = "", .Reihenfolge = 103, .Typ = "T", .KategorieNr = "I03", .Ausblenden = False, .Dateiordner = "Preview\Arbeitsauftrag", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Lieferschein", .IconPath = "", .Reihenfolge = 104, .Typ = "T", .KategorieNr = "I04", .Ausblenden = False, .Dateiordner = "Preview\Lieferschein", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Rechnung", .IconPath = "", .Reihenfolge = 105, .Typ = "T", .KategorieNr = "I05", .Ausblenden = False, .Dateiordner = "Preview\Rechnung", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Gutschrift", .IconPath = "", .Reihenfolge = 106, .Typ = "T", .KategorieNr = "I06", .Ausblenden = False, .Dateiordner = "Preview\Gutschrift", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Bestellung", .IconPath = "", .Reihenfolge = 107, .Typ = "T", .KategorieNr = "I07", .Ausblenden = False, .Dateiordner = "Preview\Bestellung", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Zeitvorgabeliste", .IconPath = "", .Reihenfolge = 108, .Typ = "T", .KategorieNr = "I08", .Ausblenden = False, .Dateiordner = "Preview\Zeitvorgabeliste", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Materialauszug", .IconPath = "", .Reihenfolge = 109, .Typ = "T", .KategorieNr = "I09", .Ausblenden = False, .Dateiordner = "Preview\Materialauszug", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Einzelmaterialauflistung", .IconPath = "", .Reihenfolge = 110, .Typ = "T", .KategorieNr = "I10", .Ausblenden = False, .Dateiordner = "Preview\Einzelmaterialauflistung", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Aufmaßzählliste", .IconPath = "", .Reihenfolge = 111, .Typ = "T", .KategorieNr = "I11", .Ausblenden = False, .Dateiordner = "Preview\Aufmaßzählliste", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Aufmaßergebnis", .IconPath = "", .Reihenfolge = 112, .Typ = "T", .KategorieNr = "I12", .Ausblenden = False, .Dateiordner = "Preview\Aufmaßergebnis", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Subunternehmer", .IconPath = "", .Reihenfolge = 113, .Typ = "T", .KategorieNr = "I13", .Ausblenden = False, .Dateiordner = "Preview\Subunternehmer", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Kalkulation", .IconPath = "", .Reihenfolge = 114, .Typ = "T", .KategorieNr = "I14", .Ausblenden = False, .Dateiordner = "Preview\Kalkulation", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_EFBPreisblatt", .IconPath = "", .Reihenfolge = 115, .Typ = "T", .KategorieNr = "I15", .Ausblenden = False, .Dateiordner = "Preview\EFBPreisblatt", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Deckungsbeitrag", .IconPath = "", .Reihenfolge = 116, .Typ = "T", .KategorieNr = "I16", .Ausblenden = False, .Dateiordner = "Preview\Deckungsbeitrag", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Beteiligtenliste", .IconPath = "", .Reihenfolge = 117, .Typ = "T", .KategorieNr = "I17", .Ausblenden = False, .Dateiordner = "Preview\Beteiligtenliste", .SortierungBarcodeDrucken = 0})

                    ' The numbering jumps here from 17 to 50. KategorieNr runs from I50 to I60 and
                    ' Reihenfolge from 150 to 160, leaving 118 to 149 unused between the two
                    ' groups. Folders in this group are single names and do not sit under Preview.
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Notiz", .IconPath = "", .Reihenfolge = 150, .Typ = "D", .KategorieNr = "I50", .Ausblenden = False, .Dateiordner = "Journal", .SortierungBarcodeDrucken = 0})
                    ' Telefonnotiz and Besuch are the only two entries with no Dateiordner text,
                    ' so code that builds paths from this field gets no sub folder name for them.
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Telefonnotiz", .IconPath = "", .Reihenfolge = 151, .Typ = "T", .KategorieNr = "I51", .Ausblenden = False, .Dateiordner = "", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Sprachnotiz", .IconPath = "", .Reihenfolge = 152, .Typ = "D", .KategorieNr = "I52", .Ausblenden = False, .Dateiordner = "Sprachnotizen", .SortierungBarcodeDrucken = 0})
                    ' The name has a hyphen, unlike the enum member OPMahnung. Title matching uses
                    ' "OP-Mahnung" from GetKategorieTitelPrefix.
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_OP-Mahnung", .IconPath = "", .Reihenfolge = 153, .Typ = "T", .KategorieNr = "I53", .Ausblenden = False, .Dateiordner = "Mahnungen", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Bild", .IconPath = "", .Reihenfolge = 154, .Typ = "D", .KategorieNr = "I54", .Ausblenden = False, .Dateiordner = "Bilder", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Mail", .IconPath = "", .Reihenfolge = 155, .Typ = "D", .KategorieNr = "I55", .Ausblenden = False, .Dateiordner = "EMail", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Brief", .IconPath = "", .Reihenfolge = 156, .Typ = "T", .KategorieNr = "I56", .Ausblenden = False, .Dateiordner = "Briefe", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Bautagebuch", .IconPath = "", .Reihenfolge = 157, .Typ = "D", .KategorieNr = "I57", .Ausblenden = False, .Dateiordner = "Bautagebücher", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_Besuch", .IconPath = "", .Reihenfolge = 158, .Typ = "T", .KategorieNr = "I58", .Ausblenden = False, .Dateiordner = "", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_CAD", .IconPath = "", .Reihenfolge = 159, .Typ = "D", .KategorieNr = "I59", .Ausblenden = False, .Dateiordner = "WinCAD", .SortierungBarcodeDrucken = 0})
                    .Add(New ArchivKategorie With {.Bezeichnung = "INT_DokumentAusDokuApp", .IconPath = "", .Reihenfolge = 160, .Typ = "D", .KategorieNr = "I60", .Ausblenden = False, .Dateiordner = "DokuApp", .SortierungBarcodeDrucken = 0})
                End With
            End If
            ' Every read after the first returns this same instance. Entries added or altered by a
            ' caller also reach UpdateDB, since UpdateDB reads the list through this property.
            Return _InterneKategorien
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Writes the internal categories defined above to the database when the stored internal
    ''' categories differ from them in number.
    ''' </summary>
    Public Shared Sub UpdateDB()
        Try
            Dim errMsg = ""

            ' errMsg starts empty so that the test below can tell whether the read reported a
            ' problem. The same category art, Intern, is passed here and again when writing, so
            ' both counts refer to one kind of category.
            Dim dbKategorien = ProjektData.GetArchivKategorien(ArchivKategorie.EnumKategorieArt.Intern, errMsg)
            ' If reading the categories fails, errMsg is set and nothing is written.
            If String.IsNullOrEmpty(errMsg) Then
                ' Only the number of entries is compared. A changed name, folder or order in the
                ' list below is written only if the count in the database also differs from the
                ' count here.
                If dbKategorien.Count <> InterneKategorien.Count Then
                    ' Worked count: the list above holds 29 entries, 18 from I00 to I17 and 11
                    ' from I50 to I60. If the database already holds 29 internal categories,
                    ' nothing is written even when a folder name here has changed. If it holds 28,
                    ' the full list of 29 is passed.
                    ProjektData.SetArchivKategorien(InterneKategorien, ArchivKategorie.EnumKategorieArt.Intern)
                End If
            End If
        Catch ex As Exception
            ' Any error is shown in a dialog and not passed on, so callers cannot tell whether the
            ' update ran.
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub
End Class
End Namespace
