' Reads and writes order data through repositories built on the DataAccess passed to the
' constructor. GetBestellPositionen loads the positions of the order number held in AppSettings,
' and GetBestellLieferanten looks up, for each of them, the row for the configured supplier.
' SetPreisInBestellLieferanten writes supplier rows back. None of the methods throws: problems
' come back in the ByRef message, which is empty on success, and exceptions are also logged.
Option Explicit On
Option Strict On

Imports Common.VB.Classes
Imports Common.VB.Data.Repositories
Imports Common.VB.Data.Entities

Namespace Classes
Public Class DataService

    Private ReadOnly Property DA As DataAccess = Nothing

    Public Sub New(pDA As DataAccess)
        DA = pDA

    End Sub

    ''' <summary>
    ''' Positions for which the repository returns no row are left out, so the result can be shorter
    ''' than the input. A repository error for one position appends a line naming that position's Nr
    ''' and moves on. On an exception the result is Nothing and the message holds only the exception
    ''' text.
    ''' </summary>
    Public Function GetBestellLieferanten(plisBestellPositionen As List(Of BestellPosition), ByRef prefstrErrMsg As String) As List(Of BestellLieferant)
        Dim lisBestellLieferanten As New List(Of BestellLieferant)

        Dim strErrMsg As String = ""

        prefstrErrMsg = String.Empty

        GetBestellLieferanten = Nothing

        Try
            Dim objBestellLieferantRepo As New BestellLieferantRepository(DA)

            For Each objBestellPosition As BestellPosition In plisBestellPositionen
                ' Cleared before each lookup so that a failure on an earlier position is not
                ' reported again for the next one.
                strErrMsg = ""
                Dim objBestellLieferant As BestellLieferant = objBestellLieferantRepo.GetByBestellPosNr(objBestellPosition.RecordNr, AppSettings.Instance.LieferantNr, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    prefstrErrMsg += ControlChars.NewLine & "Fehler beim Laden der Bestell-Lieferanten für Artikel: " & objBestellPosition.Nr
                End If
                If Not IsNothing(objBestellLieferant) Then
                    lisBestellLieferanten.Add(objBestellLieferant)
                End If
            Next

            If IsNothing(lisBestellLieferanten) Then
                prefstrErrMsg = "Keine Bestell-Positionen vorhanden"

            End If

            GetBestellLieferanten = lisBestellLieferanten
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")
        End Try

        Return GetBestellLieferanten

    End Function

    ''' <summary>
    ''' A repository error sets the message, but the returned list is still passed back. If the
    ''' repository returns Nothing, the message is replaced by the 'no positions' text, so callers
    ''' must check both the message and Nothing.
    ''' </summary>
    Public Function GetBestellPositionen(ByRef prefstrErrMsg As String) As List(Of BestellPosition)
        Dim lisBestellPositionen As New List(Of BestellPosition)

        Dim strErrMsg As String = ""

        prefstrErrMsg = String.Empty

        GetBestellPositionen = Nothing

        Try

            Dim objBestellPosRepo As New BestellPositionRepository(DA)

            lisBestellPositionen = objBestellPosRepo.GetListByBestellNr(AppSettings.Instance.BestellNr, strErrMsg)
            If Not String.IsNullOrEmpty(strErrMsg) Then
                prefstrErrMsg = "Fehler beim Laden der Bestell-Positionen für BestellNr: " & AppSettings.Instance.BestellNr
            End If

            If IsNothing(lisBestellPositionen) Then
                prefstrErrMsg = "Keine Bestell-Positionen vorhanden"

            End If

            GetBestellPositionen = lisBestellPositionen
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")
        End Try

        Return GetBestellPositionen

    End Function

    Public Sub SetPreisInBestellLieferanten(plisBestellLieferanten As List(Of BestellLieferant), ByRef prefstrErrMsg As String)
        Dim strErrMsg As String = ""

        prefstrErrMsg = String.Empty

        Try
            Dim objBestellLieferantRepo As New BestellLieferantRepository(DA)

            ' Each row is saved independently, so one failed update does not stop the others.
            ' Messages begin with a newline and name the row's LieferNr. An exception ends the
            ' loop and replaces the messages collected so far.
            For Each objBestellLieferant As BestellLieferant In plisBestellLieferanten
                strErrMsg = ""
                objBestellLieferantRepo.Update(objBestellLieferant, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    prefstrErrMsg += ControlChars.NewLine & "Fehler beim Speichern für Artikel " & objBestellLieferant.LieferNr
                End If
            Next

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")
        End Try

    End Sub


End Class
End Namespace
