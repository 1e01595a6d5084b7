Namespace Common.VB.Classes
Public Class ErrorHelper

  ''' <summary>
  ''' Never throws, because any failure while formatting is caught and reported as a short message
  ''' naming this method. The layout is: deduplicated messages separated by blank lines, the
  ''' location header, comma-separated sources, then the stack trace. TruncateErrMsg relies on the
  ''' first blank line ending the first message block.
  ''' </summary>
  Public Shared Function GetErrMsg(pEx As Exception, ByVal pbolLimitMsg As Boolean) As String

    Dim strErrMsg = ""

    Try
      ' StackTrace ermitteln
      Dim listStkTrace As List(Of String) = GetStackTraces(pEx)
      ' The traces run innermost exception first, with a separator line between exceptions.
      Dim strStkTrace As String = String.Join(vbCrLf & "--- Ende der internen Ausnahmestapelüberwachung ---" & vbCrLf, listStkTrace)

      ' Im StackTrace sind Zeilenschaltungen 0x0D + 0x0A als Text gespeichert und nicht als eigentliche Entity.
      ' Sie haben keine unmittelbare Auswirkung auf die Ausgabe, werden aber manchmal als 0x0A oder nur 0x0D abgespeichert, wodurch die Aufsplittung falsch erfolgt
      ' Alle 0x0A/0x0D werden daher zu konsistent zu 0x0D gemacht, damit die Umwandlung in eine Liste geht
      strStkTrace = strStkTrace.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)

      Dim listStkLines As List(Of String) = strStkTrace.Split(vbCr).ToList

      ' Bei Begrenzung nur die letzten 15 Zeilen ausgeben

      If pbolLimitMsg And (listStkLines.Count > 15) Then
        listStkLines = listStkLines.Skip(listStkLines.Count - 15).ToList
        listStkLines.Insert(0, "[...]")
      End If

      ' StkFileLines wieder in einen einzigen String zusammenfassen
      strStkTrace = String.Join(vbCrLf, listStkLines)

      ' Zusammenstellen der Fehlermeldung
      strErrMsg =
          String.Join(vbCrLf & vbCrLf, GetMessages(pEx)) & vbCrLf & vbCrLf &
          "Der Fehler ist an folgender Stelle aufgetaucht:" & vbCrLf &
          String.Join(", ", GetSources(pEx)) & vbCrLf & vbCrLf &
          strStkTrace

    Catch ex As Exception
      strErrMsg = ex.Message & vbCrLf & vbCrLf & "Der Fehler ist an folgender Stelle aufgetaucht:" & vbCrLf & "ErrorHelper.GetErrMsg"
    End Try

    Return strErrMsg

  End Function

