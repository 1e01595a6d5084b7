' Wraps a document-management interface to load one company's documents, either with a search
' filter or with an SQL WHERE clause, and to save documents again one by one. Each loader runs the
' blocking query in a Task.Run task and keeps only the first document for each DokumentGUID. It
' then checks the interface's LastError, logging and throwing if it is set. The save routine
' fetches each document's file, hands it back to the interface, deletes that file and advances a
' shared progress model.
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports System.Data.SqlClient
Imports System.IO
Imports Dokumentenmanagement.API

Namespace Classes
Public Class DMSService

    ''' <summary>
    ''' The single interface used for every read, file fetch and file replacement; it is set once in
    ''' the constructor.
    ''' </summary>
    Private ReadOnly _DokuMan As IDokumentenmanagement

    Public Sub New(pDokuMan As IDokumentenmanagement)
        _DokuMan = pDokuMan
    End Sub

    ''' <summary>
    ''' Selects documents whose filter marks them as not stored in the database;
    ''' InDBGespeichertSuchen turns that flag on and InDBGespeichert = False picks that side.
    ''' </summary>
    Public Async Function AufDateiSysGespeicherteDokumenteEinlesenAsync(firmenNr As Integer, volltextEinlesen As Boolean, ordnerPfadErmitteln As Boolean) As Task(Of List(Of Dokument))
        Dim lisDoks As List(Of Dokument)
        ' Dokumente einlesen
        '--------------------
        Dim lSuchFilter = New DokumentSuchFilter() With {
            .FirmenNrSuchen = True,
            .FirmenNr = firmenNr,
            .InDBGespeichertSuchen = True,
            .InDBGespeichert = False
        }


        ' GetDokumente is synchronous, so Task.Run keeps the caller's thread free while it runs.
        lisDoks = Await Task.Run(Function() _DokuMan.GetDokumente(lSuchFilter, volltextEinlesen, ordnerPfadErmitteln))

        ' Keeps one document per GUID; for example, rows with GUIDs A, A, B become two documents:
        ' the first A and B.
        lisDoks = lisDoks.GroupBy(Function(d) d.DokumentGUID).Select(Function(g) g.First()).ToList()

        ' Hat das Einlesen geklappt?
        If Not String.IsNullOrEmpty(_DokuMan.LastError) Then
            Call Logger.WriteEntry(_DokuMan.LastError, TraceEventType.Error, "")
            ' Any non-empty LastError discards the whole list, even if some documents were read.
            Throw New Exception(_DokuMan.LastError)
        End If

        Return lisDoks
    End Function

    ''' <summary>
    ''' Errors for one document are logged, not thrown, so the loop always goes on to the next
    ''' document.
    ''' </summary>
    Public Async Function DokumenteNeuAbspeichernAsync(plisDoks As List(Of Dokument), pProgress As ProgressViewModel) As Task
        pProgress.Clear()
        pProgress.StepsCount = plisDoks.Count
        pProgress.ProgressMsg1 = "Bearbeite Dokumente..."
        
        ' Dokumente einzeln Speichern
        '----------------------------
        For Each lDoc In plisDoks
            ' Shows CurrentStep + 1; for example, while CurrentStep is 2 of 10 the text reads
            ' "Bearbeite Dokument 3 von 10".
            pProgress.ProgressMsg2 = "Bearbeite Dokument " & (pProgress.CurrentStep + 1).ToString() & " von " & plisDoks.Count.ToString() & " (" & lDoc.Filename & ")"

            ' This path is both passed back as the document's new content and deleted after the
            ' save attempt.
            Dim lDokFilename = _DokuMan.GetDokumentDatei(lDoc.DokumentGUID)

            ' Replaces the document's file with the one just fetched, under the document's own
            ' filename; the last three arguments are fixed.
            Await Task.Run(Sub() _DokuMan.DokumentDateiAustauschen(lDoc.DokumentGUID, lDokFilename, lDoc.Filename, False, "", Nothing))

            If Not String.IsNullOrEmpty(_DokuMan.LastError) Then
                Logger.WriteEntry($"Fehler beim Speichern des Dokuments {lDoc.Filename} mit der DokumentGUID {lDoc.DokumentGUID}" & vbNewLine & vbNewLine & _DokuMan.LastError, TraceEventType.Error, "")
            End If

            ' A failed delete is logged only at Verbose level and does not stop the loop.
            Try
                ' Temp. Datei löschen
                '--------------------
                IO.File.Delete(lDokFilename)
            Catch ex As Exception
                Logger.WriteEntry($"Die temporäre Datei {lDokFilename} konnte nicht gelöscht werden." & vbNewLine & vbNewLine & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Verbose, "")
            End Try

            ' Advances after both success and failure, so CurrentStep ends equal to StepsCount.
            pProgress.CurrentStep += 1
        Next
    End Function

    ''' <summary>
    ''' Follows the same steps as the first loader, but the filter picks documents flagged as stored
    ''' in the database.
    ''' </summary>
    Public Async Function InDBGespeicherteDokumenteEinlesenAsync(firmenNr As Integer, volltextEinlesen As Boolean,
                                                           ordnerPfadErmitteln As Boolean) As Task(Of List(Of Dokument))

        ' Dokumente einlesen
        '--------------------
        Dim lSuchFilter = New DokumentSuchFilter() With {
            .FirmenNrSuchen = True,
            .FirmenNr = firmenNr,
            .InDBGespeichertSuchen = True,
            .InDBGespeichert = True
        }
        Dim lisDoks = Await Task.Run(Function() _DokuMan.GetDokumente(lSuchFilter, volltextEinlesen, ordnerPfadErmitteln))

        lisDoks = lisDoks.GroupBy(Function(d) d.DokumentGUID).
                        Select(Function(g) g.First()).ToList()

        If Not String.IsNullOrEmpty(_DokuMan.LastError) Then
            Logger.WriteEntry(_DokuMan.LastError, TraceEventType.Error, "")
            Throw New Exception(_DokuMan.LastError)
        End If

        Return lisDoks
    End Function

    Public Async Function PdfDokumenteOhneOcrTextErkennungEinlesenAsync(firmenNr As Integer, volltextEinlesen As Boolean,
                                                                      ordnerPfadErmitteln As Boolean) As Task(Of List(Of Dokument))
        ' {0} is filled from firmenNr, which is passed to GetDokumenteBySQL as its last argument;
        ' the clause matches .pdf files whose OCRTextErkannt is NULL.
        Dim lWhere As String = "FirmenNr={0} AND [Filename] LIKE '%.pdf' AND OCRTextErkannt IS NULL"
        Dim lisDoks = Await Task.Run(Function() _DokuMan.GetDokumenteBySQL(lWhere, volltextEinlesen, ordnerPfadErmitteln, firmenNr))

        lisDoks = lisDoks.GroupBy(Function(d) d.DokumentGUID).
                        Select(Function(g) g.First()).ToList()

        If Not String.IsNullOrEmpty(_DokuMan.LastError) Then
            Logger.WriteEntry(_DokuMan.LastError, TraceEventType.Error, "")
            Throw New Exception(_DokuMan.LastError)
        End If
        
        Return lisDoks
    End Function

    <Obsolete>
    Public Async Function PdfDokumenteOhneVolltextEinlesenAsync(firmenNr As Integer, volltextEinlesen As Boolean,
                                                          ordnerPfadErmitteln As Boolean) As Task(Of List(Of Dokument))
        ' Matches .pdf or .msg files whose Volltext is NULL, or which contain no "e" and are empty
        ' once line breaks become spaces and leading blanks are trimmed. AND binds tighter than
        ' OR, so those last two tests form one branch.
        Dim lWhere As String = "FirmenNr={0} AND ([Filename] LIKE '%.pdf' OR [Filename] LIKE '%.msg') AND (Volltext IS NULL OR NOT Volltext LIKE '%e%' AND LTrim(REPLACE(REPLACE(Volltext, CHAR(10), ' '), CHAR(13), ' ')) = '')"
        Dim lisDoks = Await Task.Run(Function() _DokuMan.GetDokumenteBySQL(lWhere, volltextEinlesen, ordnerPfadErmitteln, firmenNr))

        lisDoks = lisDoks.GroupBy(Function(d) d.DokumentGUID).
                        Select(Function(g) g.First()).ToList()

        If Not String.IsNullOrEmpty(_DokuMan.LastError) Then
            Logger.WriteEntry(_DokuMan.LastError, TraceEventType.Error, "")
            Throw New Exception(_DokuMan.LastError)
        End If

        Return lisDoks
    End Function
End Class

End Namespace
