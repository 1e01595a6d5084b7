' Represents one row of the Firma table in the Velvelor database and loads such rows through a
' DataAccess object. GetFirmenListe and ReadFromDB both start from the SELECT built by
' GetSQLReadString and run it with DBSelectDS. They hand each returned row to InitByDataRow, which
' fills the properties. Failures are not thrown to the caller: they come back in a ByRef message
' string, with an empty list or False as the result.
Imports Common.Classes


Namespace Classes.DataClasses
Public Class Velvelor_Firma


#Region "Konstante Feldnamen"
  ''' <summary>
  ''' DBNAME selects the database for DBSelectDS, and together with TABLENAME it lets
  ''' DataAccess.GetTableName resolve the table name used in the FROM clause.
  ''' </summary>
  Public Const DBNAME = "Velvelor"
  Public Const TABLENAME = "Firma"

#End Region

#Region "Properties"

  Public Property RecordNr() As Integer
  Public Property Firmenname() As String
  Public Property Firmen() As String
  Public Property SAdres() As String
  Public Property SArchi() As String
  Public Property SInter() As String
  Public Property SKunde() As String
  Public Property SLiefe() As String
  Public Property SArtik() As String
  Public Property SLeist() As String
  Public Property Projek() As String
  Public Property Repara() As String
  Public Property Nachka() As String
  Public Property Statis() As String
  Public Property Lagerd() As String
  Public Property Mitarb() As String
  Public Property GeändertWer() As String
  Public Property GeändertWann() As String
  Public Property AngelegtWer() As String
  Public Property AngelegtWann() As String

#End Region

#Region "New and Clear"

  ''' <summary>
  ''' Calling Clear here means a new instance starts with RecordNr 0 and every string property set
  ''' to "" rather than Nothing.
  ''' </summary>
  Public Sub New()

    Clear()

  End Sub

  Public Sub Clear()

    RecordNr = 0
    Firmenname = ""
    Firmen = ""
    SAdres = ""
    SArchi = ""
    SInter = ""
    SKunde = ""
    SLiefe = ""
    SArtik = ""
    SLeist = ""
    Projek = ""
    Repara = ""
    Nachka = ""
    Statis = ""
    Lagerd = ""
    Mitarb = ""
    GeändertWer = ""
    GeändertWann = ""
    AngelegtWer = ""
    AngelegtWann = ""

  End Sub

  ''' <summary>
  ''' Copies each property from pSource, so afterwards this instance matches the source value for
  ''' value; passing Nothing raises a NullReferenceException.
  ''' </summary>
  Public Sub Copy(ByVal pSource As Velvelor_Firma)

    RecordNr = pSource.RecordNr
    Firmenname = pSource.Firmenname
    Firmen = pSource.Firmen
    SAdres = pSource.SAdres
    SArchi = pSource.SArchi
    SInter = pSource.SInter
    SKunde = pSource.SKunde
    SLiefe = pSource.SLiefe
    SArtik = pSource.SArtik
    SLeist = pSource.SLeist
    Projek = pSource.Projek
    Repara = pSource.Repara
    Nachka = pSource.Nachka
    Statis = pSource.Statis
    Lagerd = pSource.Lagerd
    Mitarb = pSource.Mitarb
    GeändertWer = pSource.GeändertWer
    GeändertWann = pSource.GeändertWann
    AngelegtWer = pSource.AngelegtWer
    AngelegtWann = pSource.AngelegtWann

  End Sub

#End Region

