' Reads and writes supplier booking rows of the BuchungenLieferanten table through a DataAccess
' object, converting between database rows and Entities.BuchungenLieferanten. A shared column
' mapping drives three lazily built SQL templates for select, insert and update, and a parameter
' builder fills their @-placeholders from an entity. PropertiesFilter narrows all of these to a
' chosen subset of columns, and any change to it clears the cached templates so they are rebuilt
' on next use. Reads prepend the select template to a caller's where fragment and map each row
' back through CreateEntityFromDataReader. Public methods report failures through a ByRef message
' string, where an empty string means success.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Data
Imports System.Text

Namespace Repositories
    ''' <summary>
    ''' Instance state is the DataAccess object, the column filter and the three cached SQL strings;
    ''' the column mapping, DBName, TableName and TableAlias are shared by all instances.
    ''' </summary>
    Public Class BuchungenLieferantenRepository
        Implements Interfaces.IBuchungenLieferantenRepository

#Region "Private Fields"

        ''' <summary>
        ''' Supplied once by the constructor and used for every table-name lookup and every query.
        ''' </summary>
        Private _DA As Common.VB.Classes.DataAccess
        ''' <summary>
        ''' Empty means every mapped column takes part; otherwise only the listed mapping keys are
        ''' selected, inserted, updated and passed as parameters.
        ''' </summary>
        Private _PropertiesFilter As New ObservableCollection(Of String)
        ''' <summary>
        ''' Cached SQL templates; an empty string means not built yet, so the getters below rebuild
        ''' them after the filter changes.
        ''' </summary>
        Private _SQLInsertString As String = ""
        Private _SQLSelectString As String = ""
        Private _SQLUpdateString As String = ""
        ''' <summary>
        ''' Shared across all instances and filled on first access to DBColumnMapping.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

#End Region ' Private Fields

#Region "Public Constructors"

        ''' <summary>
        ''' Attaches the filter's change handler so that any edit to PropertiesFilter invalidates
        ''' the cached SQL of this instance.
        ''' </summary>
        Public Sub New(pDA As Common.VB.Classes.DataAccess)
            _DA = pDA
            ' Removing before adding keeps the handler attached exactly once.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

#End Region ' Public Constructors

#Region "Private Properties"

        Private ReadOnly Property DA As Common.VB.Classes.DataAccess
            Get
                Return _DA
            End Get
        End Property

#End Region ' Private Properties

#Region "Public Properties"

        ''' <summary>
        ''' Maps entity property names (keys) to column names (values); keys double as parameter
        ''' names and as suffixes of select aliases, values become the bracketed column names. Here
        ''' each key equals its value.
        ''' </summary>
        Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get
                ' Built once per process on first read; later reads return the same dictionary.
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String)

                    With _DBColumnMapping
                        .Add("BuchungsNr", "BuchungsNr")
                        .Add("LieferantNr", "LieferantNr")
                        .Add("LieferantName", "LieferantName")
                        .Add("LieferantStraße", "LieferantStraße")
                        .Add("LieferantNKZ", "LieferantNKZ")
                        .Add("LieferantPLZ", "LieferantPLZ")
                        .Add("LieferantOrt", "LieferantOrt")
                        .Add("RechnungsNr", "RechnungsNr")
                        .Add("Betrag", "Betrag")
                        .Add("MWST", "MWST")
                        .Add("Datum", "Datum")
                        .Add("Fälligkeit", "Fälligkeit")
                        .Add("SkontoZeit", "SkontoZeit")
                        .Add("Skonto", "Skonto")
                        .Add("Buchungsart", "Buchungsart")
                        .Add("Bank", "Bank")
                        .Add("BuchungsNrBezug", "BuchungsNrBezug")
                        .Add("Datevkonto", "Datevkonto")
                        .Add("ProjektNr", "ProjektNr")
                        .Add("Bemerkung", "Bemerkung")
                        .Add("ZahlungsArt", "ZahlungsArt")
                        .Add("DatevSkontoKonto", "DatevSkontoKonto")
                        .Add("MandatID", "MandatID")
                        .Add("MandatDatum", "MandatDatum")
                        .Add("Datevkonto2", "Datevkonto2")
                        .Add("DatevSkontoKonto2", "DatevSkontoKonto2")
                        .Add("Dokument", "Dokument")
                        .Add("StatusRechnung", "StatusRechnung")
                        .Add("BenutzerNummer", "BenutzerNummer")
                        .Add("BearbeitetWer", "BearbeitetWer")
                        .Add("BearbeitetWann", "BearbeitetWann")
                        .Add("AngelegtWer", "AngelegtWer")
                        .Add("AngelegtWann", "AngelegtWann")
                        .Add("ArchivDMSGUID", "ArchivDMSGUID")
                        .Add("StatusExportRechnung", "StatusExportRechnung")

                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property

        ''' <summary>
        ''' Database key passed to DA with every call and the first part of TableAlias.
        ''' </summary>
        Public Shared ReadOnly Property DBName As String
            Get
                Return "OP"
            End Get
        End Property

        ''' <summary>
        ''' Changing this collection through Add, Remove or Clear clears all cached SQL strings via
        ''' the CollectionChanged handler.
        ''' </summary>
        Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String)
            Get
                Return _PropertiesFilter
            End Get
        End Property

#End Region ' Public Properties

#Region "Private Methods"

        ''' <summary>
        ''' Emptying the caches makes the next read of SQLInsertString, SQLSelectString or
        ''' SQLUpdateString rebuild its text from the current filter; without this, queries would
        ''' keep the old column list.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

#End Region ' Private Methods

#Region "Internal Properties"

        ''' <summary>
        ''' Joins up to six characters of DBName and of TableName: Left("OP", 6) gives "OP" and
        ''' Left("BuchungenLieferanten", 6) gives "Buchun", so the alias is "OPBuchun".
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias As String
            Get
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

