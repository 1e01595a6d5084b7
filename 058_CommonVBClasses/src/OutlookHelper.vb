Imports System.Runtime.InteropServices
Imports Common.VB.Classes.ErrorHelper
Imports microsoft.Extensions.Logging
Imports Microsoft.Office.Interop

Public Class OutlookHelper

    ''' <summary>
    ''' The logger receives the warnings from folder traversal, item lookup, mail retrieval and
    ''' shared-folder access.
    ''' </summary>
    Public Sub New(pLogger As ILogger(Of OutlookHelper))
        _Logger = pLogger
    End Sub

    ''' <summary>
    ''' The same for the programs that hand in a logger of their own (WinPlaner, WinArchivDMS, WinArchiv).
    ''' </summary>
    Public Sub New(pLogger As ILogger)
        _Logger = pLogger
    End Sub


#Region "Felder"

    Private ReadOnly _Logger As ILogger
#End Region


#Region "Properties"

    Private Shared _Application As Outlook.Application = Nothing
    ''' <summary>
    '''     liefert das Outlook.Application-Objekt.
    ''' </summary>
    Public Shared ReadOnly Property Application As Outlook.Application
        Get
            ' The lock stops concurrent callers from creating two Outlook instances or
            ' replacing each other's instance.
            SyncLock _ApplicationLock
                ' If Outlook is not installed, nothing is created, and the stored value is
                ' returned unchanged (Nothing unless an instance was made earlier).
                If IsOutlookInstalled Then
                    If IsNothing(_Application) Then
                        _Application = New Outlook.Application()
                    Else
                        Try
                            ' Reading Version checks that the shared instance is still alive.
                            ' If Outlook was closed, the call throws and a new instance is
                            ' created.
                            Dim lstrVersion As String = _Application.Version
                        Catch e As Exception
                            _Application = New Outlook.Application()
                        End Try
                    End If
                End If

                Return _Application
            End SyncLock
        End Get
    End Property
    Private Shared _ApplicationLock As Object = New Object

    Private Shared _InvalidFolderNameChars As Char()
    ''' <summary>
    '''     liefert die ungültigen Zeichen für Ordnernamen
    ''' </summary>
    Public Shared ReadOnly Property InvalidFolderNameChars As Char()
        Get
            If IsNothing(_InvalidFolderNameChars) Then
                ' The array is built on first use, and the same array instance is given to
                ' every caller.
                _InvalidFolderNameChars = "<>"":\/?|.".ToArray()
            End If

            Return _InvalidFolderNameChars
        End Get
    End Property

    Private Shared _IsOutlookInstalled As Boolean?
    ''' <summary>
    '''     liefert oder setzt einen Wert, der angibt, ob Outlook installiert wurde.
    ''' </summary>
    Public Shared Property IsOutlookInstalled As Boolean
        Get
            If Not _IsOutlookInstalled.HasValue Then
                Try
                    ' The ProgID lookup returns Nothing when Outlook is not registered. The
                    ' result is cached, so it is checked only once unless the setter overrides
                    ' it.
                    _IsOutlookInstalled = Not IsNothing(Type.GetTypeFromProgID("Outlook.Application"))
                Catch e As Exception
                    _IsOutlookInstalled = False
                End Try
            End If

            Return _IsOutlookInstalled.Value
        End Get
        Set
            _IsOutlookInstalled = Value
        End Set
    End Property

#End Region


