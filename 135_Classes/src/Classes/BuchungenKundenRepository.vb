' Reads and writes rows of the BuchungenKunden table in the OP database through a DataAccess
' instance. It converts between reader rows, BuchungenKunden entities and parameter dictionaries.
' The shared DBColumnMapping drives three lazily built SQL templates (insert, select, update).
' Each template covers only the names in the per-instance PropertiesFilter, or every mapped name
' when the filter is empty. Changing the filter raises CollectionChanged, which clears the cached
' templates so the next call rebuilds them. Reads run through the private GetList with
' CreateEntityFromDataReader as the row mapper, writes pair a template with
' CreateParamsDictFromEntity, and the public data methods catch exceptions and report them through
' a ByRef message string that they first reset.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Text
Imports Common.VB.Classes


Namespace Classes

	Public Class BuchungenKundenRepository

#Region "Ctor"

		''' <summary>
		''' Subscribes to this instance's own PropertiesFilter; its property initializer has already
		''' created the collection before this body runs. Removing the handler first keeps it
		''' attached exactly once, since RemoveHandler for a handler that is not attached does
		''' nothing.
		''' </summary>
		Public Sub New(pDA As DataAccess)
			_DA = pDA

			RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
			AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged

		End Sub


#End Region


#Region "Properties"

		''' <summary>
		''' _DA is set only in the constructor, and every SQL call and table-name lookup in this
		''' class goes through it.
		''' </summary>
		Private ReadOnly Property DA As DataAccess
			Get
				Return _DA
			End Get
		End Property
		Private _DA As DataAccess

		''' <summary>
		''' Entity property names (keys of DBColumnMapping) to include in inserts, updates, selects
		''' and parameter dictionaries; an empty collection means all mapped columns. Any Add,
		''' Remove or Clear invalidates the cached SQL strings through the handler hooked in the
		''' constructor.
		''' </summary>
		Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String) = New ObservableCollection(Of String)
		''' <summary>
		''' Caches for the three SQL templates; an empty value means not built yet, and
		''' Evt_PropertiesFilter_CollectionChanged resets all three to that state.
		''' </summary>
		Private _SQLInsertString As String = ""
		Private _SQLSelectString As String = ""
		Private _SQLUpdateString As String = ""


		Private ReadOnly Property SQLInsertString As String
			Get
				If String.IsNullOrEmpty(_SQLInsertString) = True Then
					Dim objSB As New StringBuilder
					Dim objDBColumnValues = New Dictionary(Of String, String)
					For Each objKVP As KeyValuePair(Of String, String) In DBColumnMapping
						' Filter rule shared by all three templates: an empty filter admits every
						' mapping entry, otherwise only keys listed in the filter; filter names
						' that are not mapping keys add nothing.
						If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(objKVP.Key) = True Then
							objDBColumnValues.Add(objKVP.Key, objKVP.Value)
						End If
					Next

					Dim objColumnNames As List(Of String) = objDBColumnValues.Values.ToList
					Dim objParameterNames As List(Of String) = objDBColumnValues.Keys.ToList

					objSB.Append("insert into " & DA.GetTableName(DBName, TableName))
					objSB.Append(" ([" & String.Join("], [", objColumnNames) & "])")
					objSB.Append(" values (@" & String.Join(", @", objParameterNames) & ")")
					_SQLInsertString = objSB.ToString
				End If

				Return _SQLInsertString
			End Get
		End Property
		''' <summary>
		''' Builds and caches the select template without a where clause, which GetList appends.
		''' Each column is qualified with TableAlias and renamed to TableAlias plus the mapping key,
		''' the exact name CreateEntityFromDataReader searches for; Betrag becomes
		''' OPBuchungenKunden.[Betrag] as [OPBuchungenKundenBetrag].
		''' </summary>
		Private ReadOnly Property SQLSelectString As String
			Get
				If String.IsNullOrEmpty(_SQLSelectString) = True Then
					Dim objSB As New StringBuilder

					Dim objDBColumnValues = New Dictionary(Of String, String)
					For Each objKVP As KeyValuePair(Of String, String) In DBColumnMapping
						If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(objKVP.Key) = True Then
							objDBColumnValues.Add(objKVP.Key, objKVP.Value)
						End If
					Next

					objSB.Append("select ")
					For Each objKVP As KeyValuePair(Of String, String) In objDBColumnValues
						objSB.Append(TableAlias & ".[" & objKVP.Value & "] as [" & TableAlias & objKVP.Key & "], ")
					Next
					' Drops the ", " left after the last column so the list ends cleanly before "
					' from ".
					objSB.Remove(objSB.Length - 2, 2)

					objSB.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
					_SQLSelectString = objSB.ToString
				End If

				Return _SQLSelectString
			End Get
		End Property

		Private ReadOnly Property SQLUpdateString As String
			Get
				If String.IsNullOrEmpty(_SQLUpdateString) = True Then
					Dim objSB As New StringBuilder

					Dim objDBColumnValues = New Dictionary(Of String, String)
					For Each objKVP As KeyValuePair(Of String, String) In DBColumnMapping
						If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(objKVP.Key) = True Then
							objDBColumnValues.Add(objKVP.Key, objKVP.Value)
						End If
					Next

					objSB.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
					For Each objKVP As KeyValuePair(Of String, String) In objDBColumnValues
						objSB.Append("[" & objKVP.Value & "]=@" & objKVP.Key & ", ")
					Next
					' Same trailing-separator trim as in the select template.
					objSB.Remove(objSB.Length - 2, 2)

					_SQLUpdateString = objSB.ToString
				End If

				Return _SQLUpdateString
			End Get
		End Property

		''' <summary>
		''' Left takes at most six characters, so with DBName "OP" the alias is "OPBuchungenKunden".
		''' SQLSelectString and CreateEntityFromDataReader both read this property, which keeps the
		''' generated column aliases and the looked-up names identical.
		''' </summary>
		Friend Shared ReadOnly Property TableAlias As String
			Get
				Return Left(DBName, 6) & TableName
			End Get
		End Property
		Public Shared ReadOnly Property TableName As String
			Get
				Return "BuchungenKunden"
			End Get
		End Property


		''' <summary>
		''' Shared map from entity property and SQL parameter name (key) to database column name
		''' (value), built on first access and reused by every instance. Every key here equals its
		''' value, yet the templates use keys for parameters and aliases and values for column
		''' names. The insertion order sets the column order in all three templates.
		''' </summary>
		Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
		Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
			Get
				If (IsNothing(_DBColumnMapping)) Then

					_DBColumnMapping = New Dictionary(Of String, String)
					With _DBColumnMapping
						.Add("BuchungsNr", "BuchungsNr")
						.Add("ProjektNr", "ProjektNr")
						.Add("KundenNr", "KundenNr")
						.Add("KundenName", "KundenName")
						.Add("KundenStraße", "KundenStraße")
						.Add("KundenNKZ", "KundenNKZ")
						.Add("KundenPLZ", "KundenPLZ")
						.Add("KundenOrt", "KundenOrt")
						.Add("RechnungsNr", "RechnungsNr")
						.Add("Betrag", "Betrag")
						.Add("MWST", "MWST")
						.Add("Datum", "Datum")
						.Add("Fälligkeit", "Fälligkeit")
						.Add("SkontoZeit", "SkontoZeit")
						.Add("Skonto", "Skonto")
						.Add("Mahnstufe", "Mahnstufe")
						.Add("Mahndatum", "Mahndatum")
						.Add("Buchungsart", "Buchungsart")
						.Add("Bank", "Bank")
						.Add("BuchungsNrBezug", "BuchungsNrBezug")
						.Add("Ausbuchen", "Ausbuchen")
						.Add("GrundAusgebucht", "GrundAusgebucht")
						.Add("RechnungsKZ", "RechnungsKZ")
						.Add("Paletten", "Paletten")
						.Add("MandatID", "MandatID")
						.Add("MandatDatum", "MandatDatum")
						.Add("SkontoBezugAuf", "SkontoBezugAuf")
						.Add("ZBedDATEVNr", "ZBedDATEVNr")
						.Add("UStG13bHinweisGedruckt", "UStG13bHinweisGedruckt")
					End With

				End If

				Return _DBColumnMapping
			End Get
		End Property

		''' <summary>
		''' Database key passed to every DA call; it is also the prefix of TableAlias.
		''' </summary>
		Public Shared ReadOnly Property DBName As String
			Get
				Return "OP"
			End Get
		End Property

