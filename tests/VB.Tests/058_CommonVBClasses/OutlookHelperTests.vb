' Tests OutlookHelper on a folder tree that the environment variable OUTLOOK_STANDIN_STORE points
' to. Each test instance makes its own tree under the temp folder, with a mailbox Postfach holding
' Posteingang (with Archiv), Kontakte and Kalender. It also sets IsOutlookInstalled, and Dispose
' deletes the whole tree. Mails are written by WriteMail as .item files of header lines, a blank
' line and a body text.
Imports System.IO
Imports Common.VB.Classes
Imports Microsoft.Extensions.Logging.Abstractions
Imports Xunit
Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace Part058

  ''' <summary>Tests that use the Outlook stand-in's store (an environment variable) and OutlookHelper.IsOutlookInstalled run one after another.</summary>
  <CollectionDefinition("Outlook stand-in")>
  Public Class OutlookStandInCollection
  End Class

  ''' <summary>
  ''' OutlookHelper (058) on the Outlook stand-in: a mailbox "Postfach" with inbox, contacts and calendar.
  ''' </summary>
  <Collection("Outlook stand-in")>
  Public Class OutlookHelperTests
    Implements IDisposable

    ''' <summary>
    ''' A new GUID name for each test instance keeps every test in its own tree.
    ''' </summary>
    Private ReadOnly _Store As String = Path.Combine(Path.GetTempPath(), "olstore-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _Helper As New OutlookHelper(NullLogger(Of OutlookHelper).Instance)

    Public Sub New()
      Environment.SetEnvironmentVariable("OUTLOOK_STANDIN_STORE", _Store)
      ' This flag is shared, so it is set again for every test.
      OutlookHelper.IsOutlookInstalled = True
      For Each lstrFolder In {"Posteingang", "Posteingang\Archiv", "Kontakte", "Kalender"}
        ' The folder paths use backslashes, as Outlook paths do. Replace turns them into the
        ' platform's separator on disk.
        Directory.CreateDirectory(Path.Combine(_Store, "Postfach", lstrFolder.Replace("\", Path.DirectorySeparatorChar)))
      Next
      ' These files mark the Kontakte and Kalender folders with a default item type. The Kontakte
      ' file is what makes GetAllFolders(olContactItem) return Kontakte alone.
      File.WriteAllText(Path.Combine(_Store, "Postfach", "Kontakte", ".defaultitemtype"), "2")
      File.WriteAllText(Path.Combine(_Store, "Postfach", "Kalender", ".defaultitemtype"), "1")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      ' The recursive delete removes the tree together with everything the test wrote into it.
      Directory.Delete(_Store, True)
    End Sub

    Private Sub WriteMail(pstrName As String, pstrSubject As String, pdatReceived As Date)
      File.WriteAllLines(Path.Combine(_Store, "Postfach", "Posteingang", pstrName & ".item"),
                         {"Subject: " & pstrSubject, "SenderEmailAddress: a@b.de", "ReceivedTime: " & pdatReceived.ToString("s"), "", "Text"})
    End Sub

    <Fact>
    Public Sub Folders_ByPathAndByItemType()
      Dim lolArchiv = _Helper.GetFolderByPath("\\Postfach\Posteingang\Archiv")
      Assert.Equal("Archiv", lolArchiv.Name)
      ' An unknown path yields Nothing rather than an exception.
      Assert.Null(_Helper.GetFolderByPath("\\Postfach\Gibtsnicht"))

      Assert.Equal({"Kontakte"}, _Helper.GetAllFolders(Outlook.OlItemType.olContactItem).Select(Function(f) f.Name))
      ' Without a type every folder below the stores, subfolders included.
      Assert.Equal(4, _Helper.GetAllFolders().Count())
    End Sub

    <Fact>
    Public Sub GetMails_FiltersAndSortsNewestFirst()
      WriteMail("a", "alt", #12/1/2026 08:00#)
      WriteMail("b", "neu", #12/10/2026 08:00#)
      WriteMail("c", "mittel", #12/5/2026 08:00#)

      ' The filter date is written day.month.year. Of the mails received on 1, 10 and 5 December,
      ' it keeps 10 and 5 December, newest first.
      Dim lolMails = _Helper.GetMails(_Helper.GetFolderByPath("\\Postfach\Posteingang"), "[ReceivedTime] >= '03.12.2026'").ToList()

      Assert.Equal({"neu", "mittel"}, lolMails.Select(Function(m) m.Subject))
    End Sub

    <Fact>
    Public Sub CreateAppointment_IsFoundInItsPeriod()
      Dim lolKalender = _Helper.GetFolderByPath("\\Postfach\Kalender")
      ' Save writes the item into the tree. The call passes True, a start of 14:00 and an end of
      ' the same day, yet the item found starts at midnight on 3 May and ends at midnight on 4
      ' May.
      _Helper.CreateAppointment(lolKalender, "Abnahme", "Bauabnahme", True, #5/3/2026 14:00#, #5/3/2026#, "Baustelle").Save()

      Dim lolFound = _Helper.GetAppointments(lolKalender, #5/1/2026#, #5/31/2026#).ToList()

      Dim lolTermin = Assert.Single(lolFound)
      Assert.Equal(#5/3/2026#, lolTermin.Start)
      Assert.Equal(#5/4/2026#, lolTermin.End)
      ' A June range finds nothing.
      Assert.Empty(_Helper.GetAppointments(lolKalender, #6/1/2026#, #6/30/2026#))
    End Sub

    <Fact>
    Public Sub Categories_AddAssignAndRemove()
      Assert.NotNull(_Helper.AddCategory("WinMail", Outlook.OlCategoryColor.olCategoryColorGreen))
      ' A second AddCategory with the same name returns Nothing, whatever the colour.
      Assert.Null(_Helper.AddCategory("WinMail", Outlook.OlCategoryColor.olCategoryColorRed))
      ' The lookup by "winmail" finds "WinMail", so names match regardless of case. A missing name
      ' gives Nothing.
      Assert.Equal("WinMail", _Helper.GetCategory("winmail").Name)
      Assert.Null(_Helper.GetCategory("Fehlt"))

      Dim lolMail = New Outlook.MailItem() With {.Categories = "Rot"}
      _Helper.AssignCategory(lolMail, "WinMail")
      _Helper.AssignCategory(lolMail, "WinMail")
      ' The second assignment changes nothing. The name is appended after a comma with no space.
      Assert.Equal("Rot,WinMail", lolMail.Categories)
      Assert.True(_Helper.GetIsCategoryAssigned(lolMail, "WinMail"))
      _Helper.RemoveCategoryAssignment(lolMail, "Rot")
      ' Removing Rot leaves only WinMail, with no comma.
      Assert.Equal("WinMail", lolMail.Categories)
    End Sub

  End Class

End Namespace
