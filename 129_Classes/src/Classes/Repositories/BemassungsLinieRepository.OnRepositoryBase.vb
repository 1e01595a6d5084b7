' Reads and writes BemassungsLinie rows through the inherited cmd and DA, in the table that
' DA.strAdrTable picks for the AdressArt fixed at construction. Each method assigns the command
' text, adds parameters and runs the command through DA.RunAktionCommand or the inherited GetList.
' Database errors come back through the ByRef pstrErrMsg, where an empty string means success,
' while failed argument checks throw. Insert writes a new row when RecordNr is 0 or less and
' updates that row otherwise. Update delegates to Insert after requiring a positive RecordNr.
Option Explicit On
Option Infer Off
Option Strict On

Imports Common.VB.Classes

Namespace Classes.Repositories

' # o ----------------------------------------------------------------------------------- o
'   |                        Kunden-Bemassungs-Linien Repository                          |
'   o ----------------------------------------------------------------------------------- o
Public Class BemassungsLinieRepository
    Inherits RepositoryBase(Of Entities.BemassungsLinie)

    ''' <summary>
    ''' Set once per repository. Every statement uses the table that strAdrTable returns for this
    ''' value.
    ''' </summary>
    Public ReadOnly AdressArt As EnumAdressArt

    Public Sub New(pDA As DataAccess, penuAdressArt As EnumAdressArt)
        MyBase.New(pDA)
        Me.AdressArt = penuAdressArt
    End Sub

