' Reads and writes KundenBild picture rows, keyed by Kundennr, Baustellennr and Dateiname, in the
' table that DA.strAdrTable selects for the AdressArt given at construction. Each method builds
' its statement on the inherited cmd and runs it through GetList or DA.RunAktionCommand. Failures
' are reported through the ByRef pstrErrMsg, where an empty string means success. Insert chooses
' INSERT or UPDATE by RecordNr, and Update requires a positive RecordNr before delegating to
' Insert.
Option Explicit On
Option Infer Off
Option Strict On

Imports Common.VB.Classes

Namespace Classes.Repositories

' # o ----------------------------------------------------------------------------------- o
'   |                        Kunden-bilder Repository                                     |
'   o ----------------------------------------------------------------------------------- o
Public Class KundenBildRepository
    Inherits RepositoryBase(Of Entities.KundenBild)

    ''' <summary>
    ''' Fixed for each instance, and it selects the table for every statement.
    ''' </summary>
    Public ReadOnly AdressArt As EnumAdressArt

    Public Sub New(pDA As DataAccess, penuAdressArt As EnumAdressArt)
        MyBase.New(pDA)
        Me.AdressArt = penuAdressArt
    End Sub

#Region " # o - SELECT -------------------------------------------------------------- o "

    ''' <summary>
    ''' Returns the first row for the record number. With no row and no error, it writes 'Fehler bei
    ''' ' plus up to 500 stack-trace characters into pstrErrMsg and returns Nothing.
    ''' </summary>
    Public Function GetByRecordNr(pintRecordNr As Integer,
                                  ByRef pstrErrMsg As String) As Entities.KundenBild
        Dim colRows As List(Of Entities.KundenBild) = Me.GetList("", pintRecordNr, Nothing, pstrErrMsg)
        If colRows.Count >= 1 Then Return colRows(0)
        'page--------------------------------------------------------------------------o

        If Len(pstrErrMsg) = 0 Then
            Dim strLineStart As String = If(Environment.StackTrace.Length > 500, Environment.StackTrace.Substring(0, 500), Environment.StackTrace)
            pstrErrMsg = "Fehler bei " & strLineStart
        End If
    End Function

    ''' <summary>
    ''' Looks up a picture by its three-part key. BildInDBSpeichern uses it both to find an existing
    ''' record and to read back the row after an insert.
    ''' </summary>
    Public Function GetByKundennrBaustellennrDateiname(pstrKundennr As String,
                                                       pintBaustellennr As Integer,
                                                       pstrDateiname As String,
                                                       ByRef pstrErrMsg As String) As Entities.KundenBild
        cmd.CommandType = CommandType.Text
        cmd.CommandText = "SELECT *"
        cmd.CommandText &= Me.strFromAdr
        ' The full text reads 'SELECT * FROM <table> WHERE (Sys_FirmenNr=@Sys_FirmenNr AND
        ' Kundennr=@Kundennr AND Baustellennr=@Baustellennr AND Dateiname=@Dateiname)'.
        cmd.CommandText &= " Kundennr=@Kundennr AND Baustellennr=@Baustellennr AND Dateiname=@Dateiname)"
        cmd.Parameters.AddWithValue("@Kundennr", pstrKundennr)
        cmd.Parameters.AddWithValue("@Baustellennr", pintBaustellennr)
        cmd.Parameters.AddWithValue("@Dateiname", pstrDateiname)

        Dim colRows As List(Of Entities.KundenBild) = Me.GetList("", Nothing, pstrErrMsg:=pstrErrMsg)
        ' Only the first match is returned when several rows share the key. An empty result is
        ' turned into an error message below, so callers see a non-empty pstrErrMsg both for a
        ' failed query and for no matching row.
        If colRows.Count >= 1 Then Return colRows(0)

        'page--------------------------------------------------------------------------o
        If Len(pstrErrMsg) = 0 Then
            Dim strLineStart As String = If(Environment.StackTrace.Length > 500, Environment.StackTrace.Substring(0, 500), Environment.StackTrace)
            pstrErrMsg = "Fehler bei " & strLineStart
        End If
        Return Nothing
    End Function

#End Region  ' # o - SELECT --------------------------------------------------------- o

#Region " # o - INSERT -------------------------------------------------------------- o "

    ''' <summary>
    ''' A RecordNr of 0 or less inserts a new row, and a positive one updates that row. In both
    ''' statements the database sets Timestamp through CURRENT_TIMESTAMP.
    ''' </summary>
    Public Sub Insert(pModel As Entities.KundenBild,
                      ByRef pstrErrMsg As String)
        cmd.CommandType = CommandType.Text
        If pModel.RecordNr <= 0 Then
            cmd.CommandText = "INSERT INTO " & Me.DA.strAdrTable(Me.AdressArt) & " (Sys_FirmenNr, Timestamp, Kundennr, Baustellennr, Dateiname, Datum)"
            cmd.CommandText &= " VALUES (@Sys_FirmenNr, CURRENT_TIMESTAMP, @Kundennr, @Baustellennr, @Dateiname, @Datum)"
        Else
            cmd.CommandText = "Update " & Me.DA.strAdrTable(Me.AdressArt) & " SET"
            cmd.CommandText &= " Timestamp=CURRENT_TIMESTAMP, Kundennr=@Kundennr, Baustellennr=@Baustellennr, Dateiname=@Dateiname, Datum=@Datum"
        End If
        cmd.Parameters.Add("@Kundennr", OleDb.OleDbType.Char).Value = pModel.Kundennr : setParamNull("@Kundennr", pModel.Kundennr)
        cmd.Parameters.Add("@Baustellennr", OleDb.OleDbType.Integer).Value = pModel.Baustellennr : setParamNull("@Baustellennr", pModel.Baustellennr)
        cmd.Parameters.Add("@Dateiname", OleDb.OleDbType.VarChar).Value = pModel.Dateiname : setParamNull("@Dateiname", pModel.Dateiname)
        ' Datum is sent as an OLE DB Date parameter.
        cmd.Parameters.Add("@Datum", OleDb.OleDbType.Date).Value = pModel.Datum : setParamNull("@Datum", pModel.Datum)
        ' WHERE and @RecordNr follow the SET values, both in the text and in the parameter list.
        If pModel.RecordNr > 0 Then
            cmd.CommandText &= " WHERE RecordNr=@RecordNr"
            cmd.Parameters.Add("@RecordNr", OleDb.OleDbType.Integer).Value = pModel.RecordNr : setParamNull("@RecordNr", pModel.RecordNr)
        End If
        ' The model's Timestamp is taken from the local clock before the command runs, whether or
        ' not the command succeeds.
        pModel.Timestamp = Now

        Me.DA.RunAktionCommand(Me.cmd, pstrErrMsg)
        If String.IsNullOrEmpty(pstrErrMsg) Then Exit Sub
        'page--------------------------------------------------------------------------o

        If Len(pstrErrMsg) = 0 Then
            Dim strLineStart As String = If(Environment.StackTrace.Length > 500, Environment.StackTrace.Substring(0, 500), Environment.StackTrace)
            pstrErrMsg = "Fehler bei " & strLineStart
        End If
    End Sub

#End Region ' # o - INSERT ------------------------------------------------------------ o

#Region " # o - UPDATE -------------------------------------------------------------- o "

    ''' <summary>
    ''' Rejects a RecordNr of 0 or less with an exception. Otherwise Insert takes its UPDATE branch.
    ''' </summary>
    Public Sub Update(pModel As Entities.KundenBild,
                      ByRef pstrErrMsg As String)
        If pModel.RecordNr <= 0 Then Throw New Exception("KundenBildRepository.Update: 'pModel.RecordNr' muss > 0 sein!")

        Me.Insert(pModel, pstrErrMsg)
        If String.IsNullOrEmpty(pstrErrMsg) Then Exit Sub
        'page--------------------------------------------------------------------------o

        If Len(pstrErrMsg) = 0 Then
            Dim strLineStart As String = If(Environment.StackTrace.Length > 500, Environment.StackTrace.Substring(0, 500), Environment.StackTrace)
            pstrErrMsg = "Fehler bei " & strLineStart
        End If
    End Sub

