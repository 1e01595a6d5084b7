' Maps PrjVormaske objects to and from two tables, Vormaske and Vormaske2, in the database named
' by DBName. Each Vormaske row is joined to its Vormaske2 companion by PrjNr = PrjNr2. The column
' lists drive SQL text for select, insert and update, which is built on first use and then cached,
' and CreateEntityFromDataReader reads each joined row back through the alias-prefixed column
' names that the select produces. Reads go through the private GetList, which puts the shared
' select in front of a where clause from the caller; writes touch Vormaske first and then insert
' or update the matching Vormaske2 row. Every public method reports failures through its ByRef
' error-message argument instead of throwing, and clears that argument to an empty string at the
' start.
Imports Common.VB.Classes

Namespace DataClasses
   Public Class PrjVormaskeRepository

#Region "Variables"

      ''' <summary>
      ''' Data-access object supplied by the constructor. Every query, table-name lookup and command
      ''' goes through it, so all SQL-building properties and methods depend on it being set.
      ''' </summary>
      Private _DA As DataAccess

#End Region


      ''' <summary>
      ''' Takes the DataAccess instance used for all database work. Nothing checks pDA here, so a
      ''' Nothing value only shows up later, as an exception caught inside whichever public method
      ''' first touches DA.
      ''' </summary>
      Sub New(pDA As DataAccess)

         _DA = pDA

      End Sub


#Region "Properties"

      ''' <summary>
      ''' Private accessor for _DA; the SQL builders and the data methods reach the object only
      ''' through this property.
      ''' </summary>
      Private ReadOnly Property DA As DataAccess
         Get
            Return _DA
         End Get
      End Property

      ''' <summary>
      ''' Column names of the Vormaske table, in the order used to build the insert, update and
      ''' select text. The list is created on first access and held in a Static local of a Shared
      ''' property, so a single instance is handed to every caller; changing the returned list would
      ''' change the SQL that any repository instance builds afterwards. Entries containing a space,
      ''' such as "Technischer Leiter", are bracketed in SQL and turned into underscored parameter
      ''' names.
      ''' </summary>
      Public Shared ReadOnly Property DBColumns() As List(Of String)
         Get
            ' Nothing until the first read; the check below fills it exactly once.
            Static DBColumnList As List(Of String) = Nothing

            If IsNothing(DBColumnList) Then
               DBColumnList = New List(Of String) From {"RecordNr", "PrjNr", "PrjSuchbegriff", "PrjBezeichnung", "PrjEDatum", "PrjEName",
                     "PrjBDatum", "PrjBName", "Status", "Erledigt", "Lohngruppe", "Materialgruppe", "Fremdgruppe", "HNr", "HAnrede",
                     "HName1", "HName2", "HName3", "HName4", "HStraße", "HNKZ", "HPLZ", "HOrt", "HTelefon", "HTelefon2", "HFax", "BNr", "BAdresse", "AngebotAdresse",
                     "RechnungsAdresse", "ArchAdresse", "AufbestAdresse", "Bestellzeichen", "AnschreibenAngebot", "SchlußtextAngebot",
                     "AnschreibenAuftragsbest", "SchlußtextAuftragsbest", "AnschreibenRechnung", "SchlußtextRechnung", "MWSt",
                     "Werbezeilen1", "Werbezeilen2", "Endwert", "RechnungsNr", "RechnungsDatum", "GutschriftNr", "ZBedSkontoZeit",
                     "ZBedSkonto", "ZBedFrist", "ZBedText", "LBed", "AuszuführendeArbeiten", "Lieferung", "Material", "Zeit", "Bemerkung",
                     "Fahrtpauschale", "PosStart", "PosErhöhen", "TitelStart", "TitelErhöhen", "GewerkStart", "GewerkErhöhen", "LosStart",
                     "LosErhöhen", "AutoNr", "GAEBIMPOFile", "Wiedervorlage", "Technischer Leiter", "Projektart", "Auftragseingang",
                     "AusführungGeplantVon", "AusführungGeplantBis", "AbnahmeAm", "AusführungIstVon", "AusführungIstBis", "Volumen",
                     "Angebotsabgabe", "Zuschlagsfrist", "Wetterabhängig", "DruckNotizAngebot", "DruckNotizAuftragsbest", "DruckNotizRechnung",
                     "AuslBetrag", "AuslBerechnung", "LohnMatgruppenausLV", "Sachbearbeiter", "Rundung", "Streckenpreis", "DBVersion",
                     "KorrekturNotwendig", "Gebäudebezeichnung", "Verfügungsbetrag", "SAPAngebotsNr", "AnsprechpartnerNr",
                     "Kontierungsobjekt", "LetztenPreisVerwenden", "Musterprojekt", "Gebäudetyp", "ProjektGesperrt", "ZeitZuschlag",
                     "Projektgruppe", "GewaehrleistungProz", "GewaehrleistungBez", "GewaehrleistungDatum", "MareonJobERP", "MareonEP",
                     "AnschreibenDeckblattAngebot", "AnschreibenDeckblattRechnung", "Privatkunde", "AktVariante", "HStadtteil",
                     "Kostenstelle", "ObjektwertPlan", "KurztextWV", "LieferDatum", "HMobil",
                     "AnschreibenDeckblattAuftragsbest", "AngebotGueltigDatum", "MareonUNR", "MareonSubUNR", "MareonPN", "MareonSchaetzkosten",
                     "MareonChangeDate", "MareonInvoiceNr", "MareonAuftragsart"}
            End If

            Return DBColumnList
         End Get
      End Property

      ''' <summary>
      ''' Column names of Vormaske2, the companion table joined on PrjNr2. RecordNr2 is its own key
      ''' and is dropped from the insert and update text, while PrjNr2 links the row to
      ''' Vormaske.PrjNr. Like DBColumns, the list is built once and shared, so the returned list
      ''' must not be modified.
      ''' </summary>
      Public Shared ReadOnly Property DBColumns2() As List(Of String)
         Get
            Static DBColumnList2 As List(Of String) = Nothing

            If IsNothing(DBColumnList2) Then
               DBColumnList2 = New List(Of String) From {"RecordNr2", "PrjNr2", "Synchronisierung", "IstSynchronisiert", "HEMail", "HMobil2",
                     "WartungPrjNr", "WartungsProjekt", "WartungsIntervall", "WartungsErinnerungTageVor", "WartungFolgeDatum", "WartungAuftrNr", "ArbAufDruckDatum",
                     "VarPrjSpez"}
            End If

            Return DBColumnList2
         End Get
      End Property

      ''' <summary>
      ''' Database name passed to DA with every call, and combined with TableName or TableName2
      ''' through DA.GetTableName to get the physical table names.
      ''' </summary>
      Public Shared ReadOnly Property DBName() As String
         Get
            Return "Projek"
         End Get
      End Property

      ''' <summary>
      ''' Parameterised insert for Vormaske, built on first use and cached in a Static local.
      ''' Because the property is not Shared, the cache lives per repository instance, so each new
      ''' repository builds the text once with its own DA. RecordNr appears in neither the column
      ''' list nor the value list, so callers must drop RecordNr from their parameter dictionary, as
      ''' Insert does.
      ''' </summary>
      Private ReadOnly Property SQLInsertString() As String
         Get
            ' An empty string marks the cache as not yet built.
            Static strSQLInsertString As String = ""

            If String.IsNullOrEmpty(strSQLInsertString) Then
               Dim sb As New Text.StringBuilder         'SQL-String
               Dim cols As New List(Of String)     'Liste mit Spalten der SQL-Tabelle ohne RecordNr - wird unten aufgebaut

               'Spaltennamen der Tabelle in "cols" kopieren:
               cols.AddRange(DBColumns)              'neue Liste mit allen Spaltennamen
               ' RecordNr is never written by the insert. Insert removes the same key from its
               ' parameter dictionary, so the placeholders and the parameters stay in step.
               cols.Remove("RecordNr")            'Spalte RecordNr entfernen
               Dim params As New List(Of String)
               ' Worked example: the column "Technischer Leiter" becomes the parameter
               ' @Technischer_Leiter, which is why CreateParamsDictFromEntity stores that value
               ' under the key "Technischer_Leiter". Inside the brackets, column names keep their
               ' original spelling.
               cols.ForEach(Sub(col) params.Add(col.Replace(" ", "_").Replace("-", "_"))) 'Werden als SQL-Parameter verwendet - dürfen also keine Zeichen enthalten, die in Parameternamen nicht erlaubt sind
               'SQL-String aufbauen:
               sb.Append("insert into " + DA.GetTableName(DBName, TableName))
               ' The column list and the parameter list come from the same cols in the same order,
               ' so the n-th column always lines up with the n-th parameter.
               sb.Append(" ([" + String.Join("], [", cols) + "])")        'erzeugt: insert into tabelle1 (spalte1, spalte2...
               sb.Append(" values (@" + String.Join(", @", params) + ")") 'erzeugt: insert into tabelle1 (spalte1, spalte2 ... values (@spalte1, @spalte2 ... ;(@ als Wildcard für Wert wird später ersetzt)
               strSQLInsertString = sb.ToString
            End If

            Return strSQLInsertString
         End Get
      End Property

      ''' <summary>
      ''' Built the same way as SQLInsertString, but for Vormaske2 and without RecordNr2. PrjNr2
      ''' stays in the list and is filled from the entity's PrjRepNr by CreateParamsDictFromEntity2.
      ''' The text is cached per instance.
      ''' </summary>
      Private ReadOnly Property SQLInsertString2() As String
         Get
            Static strSQLInsertString2 As String = ""

            If String.IsNullOrEmpty(strSQLInsertString2) Then
               Dim sb As New Text.StringBuilder         'SQL-String
               Dim cols As New List(Of String)     'Liste mit Spalten der SQL-Tabelle ohne RecordNr2 - wird unten aufgebaut

               'Spaltennamen der Tabelle in "cols" kopieren:
               cols.AddRange(DBColumns2)              'neue Liste mit allen Spaltennamen
               cols.Remove("RecordNr2")            'Spalte RecordNr2 entfernen
               Dim params As New List(Of String)
               cols.ForEach(Sub(col) params.Add(col.Replace(" ", "_").Replace("-", "_"))) 'Werden als SQL-Parameter verwendet - dürfen also keine Zeichen enthalten, die in Parameternamen nicht erlaubt sind
               'SQL-String aufbauen:
               sb.Append("insert into " + DA.GetTableName(DBName, TableName2))
               sb.Append(" ([" + String.Join("], [", cols) + "])")        'erzeugt: insert into tabelle1 (spalte1, spalte2...
               sb.Append(" values (@" + String.Join(", @", params) + ")") 'erzeugt: insert into tabelle1 (spalte1, spalte2 ... values (@spalte1, @spalte2 ... ;(@ als Wildcard für Wert wird später ersetzt)
               strSQLInsertString2 = sb.ToString
            End If

            Return strSQLInsertString2
         End Get
      End Property

      ''' <summary>
      ''' Select text shared by all reads. It lists every Vormaske and Vormaske2 column, each
      ''' renamed to its table alias followed directly by the column name, over a left join on PrjNr
      ''' = PrjNr2. It contains no where clause; GetList appends one. The text is cached per
      ''' instance after the first build.
      ''' </summary>
      Private ReadOnly Property SQLSelectString() As String
         Get
            Static strSQLSelectString As String = ""

            If String.IsNullOrEmpty(strSQLSelectString) Then

               Dim sb As New Text.StringBuilder

               sb.Append("select ")
               ' Example: the column PrjNr is emitted as PrjVor.[PrjNr] as [PrjVorPrjNr], and
               ' "Technischer Leiter" as PrjVor.[Technischer Leiter] as [PrjVorTechnischer
               ' Leiter]. CreateEntityFromDataReader looks up exactly these joined-together names.
               DBColumns.ForEach(Sub(strCol) sb.Append(TableAlias + ".[" + strCol + "] as [" + TableAlias + strCol + "], "))     'erzeugt: select col1 as tabelle1_col1, col2 as tabelle1_col2 ..
               ' Vormaske2 columns get the PrjVor2 prefix, so HEMail becomes [PrjVor2HEMail].
               ' Because of the left join, a Vormaske row without a companion row returns database
               ' nulls for all of these columns, and those nulls are what the entity mapper's
               ' DataAccess conversions receive.
               DBColumns2.ForEach(Sub(strCol) sb.Append(TableAlias2 + ".[" + strCol + "] as [" + TableAlias2 + strCol + "], "))     'erzeugt: select col1 as tabelle1_col1, col2 as tabelle1_col2 ..

               ' Each column added a trailing ", ". Removing the last two characters ends the
               ' column list cleanly before the from clause.
               sb.Remove(sb.Length - 2, 2)             'letzes Komma entfernen
               sb.Append(" from " + DA.GetTableName(DBName, TableName) + " as " + TableAlias)      'erzeugt: select col1 as tabelle1_col1, col2 as tabelle1_col2 .. from tabelle1 as tabelle1
               sb.Append(" left join " + DA.GetTableName(DBName, TableName2) + " as " + TableAlias2)      'erzeugt: select col1 as tabelle1_col1, col2 as tabelle1_col2 .. from tabelle1 as tabelle1 left join tabelle2 as tabelle2
               ' The join condition links the tables by project number. A Vormaske row with
               ' several Vormaske2 rows of the same PrjNr2 appears once per match in the result.
               sb.Append(" on " + TableAlias + ".PrjNr = " + TableAlias2 + ".PrjNr2")      'erzeugt: select col1 as tabelle1_col1, col2 as tabelle1_col2 .. from tabelle1 as tabelle1 left join tabelle2 as tabelle2 on tabelle1.col1=tabelle2.col1

               strSQLSelectString = sb.ToString
            End If

            Return strSQLSelectString
         End Get
      End Property

      Private ReadOnly Property SQLUpdateString() As String
         Get
            Static strSQLUpdateString As String = ""

            If String.IsNullOrEmpty(strSQLUpdateString) Then
               Dim sb As New Text.StringBuilder         'SQL-String
               Dim cols As New List(Of String)     'Liste mit Spalten der SQL-Tabelle ohne RecordNr - wird unten aufgebaut

               'Spaltennamen der Tabelle in "cols" kopieren:
               cols.AddRange(DBColumns)              'neue Liste mit allen Spaltennamen
               cols.Remove("RecordNr")            'Spalte RecordNr entfernen

               'SQL-String aufbauen:
               sb.Append("update " + DA.GetTableName(DBName, TableName) + " set ")
               ' Worked example: "Technischer Leiter" yields [Technischer
               ' Leiter]=@Technischer_Leiter. This is the same underscore mapping the insert uses,
               ' so one parameter dictionary serves both statements.
               cols.ForEach(Sub(strColName) sb.Append("[" + strColName + "]=@" + strColName.Replace(" ", "_").Replace("-", "_") + ", "))
               'erzeugt: update tabelle1 set spalte1=@spalte1, spalte2=@spalte2 ...;(@ als Wildcard für Wert wird später ersetzt)
               sb.Remove(sb.Length - 2, 2)         'letzes Komma entfernen

               strSQLUpdateString = sb.ToString
            End If

            Return strSQLUpdateString
         End Get
      End Property

      Private ReadOnly Property SQLUpdateString2() As String
         Get
            Static strSQLUpdateString2 As String = ""

            If String.IsNullOrEmpty(strSQLUpdateString2) Then
               Dim sb As New Text.StringBuilder         'SQL-String
               Dim cols As New List(Of String)     'Liste mit Spalten der SQL-Tabelle ohne RecordNr2 - wird unten aufgebaut

               'Spaltennamen der Tabelle in "cols" kopieren:
               cols.AddRange(DBColumns2)              'neue Liste mit allen Spaltennamen
               cols.Remove("RecordNr2")            'Spalte RecordNr2 entfernen

               'SQL-String aufbauen:
               sb.Append("update " + DA.GetTableName(DBName, TableName2) + " set ")
               cols.ForEach(Sub(strColName) sb.Append("[" + strColName + "]=@" + strColName.Replace(" ", "_").Replace("-", "_") + ", "))
               'erzeugt: update tabelle1 set spalte1=@spalte1, spalte2=@spalte2 ...;(@ als Wildcard für Wert wird später ersetzt)
               sb.Remove(sb.Length - 2, 2)         'letzes Komma entfernen

               strSQLUpdateString2 = sb.ToString
            End If

            Return strSQLUpdateString2
         End Get
      End Property

      ''' <summary>
      ''' Alias of Vormaske in the select. It also prefixes every result column name, so it must
      ''' stay in step with CreateEntityFromDataReader and with the where clauses built in
      ''' GetByPrjNr, GetByRecordNr and GetListByStatus.
      ''' </summary>
      Friend Shared ReadOnly Property TableAlias() As String
         Get
            Return "PrjVor"
         End Get
      End Property
      ''' <summary>
      ''' Alias of Vormaske2 in the join, and the prefix of its result columns.
      ''' </summary>
      Friend Shared ReadOnly Property TableAlias2() As String
         Get
            Return "PrjVor2"
         End Get
      End Property

      ''' <summary>
      ''' Logical table name, resolved through DA.GetTableName together with DBName.
      ''' </summary>
      Public Shared ReadOnly Property TableName() As String
         Get
            Return "Vormaske"
         End Get
      End Property
      ''' <summary>
      ''' Companion table. Insert and Update add a row here only when no row with that project
      ''' number exists yet.
      ''' </summary>
      Public Shared ReadOnly Property TableName2() As String
         Get
            Return "Vormaske2"
         End Get
      End Property