#Region "Private Methods"

  ''' <summary>
  ''' Returns the outermost exception first, then each InnerException in turn, and Nothing gives an
  ''' empty list. Only the InnerException chain is followed.
  ''' </summary>
  Private Shared Function GetExceptions(pEx As Exception) As List(Of Exception)

    Dim listEx As New List(Of Exception)

    If Not IsNothing(pEx) Then
      ' Liste der Exceptions (Verschachtelung) ermitteln
      Dim listExTemp As New List(Of Exception)
      Dim exTemp = pEx
      While Not IsNothing(exTemp)
        listExTemp.Add(exTemp)
        exTemp = exTemp.InnerException
      End While
      listEx = listExTemp
    End If

    Return listEx

  End Function

  Private Shared Function GetMessages(pEx As Exception) As List(Of String)

    Dim listExMsgs As New List(Of String)

    Dim listExMsgsUnique As New List(Of String)

    ' Liste der Exceptions (Verschachtelung) ermitteln
    Dim exList = GetExceptions(pEx)

    ' Alle Namen aus der Liste extrahieren, evtl. ergänzen und aneinanderhängen
    For i = 0 To exList.Count - 1
      Dim ex = exList(i)
      Dim strMsg As String = ex.GetType.Name
      ' The marker makes an inner entry differ from an outer one with the same type and message,
      ' so deduplication only merges repeats among inner exceptions.
      If (i > 0) Then
        strMsg &= " (Inner Exception)"
      End If
      strMsg &= vbCrLf & ex.Message

      ' IO.FileLoadException / IO.FileNotFoundException - Enthält nähere Dateiinformationen
      If TypeOf ex Is System.IO.FileNotFoundException Then
        Dim strFilePath As String = DirectCast(ex, System.IO.FileNotFoundException).FileName
        If Not String.IsNullOrEmpty(strFilePath) Then
          strMsg &= vbCrLf & "Dateipfad: " & vbCrLf & strFilePath
        End If
      End If

      If TypeOf ex Is System.IO.FileLoadException Then
        Dim strFilePath As String = DirectCast(ex, System.IO.FileLoadException).FileName
        If Not String.IsNullOrEmpty(strFilePath) Then
          strMsg &= vbCrLf & "Dateipfad: " & vbCrLf & strFilePath
        End If
      End If

      ' Deduplicates by exact text, keeping the first occurrence and the order.
      If listExMsgsUnique.IndexOf(strMsg) < 0 Then listExMsgsUnique.Add(strMsg)
    Next

    listExMsgs = listExMsgsUnique

    Return listExMsgs

  End Function

  Private Shared Function GetSources(pEx As Exception) As List(Of String)

    Dim listExSources As New List(Of String)

    Dim listExSourcesUnique As New List(Of String)

    ' Liste der Exceptions (Verschachtelung) ermitteln
    Dim exList = GetExceptions(pEx)

    ' Alle Sources aus der Liste extrahieren und zu diesem aneinanderhängen
    For Each ex As Exception In exList
      ' Source may be Nothing. It is kept once and shows as an empty entry when joined.
      If listExSourcesUnique.IndexOf(ex.Source) < 0 Then listExSourcesUnique.Add(ex.Source)
    Next

    listExSources = listExSourcesUnique

    Return listExSources

  End Function

  Private Shared Function GetStackTrace(pEx As Exception) As String

    Dim strStkTrace = ""

    If Not IsNothing(pEx) AndAlso Not String.IsNullOrEmpty(pEx.StackTrace) Then
      ' StackTrace vorverarbeiten
      Dim states As String() = pEx.StackTrace.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Split(vbCr)
      Dim listStates As New List(Of String)
      For Each s In states

        Dim strObjAndMethod As String = s

        ' Die Modulzugehörigkeit und alles andere ab einer evtl. Klammerung entfernen, also z.B
        ' " um WinPlaner.Common.Dal.Base.CrudBase`1[[WinPlaner.VB.Common.Dal.Dto.ProjektDto, WinPlaner.VB.Common.Dal, Version=18.16.1215.9, Culture=neutral, PublicKeyToken=null]].Delete(Object id) in D:\TFS\...\Base.vb:Zeile 900",
        ' wird nachher in
        ' " um WinPlaner.Common.Dal.Base.CrudBase`1.Delete"
        Dim Pos As Integer = InStr(strObjAndMethod, "(")
        ' Cutting at the first "(" drops the parameter list and the file part before the split on
        ' dots.
        If Pos > 0 Then
          strObjAndMethod = Left(s, Pos - 1)
        End If

        ' das " um " entfernen
        Pos = InStrRev(strObjAndMethod, " ")
        If Pos > 0 Then
          strObjAndMethod = Mid(strObjAndMethod, Pos + 1)
        End If

        Dim stringWorte = strObjAndMethod.Split(".")

        Dim strStack As String = ""

        ' evtl. Objekthierarchie übernehmen "WinPlaner"
        If stringWorte.Length > 2 Then
          strStack = stringWorte(0) & " - "
        End If
        ' Objekt übernehmen "Base'1"
        If stringWorte.Length > 1 Then
          strStack &= stringWorte(stringWorte.Length - 2) & "."
        End If
        ' Methode übernehmen "Delete"
        If stringWorte.Length > 0 Then
          strStack &= stringWorte(stringWorte.Length - 1)
        End If

        ' Annahme: Rechts im String kommt nach einem Doppelpunkt der Zeilennummern-Info
        Dim lastColon As Integer = InStrRev(s, ":")
        Dim strFileAndLine As String = ""
        ' The backslash test skips a colon that belongs to a drive letter in a path without line
        ' info. This way only the text after the final colon of a path is appended.
        If (lastColon > 0) And (InStr(Mid(s, lastColon + 1), "\") <= 0) Then
          ' Den Teil nach dem Doppelpunkt nehmen, wenn darin kein "\" mehr enthalten ist
          strFileAndLine = Mid(s, lastColon + 1).TrimEnd(".")
        End If

        Dim strState = strStack
        If Not String.IsNullOrEmpty(strFileAndLine) Then
          strState &= ": " & strFileAndLine
        End If

        listStates.Add(strState)

      Next

      strStkTrace = String.Join(vbCrLf, listStates)

    End If

    Return strStkTrace

  End Function

  Private Shared Function GetStackTraces(pEx As Exception) As List(Of String)

    Dim listStackStr As New List(Of String)

    Dim listStackStrUnique As New List(Of String)

    ' Liste der Exceptions (Verschachtelung) ermitteln
    Dim exList = GetExceptions(pEx)

    ' Alle StackTraces aus der Liste extrahieren, vorbereiten und in umgekehrter Reihenfolge aneinanderhängen
    For i = exList.Count - 1 To 0 Step -1
      Dim strStack As String = GetStackTrace(exList(i))
      ' Aus irgendeinem Grunde enthält die Exception den StackTrace mehrfach. Alle doppelten Zeilen herausnehmen.
      If Not String.IsNullOrEmpty(strStack) And listStackStrUnique.IndexOf(strStack) < 0 Then
        listStackStrUnique.Add(strStack)
      End If
    Next

    listStackStr = listStackStrUnique

    Return listStackStr

  End Function

#End Region

#Region "Public Methods"

  ''' <summary>
  ''' Returns the text up to the first blank line, i.e. the first message block of GetErrMsg. Null,
  ''' empty, or text without a blank line is returned unchanged.
  ''' </summary>
  Public Shared Function TruncateErrMsg(ByVal pstrErrMsg As String) As String

    ' Mit Beendigung des Einzelfehler-Blocks abbrechen
    If String.IsNullOrEmpty(pstrErrMsg) OrElse Not pstrErrMsg.Contains(vbCrLf & vbCrLf) Then
      Return pstrErrMsg
    End If

    ' Meldungsende suchen
    Dim pos As Integer = pstrErrMsg.IndexOf(vbCrLf & vbCrLf)

    ' Meldung abschneiden
    Return pstrErrMsg.Substring(0, pos)

  End Function

#End Region

End Class
End Namespace
