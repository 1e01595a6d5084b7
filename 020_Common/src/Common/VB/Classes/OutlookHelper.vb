' Wraps Outlook COM automation for shared use: it holds one lazily created Outlook application,
' checks whether Outlook is registered, creates appointments, reads appointments from a calendar
' folder, and finds folders by path or by walking the folder tree. Every folder or appointment
' lookup goes through the shared Application property, which rebuilds the COM instance when the
' old one no longer answers. The folder walk is recursive and logs broken subfolders instead of
' failing. Folder names can be cleaned of characters in a fixed list before use.
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Runtime.InteropServices

Namespace Common.VB.Classes
    Public Class OutlookHelper
#Region "Constants"

#End Region ' Constants

#Region "Fields"
        ''' <summary>
        ''' Shared COM instance; it is only read or replaced inside the Application getter under
        ''' _ApplicationLock.
        ''' </summary>
        Private Shared _Application As Outlook.Application = Nothing
        Private Shared _ApplicationLock As New Object
        Private Shared _InvalidFolderNameChars() As Char = Nothing
        ''' <summary>
        ''' Nothing means "not yet checked"; the getter fills it once, and the setter can force a
        ''' value.
        ''' </summary>
        Private Shared _IsOutlookInstalled As Boolean? = Nothing
#End Region ' Fields

#Region "Events"

#End Region ' Events

#Region "Properties"
        ''' <summary>
        ''' Liefert die instanzierte Outlook.Application.
        ''' </summary>
        ''' <remarks>
        ''' <para>Wurde eine Outlook.Application abgeschossen (z.B. über die Anwendung TaskFolder) und Outlook wird über Outlook.Application erneut geöffnet, kann dies dazu führen, 
        ''' dass kein Datenbank-Explorer angezeigt wird, aber bei einem Klick find-siehe-englisch-immer-wieder-erstaunlich.exe oder 
        ''' Pimp_my_iPod_also_macht_aus_deinem_normalen_iPod_auch_einen_digitalen_RangeRover.exe die Datei öffnet. Seis drum.
        ''' </para>
        ''' <para>Prüft ob der Application-Buffer zum Process des TaskFolder-Forms passt, also die Application aktiv ist.</para>
        ''' </remarks>
        Public Shared ReadOnly Property Application As Outlook.Application
            Get
                ' The lock serializes the check-and-recreate step so that parallel callers do not
                ' start several Outlook instances.
                SyncLock _ApplicationLock
                    If IsOutlookInstalled Then
                        If IsNothing(_Application) Then
                            _Application = New Outlook.Application
                        Else
                            Try
                                ' Reading Version is only a liveness probe; if Outlook was closed,
                                ' the COM call throws, and the catch replaces the stale instance.
                                Dim lstrVersion As String = _Application.Version
                            Catch ex As Exception
                                _Application = New Outlook.Application
                            End Try
                        End If
                    End If
                    ' Returns Nothing when Outlook is not registered, so callers using .Session
                    ' will fail in that case.
                    Return _Application
                End SyncLock
            End Get
        End Property


        Public Shared ReadOnly Property InvalidFolderNameChars() As Char()
            Get
                If IsNothing(_InvalidFolderNameChars) Then
                    ' The first call builds the array, which holds nine characters; later calls
                    ' reuse it.
                    _InvalidFolderNameChars = ("<>"":\/?|.").ToArray
                End If
                Return _InvalidFolderNameChars
            End Get
        End Property

        Public Shared Property IsOutlookInstalled As Boolean
            Get
                If Not _IsOutlookInstalled.HasValue Then
                    Try
                        ' A registered ProgID is taken to mean Outlook is installed; Outlook
                        ' itself is not started here.
                        _IsOutlookInstalled = Not IsNothing(Type.GetTypeFromProgID("Outlook.Application"))
                    Catch ex As Exception
                        _IsOutlookInstalled = False
                    End Try
                End If
                Return _IsOutlookInstalled.Value
            End Get
            Set(value As Boolean)
                _IsOutlookInstalled = value
            End Set
        End Property


#End Region ' Properties

#Region "Events Handling"

#End Region ' Events Handling

