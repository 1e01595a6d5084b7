/*
 * Writes contact records into an Outlook contacts folder through the Outlook COM interop.
 * CreateOrUpdate resolves the folder from the stored ID via GetMAPIFolder and takes a snapshot of
 * its contact items. For each input record it looks for an item with the same CustomerID and User1
 * to User3. A match is overwritten by UpdateContact; otherwise CreateContact makes a new item,
 * moves it into the folder and fills it through UpdateContact. Failures of single records are
 * collected and thrown together after the loop, and one Outlook Application instance serves every
 * call of a target.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using NLog;

using Microsoft.Office.Interop.Outlook;
using Exception = System.Exception;

namespace Calvario.AddressSynchronizer.Target.Outlook
{
  /// <summary>
  /// Ziel für Outlook. Es nimmt Adressen auf und trägt sie als Kontakte
  /// in einen Outlook-Ordner ein oder aktualisiert sie dort.
  /// </summary>
  public class OutlookTarget<KEY> : ITarget<KEY>, IDisposable
  {
    /// <summary>
    /// Not readonly, because GetMAPIFolder replaces it with the part between the parentheses, so
    /// later calls see the stripped ID.
    /// </summary>
    private string targetFolderID;

    private readonly Application outlookObj;
    private static readonly Logger Logger = LogManager.GetCurrentClassLogger();

    /// <summary>
    /// Constructor für <see cref="OutlookTarget{KEY}"/>
    /// </summary>
    public OutlookTarget(string targetFolderID = "")
    {
      this.targetFolderID = targetFolderID;
      Logger.Debug("OutlookTarget: " + targetFolderID);
      outlookObj = new Application();
    }

    public void CreateOrUpdate(IEnumerable<Contact<KEY>> contacts)
    {
      try
      {
        // An empty input returns here, before the folder is looked up or Outlook is touched.
        if (contacts.Count() == 0)
        {
          Logger.Debug("keine Adressen zum Abgleichen für Outlook-Ordner " + targetFolderID);
          return;
        }
        MAPIFolder folder = GetMAPIFolder();
        // The array is a snapshot taken before any item is created, so items created in this run
        // are not matched again: two input records with the same key both create a new contact.
        ContactItem[] outlookContacts = folder.Items.OfType<ContactItem>().ToArray();

        List<Exception> exceptionList = new List<Exception>();
        foreach(Contact<KEY> dbContact in contacts)
        {
          // Only User2 is null-coalesced, so an Outlook item with no User2 matches a record whose
          // user2 is ""; the other fields compare with string ==, where null matches only null.
          var outlookContact = outlookContacts.FirstOrDefault((con) =>
            ((con.CustomerID == dbContact.customerID) && (con.User1 == dbContact.user1) && (((con.User2??"") == dbContact.user2) && (con.User3 == dbContact.user3))));
          // Catching per record lets the loop go on, so one bad contact does not stop the rest
          // from being written.
          try
          {
            if (outlookContact != null)
            {
              UpdateContact(outlookContact, dbContact);
            }
            else
            {
              CreateContact(dbContact, folder);
            }
          }
          catch (Exception ex)
          {
            exceptionList.Add(ex);
            Logger.Error(ex, $"{nameof(CreateOrUpdate)} {dbContact.customerID} {dbContact.user1} {dbContact.user2} {dbContact.user3}");
          }
        }
        if (exceptionList.Count > 0)
        {
          throw new AggregateException(exceptionList.ToArray());
        }
      }
      catch (Exception ex)
      {
        // This also logs the AggregateException from the loop before rethrowing it unchanged.
        Logger.Error(ex, nameof(CreateOrUpdate));
        throw;
      }
    }

    private MAPIFolder GetMAPIFolder()
    {
      MAPIFolder folder = null;
      try
      {
        if (string.IsNullOrEmpty(targetFolderID))
        {
          Logger.Info("Folder nicht gefunden: " + targetFolderID);
          return null;
        }
        // Example: "abc(XYZ)def" gives Substring(0, 7) = "abc(XYZ", then Substring(4) = "XYZ";
        // both indexes come from the unmodified ID, because the field is assigned only after the
        // whole expression is evaluated.
        if (targetFolderID.Contains('('))
        {
          targetFolderID = targetFolderID.Substring(0, targetFolderID.IndexOf(")")).Substring(targetFolderID.IndexOf('(') + 1);
        }
        try
        {
          folder = outlookObj.GetNamespace("MAPI").GetFolderFromID(targetFolderID);
          if (folder == null)
          {
            Logger.Info("Folder nicht gefunden: " + targetFolderID);
            return null;
          }
        }
        catch (System.Runtime.InteropServices.COMException comEx)
        {
          // A COM error with this code is logged as a missing folder and swallowed, leaving folder
          // null; any other COM error is rethrown.
          if (comEx.ErrorCode == -2147221233)
          {
            Logger.Info("Folder nicht gefunden: " + targetFolderID);
          }
          else
          {
            Logger.Error(comEx, nameof(GetMAPIFolder));
            // The rethrow lands in the outer catch below, which logs it again and returns folder,
            // so no exception leaves this method.
            throw;
          }
        }
      }
      catch (Exception ex)
      {
        Logger.Error(ex, nameof(GetMAPIFolder));
      }
      return folder;
    }

    private void CreateContact(Contact<KEY> contact, MAPIFolder folder)
    {
      try
      {
        Logger.Debug("Kontakt erstellen");
        // CreateItem puts the new item in the default contacts folder; Move returns the copy in
        // the target folder, and that returned item must be used for the update and save.
        ContactItem contactItem = (ContactItem)outlookObj.CreateItem(OlItemType.olContactItem);
        contactItem = (ContactItem)contactItem.Move(folder);
        UpdateContact(contactItem, contact);
      }
      catch (Exception ex)
      {
        // Errors are logged here and rethrown, so CreateOrUpdate collects them in its per-contact list.
        Logger.Error(ex, nameof(CreateContact));
        throw;
      }
    }

    private void UpdateContact(ContactItem contactItem, Contact<KEY> contact)
    {
      try
      {
        Logger.Debug("Kontakt aktualisieren " + contact.customerID);
        contactItem.CustomerID = contact.customerID;
        contactItem.FirstName = contact.firstName;
        contactItem.LastName = contact.lastName;
        contactItem.Title = contact.title;
        contactItem.CompanyName = contact.companyName;
        contactItem.AssistantName = contact.assistantName;
        contactItem.Email1Address = contact.email1Address;
        contactItem.BusinessAddressStreet = contact.businessAddressStreet;
        contactItem.BusinessAddressState = contact.businessAddressState;
        contactItem.BusinessAddressCity = contact.businessAddressCity;
        contactItem.BusinessAddressPostOfficeBox = contact.businessAddressPostOfficeBox;
        contactItem.BusinessAddressPostalCode = contact.businessAddressPostalCode;
        contactItem.BusinessTelephoneNumber = contact.businessTelephoneNumber;
        contactItem.Business2TelephoneNumber = contact.business2TelephoneNumber;
        contactItem.MobileTelephoneNumber = contact.mobileTelephoneNumber;
        contactItem.BusinessFaxNumber = contact.businessFaxNumber;
        contactItem.BillingInformation = contact.billingInformation;
        contactItem.Body = contact.body;
        contactItem.OrganizationalIDNumber = contact.organizationalIDNumber;
        contactItem.Email1Address = contact.email1Address;
        contactItem.WebPage = contact.webPage;
        contactItem.User1 = contact.user1;
        contactItem.User2 = contact.user2;
        contactItem.User3 = contact.user3;
        contactItem.User4 = contact.user4;
        contactItem.PagerNumber = contact.pagerNumber;
        contactItem.Categories = contact.categories;
        // When birthday is null the item's existing Birthday is left as it is rather than cleared.
        if (contact.birthday != null)
        {
          contactItem.Birthday = contact.birthday.Value;
        }
        contactItem.RadioTelephoneNumber = contact.radioTelephoneNumber;
        contactItem.HomeAddressStreet = contact.homeAddressStreet;
        contactItem.HomeAddressState = contact.homeAddressState;
        contactItem.HomeTelephoneNumber = contact.homeTelephoneNumber;
        contactItem.HomeFaxNumber = contact.homeFaxNumber;
        contactItem.HomeAddressCity = contact.homeAddressCity;
        contactItem.Email2Address = contact.email2Address;
        contactItem.Department = contact.department;
        contactItem.Children = contact.customerID;
        // Without Save the assigned properties would not be stored in Outlook.
        contactItem.Save();
      }
      catch (Exception ex)
      {
        Logger.Error(ex, nameof(UpdateContact));
        throw;
      }
    }

    public void Dispose()
    {
    }
  }
}