#Region "Methods"

    Public Function CreateAppointment(polFolder As Outlook.Folder, pstrSubject As String, pstrBody As String, pbolAllDayEvent As Boolean, pdatStart As Date, pdatEnd As Date, pstrLocation As String) As Outlook.AppointmentItem
        ' The item is returned without Save being called here.
        Dim lolAppointmentItem = DirectCast(polFolder.Items.Add(Outlook.OlItemType.olAppointmentItem), Outlook.AppointmentItem)

        lolAppointmentItem.Subject = pstrSubject
        lolAppointmentItem.Body = pstrBody
        lolAppointmentItem.AllDayEvent = pbolAllDayEvent
        With lolAppointmentItem
            .Start = If(pbolAllDayEvent, pdatStart.Date, pdatStart)
            ' For an all-day event the end is moved to midnight after the end day, so the
            ' whole end day is covered. For example, a start on day D at 14:00 and an end on
            ' day D+1 become D 00:00 to D+2 00:00.
            .End = If(pbolAllDayEvent, pdatEnd.Date.AddDays(1), pdatEnd)
            .Location = pstrLocation
        End With

        Return lolAppointmentItem
    End Function
    ''' <summary>
    '''     fügt einen Kategorie-Eintrag zur Liste der Kategorie-Einträge von Outlook hinzu
    ''' </summary>
    ''' <param name="pstrCategoryName">Name des Kategorie-Eintrags</param>
    ''' <param name="penuColor">Farbe des Kategorie-Eintrags</param>
    ''' <returns>
    '''     bei Erfolg: das Category-Objekt für den neu hinzugefügten Kategorie-Eintrag
    '''     bei Mißerfolg: Nothing
    ''' </returns>
    Public Function AddCategory(pstrCategoryName As String, penuColor As Outlook.OlCategoryColor) As Outlook.Category
        Try
            ' Any exception gives Nothing, and it is not logged.
            Return Application.Session.Categories.Add(pstrCategoryName, penuColor)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    '''     liefert den Kategorie-Eintrag, dessen Name dem angegebenen Namen entspricht (oder NOTHING wenn kein
    '''     Kategorie-Eintrag gefunden werden konnte)
    ''' </summary>
    ''' <param name="pstrCategoryName">Name des Kategorie-Eintrags</param>
    Public Function GetCategory(pstrCategoryName As String) As Outlook.Category
        Try
            ' A name that is not in the list throws, and this is returned as Nothing.
            Return Application.Session.Categories(pstrCategoryName)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    '''     liefert eine Liste mit Namen der zugewiesenen Kategorie-Einträge
    ''' </summary>
    ''' <param name="polMailItem">Mail (deren zugewiesene Kategorie-Einträge abgefragt werden sollen)</param>
    ''' <returns>Liste mit Namen der zugewiesenen Kategorie-Einträge</returns>
    Public Function GetAssignedCategories(polMailItem As Outlook.MailItem) As IEnumerable(Of String)
        If Not String.IsNullOrEmpty(polMailItem?.Categories) Then
            ' Categories is a comma-separated string, and each name is trimmed. For example,
            ' "Rot, Blau" gives "Rot" and "Blau".
            Return polMailItem.Categories.Split(",").ToList().Select(Function(c) c.Trim()).ToList()
        End If

        Return New List(Of String)
    End Function
    ''' <summary>
    '''     gibt an, ob der Kategorie-Eintrag der Mail zugewiesen ist
    ''' </summary>
    ''' <param name="polMailItem">Mail (deren zugewiesene Kategorie-Einträge abgefragt werden sollen)</param>
    ''' <param name="pstrCategoryName">Name des Kategorie-Eintrags</param>
    Public Function GetIsCategoryAssigned(polMailItem As Outlook.MailItem, pstrCategoryName As String) As Boolean
        ' The name must match a trimmed assigned name exactly, including case.
        Return GetAssignedCategories(polMailItem).ToList().Contains(pstrCategoryName)
    End Function
    ''' <summary>
    '''     weißt der Mail den Kategorie-Eintrag zu
    ''' </summary>
    ''' <param name="polMailItem">Mail (der der Kategorie-Eintrag zugewiesen werden soll)</param>
    ''' <param name="pstrCategoryName">Kategorie-Eintrag (der zugewiesen werden soll)</param>
    Public Sub AssignCategory(polMailItem As Outlook.MailItem, pstrCategoryName As String)
        ' A name that is already assigned is not added again. The mail must not be Nothing
        ' here, because Categories is read and written directly.
        If Not GetAssignedCategories(polMailItem).ToList().Contains(pstrCategoryName) Then
            If String.IsNullOrEmpty(polMailItem.Categories) Then
                polMailItem.Categories = pstrCategoryName
            Else
                ' The new name is appended with a comma and no space. Reading trims the names,
                ' so both separator forms are accepted.
                polMailItem.Categories &= "," & pstrCategoryName
            End If
        End If
    End Sub
    ''' <summary>
    '''     hebt die Zuweisung des Kategorie-Eintrags auf.
    ''' </summary>
    ''' <param name="polMailItem">Mail (der die Zuweisung aufgehoben werden soll)</param>
    ''' <param name="pstrCategoryName">Kategorie-Eintrag (dessen Zuweisung aufgehoben werden soll)</param>
    Public Sub RemoveCategoryAssignment(polMailItem As Outlook.MailItem, pstrCategoryName As String)
        Dim lstrAssignedCategories = GetAssignedCategories(polMailItem).ToList()

        If lstrAssignedCategories.Contains(pstrCategoryName) Then
            ' Only the first matching entry is removed. The rest are written back joined by
            ' "," without spaces.
            lstrAssignedCategories.Remove(pstrCategoryName)
            polMailItem.Categories = String.Join(",", lstrAssignedCategories)
        End If
    End Sub


    Public Function GetAllFolders() As IEnumerable(Of Outlook.Folder)
        ' -1 selects folders of every item type.
        Return GetAllFolders(-1)
    End Function

    Public Function GetAllFolders(penuFolderItemType As Outlook.OlItemType) As IEnumerable(Of Outlook.Folder)
        Return GetAllFolders(CInt(penuFolderItemType))
    End Function
    ''' <summary>
    '''     liefert alle Ordner, die sich in den Unterordnern befinden
    ''' </summary>
    ''' <param name="pintFolderItemType">Ordnertyp (-1 = alle Ordner, sonst Ordnertyp vom Typ Outlook.Constants.olFolder...)</param>
    ''' <returns>Liste mit Ordner-Objekten</returns>
    Private Function GetAllFolders(pintFolderItemType As Integer) As IEnumerable(Of Outlook.Folder)
        Dim lolAllFolders As New List(Of Outlook.Folder)
        Dim lolFolders As New List(Of Outlook.Folder)

        ' Each store is a top-level folder and is not itself included. Only the folders below
        ' it are returned.
        For Each lolFolder As Outlook.Folder In Application.Session.Folders
            Dim llolSubFolders = GetSubFolders(lolFolder, pintFolderItemType).ToList()
            lolFolders.AddRange(llolSubFolders)
        Next

        Return lolFolders
    End Function

    Public Function GetAppointments(polFolder As Outlook.Folder, pstrFilter As String, Optional pbolIncludeRecurrences As Boolean = True) As IEnumerable(Of Outlook.AppointmentItem)
        Dim lolItems As Outlook.Items = polFolder.Items

        ' Sorting by [Start] comes before IncludeRecurrences and Restrict, because Outlook
        ' expands recurring appointments into single occurrences only on a collection sorted
        ' by [Start].
        lolItems.Sort("[Start]")
        lolItems.IncludeRecurrences = pbolIncludeRecurrences AndAlso Not String.IsNullOrEmpty(pstrFilter)
        If Not String.IsNullOrEmpty(pstrFilter) Then
            lolItems = lolItems.Restrict(pstrFilter)
        End If

        Dim llolAppointments = New List(Of Outlook.AppointmentItem)

        ' Every item in the collection must be an AppointmentItem, because the typed loop
        ' variable casts each item.
        For Each lolItem As Outlook.AppointmentItem In lolItems
            llolAppointments.Add(lolItem)
        Next

        Return llolAppointments
    End Function


    ''' <summary>
    '''     liefert alle Kalender-Einträge, die teilweise in den angegebenen Zeitraum fallen
    ''' </summary>
    ''' <param name="polFolder">Kalender-Ordner</param>
    ''' <param name="pdatStart">Datum (ab dem Kalender-Einträge angezeigt werden sollen)</param>
    ''' <param name="pdatEnd">Datum (bis zu dem Kalender-Einträge angezeigt werden sollen)</param>
    Public Function GetAppointments(polFolder As Outlook.Folder, pdatStart As Date, pdatEnd As Date) As IEnumerable(Of Outlook.AppointmentItem)
        ' Three queries cover appointments that start in the range, end in the range, or span
        ' the whole range. Only the date parts are used, from 00:00 on the start day to 23:59
        ' on the end day.
        Dim llolAppointments = GetAppointments(polFolder, $"[Start]>='{Format(pdatStart, "dd.MM.yyyy")} 00:00' AND [Start]<='{Format(pdatEnd, "dd.MM.yyyy")} 23:59'", True).ToList()

        llolAppointments.AddRange(GetAppointments(polFolder, $"[End]>='{Format(pdatStart, "dd.MM.yyyy")} 00:00' AND [End]<='{Format(pdatEnd, "dd.MM.yyyy")} 23:59'", True))
        llolAppointments.AddRange(GetAppointments(polFolder, $"[Start]<='{Format(pdatStart, "dd.MM.yyyy")} 00:00' AND [End]>='{Format(pdatEnd, "dd.MM.yyyy")} 23:59'", True))

        ' One appointment can match more than one query, so results are grouped by start, end,
        ' subject and body, and the first of each group is kept. Different appointments with
        ' identical values in all four also become one.
        Return llolAppointments.GroupBy(Function(a) CStr(a.Start) & CStr(a.End) & a.Subject & a.Body).Select(Function(g) g.First()).ToList()
    End Function

    Public Function GetAppointmentsByGlobalAppointmentID(polFolder As Outlook.Folder, pstrGlobalAppointmentID As String, Optional pbolIncludeRecurrences As Boolean = True) As IEnumerable(Of Outlook.AppointmentItem)
        Dim lolItems As Outlook.Items = polFolder.Items
        lolItems.IncludeRecurrences = pbolIncludeRecurrences

        Dim lolList As New List(Of Outlook.AppointmentItem)

        For Each lolItem As Outlook.AppointmentItem In lolItems
            ' Every item in the folder is read and compared, so the cost grows with the size
            ' of the folder.
            If lolItem.GlobalAppointmentID = pstrGlobalAppointmentID Then
                lolList.Add(lolItem)
            End If
        Next

        Return lolList
    End Function
    ''' <summary>
    '''     liefert das Folder-Objekt, das durch die angegebene EntryID identifiziert wird
    ''' </summary>
    ''' <param name="pstrFolderID">EntryID des Ordners</param>
    ''' <returns>Folder-Objekt</returns>
    Public Function GetFolderByID(pstrFolderID As String) As Outlook.Folder
        Try
            ' An unknown ID gives Nothing instead of an exception, and so does a folder that
            ' is not an Outlook.Folder.
            Return TryCast(Application.Session.GetFolderFromID(pstrFolderID), Outlook.Folder)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    '''     liefert den angegebenen Order-Pfad
    ''' </summary>
    ''' <param name="pstrFolderPath">Pfad des Ordners</param>
    ''' <returns>Folder-Objekt</returns>
    Public Function GetFolderByPath(pstrFolderPath As String) As Outlook.Folder
        Dim lolFolder As Outlook.Folder = Nothing

        Try
            ' Leading backslashes are stripped and the rest is split on "\". For example,
            ' "\\Postfach\Posteingang\Archiv" gives the store "Postfach", then Posteingang,
            ' then Archiv. A folder name that contains a backslash cannot be reached this way.
            pstrFolderPath = pstrFolderPath.TrimStart("\".ToCharArray())

            Dim lastrFolderPath = pstrFolderPath.Split("\".ToCharArray())
            lolFolder = Nothing

            For Each lolCurrentFolder As Outlook.Folder In Application.Session.Folders
                Try
                    ' A store whose FolderPath cannot be read is skipped, and the search goes
                    ' on with the next store.
                    If lolCurrentFolder.FolderPath.TrimStart("\"c) = lastrFolderPath(0) Then
                        lolFolder = lolCurrentFolder

                        Exit For
                    End If
                Catch ex As Exception
                End Try
            Next

            If Not IsNothing(lolFolder) Then
                For lintIndex = 1 To lastrFolderPath.Length - 1
                    Dim lstrCurrentFolderPath As String = lastrFolderPath(lintIndex)
                    ' A missing subfolder name throws, which ends in the outer Catch, so the
                    ' result is Nothing and not a partial path.
                    lolFolder = TryCast(lolFolder.Folders(lstrCurrentFolderPath), Outlook.Folder)
                Next
            End If
        Catch
            lolFolder = Nothing
        End Try

        Return lolFolder
    End Function

    ''' <summary>
    '''     liefert das Item-Objekt, das durch die angegebene EntryID identifiziert wird
    ''' </summary>
    ''' <typeparam name="TItem">Typ, zu dem das Item konvertiert werden soll</typeparam>
    ''' <param name="pstrEntryID">EntryID des Items</param>
    ''' <returns>Item-Objekt</returns>
    Public Function GetItemByID(Of TItem As Class)(pstrEntryID As String) As TItem
        Try
            ' If the item exists but is not of type TItem, the result is Nothing and nothing
            ' is logged. Only exceptions are logged.
            Return TryCast(Application.Session.GetItemFromID(pstrEntryID), TItem)
        Catch ex As Exception
            _Logger.LogWarning("{ErrorMessage}", GetErrMsg(ex))

            Return Nothing
        End Try
    End Function
    ''' <summary>
    '''     holt alle Mails, die dem Filter entsprechen und gibt sie sortiert zurück
    ''' </summary>
    ''' <returns>Liste mit Mails, die dem Filter entsprechen</returns>
    Public Function GetMails(polFolder As Outlook.Folder, pstrFilter As String, Optional pstrSortProperty As String = "[ReceivedTime]",
                             Optional pbolSortDescending As Boolean = True) As IEnumerable(Of Outlook.MailItem)
        If IsNothing(polFolder) Then
            Throw New ArgumentNullException(NameOf(polFolder))
        End If

        Dim lolMailItems As Outlook.Items = polFolder.Items

        If Not String.IsNullOrEmpty(pstrFilter) Then
            lolMailItems = lolMailItems.Restrict(pstrFilter)
        End If

        ' The sort is applied after Restrict, so it acts on the collection that is actually
        ' enumerated.
        lolMailItems.Sort(pstrSortProperty, pbolSortDescending)

        Dim llolMailItems = New List(Of Outlook.MailItem)()
        Dim lintInvalidMailItemsCount = 0

        For Each lolMailObject As Object In lolMailItems
            ' Folders may hold items that are not mails. These are skipped and counted, and
            ' one log entry reports the total.
            Dim lolMailItem As Outlook.MailItem = TryCast(lolMailObject, Outlook.MailItem)

            If Not IsNothing(lolMailItem) Then
                llolMailItems.Add(lolMailItem)
            Else
                lintInvalidMailItemsCount += 1
            End If
        Next

        If lintInvalidMailItemsCount > 0 Then
            _Logger.LogInformation("Im Outlook-Ordner {FolderName} wurden {InvalidMailItemsCount} ungültige Mails gefunden", polFolder.Name, lintInvalidMailItemsCount)
        End If

        Return llolMailItems
    End Function

    ''' <summary>
    '''     liefert ein Folder-Objekt, das einem freigegebenen Ordner entspricht (oder NOTHING, wenn dieser nicht existiert)
    ''' </summary>
    ''' <param name="pstrMailRecipient">Outlook-Benutzer (Empfänger), der mit dem Bearbeiter übereinstimmen soll</param>
    ''' <param name="prefstrErrMsg">Fehlermeldung</param>
    ''' <returns>Folder-Objekt, das dem freigegebenen Ordner entspricht oder NOTHING, wenn dieser nicht existiert</returns>
    Public Function GetSharedFolder(pstrMailRecipient As String, ByRef prefstrErrMsg As String) As Outlook.Folder
        ' The message is cleared first, so callers see an empty string on success.
        prefstrErrMsg = ""

        Try
            Dim lolCurrentUserAddressEntry As Outlook.AddressEntry = Application.Session.CurrentUser.AddressEntry

            If Not IsNothing(lolCurrentUserAddressEntry) Then
                ' Only accounts of type "EX" continue. Other types return Nothing, with the
                ' type given in the message and the log.
                If lolCurrentUserAddressEntry.Type = "EX" Then
                    Dim lolCurrentUser As Outlook.Recipient = Application.Session.CurrentUser

                    If Not IsNothing(lolCurrentUser) AndAlso Not IsNothing(lolCurrentUser.AddressEntry.GetExchangeUser()) Then
                        ' funktioniert auch, wenn in Outlook als Profil das lokale Exchange-Postfach festgelegt wurde
                        ' Achtung: Das Outlook muss mit der Taste "WIN" und dann "R" gestartet werden. Dann sucht es den Profilnamen "Outlook" und nicht den Namen "Outlook Currentuser"
                        Dim lolDelegateRecipient As Outlook.Recipient = Application.Session.CreateRecipient(pstrMailRecipient)

                        ' The recipient must resolve before the shared calendar is requested.
                        ' If it does not resolve, or no ExchangeUser exists, the result is
                        ' Nothing and the message stays empty.
                        If Not IsNothing(lolDelegateRecipient) AndAlso lolDelegateRecipient.Resolve() Then
                            Dim lolSharedFolder As Outlook.Folder = TryCast(Application.Session.GetSharedDefaultFolder(lolDelegateRecipient, Outlook.OlDefaultFolders.olFolderCalendar),
                                                                            Outlook.Folder)
                            If Not IsNothing(lolSharedFolder) Then
                                Return lolSharedFolder
                            End If
                        End If
                    End If
                Else
                    prefstrErrMsg = $"Typ des eigenen Kontos (Outlook.Application.Session.CurrentUser.AddressEntry.Type): {lolCurrentUserAddressEntry.Type}"
                    _Logger.LogWarning("Typ des eigenen Kontos (Outlook.Application.Session.CurrentUser.AddressEntry.Type): {AddrEntryType}", lolCurrentUserAddressEntry.Type)
                End If
            End If
        Catch ex As Exception
            prefstrErrMsg = ex.Message
            _Logger.LogWarning("{ErrorMessage}", GetErrMsg(ex))

            Return Nothing
        End Try

        Return Nothing
    End Function

    Public Function GetSubFolders(polFolder As Outlook.Folder) As IEnumerable(Of Outlook.Folder)
        Return GetSubFolders(polFolder, -1)
    End Function

    Public Function GetSubFolders(polFolder As Outlook.Folder, penuFolderItemType As Outlook.OlItemType) As IEnumerable(Of Outlook.Folder)
        Return GetSubFolders(polFolder, CInt(penuFolderItemType))
    End Function

    ''' <summary>
    '''     liefert alle Ordner, die sich in den Unterordnern befinden
    ''' </summary>
    ''' <param name="polFolder">Elternobjekt</param>
    ''' <param name="pintFolderItemType">Ordnertyp (-1 = alle Ordner, sonst Ordnertyp vom Typ Outlook.Constants.olFolder...)</param>
    Private Function GetSubFolders(polFolder As Outlook.Folder, pintFolderItemType As Integer) As IEnumerable(Of Outlook.Folder)
        ' If the Folders collection of the parent cannot be read, the result is an empty list.
        Dim lolSubFolders As IEnumerable(Of Outlook.Folder) = New List(Of Outlook.Folder)
        Dim lolCollection As Outlook.Folders = Nothing

        Try
            lolCollection = polFolder.Folders
        Catch ex As Exception
            _Logger.LogWarning("{ErrorMessage}", GetErrMsg(ex))
        End Try

        If Not IsNothing(lolCollection) Then
            Dim lolSubFoldersList As List(Of Outlook.Folder) = New List(Of Outlook.Folder)
            ' Folders is indexed from 1 up to the count read before the loop.
            Dim llngNumSubfolders As Integer = lolCollection.Count

            For i = 1 To llngNumSubfolders
                ' A folder that fails is skipped, along with everything below it, and its
                ' siblings are still processed.
                Try
                    Dim lolFolder As Outlook.Folder = CType(lolCollection(i), Outlook.Folder)

                    ' Matching only decides whether this folder is added. Its children are
                    ' searched either way, so matches below a folder of another type are still
                    ' found.
                    If pintFolderItemType < 0 Or lolFolder.DefaultItemType = pintFolderItemType Then
                        lolSubFoldersList.Add(lolFolder)
                    End If

                    Dim llolChildFolders = GetSubFolders(lolFolder, pintFolderItemType).ToList()

                    lolSubFoldersList.AddRange(llolChildFolders)
                Catch ex As Exception
                    _Logger.LogWarning("{ErrorMessage}", GetErrMsg(ex))
                End Try
            Next

            lolSubFolders = lolSubFoldersList
        End If

        Return lolSubFolders
    End Function


    ''' <summary>
    '''     ersetzt die ungültigen Zeichen im Ordnernamen durch den SubstString
    ''' </summary>
    ''' <param name="pstrFolderName">Ordnername</param>
    ''' <param name="pstrSubstString">Substitutions-String für ungültige Zeichen</param>
    ''' <returns>Ordnername (ohne ungültige Zeichen)</returns>
    Public Function ReplaceInvalidFolderNameChars(pstrFolderName As String, pstrSubstString As String) As String
        ' Nothing is treated as an empty name. The Trim runs after replacement. For example, "
        ' Q1/Q2. " with "-" gives "Q1-Q2-".
        Dim lstrFolderName As String = If(pstrFolderName, String.Empty)

        InvalidFolderNameChars.ToList().ForEach(
            Sub(c As Char)
                lstrFolderName = lstrFolderName.Replace(c, pstrSubstString)
            End Sub)

        lstrFolderName = lstrFolderName.Trim()

        Return lstrFolderName
    End Function

#End Region
End Class