#Region "Methods"
        Public Shared Function CreateAppointment(polFolder As Outlook.Folder, pstrSubject As String, pstrBody As String, pbolAllDayEvent As Boolean, pdatStart As Date, pdatEnd As Date, pstrLocation As String) As Outlook.AppointmentItem
            ' The new item is added directly in polFolder and is returned unsaved, so the caller
            ' has to persist it.
            Dim lolApp As Outlook.AppointmentItem = polFolder.Items.Add(Outlook.OlItemType.olAppointmentItem)
            lolApp.Subject = pstrSubject
            lolApp.Body = pstrBody
            lolApp.AllDayEvent = pbolAllDayEvent
            With lolApp
                ' bei Ganzer Tag das Startdatum auf 00:00 und Ende auf 00:00 des folgenden Tages setzen
                .Start = If(pbolAllDayEvent, pdatStart.Date, pdatStart)
                .End = If(pbolAllDayEvent, pdatEnd.Date.AddDays(1), pdatEnd)
                .Location = pstrLocation
            End With
            Return lolApp
        End Function

        Public Shared Function GetAllFolders() As List(Of Outlook.Folder)
            ' -1 means "any item type"; it passes the filter test in GetSubFolders.
            Return GetAllFolders(-1)
        End Function

        Public Shared Function GetAllFolders(penuFolderItemType As Outlook.OlItemType) As List(Of Outlook.Folder)
            Return GetAllFolders(CInt(penuFolderItemType))
        End Function

        Private Shared Function GetAllFolders(pintFolderItemType As Integer) As List(Of Outlook.Folder)
            Dim lolFolders As New List(Of Outlook.Folder)
            Dim lolSubFolders As New List(Of Outlook.Folder)
            ' Only descendants of each store root are collected; the roots themselves are not
            ' added, because GetSubFolders adds only children.
            For Each lolSubFolder As Outlook.Folder In Application.Session.Folders
                Dim lolChilds As List(Of Outlook.Folder) = GetSubFolders(lolSubFolder, pintFolderItemType)
                lolSubFolders.AddRange(lolChilds)
            Next
            Return lolSubFolders
        End Function

        ''' <summary>
        ''' Sucht alle Termine in polFolder nach Filter
        ''' </summary>
        ''' <param name="polFolder">Nutzer_Sever,/Kalender</param>
        ''' <param name="pstrFilter">Outlookdatefilter z.B. "[Start]>='" & Format(pdatStart, "dd.MM.yyyy") & " 00:00' AND [Start]<='" & Format(pdatStart, "dd.MM.yyyy") & " 23:59'"</param>
        ''' <returns>List of Outlook.AppointmentItem</returns>
        Public Shared Function GetAppointments(polFolder As Outlook.Folder, pstrFilter As String, Optional pbolIncludeRecurrences As Boolean = True) As List(Of Outlook.AppointmentItem)
            Dim lolAppointments As New List(Of Outlook.AppointmentItem)
            Dim lolFilteredItems As Outlook.Items = polFolder.Items
            ' Sorting by Start comes before IncludeRecurrences, since Outlook expands recurring
            ' items only on an Items collection sorted by Start.
            lolFilteredItems.Sort("[Start]")
            ' Recurrences are expanded only when a filter is given; without Restrict, an expanded
            ' recurring series would have no end.
            lolFilteredItems.IncludeRecurrences = pbolIncludeRecurrences AndAlso Not String.IsNullOrEmpty(pstrFilter)
            If Not String.IsNullOrEmpty(pstrFilter) Then lolFilteredItems = lolFilteredItems.Restrict(pstrFilter)
            ' The loop variable is typed AppointmentItem, so a non-appointment item in the folder
            ' would throw here.
            For Each loAppointment As Outlook.AppointmentItem In lolFilteredItems
                lolAppointments.Add(loAppointment)
            Next
            Return lolAppointments
        End Function

        Public Shared Function GetAppointments(polFolder As Outlook.Folder, pdatStart As Date, pdatEnd As Date) As List(Of Outlook.AppointmentItem)
            Dim lolAppointments As List(Of Outlook.AppointmentItem)
            ' The three queries cover appointments that start in the range, that end in the range,
            ' and that span the whole range. Each query uses day granularity, from 00:00 of
            ' pdatStart to 23:59 of pdatEnd.
            lolAppointments = GetAppointments(polFolder,
                                              "[Start]>='" & Format(pdatStart, "dd.MM.yyyy") & " 00:00' AND [Start]<='" & Format(pdatEnd, "dd.MM.yyyy") & " 23:59'")
            lolAppointments.AddRange(GetAppointments(polFolder,
                                                     "[End]>='" & Format(pdatStart, "dd.MM.yyyy") & " 00:00' AND [End]<='" & Format(pdatEnd, "dd.MM.yyyy") & " 23:59'"))
            lolAppointments.AddRange(GetAppointments(polFolder,
                                              "[Start]<='" & Format(pdatStart, "dd.MM.yyyy") & " 00:00' AND [End]>='" & Format(pdatEnd, "dd.MM.yyyy") & " 23:59'"))
            ' One item can match more than one query, so items are grouped by a string built from
            ' Start, End, Subject and Body, and the first of each group is kept. Distinct items
            ' with equal values also collapse.
            lolAppointments = lolAppointments.GroupBy(Function(item) item.Start & item.End & item.Subject & item.Body) _
                                             .Select(Function(grp) grp.First()).ToList
            Return lolAppointments
        End Function

        Public Shared Function GetFolderByPath(pstrFolderPath As String) As Outlook.Folder
            Dim lolFolder As Outlook.Folder = Nothing
            Try
                ' "\\Mailbox\Inbox\Sub" becomes "Mailbox\Inbox\Sub", which splits into a store
                ' name and the folder names below it.
                pstrFolderPath = pstrFolderPath.TrimStart("\")
                Dim lstrPathParts() As String = pstrFolderPath.Split("\")
                lolFolder = Nothing
                For Each lolFolderX As Outlook.Folder In Application.Session.Folders
                    Try
                        ' Store roots report a FolderPath like "\\Name", so leading backslashes
                        ' are trimmed before the first part is compared; a root that throws is
                        ' skipped.
                        If lolFolderX.FolderPath.TrimStart("\"c) = lstrPathParts(0) Then
                            lolFolder = lolFolderX
                            Exit For
                        End If
                    Catch ex As Exception

                    End Try
                Next
                If Not IsNothing(lolFolder) Then
                    For lintPos As Integer = 1 To lstrPathParts.Length - 1
                        Dim lstrFolder As String = lstrPathParts(lintPos)
                        ' Folders.Item throws when a name is missing, and the outer catch then
                        ' turns the whole result into Nothing.
                        lolFolder = TryCast(lolFolder.Folders.Item(lstrFolder), Outlook.Folder)
                    Next
                End If
            Catch ex As Exception
                lolFolder = Nothing
            End Try
            Return lolFolder
        End Function

        Public Shared Function GetSubFolders(polFolder As Outlook.Folder) As List(Of Outlook.Folder)
            ' Recursion includes every folder below polFolder, depth-first with each parent before
            ' its children, but not polFolder itself.
            Return GetSubFolders(polFolder, -1)
        End Function

        Public Shared Function GetSubFolders(polFolder As Outlook.Folder, penuFolderItemType As Outlook.OlItemType) As List(Of Outlook.Folder)
            Return GetSubFolders(polFolder, CInt(penuFolderItemType))
        End Function

        Private Shared Function GetSubFolders(polFolder As Outlook.Folder, pintFolderItemType As Integer) As List(Of Outlook.Folder)
            Dim lolSubFolders As New List(Of Outlook.Folder)
            Dim lolFolders As Outlook.Folders = Nothing
            Try
                ' Reading Folders can fail for unavailable stores; the failure is logged as a
                ' warning, and an empty list is returned.
                lolFolders = polFolder.Folders
            Catch ex As Exception
                ' oops, find-siehe-englisch-immer-wieder-erstaunlich.exe
                Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning, "")
            End Try
            If Not IsNothing(lolFolders) Then
                Dim lolResult As New List(Of Outlook.Folder)
                ' Outlook collections are 1-based, hence 1 To Count.
                For lintPos As Integer = 1 To lolFolders.Count
                    Try
                        Dim lolFolder As Outlook.Folder = lolFolders(lintPos)
                        ' A negative type accepts every folder. When a type is given, non-matching
                        ' folders are still searched so that matching descendants are found.
                        If pintFolderItemType < 0 Or lolFolder.DefaultItemType = pintFolderItemType Then
                            lolResult.Add(lolFolder)
                        End If
                        Dim lolChilds As List(Of Outlook.Folder) = GetSubFolders(lolFolder, pintFolderItemType)
                        lolResult.AddRange(lolChilds)
                    Catch ex As Exception
                        ' oops, find-siehe-englisch-immer-wieder-erstaunlich.exe
                        Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning, "")
                    End Try
                Next
                lolSubFolders = lolResult
            End If
            Return lolSubFolders
        End Function


        Public Shared Function ReplaceInvalidFolderNameChars(pstrFolderName As String, pstrSubstString As String) As String
            ' Nothing becomes an empty string, so the Replace calls always have a string to work
            ' on.
            Dim lstrResult As String = If(pstrFolderName, String.Empty)
            InvalidFolderNameChars.ToList.ForEach(Sub(c)
                                                      ' Each listed character is replaced one after
                                                      ' another; for example, "a.b:c" with "_" gives
                                                      ' "a_b_c".
                                                      lstrResult = lstrResult.Replace(c, pstrSubstString)
                                                  End Sub)
            ' The trim runs after replacement, so spaces used as substitutes at either end are
            ' removed as well.
            lstrResult = lstrResult.Trim
            Return lstrResult
        End Function


#End Region ' Methods

#Region "Classes"
#End Region ' Classes
    End Class

End Namespace
