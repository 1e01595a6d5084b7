' Wraps one shared Outlook automation instance and builds lookups on top of it: recursive folder
' lists, appointment queries by filter, date range or global ID, mail lists, another user's shared
' calendar, and folder-name cleanup. Every lookup reaches Outlook through the Application
' property. That property creates the COM instance lazily under a lock and replaces it when a
' probe call on the old one throws. IsOutlookInstalled is checked once and cached. Folder walks
' recurse through GetSubFolders, where an item type of -1 means no filter. Most failures are
' logged or turned into Nothing or an empty list instead of being thrown.
Imports Microsoft.Office.Interop

Namespace Common.VB.Classes
    Public Class OutlookHelper
        ''' <summary>
        ''' Shared by all callers and only assigned inside the lock in Application, so one COM
        ''' instance is reused across calls.
        ''' </summary>
        Private Shared _Application As Outlook.Application = Nothing
        Private Shared _ApplicationLock As New Object
        Private Shared _InvalidFolderNameChars As Char() = Nothing
        ''' <summary>
        ''' Nullable so that "not probed yet" differs from a cached False.
        ''' </summary>
        Private Shared _IsOutlookInstalled As Boolean?

        Public Shared ReadOnly Property Application As Outlook.Application
            Get
                ' The lock keeps concurrent callers from each creating or replacing an instance at
                ' the same time.
                SyncLock _ApplicationLock
                    If OutlookHelper.IsOutlookInstalled Then
                        If IsNothing(_Application) Then
                            _Application = New Outlook.Application
                        Else
                            Try
                                ' Reading Version is only a liveness probe and the value is
                                ' discarded; if the COM server has gone away the call throws and a
                                ' new instance replaces the dead one.
                                Dim lintAnyValue = _Application.Version
                            Catch ex As Exception
                                _Application = New Outlook.Application
                            End Try
                        End If
                    End If
                    ' When Outlook is not installed the stored value is returned unchanged, which
                    ' is Nothing unless an instance was created before.
                    Return _Application
                End SyncLock
            End Get
        End Property

        Public Shared ReadOnly Property InvalidFolderNameChars As Char()
            Get
                If IsNothing(_InvalidFolderNameChars) Then
                    ' The doubled quote is an escaped single quote, so the characters are < > " :
                    ' \ / ? | and the period.
                    _InvalidFolderNameChars = "<>"":\/?|.".ToArray
                End If
                Return _InvalidFolderNameChars
            End Get
        End Property

        Public Shared Property IsOutlookInstalled As Boolean
            Get
                If Not _IsOutlookInstalled.HasValue Then
                    Try
                        ' GetTypeFromProgID returns Nothing when the ProgID is not registered, so
                        ' this tests COM registration, not whether Outlook is running.
                        _IsOutlookInstalled = Not IsNothing(Type.GetTypeFromProgID("Outlook.Application"))
                    Catch ex As Exception
                        _IsOutlookInstalled = False
                    End Try
                End If
                Return _IsOutlookInstalled.Value
            End Get
            Set(value As Boolean)
                ' A value set here is never re-probed, so callers can force Outlook access on or
                ' off.
                _IsOutlookInstalled = value
            End Set
        End Property

        Public Shared Function CreateAppointment(polFolder As Outlook.Folder, pstrSubject As String, pstrBody As String,
                                                 pbolAllDayEvent As Boolean, pdatStart As Date, pdatEnd As Date,
                                                 pstrLocation As String) As Outlook.AppointmentItem
            Dim lolItem As Outlook.AppointmentItem
            Dim lolAppointment As Outlook.AppointmentItem
            ' Items.Add creates the item inside the given folder rather than the default calendar;
            ' no Save is called here, so the caller decides when to persist it.
            lolItem = CType(polFolder.Items.Add(Outlook.OlItemType.olAppointmentItem), Outlook.AppointmentItem)
            lolItem.Subject = pstrSubject
            lolItem.Body = pstrBody
            lolItem.AllDayEvent = pbolAllDayEvent
            lolAppointment = lolItem
            ' All-day events are cut to whole days and the end moves to the following midnight:
            ' start 3rd at 14:00 and end 4th at 09:00 become 3rd 00:00 to 5th 00:00, covering both
            ' days.
            lolAppointment.Start = If(pbolAllDayEvent, pdatStart.Date, pdatStart)
            lolAppointment.End = If(pbolAllDayEvent, pdatEnd.Date.AddDays(1), pdatEnd)
            lolAppointment.Location = pstrLocation
            Return lolItem
        End Function

        Public Shared Function GetAllFolders() As List(Of Outlook.Folder)
            ' -1 disables the item-type filter, because GetSubFolders treats any negative type as
            ' "all folders".
            Return OutlookHelper.GetAllFolders(-1)
        End Function

        Public Shared Function GetAllFolders(penuFolderItemType As Outlook.OlItemType) As List(Of Outlook.Folder)
            Return OutlookHelper.GetAllFolders(CInt(penuFolderItemType))
        End Function

        Private Shared Function GetAllFolders(pintFolderItemType As Integer) As List(Of Outlook.Folder)
            Dim llstSubFolders As New List(Of Outlook.Folder)
            Dim llstFolders = New List(Of Outlook.Folder)
            ' Each top-level store of the session is visited; only its descendants are collected,
            ' not the store root itself.
            For Each lolFolder As Outlook.Folder In OutlookHelper.Application.Session.Folders
                llstSubFolders = OutlookHelper.GetSubFolders(lolFolder, pintFolderItemType)
                llstFolders.AddRange(llstSubFolders)
            Next
            Return llstFolders
        End Function

        Public Shared Function GetAppointments(polFolder As Outlook.Folder, pstrFilter As String,
                                               Optional pbolIncludeRecurrences As Boolean = True) As List(Of Outlook.AppointmentItem)
            Dim lolItems As Outlook.Items
            Dim llstAppointments As List(Of Outlook.AppointmentItem)
            lolItems = polFolder.Items
            ' Outlook requires the collection to be sorted by Start before IncludeRecurrences
            ' takes effect, so this order must be kept.
            lolItems.Sort("[Start]")
            ' Recurrence expansion is only enabled together with a filter, because an unrestricted
            ' collection with recurrences expanded has no bounded end.
            lolItems.IncludeRecurrences = pbolIncludeRecurrences AndAlso Not String.IsNullOrEmpty(pstrFilter)
            If Not String.IsNullOrEmpty(pstrFilter) Then
                lolItems = lolItems.Restrict(pstrFilter)
            End If
            llstAppointments = New List(Of Outlook.AppointmentItem)
            ' Each element is cast to AppointmentItem, so the folder is expected to hold only
            ' appointments.
            For Each lolAppointment As Outlook.AppointmentItem In lolItems
                llstAppointments.Add(lolAppointment)
            Next
            Return llstAppointments
        End Function

        Public Shared Function GetAppointments(polFolder As Outlook.Folder, pdatStart As Date, pdatEnd As Date) As List(Of Outlook.AppointmentItem)
            Dim llstAppointments As List(Of Outlook.AppointmentItem)
            ' Three overlapping queries collect appointments that start in the range, end in the
            ' range, or span the whole range; dates are written as dd.MM.yyyy with 00:00 and
            ' 23:59, and the filter depends on Outlook accepting that format.
            llstAppointments = OutlookHelper.GetAppointments(polFolder, "[Start]>='" & Format(pdatStart, "dd.MM.yyyy") & " 00:00' AND [Start]<='" & Format(pdatEnd, "dd.MM.yyyy") & " 23:59'")
            llstAppointments.AddRange(OutlookHelper.GetAppointments(polFolder, "[End]>='" & Format(pdatStart, "dd.MM.yyyy") & " 00:00' AND [End]<='" & Format(pdatEnd, "dd.MM.yyyy") & " 23:59'"))
            llstAppointments.AddRange(OutlookHelper.GetAppointments(polFolder, "[Start]<='" & Format(pdatStart, "dd.MM.yyyy") & " 00:00' AND [End]>='" & Format(pdatEnd, "dd.MM.yyyy") & " 23:59'"))
            ' An appointment that both starts and ends in the range is returned by two queries, so
            ' results are grouped by Start, End, Subject and Body and the first of each group is
            ' kept; two distinct items with identical values collapse into one.
            llstAppointments = llstAppointments.GroupBy(
                                                    Function(a)
                                                        Return CStr(a.Start) & CStr(a.End) & a.Subject & a.Body ' Identifikation über Schlüsselattribute
                                                    End Function).Select(Function(g) g.First).ToList
            Return llstAppointments
        End Function

        Public Shared Function GetAppointmentsByGlobalAppointmentID(polFolder As Outlook.Folder,
                                                                    pstrGlobalAppointmentID As String,
                                                                    Optional pbolIncludeRecurrences As Boolean = True) As List(Of Outlook.AppointmentItem)
            Dim lolItems As Outlook.Items
            Dim llstAppointments As List(Of Outlook.AppointmentItem)
            lolItems = polFolder.Items
            lolItems.IncludeRecurrences = pbolIncludeRecurrences
            llstAppointments = New List(Of Outlook.AppointmentItem)
            ' Every item in the folder is visited and all matches are kept, so an empty list means
            ' no item carries that ID.
            For Each lolAppointment As Outlook.AppointmentItem In lolItems
                If lolAppointment.GlobalAppointmentID = pstrGlobalAppointmentID Then
                    llstAppointments.Add(lolAppointment)
                End If
            Next
            Return llstAppointments
        End Function

        Public Shared Function GetFolderByID(pstrFolderID As String) As Outlook.Folder
            Try
                ' An unknown or malformed ID makes GetFolderFromID throw, which yields Nothing;
                ' TryCast also yields Nothing if the object is not a Folder.
                Return TryCast(OutlookHelper.Application.Session.GetFolderFromID(pstrFolderID), Outlook.Folder)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Shared Function GetFolderByPath(pstrFolderPath As String) As Outlook.Folder
            Dim llstPathParts As String()
            Dim lolFolder As Outlook.Folder = Nothing
            Try
                ' A path such as "\\Mailbox\Calendar\Sub" loses its leading backslashes and splits
                ' into Mailbox, Calendar and Sub; the first part selects a store, and the rest
                ' descend by name.
                pstrFolderPath = pstrFolderPath.TrimStart("\".ToArray)
                llstPathParts = pstrFolderPath.Split("\".ToArray)
                lolFolder = Nothing
                For Each lolF As Outlook.Folder In OutlookHelper.Application.Session.Folders
                    ' A store whose FolderPath cannot be read is skipped instead of aborting the
                    ' search.
                    Try
                        If lolF.FolderPath.TrimStart("\"c) = llstPathParts(0) Then
                            lolFolder = lolF
                            Exit For
                        End If
                    Catch ex As Exception

                    End Try
                Next
                If Not IsNothing(lolFolder) Then
                    For i As Integer = 1 To llstPathParts.Length - 1
                        Dim lstrPathPart As String = llstPathParts(i)
                        ' A missing name makes Folders(name) throw, and the outer Catch turns that
                        ' into Nothing.
                        lolFolder = TryCast(lolFolder.Folders(lstrPathPart), Outlook.Folder)
                    Next
                End If
            Catch
                lolFolder = Nothing
            End Try
            Return lolFolder
        End Function

        Public Shared Function GetItemByID(Of TItem As Class)(pstrEntryID As String) As TItem
            Try
                ' If the item exists but is not of type TItem, the result is Nothing rather than a
                ' cast exception.
                Return TryCast(OutlookHelper.Application.Session.GetItemFromID(pstrEntryID), TItem)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Shared Function GetMails(polFolder As Outlook.Folder, pstrFilter As String,
                                        Optional pstrSortProperty As String = "[ReceivedTime]",
                                        Optional pbolSortDescending As Boolean = True) As List(Of Outlook.MailItem)
            Dim lolItems As Outlook.Items
            Dim llstMailItems As List(Of Outlook.MailItem)
            Dim lintItemsWithoutMailItem As Integer
            ' Checked up front so the caller gets an ArgumentNullException instead of a COM error.
            If IsNothing(polFolder) Then
                Throw New ArgumentNullException("polFolder")
            End If
            lolItems = polFolder.Items
            If Not String.IsNullOrEmpty(pstrFilter) Then
                ' Restrict returns a new collection; the sort is applied afterwards so that it
                ' orders the restricted set.
                lolItems = lolItems.Restrict(pstrFilter)
            End If
            lolItems.Sort(pstrSortProperty, pbolSortDescending)
            llstMailItems = New List(Of Outlook.MailItem)
            lintItemsWithoutMailItem = 0
            ' Items are read as Object so that items of other types can be counted and skipped
            ' instead of failing the cast.
            For Each lolT3 As Object In lolItems
                Dim lolMail As Outlook.MailItem = TryCast(lolT3, Outlook.MailItem)
                If Not IsNothing(lolMail) Then
                    llstMailItems.Add(lolMail)
                Else
                    lintItemsWithoutMailItem += 1
                End If
            Next
            If lintItemsWithoutMailItem > 0 Then
                ' At most one log entry per call, carrying the total count of skipped items.
                Logging.Logger.WriteEntry($"{NameOf(OutlookHelper)}.{NameOf(OutlookHelper.GetMails)}: Im Outlook-Ordner {polFolder.Name} wurden {lintItemsWithoutMailItem} ungültige Mails gefunden",
                                          TraceEventType.Information)
            End If
            Return llstMailItems
        End Function

        Public Shared Function GetSharedFolder(pstrMailRecipient As String, ByRef prefstrErrMsg As String) As Outlook.Folder
            Dim lolCurrentUser As Outlook.Recipient
            Dim lolOtherUser As Outlook.Recipient
            Dim lolSharedFolder As Outlook.Folder
            ' Cleared first so the caller sees an empty message whenever no explicit error
            ' occurred.
            prefstrErrMsg = ""
            Try
                Dim lolAddressEntry As Outlook.AddressEntry
                lolAddressEntry = OutlookHelper.Application.Session.CurrentUser.AddressEntry
                If Not IsNothing(lolAddressEntry) Then
                    ' Only Exchange accounts ("EX") can open another user's folder; any other
                    ' account type sets the message and logs a warning.
                    If lolAddressEntry.Type = "EX" Then
                        lolCurrentUser = OutlookHelper.Application.Session.CurrentUser
                        If Not IsNothing(lolCurrentUser) Then
                            If Not IsNothing(lolCurrentUser.AddressEntry.GetExchangeUser) Then
                                lolOtherUser = OutlookHelper.Application.Session.CreateRecipient(pstrMailRecipient)
                                If Not IsNothing(lolOtherUser) Then
                                    If lolOtherUser.Resolve Then
                                        ' Returns the other user's default calendar. An unresolved
                                        ' recipient or a missing folder falls through to Nothing
                                        ' with an empty message.
                                        lolSharedFolder = TryCast(OutlookHelper.Application.Session.GetSharedDefaultFolder(lolOtherUser, Outlook.OlDefaultFolders.olFolderCalendar),
                                                                  Outlook.Folder)
                                        If Not IsNothing(lolSharedFolder) Then
                                            Return lolSharedFolder
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        prefstrErrMsg = $"Typ des eigenen Kontos (Outlook.Application.Session.CurrentUser.AddressEntry.Type): {lolAddressEntry.Type}"
                        Logging.Logger.WriteEntry(prefstrErrMsg, TraceEventType.Warning)
                    End If
                End If
                Return Nothing
            Catch ex As Exception
                ' The caller gets only the exception message, while the log receives the full
                ' error text.
                prefstrErrMsg = ex.Message
                Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex), TraceEventType.Warning)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Liefert eine Liste mit allen vorhandenen Outlook-Unterordner eines Outlook-Ordners
        ''' </summary>
        Public Shared Function GetSubFolders(polFolder As Outlook.Folder) As List(Of Outlook.Folder)
            Return OutlookHelper.GetSubFolders(polFolder, -1)
        End Function

        Public Shared Function GetSubFolders(polFolder As Outlook.Folder, penuFolderItemType As Outlook.OlItemType) As List(Of Outlook.Folder)
            Return OutlookHelper.GetSubFolders(polFolder, CInt(penuFolderItemType))
        End Function

        ''' <summary>
        ''' Depth-first and pre-order: each folder is added before its descendants. The type filter
        ''' only decides which folders are added, and every subtree is still searched, so a matching
        ''' folder below a non-matching one is found.
        ''' </summary>
        Private Shared Function GetSubFolders(polFolder As Outlook.Folder, pintFolderItemType As Integer) As List(Of Outlook.Folder)
            Dim lolFolders As Outlook.Folders = Nothing
            Dim llstFolders As List(Of Outlook.Folder)
            Dim llstSubFolders As List(Of Outlook.Folder)
            Dim llstTmp As New List(Of Outlook.Folder)
            Try
                ' An unreadable Folders collection is logged and leads to an empty list.
                lolFolders = polFolder.Folders
            Catch ex As Exception
                Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex), TraceEventType.Warning)
            End Try
            If Not IsNothing(lolFolders) Then
                llstFolders = New List(Of Outlook.Folder)
                Dim lolFolder As Outlook.Folder
                ' Outlook collections are indexed from 1 to Count.
                For i As Integer = 1 To lolFolders.Count
                    Try
                        lolFolder = CType(lolFolders.Item(i), Outlook.Folder)
                        If (pintFolderItemType < 0) Or (lolFolder.DefaultItemType = pintFolderItemType) Then
                            llstFolders.Add(lolFolder)
                        End If
                        llstSubFolders = OutlookHelper.GetSubFolders(lolFolder, pintFolderItemType)
                        llstFolders.AddRange(llstSubFolders)
                    Catch ex As Exception
                        Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex), TraceEventType.Warning)
                    End Try
                Next
                llstTmp = llstFolders
            End If
            Return llstTmp
        End Function

        Public Shared Function ReplaceInvalidFolderNameChars(pstrFolderName As String, pstrSubstString As String) As String
            ' Nothing is treated as an empty name.
            Dim lstrFolderName As String = If(pstrFolderName, String.Empty)
            ' Each invalid character is replaced in turn; "Q1/2: Plan." with "_" becomes "Q1_2_
            ' Plan_". With an empty substitute the characters are removed, and the Trim below then
            ' strips spaces left at the ends, so " a." becomes "a".
            OutlookHelper.InvalidFolderNameChars.ToList.ForEach(Sub(ic) lstrFolderName = lstrFolderName.Replace(ic, pstrSubstString))
            lstrFolderName = lstrFolderName.Trim
            Return lstrFolderName
        End Function

    End Class
End Namespace