#End Region  ' # o - UPDATE --------------------------------------------------------- o

#Region " # o - DELETE -------------------------------------------------------------- o "

    ''' <summary>
    ''' Deletes one picture row by its positive RecordNr, within the Sys_FirmenNr condition.
    ''' </summary>
    Public Sub Delete(pintRecordNr As Integer,
                      ByRef pstrErrMsg As String)
        If Not (pintRecordNr > 0) Then Throw New Exception("DataAccess_Adressbilder.Delete: 'pintRecordNr' muss > 0 sein!")

        cmd.CommandType = CommandType.Text
        cmd.CommandText = "DELETE"
        cmd.CommandText &= Me.strFromAdr
        cmd.CommandText &= " RecordNr=@RecordNr)"
        cmd.Parameters.AddWithValue("@RecordNr", pintRecordNr)

        Me.DA.RunAktionCommand(Me.cmd, pstrErrMsg)
        If String.IsNullOrEmpty(pstrErrMsg) Then Exit Sub
        'page--------------------------------------------------------------------------o

        If Len(pstrErrMsg) = 0 Then
            Dim strLineStart As String = If(Environment.StackTrace.Length > 500, Environment.StackTrace.Substring(0, 500), Environment.StackTrace)
            pstrErrMsg = "Fehler bei " & strLineStart
        End If
    End Sub

#End Region ' # o - DELETE ------------------------------------------------------------ o

#Region " # o - aux Funktionen ----------------------------------------------------- o "

    ''' <summary>
    ''' Opens the WHERE group with the Sys_FirmenNr test. Every caller appends its own condition and
    ''' the closing ')'.
    ''' </summary>
    Public ReadOnly Property strFromAdr As String
        Get
            Return " FROM " & Me.DA.strAdrTable(Me.AdressArt) &
                   " WHERE (Sys_FirmenNr=@Sys_FirmenNr AND"
        End Get
    End Property

#End Region  ' aux Funktionen --------------------------------------------------------- o

End Class

End Namespace