#Region "Shared Methods"
  ''' <summary>
  ''' Return a list of all entries
  ''' </summary>
  ''' <param name="pDA">Data Access</param>
  ''' <param name="prefstrErrMsg">Error Message</param>
  ''' <param name="pstrSQLWhere">SQL Where String (opt.)</param>
  ''' <param name="pParamsDict">WHERE Parameters (
  '''                           Dim ParamsDict As New Dictionary(Of String, Object)
  '''                           ParamsDict.Add("Param1", foo)
  '''                           ParamsDict.Add("Param2", bar) (opt.)</param>
  ''' <returns>List of Companies</returns>
  ''' <remarks>Example
  '''          Dim ErrMsg As String
  '''          Dim ParamsDict As New Dictionary(Of String, Object)
  '''          ParamsDict.Add("Param1", foo)
  '''          ParamsDict.Add("Param2", baa)
  '''          Dim List as List(Of Velvelor_Firma) = GetFirmenListe(Main.DataAccess, ErrMsg, 
  '''                                                              "WHERE RecordNr=@Param1 AND Firmenname=@Param2", ParamsDict)</remarks>
  Public Shared Function GetFirmenListe(ByVal pDA As DataAccess, ByRef prefstrErrMsg As String, _
                                        Optional ByVal pstrSQLWhere As String = "", _
                                        Optional pParamsDict As Dictionary(Of String, Object) = Nothing) As List(Of Velvelor_Firma)
    ' Starts as an empty list so that any failure, caught or left through Exit Try, returns an
    ' empty list rather than Nothing.
    Dim ReturnValue As New List(Of Velvelor_Firma)
    prefstrErrMsg = ""


    Try
      Dim strSQL As String = GetSQLReadString(pDA)
      If Not String.IsNullOrEmpty(pstrSQLWhere) Then
        ' Prepends WHERE only if the trimmed, lower-cased clause lacks it. For example,
        ' "RecordNr=@Param1" becomes "... FROM <table>  WHERE  RecordNr=@Param1 ORDER BY
        ' RecordNr", while " Where x=1" is appended unchanged.
        If Not pstrSQLWhere.Trim.ToLower.StartsWith("where ") Then
          strSQL &= " WHERE "
        End If
        strSQL &= " " & pstrSQLWhere
      End If
      ' The ordering is always appended after the caller's clause, so that clause must end in a
      ' condition and not carry its own ORDER BY.
      strSQL &= " ORDER BY RecordNr"
      Dim DS As DataSet = pDA.DBSelectDS(DBNAME, strSQL, pParamsDict)
      Dim reList As New List(Of DataClasses.Velvelor_Firma)
      For Each DR As DataRow In DS.Tables(0).Rows
        Dim CFM As New DataClasses.Velvelor_Firma
        ' If one row cannot be converted, Exit Try skips the assignment below. The rows read so
        ' far are dropped, the result is an empty list, and the message from InitByDataRow is
        ' kept.
        If Not CFM.InitByDataRow(DR, prefstrErrMsg) Then
          Exit Try
        End If
        reList.Add(CFM)
      Next
      ReturnValue = reList          'Sichern der Rückgabe in einer Variablen, damit TryCatch sauber funktioniert. Man kann im return nicht den Catch auslösen. 
    Catch ex As Exception
      prefstrErrMsg = ex.Message
    End Try

    Return ReturnValue

  End Function

  ''' <summary>
  ''' The column list must use the same names InitByDataRow reads by name. A column added to one and
  ''' not the other makes every row conversion fail.
  ''' </summary>
  Private Shared Function GetSQLReadString(ByVal pDA As DataAccess) As String
    Dim ReturnValue As String
    Dim strRet As String = "SELECT RecordNr, Firmenname, Firmen, SAdres, SArchi, SInter, SKunde, SLiefe, SArtik, SLeist, " & _
                           "Projek, Repara, Nachka, Statis, Lagerd, Mitarb, GeändertWer, GeändertWann, AngelegtWer, AngelegtWann" & _
                           " FROM " & pDA.GetTableName(DBNAME, TABLENAME)
    ReturnValue = strRet
    Return ReturnValue
  End Function

  ''' <summary>
  ''' Private, yet the shared GetFirmenListe may call it on new instances because both are in the
  ''' same class. It returns True only when every column was read. After an exception, the
  ''' properties set before the failing column keep their new values.
  ''' </summary>
  Private Function InitByDataRow(ByVal pRow As DataRow, ByRef prefstrErrMsg As String) As Boolean
    Dim ReturnValue As Boolean = False
    prefstrErrMsg = ""
    Try
      Me.RecordNr = DataAccess.CInt(pRow.Item("RecordNr"))
      Me.Firmenname = DataAccess.CStr(pRow.Item("Firmenname"))
      Me.Firmen = DataAccess.CStr(pRow.Item("Firmen"))
      Me.SAdres = DataAccess.CStr(pRow.Item("SAdres"))
      Me.SArchi = DataAccess.CStr(pRow.Item("SArchi"))
      Me.SInter = DataAccess.CStr(pRow.Item("SInter"))
      Me.SKunde = DataAccess.CStr(pRow.Item("SKunde"))
      Me.SLiefe = DataAccess.CStr(pRow.Item("SLiefe"))
      Me.SArtik = DataAccess.CStr(pRow.Item("SArtik"))
      Me.SLeist = DataAccess.CStr(pRow.Item("SLeist"))
      Me.Projek = DataAccess.CStr(pRow.Item("Projek"))
      Me.Repara = DataAccess.CStr(pRow.Item("Repara"))
      Me.Nachka = DataAccess.CStr(pRow.Item("Nachka"))
      Me.Statis = DataAccess.CStr(pRow.Item("Statis"))
      Me.Lagerd = DataAccess.CStr(pRow.Item("Lagerd"))
      Me.Mitarb = DataAccess.CStr(pRow.Item("Mitarb"))
      Me.GeändertWer = DataAccess.CStr(pRow.Item("GeändertWer"))
      Me.GeändertWann = DataAccess.CStr(pRow.Item("GeändertWann"))
      Me.AngelegtWer = DataAccess.CStr(pRow.Item("AngelegtWer"))
      Me.AngelegtWann = DataAccess.CStr(pRow.Item("AngelegtWann"))

      ReturnValue = True

    Catch ex As Exception
      prefstrErrMsg = ex.Message
    End Try


    Return ReturnValue
  End Function

  Public Function ReadFromDB(ByVal pDA As DataAccess, ByVal pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Boolean
    Dim ReturnValue As Boolean = False

    prefstrErrMsg = ""

    Try
      ' Clears first so values from an earlier read cannot survive into this one.
      Clear()
      Dim strSQL As String = GetSQLReadString(pDA) & _
                             " Where RecordNr=@RecordNr"
      Dim paramDic As New Dictionary(Of String, Object)
      paramDic.Add("RecordNr", pintRecordNr)
      Dim DS As DataSet = pDA.DBSelectDS(DBNAME, strSQL, paramDic)
      ' When no row matches, ReturnValue stays False and the message stays empty, so a caller can
      ' tell "not found" from a failure by the message. If several rows match, only the first is
      ' used.
      If DS.Tables(0).Rows.Count() > 0 Then
        If Not InitByDataRow(DS.Tables(0).Rows(0), prefstrErrMsg) Then
          Exit Try
        End If
        ReturnValue = True
      End If
    Catch ex As Exception
      prefstrErrMsg = ex.Message
    Finally
      ' Any result other than success (not found, failed conversion or exception) leaves the
      ' object fully cleared.
      If Not ReturnValue Then
        Clear()
      End If
    End Try

    Return ReturnValue

  End Function

#End Region

End Class
End Namespace
