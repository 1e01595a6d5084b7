Imports System.IO

Namespace Classes

    ''' <summary>
    ''' Turns an exception and its InnerException chain into one German text. The text has the
    ''' messages first, then the sources, then shortened stack traces.
    ''' </summary>
    Public Class ErrorHelper

#Region "Methods for all error messages"

        ''' <summary>
        ''' Layout: the messages of all exceptions separated by blank lines, the "aufgetaucht" line
        ''' with the sources, then the stack traces. With pbolLimitMsg only the last 15 trace lines
        ''' are kept. Errors while formatting are caught and reported in place of the text.
        ''' </summary>
        Public Shared Function GetErrMsg(pEx As Exception, Optional pbolLimitMsg As Boolean = False) As String
            Dim strErrMsg As String = ""

            'Liste der Stacktrace-Zeilen
            Dim strlstStackTraces As List(Of String)

            Try
                'Stacktraces verketten
                strErrMsg = String.Join(vbCrLf & "--- Ende der internen Ausnahmestapelüberwachung ---" & vbCrLf, GetStackTraces(pEx))

                'Alle LineBreaks in Carriage Return umwandeln (Windows Line break: CRLF = chr(13)+chr(10), Unix: LF = chr(10))
                strErrMsg = strErrMsg.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)

                'Zeilen vereinzeln
                strlstStackTraces = strErrMsg.Split(vbCr).ToList()

                'Stacktrace auf letzte 15 Zeilen beschränken
                If pbolLimitMsg And strlstStackTraces.Count > 15 Then
                    strlstStackTraces = strlstStackTraces.Skip(strlstStackTraces.Count - 15).ToList()
                    strlstStackTraces.Insert(0, "[...]")
                End If

                'Liste wieder zusammenfügen
                strErrMsg = String.Join(vbCrLf, strlstStackTraces)

                'Nachrichten und Quellen zusammenfügen und melden
                strErrMsg = String.Join(vbCrLf & vbCrLf, GetMessages(pEx)) & vbCrLf & vbCrLf & "Der Fehler ist an folgender Stelle aufgetaucht:" & vbCrLf & String.Join(", ", GetSources(pEx)) & vbCrLf & vbCrLf & strErrMsg

            Catch ex As Exception
                ' This reports the failure that happened while formatting, not pEx.
                strErrMsg = ex.Message & vbCrLf & vbCrLf & "Der Fehler ist an folgender Stelle aufgetaucht:" & vbCrLf & "ErrorHelper.GetErrMsg"
            End Try

            'Return
            Return strErrMsg
        End Function

#End Region

#Region "Hilfsfunktionen"

        Private Shared Function GetExceptions(pEx As Exception) As List(Of Exception)
            Dim lstReturn As New List(Of Exception)

            'Valid?
            If IsNothing(pEx) Then Return lstReturn

            'Liste der Ausnahmen erstellen
            Dim lstExceptions As New List(Of Exception)

            ' Collects the outermost exception first. GetMessages relies on index 0 being the
            ' outer one, and GetStackTraces walks the list backwards.
            Dim oEx As Exception = pEx

            Do Until IsNothing(oEx)
                lstExceptions.Add(oEx)
                oEx = oEx.InnerException
            Loop

            Return lstExceptions
        End Function

        Private Shared Function GetMessages(pEx As Exception) As List(Of String)
            Dim lstReturn As New List(Of String)

            'Liste der Ausnahmen anlegen
            Dim lstExceptions As List(Of Exception)

            'Liste der Ausgaben anlegen
            Dim lstMessages As New List(Of String)

            'Liste der Ausnahmen abrufen
            lstExceptions = GetExceptions(pEx)

            'Die Ausnahmen abarbeiten und die richtige Meldung dazu anfügen
            For i As Integer = 0 To lstExceptions.Count - 1
                Dim oEx As Exception = lstExceptions.Item(i)
                ' Entries after the first get "(Inner Exception)", so the duplicate check below
                ' can only merge identical inner texts.
                Dim strMsg As String = oEx.GetType.Name

                'Zugehörigkeit zur InnerException markieren
                If i > 0 Then strMsg &= " (Inner Exception)"

                'Nachricht
                strMsg &= vbCrLf & oEx.Message

                'Unterschiedliche spezielle .Net Ausnahmen fragen
                If TypeOf (oEx) Is FileNotFoundException Then
                    Dim fileFNF As FileNotFoundException = oEx
                    Dim strFilename As String = fileFNF.FileName

                    'Dateipfad dazumischen, wenn vorhanden
                    If Not String.IsNullOrEmpty(strFilename) Then
                        strMsg &= vbCrLf & "Dateipfad: " & vbCrLf & strFilename
                    End If
                End If

                ' FileLoadException and FileNotFoundException do not derive from each other, so at
                ' most one of the two blocks adds a path.
                If TypeOf (oEx) Is FileLoadException Then
                    Dim fileFNF As FileLoadException = oEx
                    Dim strFilename As String = fileFNF.FileName

                    'Dateipfad dazumischen, wenn vorhanden
                    If Not String.IsNullOrEmpty(strFilename) Then
                        strMsg &= vbCrLf & "Dateipfad: " & vbCrLf & strFilename
                    End If
                End If

                'Und anfügen, wenn noch nicht in Liste vorhanden
                If lstMessages.IndexOf(strMsg) < 0 Then lstMessages.Add(strMsg)
            Next

            'Rückgabe
            lstReturn = lstMessages

            Return lstReturn
        End Function

        Private Shared Function GetSources(pEx As Exception) As List(Of String)
            Dim lstReturn As New List(Of String)

            'Liste der Ausnahmen anlegen
            Dim lstExceptions As List(Of Exception)

            'Liste der Ausgaben anlegen
            Dim lstSource As New List(Of String)

            'Liste der Ausnahmen abrufen
            lstExceptions = GetExceptions(pEx)

            'und abarbeiten
            For Each oEx As Exception In lstExceptions

                'Neuen Eintrag in der Liste der Quellen generieren, wenn noch nicht vorhanden
                If lstSource.IndexOf(oEx.Source) < 0 Then lstSource.Add(oEx.Source)
            Next

            'Rückgabe
            lstReturn = lstSource

            Return lstReturn
        End Function

#End Region

#Region "Stacktrace"

        Private Shared Function GetStackTrace(pEx As Exception) As String
            Dim strStackTrace As String = ""
            Dim strlstStackTrace As String()

            'Ausgabeliste generieren
            Dim strlstoutput As List(Of String)

            'Nothing or empty?
            If IsNothing(pEx) Then Return strStackTrace

            'Stacktrace not valid? Go to the next one...
            If String.IsNullOrEmpty(pEx.StackTrace) Then Return strStackTrace

            'Line Breaks vereinheitlichen
            strStackTrace = pEx.StackTrace.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)

            'Nach CR gesplittet als Liste weitergeben
            strlstStackTrace = strStackTrace.Split(vbCr)

            'Eventuellen Namespace bis & inkl. Klassennamen aus der Liste entfernen & in eine neue Liste übertragen
            strlstoutput = New List(Of String)

            Dim strline As String
            Dim strlstParts As String()
            Dim intPos As Integer
            Dim strClassMethod As String
            Dim strFile As String
            Dim strOutput As String

            'Jede einzelne Zeile anschauen
            For Each stroldline As String In strlstStackTrace

                'Stacktrace starten
                strline = stroldline

                '...in Klammern alles entfernen, was ab der ersten öffnenen Klammer steht
                intPos = InStr(strline, "(")
                If intPos > 0 Then strline = Left(stroldline, intPos - 1)

                '...eventuell Namespace ab Methodename entfernen (alles, was bis zum letzten Leerzeichen kommt)
                intPos = InStrRev(strline, " ")
                ' Removes the leading "at" word, or its localized form, and leaves only the dotted
                ' name.
                If intPos > 0 Then strline = Mid(strline, intPos + 1)

                'Class.Method extrahieren => Trennzeichen der einzelnen Bestandteile ist ein Punkt
                strlstParts = strline.Split(".")

                'Haben wir einen maskierten Namespace? => Namespace ist nur der erste Bestandteil
                strClassMethod = ""

                'Einen maskierten Namespace abkapeln, falls mehr als 2 Bestandteile
                If strlstParts.Length > 2 Then strClassMethod = strlstParts(0) & " - "

                'Von hinten überliegende Klasse und Method zusammenstellen
                If strlstParts.Length > 1 Then strClassMethod &= strlstParts(strlstParts.Length() - 2) & "."

                ' A name without any dot is kept whole as the method.
                If strlstParts.Length > 0 Then strClassMethod &= strlstParts(strlstParts.Length() - 1)

                'Datei und Zeilennummer extrahieren
                strFile = ""

                'Zeilennummer ist immer der letzte Bestandteil in der Zeile
                intPos = InStrRev(stroldline, ":")

                'Datei ist immer der vorletzte Bestandteil in der Zeile und beginnt ab dem letzten Vorkommen von ":"
                If intPos > 0 And (InStr(Mid(stroldline, intPos + 1), "\")) <= 0 Then strFile = Mid(stroldline, intPos + 1).TrimEnd(".")

                'Line strusammenstellen
                strOutput = strClassMethod
                ' strFile is the text after the last colon only if it has no backslash. A frame
                ' with a path but no line number therefore keeps only Class.Method.
                If Not String.IsNullOrEmpty(strFile) Then strOutput &= ": " & strFile

                'In Liste übernehmen
                strlstoutput.Add(strOutput)
            Next

            'Liste wieder zusammenfügen
            strStackTrace = String.Join(vbCrLf, strlstoutput)

            Return strStackTrace
        End Function

        Private Shared Function GetStackTraces(pEx As Exception) As List(Of String)
            Dim lstReturn As New List(Of String)

            'Liste der Ausnahmen anlegen
            Dim lstExceptions As List(Of Exception)

            'Liste der Ausgaben anlegen
            Dim lstStackTraces As New List(Of String)

            'Liste der Ausnahmen abrufen & einen String generieren
            lstExceptions = GetExceptions(pEx)

            ' Runs from innermost to outermost, so each separator line falls between a deeper
            ' trace and the one that wrapped it. Empty traces and repeated traces are skipped.
            For i As Integer = lstExceptions.Count - 1 To 0 Step -1
                Dim oEx As Exception = lstExceptions.Item(i)
                Dim strStackTrace As String = GetStackTrace(oEx)

                'Neuen Eintrag in der Liste der Quellen generieren
                If Not String.IsNullOrEmpty(strStackTrace) And lstStackTraces.IndexOf(strStackTrace) < 0 Then lstStackTraces.Add(strStackTrace)
            Next

            'Rückgabe
            lstReturn = lstStackTraces

            Return lstReturn
        End Function

#End Region

#Region "Handle Long Error Msges"

        ''' <summary>
        ''' Keeps the text up to the first blank line; for GetErrMsg output that is normally the
        ''' outermost exception's type name and message. Nothing or an empty string is returned as
        ''' is.
        ''' </summary>
        Public Shared Function TruncateErrMsg(pstrErrMsg As String) As String
            Dim strReturn As String = pstrErrMsg

            'Entweder alles zurückgeben oder nur den Teil bis zur ersten Leerzeile
            If String.IsNullOrEmpty(pstrErrMsg) Then Return strReturn

            If pstrErrMsg.Contains(vbCrLf & vbCrLf) Then
                strReturn = pstrErrMsg.Substring(0, pstrErrMsg.IndexOf(vbCrLf & vbCrLf))
            End If

            Return strReturn
        End Function

#End Region

        ''' <summary>
        ''' Shows an error text in the message box on the UI thread; the task ends when it is closed.
        ''' </summary>
        Public Shared Function ShowErrAsync(pstrErrMsg As String) As System.Threading.Tasks.Task
            Return System.Windows.Application.Current.Dispatcher.InvokeAsync(
                Sub() Global.Common.Dialogs.CdMsgBox.ShowMsg(pstrErrMsg, "Fehlermeldung", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)).Task
        End Function

    End Class

End Namespace