#End Region


#Region "Methods"

      ''' <summary>
      ''' Turns one row of SQLSelectString's result into a PrjVormaske. It is Shared and Friend and
      ''' is handed to DA.DBSelect as a delegate by GetList, so it runs once per row. Each lookup
      ''' key is the alias plus the column name; for example, TableAlias + "MWSt" reads the column
      ''' PrjVorMWSt. If a column is renamed in DBColumns without changing its line here, the reader
      ''' lookup for the old name throws.
      ''' </summary>
      Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As PrjVormaske

         Dim objPrjVormaske As New PrjVormaske

         ' Values go through DataAccess.CInt, CStr, CDate, CDbl and CBool rather than direct
         ' casts, so how database nulls from the left join end up in the entity depends on those
         ' helpers.
         objPrjVormaske.RecordNr = DataAccess.CInt(pDataReader(TableAlias + "RecordNr"))
         ' The PrjNr column fills the PrjRepNr property. When saving, that same property is
         ' written back to both PrjNr and PrjNr2.
         objPrjVormaske.PrjRepNr = DataAccess.CStr(pDataReader(TableAlias + "PrjNr"))
         objPrjVormaske.Suchbegriff = DataAccess.CStr(pDataReader(TableAlias + "PrjSuchbegriff"))
         objPrjVormaske.Bezeichnung = DataAccess.CStr(pDataReader(TableAlias + "PrjBezeichnung"))
         objPrjVormaske.EDatum = DataAccess.CDate(pDataReader(TableAlias + "PrjEDatum"))
         objPrjVormaske.EName = DataAccess.CStr(pDataReader(TableAlias + "PrjEName"))
         objPrjVormaske.BDatum = DataAccess.CDate(pDataReader(TableAlias + "PrjBDatum"))
         objPrjVormaske.BName = DataAccess.CStr(pDataReader(TableAlias + "PrjBName"))
         objPrjVormaske.Status = DataAccess.CStr(pDataReader(TableAlias + "Status"))
         objPrjVormaske.Erledigt = DataAccess.CStr(pDataReader(TableAlias + "Erledigt"))
         objPrjVormaske.Lohngruppe = DataAccess.CInt(pDataReader(TableAlias + "Lohngruppe"))
         objPrjVormaske.Materialgruppe = DataAccess.CInt(pDataReader(TableAlias + "Materialgruppe"))
         objPrjVormaske.Fremdgruppe = DataAccess.CInt(pDataReader(TableAlias + "Fremdgruppe"))
         objPrjVormaske.HNr = DataAccess.CStr(pDataReader(TableAlias + "HNr"))
         objPrjVormaske.HAnrede = DataAccess.CStr(pDataReader(TableAlias + "HAnrede"))
         objPrjVormaske.HName1 = DataAccess.CStr(pDataReader(TableAlias + "HName1"))
         objPrjVormaske.HName2 = DataAccess.CStr(pDataReader(TableAlias + "HName2"))
         objPrjVormaske.HName3 = DataAccess.CStr(pDataReader(TableAlias + "HName3"))
         objPrjVormaske.HName4 = DataAccess.CStr(pDataReader(TableAlias + "HName4"))
         objPrjVormaske.HStraße = DataAccess.CStr(pDataReader(TableAlias + "HStraße"))
         objPrjVormaske.HNKZ = DataAccess.CStr(pDataReader(TableAlias + "HNKZ"))
         objPrjVormaske.HPLZ = DataAccess.CStr(pDataReader(TableAlias + "HPLZ"))
         objPrjVormaske.HOrt = DataAccess.CStr(pDataReader(TableAlias + "HOrt"))
         objPrjVormaske.HTelefon = DataAccess.CStr(pDataReader(TableAlias + "HTelefon"))
         objPrjVormaske.HTelefon2 = DataAccess.CStr(pDataReader(TableAlias + "HTelefon2"))
         objPrjVormaske.HFax = DataAccess.CStr(pDataReader(TableAlias + "HFax"))
         objPrjVormaske.BNr = DataAccess.CStr(pDataReader(TableAlias + "BNr"))
         objPrjVormaske.BAdresse = DataAccess.CStr(pDataReader(TableAlias + "BAdresse"))
         objPrjVormaske.AngebotAdresse = DataAccess.CStr(pDataReader(TableAlias + "AngebotAdresse"))
         objPrjVormaske.RechnungsAdresse = DataAccess.CStr(pDataReader(TableAlias + "RechnungsAdresse"))
         objPrjVormaske.ArchAdresse = DataAccess.CStr(pDataReader(TableAlias + "ArchAdresse"))
         objPrjVormaske.AufbestAdresse = DataAccess.CStr(pDataReader(TableAlias + "AufbestAdresse"))
         objPrjVormaske.Bestellzeichen = DataAccess.CStr(pDataReader(TableAlias + "Bestellzeichen"))
         objPrjVormaske.AnschreibenAngebot = DataAccess.CStr(pDataReader(TableAlias + "AnschreibenAngebot"))
         objPrjVormaske.SchlußtextAngebot = DataAccess.CStr(pDataReader(TableAlias + "SchlußtextAngebot"))
         objPrjVormaske.AnschreibenAuftragsbest = DataAccess.CStr(pDataReader(TableAlias + "AnschreibenAuftragsbest"))
         objPrjVormaske.SchlußtextAuftragsbest = DataAccess.CStr(pDataReader(TableAlias + "SchlußtextAuftragsbest"))
         objPrjVormaske.AnschreibenRechnung = DataAccess.CStr(pDataReader(TableAlias + "AnschreibenRechnung"))
         objPrjVormaske.SchlußtextRechnung = DataAccess.CStr(pDataReader(TableAlias + "SchlußtextRechnung"))
         objPrjVormaske.MWSt = DataAccess.CDbl(pDataReader(TableAlias + "MWSt"))
         objPrjVormaske.Werbezeilen1 = DataAccess.CBool(pDataReader(TableAlias + "Werbezeilen1"))
         objPrjVormaske.Werbezeilen2 = DataAccess.CBool(pDataReader(TableAlias + "Werbezeilen2"))
         objPrjVormaske.Endwert = DataAccess.CDbl(pDataReader(TableAlias + "Endwert"))
         objPrjVormaske.RechnungsNr = DataAccess.CStr(pDataReader(TableAlias + "RechnungsNr"))
         objPrjVormaske.RechnungsDatum = DataAccess.CDate(pDataReader(TableAlias + "RechnungsDatum"))
         objPrjVormaske.GutschriftNr = DataAccess.CStr(pDataReader(TableAlias + "GutschriftNr"))
         objPrjVormaske.ZBedSkontoZeit = DataAccess.CInt(pDataReader(TableAlias + "ZBedSkontoZeit"))
         objPrjVormaske.ZBedSkonto = DataAccess.CDbl(pDataReader(TableAlias + "ZBedSkonto"))
         objPrjVormaske.ZBedFrist = DataAccess.CInt(pDataReader(TableAlias + "ZBedFrist"))
         objPrjVormaske.ZBedText = DataAccess.CStr(pDataReader(TableAlias + "ZBedText"))
         objPrjVormaske.LBed = DataAccess.CStr(pDataReader(TableAlias + "LBed"))
         objPrjVormaske.AuszuführendeArbeiten = DataAccess.CStr(pDataReader(TableAlias + "AuszuführendeArbeiten"))
         objPrjVormaske.Lieferung = DataAccess.CStr(pDataReader(TableAlias + "Lieferung"))
         objPrjVormaske.Material = DataAccess.CStr(pDataReader(TableAlias + "Material"))
         objPrjVormaske.Zeit = DataAccess.CStr(pDataReader(TableAlias + "Zeit"))
         objPrjVormaske.Bemerkung = DataAccess.CStr(pDataReader(TableAlias + "Bemerkung"))
         objPrjVormaske.Fahrtpauschale = DataAccess.CBool(pDataReader(TableAlias + "Fahrtpauschale"))
         objPrjVormaske.PosStart = DataAccess.CStr(pDataReader(TableAlias + "PosStart"))
         objPrjVormaske.PosErhöhen = DataAccess.CStr(pDataReader(TableAlias + "PosErhöhen"))
         objPrjVormaske.TitelStart = DataAccess.CStr(pDataReader(TableAlias + "TitelStart"))
         objPrjVormaske.TitelErhöhen = DataAccess.CStr(pDataReader(TableAlias + "TitelErhöhen"))
         objPrjVormaske.GewerkStart = DataAccess.CStr(pDataReader(TableAlias + "GewerkStart"))
         objPrjVormaske.GewerkErhöhen = DataAccess.CStr(pDataReader(TableAlias + "GewerkErhöhen"))
         objPrjVormaske.LosStart = DataAccess.CStr(pDataReader(TableAlias + "LosStart"))
         objPrjVormaske.LosErhöhen = DataAccess.CStr(pDataReader(TableAlias + "LosErhöhen"))
         objPrjVormaske.AutoNr = DataAccess.CBool(pDataReader(TableAlias + "AutoNr"))
         objPrjVormaske.GAEBIMPOFile = DataAccess.CStr(pDataReader(TableAlias + "GAEBIMPOFile"))
         objPrjVormaske.Wiedervorlage = DataAccess.CDate(pDataReader(TableAlias + "Wiedervorlage"))
         ' This column name contains a space and is read through the bracketed alias
         ' [PrjVorTechnischer Leiter]; the property uses an underscore instead.
         objPrjVormaske.Technischer_Leiter = DataAccess.CStr(pDataReader(TableAlias + "Technischer Leiter"))
         objPrjVormaske.Projektart = DataAccess.CStr(pDataReader(TableAlias + "Projektart"))
         objPrjVormaske.Auftragseingang = DataAccess.CDate(pDataReader(TableAlias + "Auftragseingang"))
         objPrjVormaske.AusführungGeplantVon = DataAccess.CDate(pDataReader(TableAlias + "AusführungGeplantVon"))
         objPrjVormaske.AusführungGeplantBis = DataAccess.CDate(pDataReader(TableAlias + "AusführungGeplantBis"))
         objPrjVormaske.AbnahmeAm = DataAccess.CDate(pDataReader(TableAlias + "AbnahmeAm"))
         objPrjVormaske.AusführungIstVon = DataAccess.CDate(pDataReader(TableAlias + "AusführungIstVon"))
         objPrjVormaske.AusführungIstBis = DataAccess.CDate(pDataReader(TableAlias + "AusführungIstBis"))
         objPrjVormaske.Volumen = DataAccess.CDbl(pDataReader(TableAlias + "Volumen"))
         objPrjVormaske.Angebotsabgabe = DataAccess.CDate(pDataReader(TableAlias + "Angebotsabgabe"))
         objPrjVormaske.Zuschlagsfrist = DataAccess.CDate(pDataReader(TableAlias + "Zuschlagsfrist"))
         objPrjVormaske.Wetterabhängig = DataAccess.CInt(pDataReader(TableAlias + "Wetterabhängig"))
         objPrjVormaske.DruckNotizAngebot = DataAccess.CStr(pDataReader(TableAlias + "DruckNotizAngebot"))
         objPrjVormaske.DruckNotizAuftragsbest = DataAccess.CStr(pDataReader(TableAlias + "DruckNotizAuftragsbest"))
         objPrjVormaske.DruckNotizRechnung = DataAccess.CStr(pDataReader(TableAlias + "DruckNotizRechnung"))
         objPrjVormaske.AuslBetrag = DataAccess.CDbl(pDataReader(TableAlias + "AuslBetrag"))
         objPrjVormaske.AuslBerechnung = DataAccess.CInt(pDataReader(TableAlias + "AuslBerechnung"))
         objPrjVormaske.LohnMatgruppenausLV = DataAccess.CBool(pDataReader(TableAlias + "LohnMatgruppenausLV"))
         objPrjVormaske.Sachbearbeiter = DataAccess.CStr(pDataReader(TableAlias + "Sachbearbeiter"))
         objPrjVormaske.Rundung = DataAccess.CInt(pDataReader(TableAlias + "Rundung"))
         objPrjVormaske.Streckenpreis = DataAccess.CBool(pDataReader(TableAlias + "Streckenpreis"))
         objPrjVormaske.DBVersion = DataAccess.CStr(pDataReader(TableAlias + "DBVersion"))
         objPrjVormaske.KorrekturNotwendig = DataAccess.CInt(pDataReader(TableAlias + "KorrekturNotwendig"))
         objPrjVormaske.Gebäudebezeichnung = DataAccess.CStr(pDataReader(TableAlias + "Gebäudebezeichnung"))
         objPrjVormaske.Verfügungsbetrag = DataAccess.CDbl(pDataReader(TableAlias + "Verfügungsbetrag"))
         objPrjVormaske.SAPAngebotsNr = DataAccess.CStr(pDataReader(TableAlias + "SAPAngebotsNr"))
         objPrjVormaske.AnsprechpartnerNr = DataAccess.CInt(pDataReader(TableAlias + "AnsprechpartnerNr"))
         objPrjVormaske.Kontierungsobjekt = DataAccess.CStr(pDataReader(TableAlias + "Kontierungsobjekt"))
         objPrjVormaske.LetztenPreisVerwenden = DataAccess.CBool(pDataReader(TableAlias + "LetztenPreisVerwenden"))
         objPrjVormaske.Musterprojekt = DataAccess.CBool(pDataReader(TableAlias + "Musterprojekt"))
         objPrjVormaske.Gebäudetyp = DataAccess.CInt(pDataReader(TableAlias + "Gebäudetyp"))
         objPrjVormaske.ProjektGesperrt = DataAccess.CBool(pDataReader(TableAlias + "ProjektGesperrt"))
         objPrjVormaske.ZeitZuschlag = DataAccess.CDbl(pDataReader(TableAlias + "ZeitZuschlag"))
         objPrjVormaske.Projektgruppe = DataAccess.CStr(pDataReader(TableAlias + "Projektgruppe"))
         objPrjVormaske.GewaehrleistungProz = DataAccess.CDbl(pDataReader(TableAlias + "GewaehrleistungProz"))
         objPrjVormaske.GewaehrleistungBez = DataAccess.CStr(pDataReader(TableAlias + "GewaehrleistungBez"))
         objPrjVormaske.GewaehrleistungDatum = DataAccess.CDate(pDataReader(TableAlias + "GewaehrleistungDatum"))
         objPrjVormaske.MareonJobERP = DataAccess.CStr(pDataReader(TableAlias + "MareonJobERP"))
         objPrjVormaske.MareonEP = DataAccess.CStr(pDataReader(TableAlias + "MareonEP"))
         objPrjVormaske.AnschreibenDeckblattAngebot = DataAccess.CStr(pDataReader(TableAlias + "AnschreibenDeckblattAngebot"))
         objPrjVormaske.AnschreibenDeckblattRechnung = DataAccess.CStr(pDataReader(TableAlias + "AnschreibenDeckblattRechnung"))
         objPrjVormaske.Privatkunde = DataAccess.CInt(pDataReader(TableAlias + "Privatkunde"))
         objPrjVormaske.AktVariante = DataAccess.CInt(pDataReader(TableAlias + "AktVariante"))
         objPrjVormaske.HStadtteil = DataAccess.CStr(pDataReader(TableAlias + "HStadtteil"))
         objPrjVormaske.Kostenstelle = DataAccess.CInt(pDataReader(TableAlias + "Kostenstelle"))
         objPrjVormaske.ObjektwertPlan = DataAccess.CDbl(pDataReader(TableAlias + "ObjektwertPlan"))
         objPrjVormaske.KurztextWV = DataAccess.CStr(pDataReader(TableAlias + "KurztextWV"))
         objPrjVormaske.LieferDatum = DataAccess.CDate(pDataReader(TableAlias + "LieferDatum"))
         objPrjVormaske.HMobil = DataAccess.CStr(pDataReader(TableAlias + "HMobil"))
         objPrjVormaske.AnschreibenDeckblattAuftragsbest = DataAccess.CStr(pDataReader(TableAlias + "AnschreibenDeckblattAuftragsbest"))
         objPrjVormaske.AngebotGueltigDatum = DataAccess.CDate(pDataReader(TableAlias + "AngebotGueltigDatum"))
         objPrjVormaske.MareonUNR = DataAccess.CStr(pDataReader(TableAlias + "MareonUNR"))
         objPrjVormaske.MareonSubUNR = DataAccess.CStr(pDataReader(TableAlias + "MareonSubUNR"))
         objPrjVormaske.MareonPN = DataAccess.CStr(pDataReader(TableAlias + "MareonPN"))
         objPrjVormaske.MareonSchaetzkosten = DataAccess.CDbl(pDataReader(TableAlias + "MareonSchaetzkosten"))
         objPrjVormaske.MareonChangeDate = DataAccess.CDate(pDataReader(TableAlias + "MareonChangeDate"))
         objPrjVormaske.MareonInvoiceNr = DataAccess.CStr(pDataReader(TableAlias + "MareonInvoiceNr"))
         objPrjVormaske.MareonAuftragsart = DataAccess.CInt(pDataReader(TableAlias + "MareonAuftragsart"))

         ' From here on, the values come from the Vormaske2 side of the left join and use
         ' TableAlias2. For a Vormaske row without a companion row, these are database nulls.
         objPrjVormaske.ArbAufDruckDatum = DataAccess.CDate(pDataReader(TableAlias2 + "ArbAufDruckDatum"))
         objPrjVormaske.HEMail = DataAccess.CStr(pDataReader(TableAlias2 + "HEMail"))
         objPrjVormaske.HMobil2 = DataAccess.CStr(pDataReader(TableAlias2 + "HMobil2"))
         objPrjVormaske.IstSynchronisiert = DataAccess.CBool(pDataReader(TableAlias2 + "IstSynchronisiert"))
         ' RecordNr2 is the Vormaske2 key. Insert refreshes it on the entity after saving; Update
         ' never changes it.
         objPrjVormaske.RecordNr2 = DataAccess.CInt(pDataReader(TableAlias2 + "RecordNr2"))
         objPrjVormaske.Synchronisierung = DataAccess.CBool(pDataReader(TableAlias2 + "Synchronisierung"))
         objPrjVormaske.VarPrjSpez = DataAccess.CBool(pDataReader(TableAlias2 + "VarPrjSpez"))
         objPrjVormaske.WartungAuftrNr = DataAccess.CStr(pDataReader(TableAlias2 + "WartungAuftrNr"))
         objPrjVormaske.WartungFolgeDatum = DataAccess.CDate(pDataReader(TableAlias2 + "WartungFolgeDatum"))
         objPrjVormaske.WartungPrjNr = DataAccess.CStr(pDataReader(TableAlias2 + "WartungPrjNr"))
         objPrjVormaske.WartungsErinnerungTageVor = DataAccess.CInt(pDataReader(TableAlias2 + "WartungsErinnerungTageVor"))
         objPrjVormaske.WartungsIntervall = DataAccess.CInt(pDataReader(TableAlias2 + "WartungsIntervall"))
         objPrjVormaske.WartungsProjekt = DataAccess.CBool(pDataReader(TableAlias2 + "WartungsProjekt"))

         Return objPrjVormaske

      End Function

      ''' <summary>
      ''' Builds the parameter dictionary for SQLInsertString and SQLUpdateString. Its keys mirror
      ''' the DBColumns entries, but in parameter form, with spaces and hyphens replaced by
      ''' underscores. RecordNr is included so that callers can remove it for the insert or add it
      ''' back for the update's where clause. Adding a column means matching changes here, in
      ''' DBColumns and in CreateEntityFromDataReader.
      ''' </summary>
      Private Function CreateParamsDictFromEntity(pEntity As PrjVormaske) As Dictionary(Of String, Object)

         Dim objDict As New Dictionary(Of String, Object)

         objDict.Add("RecordNr", pEntity.RecordNr)
         ' PrjNr is written from PrjRepNr, the same value CreateParamsDictFromEntity2 uses for
         ' PrjNr2; this is what keeps the two rows joined.
         objDict.Add("PrjNr", pEntity.PrjRepNr)
         objDict.Add("PrjSuchbegriff", pEntity.Suchbegriff)
         objDict.Add("PrjBezeichnung", pEntity.Bezeichnung)
         objDict.Add("PrjEDatum", pEntity.EDatum)
         objDict.Add("PrjEName", pEntity.EName)
         objDict.Add("PrjBDatum", pEntity.BDatum)
         objDict.Add("PrjBName", pEntity.BName)
         objDict.Add("Status", pEntity.Status)
         objDict.Add("Erledigt", pEntity.Erledigt)
         objDict.Add("Lohngruppe", pEntity.Lohngruppe)
         objDict.Add("Materialgruppe", pEntity.Materialgruppe)
         objDict.Add("Fremdgruppe", pEntity.Fremdgruppe)
         objDict.Add("HNr", pEntity.HNr)
         objDict.Add("HAnrede", pEntity.HAnrede)
         objDict.Add("HName1", pEntity.HName1)
         objDict.Add("HName2", pEntity.HName2)
         objDict.Add("HName3", pEntity.HName3)
         objDict.Add("HName4", pEntity.HName4)
         objDict.Add("HStraße", pEntity.HStraße)
         objDict.Add("HNKZ", pEntity.HNKZ)
         objDict.Add("HPLZ", pEntity.HPLZ)
         objDict.Add("HOrt", pEntity.HOrt)
         objDict.Add("HTelefon", pEntity.HTelefon)
         objDict.Add("HTelefon2", pEntity.HTelefon2)
         objDict.Add("HFax", pEntity.HFax)
         objDict.Add("BNr", pEntity.BNr)
         objDict.Add("BAdresse", pEntity.BAdresse)
         objDict.Add("AngebotAdresse", pEntity.AngebotAdresse)
         objDict.Add("RechnungsAdresse", pEntity.RechnungsAdresse)
         objDict.Add("ArchAdresse", pEntity.ArchAdresse)
         objDict.Add("AufbestAdresse", pEntity.AufbestAdresse)
         objDict.Add("Bestellzeichen", pEntity.Bestellzeichen)
         objDict.Add("AnschreibenAngebot", pEntity.AnschreibenAngebot)
         objDict.Add("SchlußtextAngebot", pEntity.SchlußtextAngebot)
         objDict.Add("AnschreibenAuftragsbest", pEntity.AnschreibenAuftragsbest)
         objDict.Add("SchlußtextAuftragsbest", pEntity.SchlußtextAuftragsbest)
         objDict.Add("AnschreibenRechnung", pEntity.AnschreibenRechnung)
         objDict.Add("SchlußtextRechnung", pEntity.SchlußtextRechnung)
         objDict.Add("MWSt", pEntity.MWSt)
         objDict.Add("Werbezeilen1", pEntity.Werbezeilen1)
         objDict.Add("Werbezeilen2", pEntity.Werbezeilen2)
         objDict.Add("Endwert", pEntity.Endwert)
         objDict.Add("RechnungsNr", pEntity.RechnungsNr)
         objDict.Add("RechnungsDatum", pEntity.RechnungsDatum)
         objDict.Add("GutschriftNr", pEntity.GutschriftNr)
         objDict.Add("ZBedSkontoZeit", pEntity.ZBedSkontoZeit)
         objDict.Add("ZBedSkonto", pEntity.ZBedSkonto)
         objDict.Add("ZBedFrist", pEntity.ZBedFrist)
         objDict.Add("ZBedText", pEntity.ZBedText)
         objDict.Add("LBed", pEntity.LBed)
         objDict.Add("AuszuführendeArbeiten", pEntity.AuszuführendeArbeiten)
         objDict.Add("Lieferung", pEntity.Lieferung)
         objDict.Add("Material", pEntity.Material)
         objDict.Add("Zeit", pEntity.Zeit)
         objDict.Add("Bemerkung", pEntity.Bemerkung)
         objDict.Add("Fahrtpauschale", pEntity.Fahrtpauschale)
         objDict.Add("PosStart", pEntity.PosStart)
         objDict.Add("PosErhöhen", pEntity.PosErhöhen)
         objDict.Add("TitelStart", pEntity.TitelStart)
         objDict.Add("TitelErhöhen", pEntity.TitelErhöhen)
         objDict.Add("GewerkStart", pEntity.GewerkStart)
         objDict.Add("GewerkErhöhen", pEntity.GewerkErhöhen)
         objDict.Add("LosStart", pEntity.LosStart)
         objDict.Add("LosErhöhen", pEntity.LosErhöhen)
         objDict.Add("AutoNr", pEntity.AutoNr)
         objDict.Add("GAEBIMPOFile", pEntity.GAEBIMPOFile)
         objDict.Add("Wiedervorlage", pEntity.Wiedervorlage)
         ' The key uses the underscore form because the SQL parameter for the column "Technischer
         ' Leiter" is @Technischer_Leiter.
         objDict.Add("Technischer_Leiter", pEntity.Technischer_Leiter)
         objDict.Add("Projektart", pEntity.Projektart)
         objDict.Add("Auftragseingang", pEntity.Auftragseingang)
         objDict.Add("AusführungGeplantVon", pEntity.AusführungGeplantVon)
         objDict.Add("AusführungGeplantBis", pEntity.AusführungGeplantBis)
         objDict.Add("AbnahmeAm", pEntity.AbnahmeAm)
         objDict.Add("AusführungIstVon", pEntity.AusführungIstVon)
         objDict.Add("AusführungIstBis", pEntity.AusführungIstBis)
         objDict.Add("Volumen", pEntity.Volumen)
         objDict.Add("Angebotsabgabe", pEntity.Angebotsabgabe)
         objDict.Add("Zuschlagsfrist", pEntity.Zuschlagsfrist)
         objDict.Add("Wetterabhängig", pEntity.Wetterabhängig)
         objDict.Add("DruckNotizAngebot", pEntity.DruckNotizAngebot)
         objDict.Add("DruckNotizAuftragsbest", pEntity.DruckNotizAuftragsbest)
         objDict.Add("DruckNotizRechnung", pEntity.DruckNotizRechnung)
         objDict.Add("AuslBetrag", pEntity.AuslBetrag)
         objDict.Add("AuslBerechnung", pEntity.AuslBerechnung)
         objDict.Add("LohnMatgruppenausLV", pEntity.LohnMatgruppenausLV)
         objDict.Add("Sachbearbeiter", pEntity.Sachbearbeiter)
         objDict.Add("Rundung", pEntity.Rundung)
         objDict.Add("Streckenpreis", pEntity.Streckenpreis)
         objDict.Add("DBVersion", pEntity.DBVersion)
         objDict.Add("KorrekturNotwendig", pEntity.KorrekturNotwendig)
         objDict.Add("Gebäudebezeichnung", pEntity.Gebäudebezeichnung)
         objDict.Add("Verfügungsbetrag", pEntity.Verfügungsbetrag)
         objDict.Add("SAPAngebotsNr", pEntity.SAPAngebotsNr)
         objDict.Add("AnsprechpartnerNr", pEntity.AnsprechpartnerNr)
         objDict.Add("Kontierungsobjekt", pEntity.Kontierungsobjekt)
         objDict.Add("LetztenPreisVerwenden", pEntity.LetztenPreisVerwenden)
         objDict.Add("Musterprojekt", pEntity.Musterprojekt)
         objDict.Add("Gebäudetyp", pEntity.Gebäudetyp)
         objDict.Add("ProjektGesperrt", pEntity.ProjektGesperrt)
         objDict.Add("ZeitZuschlag", pEntity.ZeitZuschlag)
         objDict.Add("Projektgruppe", pEntity.Projektgruppe)
         objDict.Add("GewaehrleistungProz", pEntity.GewaehrleistungProz)
         objDict.Add("GewaehrleistungBez", pEntity.GewaehrleistungBez)
         objDict.Add("GewaehrleistungDatum", pEntity.GewaehrleistungDatum)
         objDict.Add("MareonJobERP", pEntity.MareonJobERP)
         objDict.Add("MareonEP", pEntity.MareonEP)
         objDict.Add("AnschreibenDeckblattAngebot", pEntity.AnschreibenDeckblattAngebot)
         objDict.Add("AnschreibenDeckblattRechnung", pEntity.AnschreibenDeckblattRechnung)
         objDict.Add("Privatkunde", pEntity.Privatkunde)
         objDict.Add("AktVariante", pEntity.AktVariante)
         objDict.Add("HStadtteil", pEntity.HStadtteil)
         objDict.Add("Kostenstelle", pEntity.Kostenstelle)
         objDict.Add("ObjektwertPlan", pEntity.ObjektwertPlan)
         objDict.Add("KurztextWV", pEntity.KurztextWV)
         objDict.Add("LieferDatum", pEntity.LieferDatum)
         objDict.Add("HMobil", pEntity.HMobil)
         objDict.Add("AnschreibenDeckblattAuftragsbest", pEntity.AnschreibenDeckblattAuftragsbest)
         objDict.Add("AngebotGueltigDatum", pEntity.AngebotGueltigDatum)
         objDict.Add("MareonUNR", pEntity.MareonUNR)
         objDict.Add("MareonSubUNR", pEntity.MareonSubUNR)
         objDict.Add("MareonPN", pEntity.MareonPN)
         objDict.Add("MareonSchaetzkosten", pEntity.MareonSchaetzkosten)
         objDict.Add("MareonChangeDate", pEntity.MareonChangeDate)
         objDict.Add("MareonInvoiceNr", pEntity.MareonInvoiceNr)
         objDict.Add("MareonAuftragsart", pEntity.MareonAuftragsart)

         Return objDict

      End Function

      ''' <summary>
      ''' Parameter dictionary for the Vormaske2 insert and update strings. RecordNr2 is added only
      ''' to be removed again by the callers, since neither statement writes it.
      ''' </summary>
      Private Function CreateParamsDictFromEntity2(pEntity As PrjVormaske) As Dictionary(Of String, Object)

         Dim objDict2 As New Dictionary(Of String, Object)

         objDict2.Add("RecordNr2", pEntity.RecordNr2)
         ' PrjNr2 takes the entity's PrjRepNr, so saving always points the Vormaske2 row at the
         ' same project number as the Vormaske row.
         objDict2.Add("PrjNr2", pEntity.PrjRepNr)
         objDict2.Add("Synchronisierung", pEntity.Synchronisierung)
         objDict2.Add("IstSynchronisiert", pEntity.IstSynchronisiert)
         objDict2.Add("HEMail", pEntity.HEMail)
         objDict2.Add("HMobil2", pEntity.HMobil2)
         objDict2.Add("WartungPrjNr", pEntity.WartungPrjNr)
         objDict2.Add("WartungsProjekt", pEntity.WartungsProjekt)
         objDict2.Add("WartungsIntervall", pEntity.WartungsIntervall)
         objDict2.Add("WartungsErinnerungTageVor", pEntity.WartungsErinnerungTageVor)
         objDict2.Add("WartungFolgeDatum", pEntity.WartungFolgeDatum)
         objDict2.Add("WartungAuftrNr", pEntity.WartungAuftrNr)
         objDict2.Add("ArbAufDruckDatum", pEntity.ArbAufDruckDatum)
         objDict2.Add("VarPrjSpez", pEntity.VarPrjSpez)

         Return objDict2

      End Function

      ''' <summary>
      ''' Deletes the Vormaske row with the given RecordNr, then the Vormaske2 rows whose PrjNr2
      ''' equals that row's PrjNr. The project number is read first because it can no longer be
      ''' looked up once the Vormaske row is gone. The deletes run as separate commands, and an
      ''' exception in any step ends the method with prefstrErrMsg set.
      ''' </summary>
      Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)

         prefstrErrMsg = ""

         Try
            Dim strSQL As String

            strSQL = "select PrjNr from " + DA.GetTableName(DBName, TableName) + " where RecordNr = @RecordNr"
            Dim dkt As New Dictionary(Of String, Object)
            dkt.Add("RecordNr", pintRecordNr)
            ' Reads the project number that selects the companion rows; the resulting string is
            ' tested below before the second delete runs.
            Dim strPrjNr2 As String = DataAccess.CStr(DA.DBScalar(DBName, strSQL, dkt))

            strSQL = "delete from " + DA.GetTableName(DBName, TableName) + " where [RecordNr] = @RecordNr"
            ' The dictionary is reused, so it is cleared before the next statement's parameters
            ' are added.
            dkt.Clear()
            dkt.Add("RecordNr", pintRecordNr)
            DA.DBNonQuery(DBName, strSQL, dkt)


            ' An empty project number skips the Vormaske2 delete. Deleting a Vormaske row without
            ' a PrjNr therefore never removes Vormaske2 rows that have an empty PrjNr2.
            If Not String.IsNullOrEmpty(strPrjNr2) Then
               strSQL = "delete from " + DA.GetTableName(DBName, TableName2) + " where [PrjNr2] = @PrjNr2"
               dkt.Clear()
               dkt.Add("PrjNr2", strPrjNr2)
               DA.DBNonQuery(DBName, strSQL, dkt)
            End If

         Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
         End Try

      End Sub

      ''' <summary>
      ''' Returns the first joined row whose PrjNr equals pstrPrjNr, or Nothing when no row matches
      ''' or the query fails. Errors from GetList arrive through prefstrErrMsg, because GetList
      ''' catches its own exceptions and returns an empty list.
      ''' </summary>
      Public Function GetByPrjNr(pstrPrjNr As String, ByRef prefstrErrMsg As String) As PrjVormaske
         Dim objPrjVormaske As PrjVormaske = Nothing
         prefstrErrMsg = ""

         Try
            ' For an empty or Nothing pstrPrjNr, the clause widens to include null project
            ' numbers. With "" it becomes where (PrjVor.[PrjNr] = @PrjNr or PrjVor.[PrjNr] is
            ' null); otherwise it is where (PrjVor.[PrjNr] = @PrjNr). Both forms close the
            ' parenthesis opened at the start.
            Dim strSQL As String = "where (" + TableAlias + ".[PrjNr] = @PrjNr" + If(String.IsNullOrEmpty(pstrPrjNr), " or " + TableAlias + ".[PrjNr] is null)", ")")
            Dim dkt As New Dictionary(Of String, Object)
            dkt.Add("PrjNr", pstrPrjNr)
            Dim lisPrjVormaske As List(Of PrjVormaske) = Me.GetList(strSQL, dkt, prefstrErrMsg)
            ' Only the first row is used. The select has no order by, so when several rows share
            ' the number, which one comes first is not fixed.
            If lisPrjVormaske.Count > 0 Then objPrjVormaske = lisPrjVormaske(0)

         Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
         End Try

         Return objPrjVormaske

      End Function

      ''' <summary>
      ''' Looks up one joined row by the Vormaske key RecordNr. It returns Nothing when the row is
      ''' absent or when an error is reported through prefstrErrMsg.
      ''' </summary>
      Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As PrjVormaske
         Dim objPrjVormaske As PrjVormaske = Nothing
         prefstrErrMsg = ""

         Try
            Dim strSQL As String = "where " + TableAlias + ".[RecordNr] = @RecordNr"
            Dim dkt As New Dictionary(Of String, Object)
            dkt.Add("RecordNr", pintRecordNr)
            Dim lisPrjVormaske As List(Of PrjVormaske) = Me.GetList(strSQL, dkt, prefstrErrMsg)
            If lisPrjVormaske.Count > 0 Then objPrjVormaske = lisPrjVormaske(0)

         Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
         End Try

         Return objPrjVormaske

      End Function

      ''' <summary>
      ''' Returns all joined rows whose Status matches any of the patterns in plisStatusFilter. If
      ''' plisPrjNrFilter is given and not empty, the rows must also have a PrjNr equal to one of
      ''' its entries. Status is compared with LIKE, so % and _ in a filter act as wildcards. The
      ''' method returns Nothing if an exception is caught here, for instance when plisStatusFilter
      ''' is Nothing, but an empty list when only the query inside GetList fails.
      ''' </summary>
      Public Function GetListByStatus(plisStatusFilter As List(Of String), ByRef prefstrErrMsg As String, Optional plisPrjNrFilter As List(Of String) = Nothing) As List(Of PrjVormaske)

         Dim lisPrjVormaske As List(Of PrjVormaske) = Nothing

         prefstrErrMsg = ""

         Try
            ' The opening parenthesis groups the OR chain, so the optional PrjNr condition below
            ' applies to all status alternatives together.
            Dim strSQL As String = "where ("
            Dim objCol As New Dictionary(Of String, Object)
            ' Numbers the parameters. The filters {"A%", "B"} give where (PrjVor.[Status] LIKE
            ' @Status1 OR PrjVor.[Status] LIKE @Status2) once the trailing " OR " is cut and the
            ' parenthesis closed, with Status1 = "A%" and Status2 = "B". An empty filter list
            ' yields where (1=1), meaning no status restriction.
            Dim intZ As Integer = 0
            For Each strStatusFilter As String In plisStatusFilter
               intZ = intZ + 1
               ' Every item appends " OR ", including the last one. The following step removes
               ' those four characters, or adds 1=1) when there were no items.
               strSQL += TableAlias + ".[Status] LIKE @Status" + intZ.ToString + " OR "
               objCol.Add("Status" + intZ.ToString, strStatusFilter)
            Next

            ' untere if-Vareiable muss die Anzahl Leerzeichen mit zu Stringlength rechnen, sonst fehler
            If plisStatusFilter.Count > 0 Then strSQL = strSQL.Substring(0, strSQL.Length - 4) + ")" Else strSQL += "1=1)"

            ' Tracks whether any PrjNr item was seen, so an empty plisPrjNrFilter adds neither an
            ' AND clause nor an unbalanced parenthesis.
            Dim booFirstPrjNr As Boolean = False
            If Not IsNothing(plisPrjNrFilter) Then

               ' The counter can restart because these parameters use the PrjNr prefix, so PrjNr1
               ' never collides with Status1.
               intZ = 0

               For Each strPrjNrFilter As String In plisPrjNrFilter
                  ' Only the first item opens the AND group. For example, {"P1", "P2"} adds AND
                  ' (PrjVor.[PrjNr] = @PrjNr1 OR PrjVor.[PrjNr] = @PrjNr2).
                  If Not booFirstPrjNr Then strSQL = strSQL + " AND ("
                  booFirstPrjNr = True
                  intZ = intZ + 1
                  strSQL += TableAlias + ".[PrjNr] = @PrjNr" + intZ.ToString + " OR "
                  objCol.Add("PrjNr" + intZ.ToString, strPrjNrFilter)
               Next

               ' Cuts the final " OR " and closes the group.
               If booFirstPrjNr Then strSQL = strSQL.Substring(0, strSQL.Length - 4) + ")"

            End If

            ' The finished clause goes to GetList, which puts SQLSelectString in front of it.
            lisPrjVormaske = Me.GetList(strSQL, objCol, prefstrErrMsg)

         Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
         End Try

         Return lisPrjVormaske

      End Function

      ''' <summary>
      ''' Returns the distinct values of one Vormaske column, sorted by the database and converted
      ''' to strings. Values that are empty or only whitespace after trimming are left out; the
      ''' values that are kept are not trimmed. On any error it returns an empty list and fills
      ''' prefstrErrMsg.
      ''' </summary>
      Public Function GetVormaskeDistinctField(pstrDistinctFieldName As String, ByRef prefstrErrMsg As String) As List(Of String)

         prefstrErrMsg = ""

         Try
            'nur bekannte Spaltennamen zulassen, da der Name direkt in den SQL-String eingefügt wird
            If Not DBColumns.Exists(Function(strCol) String.Equals(strCol, pstrDistinctFieldName, StringComparison.OrdinalIgnoreCase)) Then
               ' The match ignores case, so "status" is accepted for the column Status and is
               ' placed into the SQL in the caller's spelling.
               Throw New ArgumentException("Ungültiger Feldname: " + pstrDistinctFieldName)
            End If

            Dim strList As List(Of String)
            Dim DT As New List(Of String)
            ' The field name goes into the SQL in brackets, and the check above is what limits it
            ' to DBColumns. Names from DBColumns2 are therefore rejected, since this query reads
            ' only Vormaske.
            Dim strSQL As String = "select distinct [" + pstrDistinctFieldName + "] FROM " + DA.GetTableName(DBName, TableName) + " order by [" + pstrDistinctFieldName + "]"
            ' No parameters are passed because the only variable part of the statement is the
            ' column name checked above.
            Dim DS As DataSet = DA.DBSelectDS(DBName, strSQL, Nothing)
            For Each DR As DataRow In DS.Tables(0).Rows
               ' Reads the column by the caller's spelling of the name. The value is converted
               ' twice: once for the blank test and once for the stored string.
               If DataAccess.CStr(DR.Item(pstrDistinctFieldName)).Trim.Length > 0 Then
                  DT.Add(DataAccess.CStr(DR.Item(pstrDistinctFieldName)))
               End If
            Next

            strList = DT
            Return strList

         Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return New List(Of String)
         End Try

      End Function

      ''' <summary>
      ''' Central read path. It appends pstrAddSQL, either a where clause or empty, to
      ''' SQLSelectString and lets DA.DBSelect map each row with CreateEntityFromDataReader; OfType
      ''' then keeps only PrjVormaske items. On an exception it returns the empty list created at
      ''' the start and puts the message in prefstrErrMsg, so callers can tell "no rows" from
      ''' "failed" only by checking the message.
      ''' </summary>
      Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of PrjVormaske)

         Dim m_lisPrjVormaske As New List(Of PrjVormaske)

         prefstrErrMsg = ""

         Try
            Dim strSQL As String
            ' The space separates the join condition from the appended clause. With an empty
            ' pstrAddSQL, the text simply ends in a space.
            strSQL = Me.SQLSelectString + " " + pstrAddSQL
            m_lisPrjVormaske = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf PrjVormaskeRepository.CreateEntityFromDataReader, Nothing).OfType(Of PrjVormaske).ToList()

         Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
         End Try

         Return m_lisPrjVormaske

      End Function

      ''' <summary>
      ''' Returns every Vormaske row with its Vormaske2 columns, with no filter applied.
      ''' </summary>
      Public Function GetList(ByRef prefstrErrMsg As String) As List(Of PrjVormaske)

         Dim lisPrjVormaske As List(Of PrjVormaske) = GetList("", Nothing, prefstrErrMsg)

         Return lisPrjVormaske

      End Function

      ''' <summary>
      ''' Writes a new Vormaske row, then inserts or updates the Vormaske2 row for the same project
      ''' number, and finally reads both keys back into the entity. The order matters, because the
      ''' key lookups at the end need both rows to exist. An error stops the sequence and is
      ''' reported through prefstrErrMsg; nothing in this method undoes the statements that already
      ''' ran.
      ''' </summary>
      Public Sub Insert(pEntity As PrjVormaske, ByRef prefstrErrMsg As String)

         prefstrErrMsg = ""

         Try

            Dim strSQL As String
            Dim objDict As Dictionary(Of String, Object)

            strSQL = Me.SQLInsertString
            objDict = Me.CreateParamsDictFromEntity(pEntity)
            ' SQLInsertString has no @RecordNr, so the key is removed to keep the parameter set
            ' equal to the statement's placeholders.
            objDict.Remove("RecordNr")
            DA.DBNonQuery(DBName, strSQL, objDict)

            ' Checks for an existing companion row, so Insert never adds a second Vormaske2 row
            ' for a project number that already has one.
            strSQL = "select count(*) from " + DA.GetTableName(DBName, TableName2) + " where PrjNr2 = @PrjNr"
            objDict.Clear()
            objDict.Add("PrjNr", pEntity.PrjRepNr)
            If DataAccess.CInt(DA.DBScalar(DBName, strSQL, objDict)) > 0 Then
               strSQL = Me.SQLUpdateString2
               ' The where clause uses a separate @PrjNr parameter, added below, alongside @PrjNr2
               ' from the dictionary; both carry PrjRepNr.
               strSQL = strSQL + " where [PrjNr2] = @PrjNr"
               objDict = Me.CreateParamsDictFromEntity2(pEntity)
               objDict.Add("PrjNr", pEntity.PrjRepNr)
               objDict.Remove("RecordNr2")
               DA.DBNonQuery(DBName, strSQL, objDict)
            Else
               ' No companion row exists yet, so one is inserted, again without RecordNr2.
               strSQL = Me.SQLInsertString2
               objDict = Me.CreateParamsDictFromEntity2(pEntity)
               objDict.Remove("RecordNr2")
               DA.DBNonQuery(DBName, strSQL, objDict)
            End If

            ' Reads back RecordNr by project number. If several Vormaske rows share the PrjNr,
            ' whatever value DBScalar returns is the one stored in the entity.
            strSQL = "select RecordNr from " + DA.GetTableName(DBName, TableName) + " where PrjNr = @PrjNr"
            objDict.Clear()
            objDict.Add("PrjNr", pEntity.PrjRepNr)
            pEntity.RecordNr = DataAccess.CInt(DA.DBScalar(DBName, strSQL, objDict))

            ' Same read-back for RecordNr2, so the entity carries both keys after saving.
            strSQL = "select RecordNr2 from " + DA.GetTableName(DBName, TableName2) + " where PrjNr2 = @PrjNr"
            objDict.Clear()
            objDict.Add("PrjNr", pEntity.PrjRepNr)
            pEntity.RecordNr2 = DataAccess.CInt(DA.DBScalar(DBName, strSQL, objDict))

         Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
         End Try

      End Sub

      ''' <summary>
      ''' Rewrites the existing Vormaske row found by pEntity.RecordNr, then updates or creates its
      ''' Vormaske2 row by project number. When no row has that RecordNr, the method does nothing
      ''' and leaves prefstrErrMsg empty, so the caller gets no sign that nothing was saved.
      ''' </summary>
      Public Sub Update(pEntity As PrjVormaske, ByRef prefstrErrMsg As String)

         prefstrErrMsg = ""

         Try

            Dim strSQL As String
            Dim objDict As Dictionary(Of String, Object)

            strSQL = "select count(*) from " + DA.GetTableName(DBName, TableName) + " where RecordNr = @RecordNr"
            objDict = New Dictionary(Of String, Object)
            objDict.Add("RecordNr", pEntity.RecordNr)
            ' This existence check also keeps the Vormaske2 step from running for an entity that
            ' has no Vormaske row.
            If DataAccess.CInt(DA.DBScalar(DBName, strSQL, objDict)) > 0 Then
               strSQL = Me.SQLUpdateString
               strSQL = strSQL + " where [RecordNr] = @RecordNr"
               Dim objDictCopy As Dictionary(Of String, Object)
               objDictCopy = Me.CreateParamsDictFromEntity(pEntity)
               objDictCopy.Remove("RecordNr")
               ' objDict is emptied here so it can be refilled with the update parameters.
               objDict.Clear()

               ' The entity's values are copied into the empty objDict, and RecordNr is appended
               ' last as the where-clause parameter. The result holds the same keys as
               ' CreateParamsDictFromEntity, in a different order.
               objDictCopy.ToList().ForEach(Sub(kvp) objDict.Add(kvp.Key, kvp.Value))
               objDict.Add("RecordNr", pEntity.RecordNr)
               DA.DBNonQuery(DBName, strSQL, objDict)

               ' The companion row is looked up by PrjRepNr after the Vormaske update. If the
               ' project number changed, the entity is written to the Vormaske2 row of the new
               ' number, which is created if missing; any row under the old number is left as it
               ' is.
               strSQL = "select count(*) from " + DA.GetTableName(DBName, TableName2) + " where PrjNr2 = @PrjNr"
               objDict.Clear()
               objDict.Add("PrjNr", pEntity.PrjRepNr)
               If DataAccess.CInt(DA.DBScalar(DBName, strSQL, objDict)) > 0 Then
                  strSQL = Me.SQLUpdateString2
                  strSQL = strSQL + " where [PrjNr2] = @PrjNr"
                  ' Same update-or-insert branch as in Insert: a fresh dictionary from
                  ' CreateParamsDictFromEntity2, plus the extra PrjNr parameter for the where
                  ' clause.
                  objDict = Me.CreateParamsDictFromEntity2(pEntity)
                  objDict.Add("PrjNr", pEntity.PrjRepNr)
                  objDict.Remove("RecordNr2")
                  DA.DBNonQuery(DBName, strSQL, objDict)
               Else
                  strSQL = Me.SQLInsertString2
                  objDict = Me.CreateParamsDictFromEntity2(pEntity)
                  objDict.Remove("RecordNr2")
                  DA.DBNonQuery(DBName, strSQL, objDict)
               End If

            End If

         Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
         End Try

      End Sub

#End Region

   End Class

End Namespace