#End Region

#Region "Methods"

		''' <summary>
		''' Runs on any change to PropertiesFilter. Emptying the caches makes the next use of each
		''' SQL property rebuild it with the new filter, so a change affects statements built
		''' afterwards.
		''' </summary>
		Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
			_SQLInsertString = String.Empty
			_SQLSelectString = String.Empty
			_SQLUpdateString = String.Empty
		End Sub
		''' <summary>
		''' Maps the reader's current row to a new BuchungenKunden without advancing the reader. A
		''' property is set only when a column named TableAlias plus the property name exists, so
		''' absent columns leave the entity's initial values in place; matching is exact and
		''' case-sensitive through List.IndexOf.
		''' </summary>
		Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As BuchungenKunden

			' The dummy Integer array only supplies FieldCount positions to Select's index
			' overload. With FieldCount 3 the array has indices 0 to 2, giving GetName(0),
			' GetName(1) and GetName(2). With FieldCount 0 it is empty, every lookup below returns
			' -1, and an all-default entity comes back.
			Dim objFieldNames As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(intZero As Integer, intFieldIndex As Integer) pDataReader.GetName(intFieldIndex)).ToList
			Dim colIndex As Integer

			Dim objEntity As New BuchungenKunden
			With objEntity
				' Each block repeats one pattern: find the aliased column and, if present, convert
				' the raw value with the DataAccess helper matching the property's type.
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "BuchungsNr")
				If (colIndex >= 0) Then
					.BuchungsNr = DataAccess.CInt(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "ProjektNr")
				If (colIndex >= 0) Then
					.ProjektNr = DataAccess.CStr(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "KundenNr")
				If (colIndex >= 0) Then
					.KundenNr = DataAccess.CStr(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "KundenName")
				If (colIndex >= 0) Then
					.KundenName = DataAccess.CStr(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "KundenStraße")
				If (colIndex >= 0) Then
					.KundenStraße = DataAccess.CStr(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "KundenNKZ")
				If (colIndex >= 0) Then
					.KundenNKZ = DataAccess.CStr(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "KundenPLZ")
				If (colIndex >= 0) Then
					.KundenPLZ = DataAccess.CStr(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "KundenOrt")
				If (colIndex >= 0) Then
					.KundenOrt = DataAccess.CStr(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "RechnungsNr")
				If (colIndex >= 0) Then
					.RechnungsNr = DataAccess.CStr(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "Betrag")
				If (colIndex >= 0) Then
					.Betrag = DataAccess.CDbl(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "MWST")
				If (colIndex >= 0) Then
					.MWST = DataAccess.CDbl(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "Datum")
				If (colIndex >= 0) Then
					.Datum = DataAccess.CDate(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "Fälligkeit")
				If (colIndex >= 0) Then
					.Fälligkeit = DataAccess.CInt(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "SkontoZeit")
				If (colIndex >= 0) Then
					.SkontoZeit = DataAccess.CInt(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "Skonto")
				If (colIndex >= 0) Then
					.Skonto = DataAccess.CDbl(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "Mahnstufe")
				If (colIndex >= 0) Then
					.Mahnstufe = DataAccess.CInt(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "Mahndatum")
				If (colIndex >= 0) Then
					.Mahndatum = DataAccess.CDate(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "Buchungsart")
				If (colIndex >= 0) Then
					.Buchungsart = DataAccess.CStr(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "Bank")
				If (colIndex >= 0) Then
					.Bank = DataAccess.CStr(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "BuchungsNrBezug")
				If (colIndex >= 0) Then
					.BuchungsNrBezug = DataAccess.CInt(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "Ausbuchen")
				If (colIndex >= 0) Then
					.Ausbuchen = DataAccess.CDbl(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "GrundAusgebucht")
				If (colIndex >= 0) Then
					.GrundAusgebucht = DataAccess.CStr(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "RechnungsKZ")
				If (colIndex >= 0) Then
					.RechnungsKZ = DataAccess.CInt(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "Paletten")
				If (colIndex >= 0) Then
					.Paletten = DataAccess.CBool(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "MandatID")
				If (colIndex >= 0) Then
					.MandatID = DataAccess.CStr(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "MandatDatum")
				If (colIndex >= 0) Then
					.MandatDatum = DataAccess.CDate(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "SkontoBezugAuf")
				If (colIndex >= 0) Then
					.SkontoBezugAuf = DataAccess.CStr(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "ZBedDATEVNr")
				If (colIndex >= 0) Then
					.ZBedDATEVNr = DataAccess.CInt(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "UStG13bHinweisGedruckt")
				If (colIndex >= 0) Then
					.UStG13bHinweisGedruckt = DataAccess.CBool(pDataReader(colIndex))
				End If
				' The names looked up from here on are not keys of DBColumnMapping, so
				' SQLSelectString never produces them; they only match when a reader carries
				' columns with these alias-prefixed names.
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "BearbeitetWer")
				If (colIndex >= 0) Then
					.BearbeitetWer = DataAccess.CInt(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "BearbeitetWann")
				If (colIndex >= 0) Then
					.BearbeitetWann = DataAccess.CDate(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "AngelegtWer")
				If (colIndex >= 0) Then
					.AngelegtWer = DataAccess.CInt(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "AngelegtWann")
				If (colIndex >= 0) Then
					.AngelegtWann = DataAccess.CDate(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "ArchivDMSGUID")
				If (colIndex >= 0) Then
					.ArchivDMSGUID = DataAccess.CStr(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "StatusExportRechnung")
				If (colIndex >= 0) Then
					.StatusExportRechnung = DataAccess.CInt(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "ForderungZweifelhaft")
				If (colIndex >= 0) Then
					.ForderungZweifelhaft = DataAccess.CBool(pDataReader(colIndex))
				End If
				colIndex = objFieldNames.IndexOf(BuchungenKundenRepository.TableAlias & "Zahlbetrag")
				If (colIndex >= 0) Then
					.Zahlbetrag = DataAccess.CDbl(pDataReader(colIndex))
				End If
			End With

			Return objEntity

		End Function

		Private Function CreateParamsDictFromEntity(pEntity As BuchungenKunden) As Dictionary(Of String, Object)

			Dim objParams As New Dictionary(Of String, Object)
			With objParams
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("BuchungsNr") = True Then
					.Add("BuchungsNr", pEntity.BuchungsNr)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("ProjektNr") = True Then
					.Add("ProjektNr", pEntity.ProjektNr)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("KundenNr") = True Then
					.Add("KundenNr", pEntity.KundenNr)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("KundenName") = True Then
					.Add("KundenName", pEntity.KundenName)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("KundenStraße") = True Then
					.Add("KundenStraße", pEntity.KundenStraße)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("KundenNKZ") = True Then
					.Add("KundenNKZ", pEntity.KundenNKZ)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("KundenPLZ") = True Then
					.Add("KundenPLZ", pEntity.KundenPLZ)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("KundenOrt") = True Then
					.Add("KundenOrt", pEntity.KundenOrt)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("RechnungsNr") = True Then
					.Add("RechnungsNr", pEntity.RechnungsNr)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Betrag") = True Then
					.Add("Betrag", pEntity.Betrag)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("MWST") = True Then
					.Add("MWST", pEntity.MWST)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Datum") = True Then
					.Add("Datum", pEntity.Datum)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Fälligkeit") = True Then
					.Add("Fälligkeit", pEntity.Fälligkeit)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("SkontoZeit") = True Then
					.Add("SkontoZeit", pEntity.SkontoZeit)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Skonto") = True Then
					.Add("Skonto", pEntity.Skonto)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Mahnstufe") = True Then
					.Add("Mahnstufe", pEntity.Mahnstufe)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Mahndatum") = True Then
					.Add("Mahndatum", pEntity.Mahndatum)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Buchungsart") = True Then
					.Add("Buchungsart", pEntity.Buchungsart)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Bank") = True Then
					.Add("Bank", pEntity.Bank)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("BuchungsNrBezug") = True Then
					.Add("BuchungsNrBezug", pEntity.BuchungsNrBezug)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Ausbuchen") = True Then
					.Add("Ausbuchen", pEntity.Ausbuchen)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("GrundAusgebucht") = True Then
					.Add("GrundAusgebucht", pEntity.GrundAusgebucht)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("RechnungsKZ") = True Then
					.Add("RechnungsKZ", pEntity.RechnungsKZ)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Paletten") = True Then
					.Add("Paletten", pEntity.Paletten)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("MandatID") = True Then
					.Add("MandatID", pEntity.MandatID)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("MandatDatum") = True Then
					.Add("MandatDatum", pEntity.MandatDatum)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("SkontoBezugAuf") = True Then
					.Add("SkontoBezugAuf", pEntity.SkontoBezugAuf)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("ZBedDATEVNr") = True Then
					.Add("ZBedDATEVNr", pEntity.ZBedDATEVNr)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("UStG13bHinweisGedruckt") = True Then
					.Add("UStG13bHinweisGedruckt", pEntity.UStG13bHinweisGedruckt)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("BearbeitetWer") = True Then
					.Add("BearbeitetWer", pEntity.BearbeitetWer)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("BearbeitetWann") = True Then
					.Add("BearbeitetWann", pEntity.BearbeitetWann)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("AngelegtWer") = True Then
					.Add("AngelegtWer", pEntity.AngelegtWer)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("AngelegtWann") = True Then
					.Add("AngelegtWann", pEntity.AngelegtWann)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("ArchivDMSGUID") = True Then
					.Add("ArchivDMSGUID", pEntity.ArchivDMSGUID)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("ForderungZweifelhaft") = True Then
					.Add("ForderungZweifelhaft", pEntity.ForderungZweifelhaft)
				End If
				If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Zahlbetrag") = True Then
					.Add("Zahlbetrag", pEntity.Zahlbetrag)
				End If
			End With

			Return objParams
		End Function

		Public Sub Delete(pintBuchungsNr As Integer, ByRef prefstrErrMsg As String)
			prefstrErrMsg = ""

			Try
				Dim strSQL As String
				strSQL = "delete from " & DA.GetTableName(DBName, TableName) & " where ([BuchungsNr] = @BuchungsNr" & If(pintBuchungsNr = 0, " or [BuchungsNr] is null)", ")")
				Dim dicParams As New Dictionary(Of String, Object)
				dicParams.Add("BuchungsNr", pintBuchungsNr)
				DA.DBNonQuery(DBName, strSQL, dicParams)
			Catch exc As Exception
				prefstrErrMsg = exc.Message.ToString
			End Try
		End Sub
		''' <summary>
		''' Returns the first matching row, or Nothing when there is no match or the query fails,
		''' under the same 0-also-matches-null rule as Delete. The column is qualified with
		''' TableAlias because the select template names the table by that alias. On a GetList
		''' failure the message arrives through the shared prefstrErrMsg with an empty list, so
		''' objEntity stays Nothing.
		''' </summary>
		Public Function GetByBuchungsNr(pintBuchungsNr As Integer, ByRef prefstrErrMsg As String) As BuchungenKunden
			Dim objEntity As BuchungenKunden = Nothing
			prefstrErrMsg = ""

			Try
				Dim strAddSQL As String = "where (" & TableAlias & ".[BuchungsNr] = @BuchungsNr" & If(pintBuchungsNr = 0, " or " & TableAlias & ".[BuchungsNr] is null)", ")")
				Dim dicParams As New Dictionary(Of String, Object)
				dicParams.Add("BuchungsNr", pintBuchungsNr)

				Dim lstResults As List(Of BuchungenKunden) = Me.GetList(strAddSQL, dicParams, prefstrErrMsg)
				If lstResults.Count > 0 Then
					objEntity = lstResults(0)
				End If
			Catch exc As Exception
				prefstrErrMsg = exc.Message.ToString
			End Try
			Return objEntity
		End Function

		''' <summary>
		''' Central read path. It joins the cached select template and the caller's where clause
		''' with a space, passes CreateEntityFromDataReader to DA.DBSelect as the row mapper and
		''' keeps only BuchungenKunden items. PropertiesFilter decides, through the select template,
		''' which properties get filled. On any exception it returns an empty list and the message
		''' from ErrorHelper.GetErrMsg.
		''' </summary>
		Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of BuchungenKunden)
			Dim lstResults As New List(Of BuchungenKunden)
			prefstrErrMsg = ""

			Try
				Dim strSQL As String = Me.SQLSelectString & " " & pstrAddSQL
				lstResults = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader).OfType(Of BuchungenKunden).ToList

			Catch exc As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(exc, False)
			End Try

			Return lstResults
		End Function
		''' <summary>
		''' Loads every row: the empty where clause leaves only a trailing space after the template,
		''' and Nothing is passed as the parameter dictionary.
		''' </summary>
		Public Function GetList(ByRef prefstrErrMsg As String) As List(Of BuchungenKunden)
			Return Me.GetList("", Nothing, prefstrErrMsg)
		End Function
		''' <summary>
		''' Returns rows with KundenNr and Datum inside inclusive ranges, optionally narrowed by
		''' Buchungsart; all four bounds are passed as strings and compared by the database. Errors
		''' raised inside GetList come back through prefstrErrMsg, and the outer Catch only covers
		''' building the query.
		''' </summary>
		Public Function GetListByRange(pstrKundenNrVon As String, pstrKundenNrbis As String, pstrDatumVon As String, pstrDatumBis As String, pblnZahlungExportieren As Boolean, pblnGutschriftenExportieren As Boolean, ByRef prefstrErrMsg As String) As List(Of BuchungenKunden)
			Dim lstResults As New List(Of BuchungenKunden)
			prefstrErrMsg = ""

			Try
				Dim strAddSQL As String = "where (" & TableAlias & ".[KundenNr]>=@KundenNrVon AND " & TableAlias & ".[KundenNr]<=@KundenNrBis) "
				strAddSQL = strAddSQL & "  AND (" & TableAlias & ".[Datum]>=@DatumVon AND " & TableAlias & ".[Datum]<=@DatumBis) "

				' Select Case True runs the first Case whose condition is True, and the four cases
				' cover every flag combination. Both flags True adds no Buchungsart condition.
				' Only pblnGutschriftenExportieren True (the second Case) adds Rechnung,
				' Gutschrift and Gewährleistung. Only pblnZahlungExportieren True adds Rechnung,
				' Gewährleistung, Zahlung and GewährZahlung. Both False leaves Rechnung and
				' Gewährleistung. Buchungsart is unqualified here and resolves because the select
				' names a single table.
				Select Case True
					Case ((pblnZahlungExportieren = True) And (pblnGutschriftenExportieren = True))
					Case ((pblnZahlungExportieren = False) And (pblnGutschriftenExportieren = True))
						strAddSQL = strAddSQL & "AND (Buchungsart='Rechnung' or Buchungsart='Gutschrift' or Buchungsart='Gewährleistung')"
					Case ((pblnZahlungExportieren = True) And (pblnGutschriftenExportieren = False))
						strAddSQL = strAddSQL & "AND (Buchungsart='Rechnung' or Buchungsart='Gewährleistung' or Buchungsart='Zahlung' or Buchungsart='GewährZahlung')"
					Case ((pblnZahlungExportieren = False) And (pblnGutschriftenExportieren = False))
						strAddSQL = strAddSQL & "AND (Buchungsart='Rechnung' or Buchungsart='Gewährleistung')"
				End Select

				Dim dicParams As New Dictionary(Of String, Object)
				dicParams.Add("KundenNrVon", pstrKundenNrVon)
				dicParams.Add("KundenNrBis", pstrKundenNrbis)
				dicParams.Add("DatumVon", pstrDatumVon)
				dicParams.Add("DatumBis", pstrDatumBis)

				lstResults = GetList(strAddSQL, dicParams, prefstrErrMsg)

			Catch exc As Exception
				prefstrErrMsg = exc.Message.ToString
			End Try

			Return lstResults
		End Function
		''' <summary>
		''' Returns rows whose KundenNr, ProjektNr and RechnungsNr all equal the given strings. An
		''' empty list means either no match or an error, which prefstrErrMsg tells apart.
		''' </summary>
		Public Function GetListByRechNrPrjNr(pstrKundenNr As String, pstrPrjNr As String, pstrRechNr As String, ByRef prefstrErrMsg As String) As List(Of BuchungenKunden)
			Dim lstResults As New List(Of BuchungenKunden)
			prefstrErrMsg = ""

			Try
				Dim strAddSQL As String = "where (" & TableAlias & ".[KundenNr]=@KundenNr "
				strAddSQL = strAddSQL & "  AND " & TableAlias & ".[ProjektNr]=@ProjektNr AND " & TableAlias & ".[RechnungsNr]=@RechnungsNr)"

				Dim dicParams As New Dictionary(Of String, Object)
				dicParams.Add("KundenNr", pstrKundenNr)
				dicParams.Add("ProjektNr", pstrPrjNr)
				dicParams.Add("RechnungsNr", pstrRechNr)

				lstResults = GetList(strAddSQL, dicParams, prefstrErrMsg)

			Catch exc As Exception
				prefstrErrMsg = exc.Message.ToString
			End Try

			Return lstResults
		End Function
		''' <summary>
		''' Inserts one row with the cached insert template and the entity's parameter dictionary,
		''' both shaped by the same PropertiesFilter. Errors are reported through
		''' ErrorHelper.GetErrMsg in prefstrErrMsg rather than thrown.
		''' </summary>
		Public Sub Insert(pEntity As BuchungenKunden, ByRef prefstrErrMsg As String)
			prefstrErrMsg = ""

			Try
				Dim strSQLInsert As String = Me.SQLInsertString
				Dim dicParams As Dictionary(Of String, Object) = Me.CreateParamsDictFromEntity(pEntity)
				DA.DBNonQuery(DBName, strSQLInsert, dicParams)
			Catch exc As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(exc, False)
			End Try

		End Sub
		''' <summary>
		''' Updates rows matching the entity's BuchungsNr under the same 0-also-matches-null rule as
		''' Delete, so an entity with BuchungsNr 0 updates every row whose key is 0 or null. Only
		''' the filtered columns are written.
		''' </summary>
		Public Sub Update(pEntity As BuchungenKunden, ByRef prefstrErrMsg As String)
			prefstrErrMsg = ""

			Try
				Dim strSQLUpdate As String = Me.SQLUpdateString
				strSQLUpdate = strSQLUpdate & " where ([BuchungsNr] = @BuchungsNr" & If(pEntity.BuchungsNr = 0, " or [BuchungsNr] is null)", ")")

				Dim dicParams As Dictionary(Of String, Object) = Me.CreateParamsDictFromEntity(pEntity)
				' The where clause always references @BuchungsNr, but a filter without BuchungsNr
				' leaves it out of the dictionary, so it is added here. ContainsKey prevents a
				' duplicate key, which Dictionary.Add would reject with an exception.
				If dicParams.ContainsKey("BuchungsNr") = False Then dicParams.Add("BuchungsNr", pEntity.BuchungsNr)
				DA.DBNonQuery(DBName, strSQLUpdate, dicParams)
			Catch exc As Exception
				prefstrErrMsg = exc.Message.ToString
			End Try
		End Sub

#End Region

	End Class

End Namespace