#End Region ' Internal Properties

#Region "Public Properties"

        ''' <summary>
        ''' Logical table name; the physical name comes from DA.GetTableName(DBName, TableName).
        ''' </summary>
        Public Shared ReadOnly Property TableName As String
            Get
                Return "BuchungenLieferanten"
            End Get
        End Property

#End Region ' Public Properties


#Region "Private Properties"

        ''' <summary>
        ''' Builds the insert statement once per filter state, listing the chosen columns and
        ''' matching @-placeholders.
        ''' </summary>
        Private ReadOnly Property SQLInsertString As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim mstrSQL As New StringBuilder
                    Dim mdicColumns As New Dictionary(Of String, String)

                    ' Same filter rule as CreateParamsDictFromEntity, so every placeholder here
                    ' gets a value from that dictionary.
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            mdicColumns.Add(kvp.Key, kvp.Value)
                        End If
                    Next

                    ' Values and Keys of the same dictionary enumerate in matching order, so each
                    ' column lines up with its parameter. With filter {"Betrag", "Datum"} the
                    ' result is "insert into <table> ([Betrag], [Datum]) values (@Betrag,
                    ' @Datum)".
                    Dim mlist = mdicColumns.Values.ToList
                    Dim mlist2 = mdicColumns.Keys.ToList

                    mstrSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
                    mstrSQL.Append(" ([" & String.Join("], [", mlist) & "])")
                    mstrSQL.Append(" values (@" & String.Join(", @", mlist2) & ")")

                    _SQLInsertString = mstrSQL.ToString
                End If

                Return _SQLInsertString
            End Get
        End Property

        ''' <summary>
        ''' Builds the select head once per filter state; callers append their own where clause to
        ''' it in GetList.
        ''' </summary>
        Private ReadOnly Property SQLSelectString As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim mstrSQL As New StringBuilder
                    Dim mdicColumns As New Dictionary(Of String, String)

                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            mdicColumns.Add(kvp.Key, kvp.Value)
                        End If
                    Next

                    mstrSQL.Append("select ")

                    ' Each column gets an alias of TableAlias plus key, e.g. "OPBuchun.[Betrag] as
                    ' [OPBuchunBetrag]", which is the exact name CreateEntityFromDataReader looks
                    ' up.
                    For Each kvp As KeyValuePair(Of String, String) In mdicColumns
                        mstrSQL.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
                    Next
                    ' Drops the trailing ", " left by the last loop pass.
                    mstrSQL.Remove(mstrSQL.Length - 2, 2)

                    ' The table is aliased so where fragments can qualify columns as
                    ' "OPBuchun.[...]", as GetByBuchungsNr does.
                    mstrSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

                    _SQLSelectString = mstrSQL.ToString
                End If

                Return _SQLSelectString
            End Get
        End Property

        ''' <summary>
        ''' Builds the "update ... set" part once per filter state, without a where clause; Update
        ''' appends the BuchungsNr condition on each call.
        ''' </summary>
        Private ReadOnly Property SQLUpdateString As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim mstrSQL As New StringBuilder
                    Dim mdicColumns As New Dictionary(Of String, String)

                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            mdicColumns.Add(kvp.Key, kvp.Value)
                        End If
                    Next

                    mstrSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")

                    For Each kvp As KeyValuePair(Of String, String) In mdicColumns
                        ' Each pair becomes "[column]=@key", e.g. "[Betrag]=@Betrag", filled from
                        ' CreateParamsDictFromEntity.
                        mstrSQL.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                    Next
                    ' Drops the trailing ", " so the text ends after the last assignment.
                    mstrSQL.Remove(mstrSQL.Length - 2, 2)

                    _SQLUpdateString = mstrSQL.ToString
                End If

                Return _SQLUpdateString
            End Get
        End Property

#End Region ' Private Properties

#Region "Private Methods"

        ''' <summary>
        ''' Callback handed to DA.DBSelect, producing one entity from the reader's current row;
        ''' columns missing from the result keep the entity's default values, which lets a filtered
        ''' select still map.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Entities.BuchungenLieferanten
            ' Collects the result column names in reader order, so IndexOf below gives the ordinal
            ' to read.
            Dim melmntList As List(Of String) = Enumerable.Range(0, pDataReader.FieldCount).Select(Function(index) pDataReader.GetName(index)).ToList()

            Dim mintPos As Integer

            Dim mBuchungenLieferanten As New Entities.BuchungenLieferanten

            With mBuchungenLieferanten

                ' Lookups compare whole names, so "OPBuchunSkonto" does not match
                ' "OPBuchunSkontoZeit" and "OPBuchunDatevkonto" does not match
                ' "OPBuchunDatevkonto2". A negative index means the column was not selected and
                ' the property is skipped.
                mintPos = melmntList.IndexOf(TableAlias & "BuchungsNr")
                ' Conversion goes through the DataAccess helpers, typed per property: integers,
                ' strings, doubles and dates.
                If mintPos >= 0 Then .BuchungsNr = Common.VB.Classes.DataAccess.CInt(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "LieferantNr")
                If mintPos >= 0 Then .LieferantNr = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "LieferantName")
                If mintPos >= 0 Then .LieferantName = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "LieferantStraße")
                If mintPos >= 0 Then .LieferantStraße = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "LieferantNKZ")
                If mintPos >= 0 Then .LieferantNKZ = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "LieferantPLZ")
                If mintPos >= 0 Then .LieferantPLZ = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "LieferantOrt")
                If mintPos >= 0 Then .LieferantOrt = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "RechnungsNr")
                If mintPos >= 0 Then .RechnungsNr = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "Betrag")
                If mintPos >= 0 Then .Betrag = Common.VB.Classes.DataAccess.CDbl(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "MWST")
                If mintPos >= 0 Then .MWST = Common.VB.Classes.DataAccess.CDbl(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "Datum")
                If mintPos >= 0 Then .Datum = Common.VB.Classes.DataAccess.CDate(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "Fälligkeit")
                If mintPos >= 0 Then .Fälligkeit = Common.VB.Classes.DataAccess.CInt(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "SkontoZeit")
                If mintPos >= 0 Then .SkontoZeit = Common.VB.Classes.DataAccess.CInt(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "Skonto")
                If mintPos >= 0 Then .Skonto = Common.VB.Classes.DataAccess.CDbl(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "Buchungsart")
                If mintPos >= 0 Then .Buchungsart = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "Bank")
                If mintPos >= 0 Then .Bank = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "BuchungsNrBezug")
                If mintPos >= 0 Then .BuchungsNrBezug = Common.VB.Classes.DataAccess.CInt(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "Datevkonto")
                If mintPos >= 0 Then .Datevkonto = Common.VB.Classes.DataAccess.CInt(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "ProjektNr")
                If mintPos >= 0 Then .ProjektNr = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "Bemerkung")
                If mintPos >= 0 Then .Bemerkung = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "ZahlungsArt")
                If mintPos >= 0 Then .ZahlungsArt = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "DatevSkontoKonto")
                If mintPos >= 0 Then .DatevSkontoKonto = Common.VB.Classes.DataAccess.CInt(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "MandatID")
                If mintPos >= 0 Then .MandatID = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "MandatDatum")
                If mintPos >= 0 Then .MandatDatum = Common.VB.Classes.DataAccess.CDate(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "Datevkonto2")
                If mintPos >= 0 Then .Datevkonto2 = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "DatevSkontoKonto2")
                If mintPos >= 0 Then .DatevSkontoKonto2 = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "Dokument")
                If mintPos >= 0 Then .Dokument = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "StatusRechnung")
                If mintPos >= 0 Then .StatusRechnung = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "BenutzerNummer")
                If mintPos >= 0 Then .BenutzerNummer = Common.VB.Classes.DataAccess.CInt(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "BearbeitetWer")
                If mintPos >= 0 Then .BearbeitetWer = Common.VB.Classes.DataAccess.CInt(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "BearbeitetWann")
                If mintPos >= 0 Then .BearbeitetWann = Common.VB.Classes.DataAccess.CDate(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "AngelegtWer")
                If mintPos >= 0 Then .AngelegtWer = Common.VB.Classes.DataAccess.CInt(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "AngelegtWann")
                If mintPos >= 0 Then .AngelegtWann = Common.VB.Classes.DataAccess.CDate(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "ArchivDMSGUID")
                If mintPos >= 0 Then .ArchivDMSGUID = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(mintPos))
                mintPos = melmntList.IndexOf(TableAlias & "StatusExportRechnung")
                If mintPos >= 0 Then .StatusExportRechnung = Common.VB.Classes.DataAccess.CInt(pDataReader.Item(mintPos))
            End With

            Return mBuchungenLieferanten
        End Function

        ''' <summary>
        ''' Fills one parameter per included property, keyed by the same names the SQL templates use
        ''' as placeholders, so Insert and Update get exactly the values their statements reference.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As Entities.BuchungenLieferanten) As Dictionary(Of String, Object)
            Dim mdicParams As New Dictionary(Of String, Object)

            With mdicParams
                ' The filter test here mirrors the one in the SQL builders; a property added to
                ' DBColumnMapping needs a matching line here, or its placeholder gets no value.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BuchungsNr") Then .Add("BuchungsNr", pEntity.BuchungsNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantNr") Then .Add("LieferantNr", pEntity.LieferantNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantName") Then .Add("LieferantName", pEntity.LieferantName)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantStraße") Then .Add("LieferantStraße", pEntity.LieferantStraße)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantNKZ") Then .Add("LieferantNKZ", pEntity.LieferantNKZ)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantPLZ") Then .Add("LieferantPLZ", pEntity.LieferantPLZ)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantOrt") Then .Add("LieferantOrt", pEntity.LieferantOrt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RechnungsNr") Then .Add("RechnungsNr", pEntity.RechnungsNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Betrag") Then .Add("Betrag", pEntity.Betrag)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MWST") Then .Add("MWST", pEntity.MWST)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Datum") Then .Add("Datum", pEntity.Datum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Fälligkeit") Then .Add("Fälligkeit", pEntity.Fälligkeit)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SkontoZeit") Then .Add("SkontoZeit", pEntity.SkontoZeit)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Skonto") Then .Add("Skonto", pEntity.Skonto)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Buchungsart") Then .Add("Buchungsart", pEntity.Buchungsart)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bank") Then .Add("Bank", pEntity.Bank)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BuchungsNrBezug") Then .Add("BuchungsNrBezug", pEntity.BuchungsNrBezug)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Datevkonto") Then .Add("Datevkonto", pEntity.Datevkonto)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ProjektNr") Then .Add("ProjektNr", pEntity.ProjektNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bemerkung") Then .Add("Bemerkung", pEntity.Bemerkung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZahlungsArt") Then .Add("ZahlungsArt", pEntity.ZahlungsArt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DatevSkontoKonto") Then .Add("DatevSkontoKonto", pEntity.DatevSkontoKonto)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MandatID") Then .Add("MandatID", pEntity.MandatID)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MandatDatum") Then .Add("MandatDatum", pEntity.MandatDatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Datevkonto2") Then .Add("Datevkonto2", pEntity.Datevkonto2)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DatevSkontoKonto2") Then .Add("DatevSkontoKonto2", pEntity.DatevSkontoKonto2)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Dokument") Then .Add("Dokument", pEntity.Dokument)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("StatusRechnung") Then .Add("StatusRechnung", pEntity.StatusRechnung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BenutzerNummer") Then .Add("BenutzerNummer", pEntity.BenutzerNummer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetWer") Then .Add("BearbeitetWer", pEntity.BearbeitetWer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetWann") Then .Add("BearbeitetWann", pEntity.BearbeitetWann)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWer") Then .Add("AngelegtWer", pEntity.AngelegtWer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWann") Then .Add("AngelegtWann", pEntity.AngelegtWann)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArchivDMSGUID") Then .Add("ArchivDMSGUID", pEntity.ArchivDMSGUID)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("StatusExportRechnung") Then .Add("StatusExportRechnung", pEntity.StatusExportRechnung)
            End With

            Return mdicParams
        End Function