#Region " # o - SELECT -------------------------------------------------------------- o "

    ''' <summary>
    ''' Returns the first row that GetList yields for the record number. With no row, an empty error
    ''' message is replaced by 'Fehler bei ' plus the start of the current stack trace, and the
    ''' function ends without a value, so it returns Nothing.
    ''' </summary>
    Public Function GetByRecordNr(pintRecordNr As Integer,
                                  ByRef pstrErrMsg As String) As Entities.BemassungsLinie
        Dim colRows As List(Of Entities.BemassungsLinie) = Me.GetList("", pintRecordNr, Nothing, pstrErrMsg)
        If colRows.Count >= 1 Then Return colRows(0)
        'page--------------------------------------------------------------------------o

        If Len(pstrErrMsg) = 0 Then
            ' For example, a 1200-character stack trace is cut to its first 500 characters, and a
            ' shorter one is used whole.
            Dim strLineStart As String = If(Environment.StackTrace.Length > 500, Environment.StackTrace.Substring(0, 500), Environment.StackTrace)
            pstrErrMsg = "Fehler bei " & strLineStart
        End If
    End Function

    Public Function GetListByKundenNrBaustellenNr(pstrKundennr As String,
                                                  pintBaustellennr As Integer,
                                                  ByRef pstrErrMsg As String) As List(Of Entities.BemassungsLinie)
        cmd.CommandType = CommandType.Text
        ' strFromAdr ends with an open parenthesis and AND, so the appended condition closes the
        ' group. The full text reads 'SELECT * FROM <table> WHERE (Sys_FirmenNr=@Sys_FirmenNr AND
        ' Kundennr=@Kundennr AND Baustellennr=@Baustellennr)'. pstrErrMsg is handed through to
        ' GetList so its errors reach the caller.
        cmd.CommandText = "SELECT *" & Me.strFromAdr
        cmd.CommandText &= " Kundennr=@Kundennr AND Baustellennr=@Baustellennr)"
        cmd.Parameters.AddWithValue("@Kundennr", pstrKundennr) : setParamNull("@Kundennr", pstrKundennr)
        cmd.Parameters.AddWithValue("@Baustellennr", pintBaustellennr) : setParamNull("@Baustellennr", pintBaustellennr)

        'page--------------------------------------------------------------------------o
        Return Me.GetList(cmd.CommandText, pstrErrMsg:=pstrErrMsg)
    End Function

#End Region  ' # o - SELECT --------------------------------------------------------- o

#Region " # o - INSERT -------------------------------------------------------------- o "

    ''' <summary>
    ''' Handles both cases despite its name. A RecordNr of 0 or less builds an INSERT, and a
    ''' positive RecordNr builds an UPDATE of that row. In both statements the database sets
    ''' Timestamp through CURRENT_TIMESTAMP.
    ''' </summary>
    Public Sub Insert(pModel As Entities.BemassungsLinie,
                      ByRef pstrErrMsg As String)
        cmd.CommandType = CommandType.Text
        If pModel.RecordNr <= 0 Then
            cmd.CommandText = "INSERT INTO " & Me.DA.strAdrTable(Me.AdressArt) & " (Sys_FirmenNr, Timestamp, Kundennr, Baustellennr, LinieBez, Position, Laenge, LattiStart, LongiStart, LattiEnde, LongiEnde)"
            cmd.CommandText &= " VALUES (@Sys_FirmenNr, CURRENT_TIMESTAMP, @Kundennr, @Baustellennr, @LinieBez, @Position, @Laenge, @LattiStart, @LongiStart, @LattiEnde, @LongiEnde)"
        Else
            cmd.CommandText = "Update " & Me.DA.strAdrTable(Me.AdressArt) & " SET"
            cmd.CommandText &= " Timestamp=CURRENT_TIMESTAMP, Kundennr=@Kundennr, Baustellennr=@Baustellennr, LinieBez=@LinieBez, Position=@Position, Laenge=@Laenge,"
            cmd.CommandText &= " LattiStart=@LattiStart, LongiStart=@LongiStart, LattiEnde=@LattiEnde, LongiEnde=@LongiEnde"
        End If
        ' The value parameters are added in one sequence shared by both statements; only the WHERE
        ' part added below differs.
        cmd.Parameters.Add("@Kundennr", OleDb.OleDbType.Char).Value = pModel.Kundennr : setParamNull("@Kundennr", pModel.Kundennr)
        cmd.Parameters.Add("@Baustellennr", OleDb.OleDbType.Integer).Value = pModel.Baustellennr : setParamNull("@Baustellennr", pModel.Baustellennr)
        cmd.Parameters.Add("@LinieBez", OleDb.OleDbType.VarChar).Value = pModel.LinieBez : setParamNull("@LinieBez", pModel.LinieBez)
        cmd.Parameters.Add("@Position", OleDb.OleDbType.Integer).Value = pModel.Position : setParamNull("@Position", pModel.Position)
        cmd.Parameters.Add("@Laenge", OleDb.OleDbType.Double).Value = pModel.Laenge : setParamNull("@Laenge", pModel.Laenge)
        cmd.Parameters.Add("@LattiStart", OleDb.OleDbType.Double).Value = pModel.LattiStart : setParamNull("@LattiStart", pModel.LattiStart)
        cmd.Parameters.Add("@LongiStart", OleDb.OleDbType.Double).Value = pModel.LongiStart : setParamNull("@LongiStart", pModel.LongiStart)
        cmd.Parameters.Add("@LattiEnde", OleDb.OleDbType.Double).Value = pModel.LattiEnde : setParamNull("@LattiEnde", pModel.LattiEnde)
        cmd.Parameters.Add("@LongiEnde", OleDb.OleDbType.Double).Value = pModel.LongiEnde : setParamNull("@LongiEnde", pModel.LongiEnde)
        ' The WHERE clause and @RecordNr are appended after the SET values, so @RecordNr comes
        ' last both in the text and in the parameter list.
        If pModel.RecordNr > 0 Then
            cmd.CommandText &= " WHERE RecordNr=@RecordNr"
            cmd.Parameters.Add("@RecordNr", OleDb.OleDbType.Integer).Value = pModel.RecordNr : setParamNull("@RecordNr", pModel.RecordNr)
        End If
        ' The model's Timestamp is set from the local clock before the command runs, so it carries
        ' the new time even when the write fails.
        pModel.Timestamp = Now

        Me.DA.RunAktionCommand(Me.cmd, pstrErrMsg)
        ' An empty message after RunAktionCommand means the write succeeded.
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
    ''' Requires an existing row. A RecordNr of 0 or less throws here, because Insert would
    ''' otherwise take its INSERT branch.
    ''' </summary>
    Public Sub Update(pModel As Entities.BemassungsLinie,
                      ByRef pstrErrMsg As String)
        If pModel.RecordNr <= 0 Then Throw New Exception("BemassungsLinieRepository.Update: 'pModel.RecordNr' muss > 0 sein!")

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
    ''' Deletes every line of one Kundennr and Baustellennr. A Baustellennr of 0 is allowed, while a
    ''' blank Kundennr or a negative Baustellennr throws before any SQL is built.
    ''' </summary>
    Public Sub Delete(pstrKundennr As String,
                      pintBaustellennr As Integer,
                      ByRef pstrErrMsg As String)
        If String.IsNullOrWhiteSpace(pstrKundennr) Then Throw New Exception("DataAccess_Adressbilder.Delete: 'pstrKundennr' ist Null, Empty oder Whitespace!")
        If Not (pintBaustellennr >= 0) Then Throw New Exception("DataAccess_Adressbilder.Delete: 'pintBaustellennr' muss >=0 sein!")

        cmd.CommandType = CommandType.Text
        ' The resulting text reads 'DELETE FROM <table> WHERE (Sys_FirmenNr=@Sys_FirmenNr AND
        ' Kundennr=@Kundennr AND Baustellennr=@Baustellennr)'.
        cmd.CommandText = "DELETE" & Me.strFromAdr
        cmd.CommandText &= " Kundennr=@Kundennr AND Baustellennr=@Baustellennr)"
        cmd.Parameters.AddWithValue("@Kundennr", pstrKundennr)
        cmd.Parameters.AddWithValue("@Baustellennr", pintBaustellennr)

        Me.DA.RunAktionCommand(Me.cmd, pstrErrMsg)
        If String.IsNullOrEmpty(pstrErrMsg) Then Exit Sub
        'page--------------------------------------------------------------------------o

        If Len(pstrErrMsg) = 0 Then
            Dim strLineStart As String = If(Environment.StackTrace.Length > 500, Environment.StackTrace.Substring(0, 500), Environment.StackTrace)
            pstrErrMsg = "Fehler bei " & strLineStart
        End If
    End Sub

    ''' <summary>
    ''' Deletes one row by its positive RecordNr. The statement is still limited by the Sys_FirmenNr
    ''' condition from strFromAdr.
    ''' </summary>
    Public Sub Delete(pintRecordNr As Integer,
                      ByRef pstrErrMsg As String)
        If Not (pintRecordNr > 0) Then Throw New Exception("BemassungsLinieRepository.Delete: 'pintRecordNr' muss > 0 sein!")

        cmd.CommandType = CommandType.Text
        cmd.CommandText = "DELETE" & Me.strFromAdr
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
    ''' Shared prefix for SELECT and DELETE: FROM the table for AdressArt, plus an opened WHERE
    ''' group with the Sys_FirmenNr test. Every caller appends its own condition followed by ')'.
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