#End Region ' Private Methods

#Region "Public Methods"

        ''' <summary>
        ''' Deletes the rows with the given BuchungsNr; the error text is cleared first and set only
        ''' if an exception is caught.
        ''' </summary>
        Public Sub Delete(pintBuchungsNr As Integer, ByRef prefstrErrMsg As String) Implements Interfaces.IBuchungenLieferantenRepository.Delete
            prefstrErrMsg = ""

            Try
                Dim mstrSQL As String
                Dim mdicParams As Dictionary(Of String, Object)

                ' For 0 the condition also matches rows where BuchungsNr is null: "where
                ' ([BuchungsNr] = @BuchungsNr or [BuchungsNr] is null)"; any other number gives
                ' "where ([BuchungsNr] = @BuchungsNr)".
                mstrSQL = "delete from " & DA.GetTableName(DBName, TableName) &
                 " where ([BuchungsNr] = @BuchungsNr" & If(pintBuchungsNr = 0, " or [BuchungsNr] is null)", ")")

                mdicParams = New Dictionary(Of String, Object)
                mdicParams.Add("BuchungsNr", pintBuchungsNr)

                ' Runs against the database named by DBName with the single BuchungsNr parameter;
                ' the column filter plays no part in deletes.
                DA.DBNonQuery(DBName, mstrSQL, mdicParams)
            Catch ex As Exception
                prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try

        End Sub

        ''' <summary>
        ''' Returns the first row with the given BuchungsNr, or Nothing when none matches or the
        ''' read fails, in which case prefstrErrMsg carries the message.
        ''' </summary>
        Public Function GetByBuchungsNr(pintBuchungsNr As Integer, ByRef prefstrErrMsg As String) As Entities.BuchungenLieferanten Implements Interfaces.IBuchungenLieferantenRepository.GetByBuchungsNr
            Dim mBuchungenLieferanten As Entities.BuchungenLieferanten = Nothing

            prefstrErrMsg = ""

            Try
                Dim mstrSQL As String
                Dim mdicParams As Dictionary(Of String, Object)
                Dim mList As List(Of Entities.BuchungenLieferanten)

                ' Qualified with TableAlias because the select aliases the table; for 0 null
                ' BuchungsNr rows also match, as in Delete.
                mstrSQL = "where (" & TableAlias & ".[BuchungsNr] = @BuchungsNr" & If(pintBuchungsNr = 0, " or " & TableAlias & ".[BuchungsNr] is null)", ")")

                mdicParams = New Dictionary(Of String, Object)
                mdicParams.Add("BuchungsNr", pintBuchungsNr)

                ' The inner GetList catches its own errors and then returns an empty list, so a
                ' failed read ends here with Nothing and a set message.
                mList = GetList(mstrSQL, mdicParams, prefstrErrMsg)

                If mList.Count > 0 Then
                    mBuchungenLieferanten = mList.Item(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try

            Return mBuchungenLieferanten
        End Function

        ''' <summary>
        ''' Appends the caller's fragment after the select template with one space between; an empty
        ''' fragment and Nothing parameters read the whole table.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Entities.BuchungenLieferanten)
            Dim mList As New List(Of Entities.BuchungenLieferanten)

            prefstrErrMsg = ""

            Try
                Dim mstrSQL As String

                ' The fragment must start with its own "where" (or other clause), since none is
                ' added here.
                mstrSQL = SQLSelectString & " " & pstrAddSQL

                ' DA.DBSelect calls CreateEntityFromDataReader for each row; OfType keeps only
                ' BuchungenLieferanten items and builds the typed list. On an exception mList
                ' stays the empty list created above.
                mList = DA.DBSelect(DBName, mstrSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of Entities.BuchungenLieferanten).ToList
            Catch ex As Exception
                prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try

            Return mList
        End Function

        ''' <summary>
        ''' Reads every row with no condition and no parameters, limited only by the current column
        ''' filter.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.BuchungenLieferanten) Implements Interfaces.IBuchungenLieferantenRepository.GetList
            Return GetList("", Nothing, prefstrErrMsg)
        End Function

        ''' <summary>
        ''' Lists unchecked invoices for a user: rows whose supplier and invoice number pair still
        ''' has a nonzero total, status 'ungeprüft', and BenutzerNummer equal to the user or 0.
        ''' </summary>
        Public Function GetListOpenOnly(pintUserID As Integer, ByRef prefstrErrMsg As String) As List(Of Entities.BuchungenLieferanten) Implements Interfaces.IBuchungenLieferantenRepository.GetListOpenOnly
            Dim mList As New List(Of Entities.BuchungenLieferanten)

            prefstrErrMsg = ""

            Try
                Dim mstrSQL As String
                Dim mdicParams As Dictionary(Of String, Object)

                ' The subquery groups by LieferantNr and RechnungsNr and keeps pairs whose Betrag
                ' sum, rounded to two decimals, is not zero, so amounts such as 100 and -100 for
                ' the same invoice cancel out and drop the pair. The '~' separator keeps pairs
                ' distinct when joined, e.g. "12"+"3" and "1"+"23" become "12~3" and "1~23".
                ' BenutzerNummer 0 makes a row visible to every user.
                mstrSQL = "WHERE((LieferantNr + '~' + RechnungsNr) IN (SELECT LieferantNr + '~' + RechnungsNr From OP_BuchungenLieferanten Group By LieferantNr, RechnungsNr HAVING(ROUND(SUM(Betrag), 2) <> 0))) And (StatusRechnung = 'ungeprüft') AND (BenutzerNummer = @UserID OR BenutzerNummer = 0)"

                mdicParams = New Dictionary(Of String, Object)
                ' Only @UserID is bound; the status text and table name are written into the SQL
                ' itself.
                mdicParams.Add("UserID", pintUserID)

                mList = GetList(mstrSQL, mdicParams, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try

            Return mList
        End Function

        ''' <summary>
        ''' Inserts one row built from the entity, limited to the filtered columns; BuchungsNr is
        ''' inserted like any other included property.
        ''' </summary>
        Public Sub Insert(pEntity As Entities.BuchungenLieferanten, ByRef prefstrErrMsg As String) Implements Interfaces.IBuchungenLieferantenRepository.Insert
            prefstrErrMsg = ""

            Try
                Dim mstrSQL As String
                Dim mdicParams As Dictionary(Of String, Object)

                ' Template and parameters are built from the same filter, so placeholder names and
                ' dictionary keys match.
                mstrSQL = SQLInsertString
                mdicParams = CreateParamsDictFromEntity(pEntity)

                DA.DBNonQuery(DBName, mstrSQL, mdicParams)
            Catch ex As Exception
                prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Writes the entity's filtered columns onto the rows whose BuchungsNr matches the
        ''' entity's; for BuchungsNr 0 rows with a null BuchungsNr are updated too.
        ''' </summary>
        Public Sub Update(pEntity As Entities.BuchungenLieferanten, ByRef prefstrErrMsg As String) Implements Interfaces.IBuchungenLieferantenRepository.Update
            prefstrErrMsg = ""

            Try
                Dim mstrSQL As String
                Dim mdicParams As Dictionary(Of String, Object)

                ' The where clause needs @BuchungsNr, which CreateParamsDictFromEntity supplies
                ' only when PropertiesFilter is empty or lists BuchungsNr, so a filter used for
                ' updates must include it.
                mstrSQL = SQLUpdateString &
                 " where ([BuchungsNr] = @BuchungsNr" & If(pEntity.BuchungsNr = 0, " or [BuchungsNr] is null)", ")")
                mdicParams = CreateParamsDictFromEntity(pEntity)

                ' Every row matching the condition is updated; with BuchungsNr 0 that can be
                ' several rows.
                DA.DBNonQuery(DBName, mstrSQL, mdicParams)
            Catch ex As Exception
                prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

#End Region ' Public Methods

    End Class
End Namespace
