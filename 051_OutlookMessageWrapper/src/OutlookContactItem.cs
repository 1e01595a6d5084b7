/*
 * Adapts one Outlook ContactItem COM object to the OutlookMessageItemWrapper base so callers can
 * treat a contact like the other wrapped item kinds. The constructor stores the contact in Item
 * and then calls RegisterEvents. The private Item_ handlers relay the item's events to this
 * wrapper's own events, and they pass the ref Cancel flag through so subscribers can stop the
 * action. Every property and method override reads or calls Item at the moment it is used and
 * caches nothing. Dispose tears down in a fixed order: UnRegisterEvents, base dispose, COM
 * release, then Item set to null, after which any member that touches Item throws
 * NullReferenceException.
 */
using System;
using Microsoft.Office.Interop.Outlook;
using System.Runtime.InteropServices;

namespace OutlookMessageWrapper
{
    internal partial class OutlookContactItem : OutlookMessageItemWrapper
    {
        /// <summary>
        /// The single piece of state that every override below reads. The setter is public, and
        /// assigning through it after construction does not run RegisterEvents again. Dispose later
        /// releases whatever object Item holds at that time, not necessarily the one passed to the
        /// constructor.
        /// </summary>
        public ContactItem Item
        {
            get; set;
        }

        /// <summary>
        /// No null check is made. A null olContact is stored as is, every property or method then
        /// throws NullReferenceException, and Dispose takes its early return.
        /// </summary>
        public OutlookContactItem(ContactItem olContact)
        {
            // Item is assigned before RegisterEvents runs, so anything that call does with Item
            // already sees this contact and not a stale or null value.
            Item = olContact;
            RegisterEvents();
        }

        #region "Event Handlers"
        /// <summary>
        /// Each Item_ handler has the same parameter list as the ItemEvents_10 delegate of the
        /// matching event declared further down, which lets it be attached directly to the
        /// contact's event. The null test skips the call when nothing subscribes to ReplyAllItem,
        /// and Cancel is then left as Outlook passed it. Because Cancel is a ref parameter, a
        /// subscriber that sets it to true changes the caller's variable. With several subscribers,
        /// each one sees the value left by the one before, so the last writer decides.
        /// </summary>
        private void Item_ReplyAll(object Response, ref bool Cancel)
        {
            if (ReplyAllItem != null)
            {
                ReplyAllItem(Response, ref Cancel);
            }
        }

        /// <summary>
        /// Relays to ReplyItem, whose name differs from this handler's. Response is handed on
        /// unchanged as an object, and Cancel flows back by reference just as in Item_ReplyAll.
        /// </summary>
        private void Item_Reply(object Response, ref bool Cancel)
        {
            if (ReplyItem != null)
            {
                ReplyItem(Response, ref Cancel);
            }
        }

        /// <summary>
        /// Relays to ForwardItem, not to an event called Forward. The Forward argument is passed
        /// through untouched, and with no subscriber Cancel keeps its incoming value.
        /// </summary>
        private void Item_Forward(object Forward, ref bool Cancel)
        {
            if (ForwardItem != null)
            {
                ForwardItem(Forward, ref Cancel);
            }
        }

        /// <summary>
        /// Write carries only the Cancel flag. Setting it to true in a subscriber is how the save
        /// is refused, and AfterWrite is the notification that pairs with it once a write goes
        /// through.
        /// </summary>
        private void Item_Write(ref bool Cancel)
        {
            if (Write != null)
            {
                Write(ref Cancel);
            }
        }

        /// <summary>
        /// A notification with no arguments and no Cancel, so a subscriber can only observe it.
        /// With no subscriber the call does nothing.
        /// </summary>
        private void Item_Unload()
        {
            if (Unload != null)
            {
                Unload();
            }
        }

        /// <summary>
        /// Like Item_Unload, this only reports; there is no Cancel to set. BeforeRead, further
        /// down, is the notice that comes ahead of it.
        /// </summary>
        private void Item_Read()
        {
            if (Read != null)
            {
                Read();
            }
        }

        /// <summary>
        /// Name is the name of the property that changed on the contact. Setters in the Properties
        /// region write straight to Item, and the wrapper raises nothing itself, so a
        /// PropertyChange a subscriber receives comes only through this relay.
        /// </summary>
        private void Item_PropertyChange(string Name)
        {
            if (PropertyChange != null)
            {
                PropertyChange(Name);
            }
        }

        /// <summary>
        /// Open passes Cancel by reference, so a subscriber can refuse the open. An empty event
        /// leaves Cancel as Outlook supplied it.
        /// </summary>
        private void Item_Open(ref bool Cancel)
        {
            if (Open != null)
            {
                Open(ref Cancel);
            }
        }

        /// <summary>
        /// The counterpart of Item_PropertyChange for user-defined properties such as those reached
        /// through UserProperties. Name is forwarded unchanged.
        /// </summary>
        private void Item_CustomPropertyChange(string Name)
        {
            if (CustomPropertyChange != null)
            {
                CustomPropertyChange(Name);
            }
        }

        /// <summary>
        /// Carries three values. Action and Response are passed through as plain objects without
        /// inspection or casting, and Cancel is passed by reference like the other Before-style
        /// handlers.
        /// </summary>
        private void Item_CustomAction(object Action, object Response, ref bool Cancel)
        {
            if (CustomAction != null)
            {
                CustomAction(Action, Response, ref Cancel);
            }
        }

        /// <summary>
        /// Reports without arguments, ahead of the Read notification relayed by Item_Read.
        /// </summary>
        private void Item_BeforeRead()
        {
            if (BeforeRead != null)
            {
                BeforeRead();
            }
        }

        /// <summary>
        /// The parameter is named Item, so inside this method Item means the argument and not the
        /// wrapped contact held by the class property. Code added here that needs the contact must
        /// write this.Item. Both values go to BeforeDelete unchanged, and Cancel flows back by
        /// reference.
        /// </summary>
        private void Item_BeforeDelete(object Item, ref bool Cancel)
        {
            if (BeforeDelete != null)
            {
                BeforeDelete(Item, ref Cancel);
            }
        }

        /// <summary>
        /// Only the Cancel flag is relayed. A subscriber that sets it to true stops the name check
        /// the event refers to.
        /// </summary>
        private void Item_BeforeCheckNames(ref bool Cancel)
        {
            if (BeforeCheckNames != null)
            {
                BeforeCheckNames(ref Cancel);
            }
        }

        /// <summary>
        /// Cancel is relayed by reference, so a subscriber can veto the automatic save. With no
        /// subscriber the flag is left alone.
        /// </summary>
        private void Item_BeforeAutoSave(ref bool Cancel)
        {
            if (BeforeAutoSave != null)
            {
                BeforeAutoSave(ref Cancel);
            }
        }

        /// <summary>
        /// In each attachment handler the parameter name matches the Outlook type Attachment, and
        /// inside the body it refers to the argument. The attachment object is passed on as is,
        /// with no copy, so subscribers work on the same COM object Outlook handed over.
        /// </summary>
        private void Item_BeforeAttachmentWriteToTempFile(Attachment Attachment, ref bool Cancel)
        {
            if (BeforeAttachmentWriteToTempFile != null)
            {
                BeforeAttachmentWriteToTempFile(Attachment, ref Cancel);
            }
        }

        /// <summary>
        /// Same shape as the other BeforeAttachment relays: attachment passed through, Cancel
        /// returned by reference, nothing done when no one subscribes.
        /// </summary>
        private void Item_BeforeAttachmentSave(Attachment Attachment, ref bool Cancel)
        {
            if (BeforeAttachmentSave != null)
            {
                BeforeAttachmentSave(Attachment, ref Cancel);
            }
        }

        /// <summary>
        /// Lets a subscriber refuse the attachment read by setting Cancel. AttachmentRead, below,
        /// is the notification with no Cancel that reports a read.
        /// </summary>
        private void Item_BeforeAttachmentRead(Attachment Attachment, ref bool Cancel)
        {
            if (BeforeAttachmentRead != null)
            {
                BeforeAttachmentRead(Attachment, ref Cancel);
            }
        }

        /// <summary>
        /// Same pass-through pattern. Cancel set by any subscriber reaches the caller because it is
        /// a ref parameter.
        /// </summary>
        private void Item_BeforeAttachmentPreview(Attachment Attachment, ref bool Cancel)
        {
            if (BeforeAttachmentPreview != null)
            {
                BeforeAttachmentPreview(Attachment, ref Cancel);
            }
        }

        /// <summary>
        /// A subscriber can refuse adding the attachment. AttachmentAdd, further down, is the
        /// after-the-fact notification with no Cancel.
        /// </summary>
        private void Item_BeforeAttachmentAdd(Attachment Attachment, ref bool Cancel)
        {
            if (BeforeAttachmentAdd != null)
            {
                BeforeAttachmentAdd(Attachment, ref Cancel);
            }
        }

        /// <summary>
        /// Notification only: there is no Cancel, so a subscriber cannot undo the removal from
        /// here.
        /// </summary>
        private void Item_AttachmentRemove(Attachment Attachment)
        {
            if (AttachmentRemove != null)
            {
                AttachmentRemove(Attachment);
            }
        }

        /// <summary>
        /// Reports that an attachment was read. It pairs with Item_BeforeAttachmentRead, which
        /// could have cancelled the read.
        /// </summary>
        private void Item_AttachmentRead(Attachment Attachment)
        {
            if (AttachmentRead != null)
            {
                AttachmentRead(Attachment);
            }
        }

        /// <summary>
        /// Reports that an attachment was added. It pairs with Item_BeforeAttachmentAdd, which is
        /// where an addition can be refused.
        /// </summary>
        private void Item_AttachmentAdd(Attachment Attachment)
        {
            if (AttachmentAdd != null)
            {
                AttachmentAdd(Attachment);
            }
        }

        /// <summary>
        /// The notification after a write, paired with Item_Write. It has no arguments, so
        /// subscribers can only react.
        /// </summary>
        private void Item_AfterWrite()
        {
            if (AfterWrite != null)
            {
                AfterWrite();
            }
        }
        #endregion
        #region "Properties"

        /// <summary>
        /// The first of the property overrides, and all of them share this shape. The getter reads
        /// Item live on every access, and the setter writes straight to Item with no validation,
        /// trimming or null check. A null or empty value goes to Outlook as given. Setters change
        /// the item in memory; Save in the Methods region is what stores the changes.
        /// </summary>
        public override string Subject
        {
            get
            {
                return Item.Subject;
            }

            set
            {
                Item.Subject = value;
            }
        }

        /// <summary>
        /// Read-only because Outlook assigns the identifier. The wrapper has no setter, so code
        /// that holds this type cannot assign it.
        /// </summary>
        public override string EntryID
        {
            get
            {
                return Item.EntryID;
            }
        }

        /// <summary>
        /// Settable, and the string is forwarded unchanged. Outlook, not this wrapper, decides
        /// whether a given value is accepted.
        /// </summary>
        public override string MessageClass
        {
            get
            {
                return Item.MessageClass;
            }

            set
            {
                Item.MessageClass = value;
            }
        }

        /// <summary>
        /// Returns Outlook's version text, while OutlookInternalVersion further down gives the
        /// numeric form as an int.
        /// </summary>
        public override string OutlookVersion
        {
            get
            {
                return Item.OutlookVersion;
            }
        }

        /// <summary>
        /// Plain-text body. RTFBody further down exposes the same content in another form through a
        /// separate property, and this wrapper does not keep the two in sync.
        /// </summary>
        public override string Body
        {
            get
            {
                return Item.Body;
            }

            set
            {
                Item.Body = value;
            }
        }

        /// <summary>
        /// Read-only int reported by Outlook. It changes only as the item's contents change.
        /// </summary>
        public override int Size
        {
            get
            {
                return Item.Size;
            }
        }

        /// <summary>
        /// Both timestamp properties are read-only, and their DateTime values are returned as
        /// Outlook reports them, with no time-zone conversion.
        /// </summary>
        public override DateTime CreationTime
        {
            get
            {
                return Item.CreationTime;
            }
        }

        public override DateTime LastModificationTime
        {
            get
            {
                return Item.LastModificationTime;
            }
        }

        /// <summary>
        /// Returns a COM object obtained through Item. Dispose releases only Item, so references
        /// returned by this and the other object-valued getters (Session, Parent, Actions,
        /// Attachments and so on) stay the caller's to manage.
        /// </summary>
        public override Application Application
        {
            get
            {
                return Item.Application;
            }
        }

        /// <summary>
        /// Settable string, forwarded as is, like the rest of the text fields.
        /// </summary>
        public override string Account
        {
            get
            {
                return Item.Account;
            }

            set
            {
                Item.Account = value;
            }
        }

        /// <summary>
        /// Read-only collection taken from the contact each time it is read. No instance is kept
        /// inside the wrapper.
        /// </summary>
        public override Actions Actions
        {
            get
            {
                return Item.Actions;
            }
        }

        /// <summary>
        /// The two date properties Anniversary and Birthday pass DateTime through in both
        /// directions with no range check or conversion.
        /// </summary>
        public override DateTime Anniversary
        {
            get
            {
                return Item.Anniversary;
            }

            set
            {
                Item.Anniversary = value;
            }
        }

        /// <summary>
        /// The assistant's name and telephone number are independent strings. Setting one does not
        /// touch the other.
        /// </summary>
        public override string AssistantName
        {
            get
            {
                return Item.AssistantName;
            }

            set
            {
                Item.AssistantName = value;
            }
        }

        public override string AssistantTelephoneNumber
        {
            get
            {
                return Item.AssistantTelephoneNumber;
            }

            set
            {
                Item.AssistantTelephoneNumber = value;
            }
        }

        /// <summary>
        /// Returns the contact's live attachment collection. The relays Item_AttachmentAdd and
        /// Item_AttachmentRemove report changes made through it.
        /// </summary>
        public override Attachments Attachments
        {
            get
            {
                return Item.Attachments;
            }
        }

        /// <summary>
        /// AutoResolvedWinner, IsConflict and Conflicts belong together and are all read-only here,
        /// because Outlook sets them when it resolves conflicting copies of the item.
        /// </summary>
        public override bool AutoResolvedWinner
        {
            get
            {
                return Item.AutoResolvedWinner;
            }
        }

        /// <summary>
        /// Settable free-text field, stored as given.
        /// </summary>
        public override string BillingInformation
        {
            get
            {
                return Item.BillingInformation;
            }

            set
            {
                Item.BillingInformation = value;
            }
        }

        public override DateTime Birthday
        {
            get
            {
                return Item.Birthday;
            }

            set
            {
                Item.Birthday = value;
            }
        }

        /// <summary>
        /// The business telephone fields (Business2TelephoneNumber, BusinessTelephoneNumber,
        /// BusinessFaxNumber, CompanyMainTelephoneNumber) are independent strings. The wrapper
        /// formats nothing and does not check that they are numbers.
        /// </summary>
        public override string Business2TelephoneNumber
        {
            get
            {
                return Item.Business2TelephoneNumber;
            }

            set
            {
                Item.Business2TelephoneNumber = value;
            }
        }

        /// <summary>
        /// BusinessAddress and its City, Country, PostalCode, PostOfficeBox, State and Street parts
        /// are each forwarded separately. The wrapper does nothing to keep the combined value and
        /// the parts in step; any such link is Outlook's.
        /// </summary>
        public override string BusinessAddress
        {
            get
            {
                return Item.BusinessAddress;
            }

            set
            {
                Item.BusinessAddress = value;
            }
        }

        public override string BusinessAddressCity
        {
            get
            {
                return Item.BusinessAddressCity;
            }

            set
            {
                Item.BusinessAddressCity = value;
            }
        }

        public override string BusinessAddressCountry
        {
            get
            {
                return Item.BusinessAddressCountry;
            }

            set
            {
                Item.BusinessAddressCountry = value;
            }
        }

        public override string BusinessAddressPostalCode
        {
            get
            {
                return Item.BusinessAddressPostalCode;
            }

            set
            {
                Item.BusinessAddressPostalCode = value;
            }
        }

        public override string BusinessAddressPostOfficeBox
        {
            get
            {
                return Item.BusinessAddressPostOfficeBox;
            }

            set
            {
                Item.BusinessAddressPostOfficeBox = value;
            }
        }

        public override string BusinessAddressState
        {
            get
            {
                return Item.BusinessAddressState;
            }

            set
            {
                Item.BusinessAddressState = value;
            }
        }

        public override string BusinessAddressStreet
        {
            get
            {
                return Item.BusinessAddressStreet;
            }

            set
            {
                Item.BusinessAddressStreet = value;
            }
        }

        /// <summary>
        /// The layout is exchanged as an XML string with no parsing or validation here.
        /// ResetBusinessCard, in the Methods region, is the other way to change the card.
        /// </summary>
        public override string BusinessCardLayoutXml
        {
            get
            {
                return Item.BusinessCardLayoutXml;
            }

            set
            {
                Item.BusinessCardLayoutXml = value;
            }
        }

        /// <summary>
        /// Read-only here. The card type can only be observed through this wrapper.
        /// </summary>
        public override OlBusinessCardType BusinessCardType
        {
            get
            {
                return Item.BusinessCardType;
            }
        }

        public override string BusinessFaxNumber
        {
            get
            {
                return Item.BusinessFaxNumber;
            }

            set
            {
                Item.BusinessFaxNumber = value;
            }
        }

        public override string BusinessHomePage
        {
            get
            {
                return Item.BusinessHomePage;
            }

            set
            {
                Item.BusinessHomePage = value;
            }
        }

        public override string BusinessTelephoneNumber
        {
            get
            {
                return Item.BusinessTelephoneNumber;
            }

            set
            {
                Item.BusinessTelephoneNumber = value;
            }
        }

        /// <summary>
        /// The callback, car, radio, pager, ISDN, telex and TTY/TDD numbers all follow the same
        /// plain string forwarding.
        /// </summary>
        public override string CallbackTelephoneNumber
        {
            get
            {
                return Item.CallbackTelephoneNumber;
            }

            set
            {
                Item.CallbackTelephoneNumber = value;
            }
        }

        public override string CarTelephoneNumber
        {
            get
            {
                return Item.CarTelephoneNumber;
            }

            set
            {
                Item.CarTelephoneNumber = value;
            }
        }

        /// <summary>
        /// Categories is a single string. ShowCategoriesDialog, in the Methods region, is the
        /// interactive way to edit it.
        /// </summary>
        public override string Categories
        {
            get
            {
                return Item.Categories;
            }

            set
            {
                Item.Categories = value;
            }
        }

        /// <summary>
        /// Children, like Companies, Hobby and Spouse below, is one string field and not a list.
        /// Any separator inside it is kept as written.
        /// </summary>
        public override string Children
        {
            get
            {
                return Item.Children;
            }

            set
            {
                Item.Children = value;
            }
        }

        /// <summary>
        /// Read-only OlObjectClass reported by Outlook. It is the value to check when a caller
        /// needs to tell a contact from the other item kinds the base wrapper covers.
        /// </summary>
        public override OlObjectClass Class
        {
            get
            {
                return Item.Class;
            }
        }

        public override string Companies
        {
            get
            {
                return Item.Companies;
            }

            set
            {
                Item.Companies = value;
            }
        }

        /// <summary>
        /// CompanyAndFullName, CompanyLastFirstNoSpace and CompanyLastFirstSpaceOnly are read-only
        /// combinations Outlook builds from other name fields. To change them, set CompanyName,
        /// FirstName, LastName and related fields instead.
        /// </summary>
        public override string CompanyAndFullName
        {
            get
            {
                return Item.CompanyAndFullName;
            }
        }

        public override string CompanyLastFirstNoSpace
        {
            get
            {
                return Item.CompanyLastFirstNoSpace;
            }
        }

        public override string CompanyLastFirstSpaceOnly
        {
            get
            {
                return Item.CompanyLastFirstSpaceOnly;
            }
        }

        public override string CompanyMainTelephoneNumber
        {
            get
            {
                return Item.CompanyMainTelephoneNumber;
            }

            set
            {
                Item.CompanyMainTelephoneNumber = value;
            }
        }

        public override string CompanyName
        {
            get
            {
                return Item.CompanyName;
            }

            set
            {
                Item.CompanyName = value;
            }
        }

        /// <summary>
        /// Settable string forwarded without checks, like the other contact detail fields.
        /// </summary>
        public override string ComputerNetworkName
        {
            get
            {
                return Item.ComputerNetworkName;
            }

            set
            {
                Item.ComputerNetworkName = value;
            }
        }

        /// <summary>
        /// The live conflicts collection, read-only, and related to IsConflict and
        /// AutoResolvedWinner.
        /// </summary>
        public override Conflicts Conflicts
        {
            get
            {
                return Item.Conflicts;
            }
        }

        /// <summary>
        /// The three conversation properties are read-only strings. GetConversation, in the Methods
        /// region, returns the conversation object itself.
        /// </summary>
        public override string ConversationID
        {
            get
            {
                return Item.ConversationID;
            }
        }

        public override string ConversationIndex
        {
            get
            {
                return Item.ConversationIndex;
            }
        }

        public override string ConversationTopic
        {
            get
            {
                return Item.ConversationTopic;
            }
        }

        public override string CustomerID
        {
            get
            {
                return Item.CustomerID;
            }

            set
            {
                Item.CustomerID = value;
            }
        }

        public override string Department
        {
            get
            {
                return Item.Department;
            }

            set
            {
                Item.Department = value;
            }
        }

        /// <summary>
        /// Read-only status reported by Outlook. MarkForDownload, further down, is the settable
        /// companion.
        /// </summary>
        public override OlDownloadState DownloadState
        {
            get
            {
                return Item.DownloadState;
            }
        }

        /// <summary>
        /// The contact holds up to three e-mail entries. Each has a settable address, address type
        /// and display name, and a read-only entry ID. Setting the address does not change the type
        /// or display name through this wrapper.
        /// </summary>
        public override string Email1Address
        {
            get
            {
                return Item.Email1Address;
            }

            set
            {
                Item.Email1Address = value;
            }
        }

        public override string Email1AddressType
        {
            get
            {
                return Item.Email1AddressType;
            }

            set
            {
                Item.Email1AddressType = value;
            }
        }

        public override string Email1DisplayName
        {
            get
            {
                return Item.Email1DisplayName;
            }

            set
            {
                Item.Email1DisplayName = value;
            }
        }

        /// <summary>
        /// Read-only. Only Outlook fills in the entry ID behind the first e-mail slot.
        /// </summary>
        public override string Email1EntryID
        {
            get
            {
                return Item.Email1EntryID;
            }
        }

        public override string Email2Address
        {
            get
            {
                return Item.Email2Address;
            }

            set
            {
                Item.Email2Address = value;
            }
        }

        public override string Email2AddressType
        {
            get
            {
                return Item.Email2AddressType;
            }

            set
            {
                Item.Email2AddressType = value;
            }
        }

        public override string Email2DisplayName
        {
            get
            {
                return Item.Email2DisplayName;
            }

            set
            {
                Item.Email2DisplayName = value;
            }
        }

        /// <summary>
        /// Read-only, the same as Email1EntryID but for the second slot.
        /// </summary>
        public override string Email2EntryID
        {
            get
            {
                return Item.Email2EntryID;
            }
        }

        public override string Email3Address
        {
            get
            {
                return Item.Email3Address;
            }

            set
            {
                Item.Email3Address = value;
            }
        }

        public override string Email3AddressType
        {
            get
            {
                return Item.Email3AddressType;
            }

            set
            {
                Item.Email3AddressType = value;
            }
        }

        public override string Email3DisplayName
        {
            get
            {
                return Item.Email3DisplayName;
            }

            set
            {
                Item.Email3DisplayName = value;
            }
        }

        /// <summary>
        /// Read-only, the same as the other two EntryID properties but for the third slot.
        /// </summary>
        public override string Email3EntryID
        {
            get
            {
                return Item.Email3EntryID;
            }
        }

        /// <summary>
        /// Settable string for how the contact is filed. The wrapper does not derive it from the
        /// name fields.
        /// </summary>
        public override string FileAs
        {
            get
            {
                return Item.FileAs;
            }

            set
            {
                Item.FileAs = value;
            }
        }

        public override string FirstName
        {
            get
            {
                return Item.FirstName;
            }

            set
            {
                Item.FirstName = value;
            }
        }

        /// <summary>
        /// Read-only object for the form description. It is not released by Dispose.
        /// </summary>
        public override FormDescription FormDescription
        {
            get
            {
                return Item.FormDescription;
            }
        }

        public override string FTPSite
        {
            get
            {
                return Item.FTPSite;
            }

            set
            {
                Item.FTPSite = value;
            }
        }

        /// <summary>
        /// FullName is settable, while FullNameAndCompany right after is read-only and built by
        /// Outlook.
        /// </summary>
        public override string FullName
        {
            get
            {
                return Item.FullName;
            }

            set
            {
                Item.FullName = value;
            }
        }

        public override string FullNameAndCompany
        {
            get
            {
                return Item.FullNameAndCompany;
            }
        }

        /// <summary>
        /// The OlGender value is passed through unchecked. A cast integer outside the enum's names
        /// reaches Outlook unchanged.
        /// </summary>
        public override OlGender Gender
        {
            get
            {
                return Item.Gender;
            }

            set
            {
                Item.Gender = value;
            }
        }

        /// <summary>
        /// A property, not a method: each read fetches the inspector for the item from Outlook, and
        /// the returned COM object is the caller's to manage.
        /// </summary>
        public override Inspector GetInspector
        {
            get
            {
                return Item.GetInspector;
            }
        }

        public override string GovernmentIDNumber
        {
            get
            {
                return Item.GovernmentIDNumber;
            }

            set
            {
                Item.GovernmentIDNumber = value;
            }
        }

        /// <summary>
        /// Read-only. It changes only through AddPicture and RemovePicture in the Methods region.
        /// </summary>
        public override bool HasPicture
        {
            get
            {
                return Item.HasPicture;
            }
        }

        public override string Hobby
        {
            get
            {
                return Item.Hobby;
            }

            set
            {
                Item.Hobby = value;
            }
        }

        public override string Home2TelephoneNumber
        {
            get
            {
                return Item.Home2TelephoneNumber;
            }

            set
            {
                Item.Home2TelephoneNumber = value;
            }
        }

        /// <summary>
        /// The home address and its parts follow the same separate forwarding as the business
        /// address group. Setting a part does not rewrite HomeAddress through this wrapper.
        /// </summary>
        public override string HomeAddress
        {
            get
            {
                return Item.HomeAddress;
            }

            set
            {
                Item.HomeAddress = value;
            }
        }

        public override string HomeAddressCity
        {
            get
            {
                return Item.HomeAddressCity;
            }

            set
            {
                Item.HomeAddressCity = value;
            }
        }

        public override string HomeAddressCountry
        {
            get
            {
                return Item.HomeAddressCountry;
            }

            set
            {
                Item.HomeAddressCountry = value;
            }
        }

        public override string HomeAddressPostalCode
        {
            get
            {
                return Item.HomeAddressPostalCode;
            }

            set
            {
                Item.HomeAddressPostalCode = value;
            }
        }

        public override string HomeAddressPostOfficeBox
        {
            get
            {
                return Item.HomeAddressPostOfficeBox;
            }

            set
            {
                Item.HomeAddressPostOfficeBox = value;
            }
        }

        public override string HomeAddressState
        {
            get
            {
                return Item.HomeAddressState;
            }

            set
            {
                Item.HomeAddressState = value;
            }
        }

        public override string HomeAddressStreet
        {
            get
            {
                return Item.HomeAddressStreet;
            }

            set
            {
                Item.HomeAddressStreet = value;
            }
        }

        /// <summary>
        /// Settable fax and telephone strings, with no formatting.
        /// </summary>
        public override string HomeFaxNumber
        {
            get
            {
                return Item.HomeFaxNumber;
            }

            set
            {
                Item.HomeFaxNumber = value;
            }
        }

        public override string HomeTelephoneNumber
        {
            get
            {
                return Item.HomeTelephoneNumber;
            }

            set
            {
                Item.HomeTelephoneNumber = value;
            }
        }

        /// <summary>
        /// Settable instant-messaging address string, forwarded unchanged.
        /// </summary>
        public override string IMAddress
        {
            get
            {
                return Item.IMAddress;
            }

            set
            {
                Item.IMAddress = value;
            }
        }

        /// <summary>
        /// The OlImportance enum value is forwarded unchecked, in both directions.
        /// </summary>
        public override OlImportance Importance
        {
            get
            {
                return Item.Importance;
            }

            set
            {
                Item.Importance = value;
            }
        }

        public override string Initials
        {
            get
            {
                return Item.Initials;
            }

            set
            {
                Item.Initials = value;
            }
        }

        /// <summary>
        /// Settable string forwarded unchanged, like the other address-type fields.
        /// </summary>
        public override string InternetFreeBusyAddress
        {
            get
            {
                return Item.InternetFreeBusyAddress;
            }

            set
            {
                Item.InternetFreeBusyAddress = value;
            }
        }

        /// <summary>
        /// Read-only flag. See Conflicts and AutoResolvedWinner above.
        /// </summary>
        public override bool IsConflict
        {
            get
            {
                return Item.IsConflict;
            }
        }

        public override string ISDNNumber
        {
            get
            {
                return Item.ISDNNumber;
            }

            set
            {
                Item.ISDNNumber = value;
            }
        }

        /// <summary>
        /// Read-only here. MarkAsTask and ClearTaskFlag in the Methods region are the calls that
        /// change it.
        /// </summary>
        public override bool IsMarkedAsTask
        {
            get
            {
                return Item.IsMarkedAsTask;
            }
        }

        /// <summary>
        /// Returns the item's property collection. Each read asks Outlook again.
        /// </summary>
        public override ItemProperties ItemProperties
        {
            get
            {
                return Item.ItemProperties;
            }
        }

        public override string JobTitle
        {
            get
            {
                return Item.JobTitle;
            }

            set
            {
                Item.JobTitle = value;
            }
        }

        /// <summary>
        /// A plain bool that is both read and written on Item.
        /// </summary>
        public override bool Journal
        {
            get
            {
                return Item.Journal;
            }

            set
            {
                Item.Journal = value;
            }
        }

        public override string Language
        {
            get
            {
                return Item.Language;
            }

            set
            {
                Item.Language = value;
            }
        }

        /// <summary>
        /// LastFirstAndSuffix and the LastFirst variants below are read-only name formats Outlook
        /// builds. Edit FirstName, LastName, Suffix or CompanyName to change them.
        /// </summary>
        public override string LastFirstAndSuffix
        {
            get
            {
                return Item.LastFirstAndSuffix;
            }
        }

        public override string LastFirstNoSpace
        {
            get
            {
                return Item.LastFirstNoSpace;
            }
        }

        public override string LastFirstNoSpaceAndSuffix
        {
            get
            {
                return Item.LastFirstNoSpaceAndSuffix;
            }
        }

        public override string LastFirstNoSpaceCompany
        {
            get
            {
                return Item.LastFirstNoSpaceCompany;
            }
        }

        public override string LastFirstSpaceOnly
        {
            get
            {
                return Item.LastFirstSpaceOnly;
            }
        }

        public override string LastFirstSpaceOnlyCompany
        {
            get
            {
                return Item.LastFirstSpaceOnlyCompany;
            }
        }

        /// <summary>
        /// Settable, and it feeds the read-only composite name properties around it.
        /// </summary>
        public override string LastName
        {
            get
            {
                return Item.LastName;
            }

            set
            {
                Item.LastName = value;
            }
        }

        public override string LastNameAndFirstName
        {
            get
            {
                return Item.LastNameAndFirstName;
            }
        }

        /// <summary>
        /// Read-only links collection, returned live.
        /// </summary>
        public override Links Links
        {
            get
            {
                return Item.Links;
            }
        }

        /// <summary>
        /// The mailing address group mirrors the business and home groups: each part is a separate
        /// settable string, and the wrapper adds no coupling between them.
        /// </summary>
        public override string MailingAddress
        {
            get
            {
                return Item.MailingAddress;
            }

            set
            {
                Item.MailingAddress = value;
            }
        }

        public override string MailingAddressCity
        {
            get
            {
                return Item.MailingAddressCity;
            }

            set
            {
                Item.MailingAddressCity = value;
            }
        }

        public override string MailingAddressCountry
        {
            get
            {
                return Item.MailingAddressCountry;
            }

            set
            {
                Item.MailingAddressCountry = value;
            }
        }

        public override string MailingAddressPostalCode
        {
            get
            {
                return Item.MailingAddressPostalCode;
            }

            set
            {
                Item.MailingAddressPostalCode = value;
            }
        }

        public override string MailingAddressPostOfficeBox
        {
            get
            {
                return Item.MailingAddressPostOfficeBox;
            }

            set
            {
                Item.MailingAddressPostOfficeBox = value;
            }
        }

        public override string MailingAddressState
        {
            get
            {
                return Item.MailingAddressState;
            }

            set
            {
                Item.MailingAddressState = value;
            }
        }

        public override string MailingAddressStreet
        {
            get
            {
                return Item.MailingAddressStreet;
            }

            set
            {
                Item.MailingAddressStreet = value;
            }
        }

        /// <summary>
        /// Settable string forwarded unchanged.
        /// </summary>
        public override string ManagerName
        {
            get
            {
                return Item.ManagerName;
            }

            set
            {
                Item.ManagerName = value;
            }
        }

        /// <summary>
        /// Returns the underlying MAPI object as a plain object with no cast or wrapping. Dispose
        /// does not release it.
        /// </summary>
        public override object MAPIOBJECT
        {
            get
            {
                return Item.MAPIOBJECT;
            }
        }

        /// <summary>
        /// The settable counterpart of the read-only DownloadState. The OlRemoteStatus value is
        /// forwarded unchecked.
        /// </summary>
        public override OlRemoteStatus MarkForDownload
        {
            get
            {
                return Item.MarkForDownload;
            }

            set
            {
                Item.MarkForDownload = value;
            }
        }

        public override string MiddleName
        {
            get
            {
                return Item.MiddleName;
            }

            set
            {
                Item.MiddleName = value;
            }
        }

        /// <summary>
        /// Mileage is a string, not a number, so no arithmetic or parsing happens here.
        /// </summary>
        public override string Mileage
        {
            get
            {
                return Item.Mileage;
            }

            set
            {
                Item.Mileage = value;
            }
        }

        public override string MobileTelephoneNumber
        {
            get
            {
                return Item.MobileTelephoneNumber;
            }

            set
            {
                Item.MobileTelephoneNumber = value;
            }
        }

        /// <summary>
        /// The two NetMeeting fields are independent settable strings.
        /// </summary>
        public override string NetMeetingAlias
        {
            get
            {
                return Item.NetMeetingAlias;
            }

            set
            {
                Item.NetMeetingAlias = value;
            }
        }

        public override string NetMeetingServer
        {
            get
            {
                return Item.NetMeetingServer;
            }

            set
            {
                Item.NetMeetingServer = value;
            }
        }

        public override string NickName
        {
            get
            {
                return Item.NickName;
            }

            set
            {
                Item.NickName = value;
            }
        }

        /// <summary>
        /// Bool forwarded in both directions with no side effects in the wrapper.
        /// </summary>
        public override bool NoAging
        {
            get
            {
                return Item.NoAging;
            }

            set
            {
                Item.NoAging = value;
            }
        }

        public override string OfficeLocation
        {
            get
            {
                return Item.OfficeLocation;
            }

            set
            {
                Item.OfficeLocation = value;
            }
        }

        /// <summary>
        /// The organizational and government ID numbers are stored as strings, so leading zeros and
        /// separators are kept as written.
        /// </summary>
        public override string OrganizationalIDNumber
        {
            get
            {
                return Item.OrganizationalIDNumber;
            }

            set
            {
                Item.OrganizationalIDNumber = value;
            }
        }

        /// <summary>
        /// The other address group has the same separate forwarding as the business, home and
        /// mailing groups.
        /// </summary>
        public override string OtherAddress
        {
            get
            {
                return Item.OtherAddress;
            }

            set
            {
                Item.OtherAddress = value;
            }
        }

        public override string OtherAddressCity
        {
            get
            {
                return Item.OtherAddressCity;
            }

            set
            {
                Item.OtherAddressCity = value;
            }
        }

        public override string OtherAddressCountry
        {
            get
            {
                return Item.OtherAddressCountry;
            }

            set
            {
                Item.OtherAddressCountry = value;
            }
        }

        public override string OtherAddressPostalCode
        {
            get
            {
                return Item.OtherAddressPostalCode;
            }

            set
            {
                Item.OtherAddressPostalCode = value;
            }
        }

        public override string OtherAddressPostOfficeBox
        {
            get
            {
                return Item.OtherAddressPostOfficeBox;
            }

            set
            {
                Item.OtherAddressPostOfficeBox = value;
            }
        }

        public override string OtherAddressState
        {
            get
            {
                return Item.OtherAddressState;
            }

            set
            {
                Item.OtherAddressState = value;
            }
        }

        public override string OtherAddressStreet
        {
            get
            {
                return Item.OtherAddressStreet;
            }

            set
            {
                Item.OtherAddressStreet = value;
            }
        }

        public override string OtherFaxNumber
        {
            get
            {
                return Item.OtherFaxNumber;
            }

            set
            {
                Item.OtherFaxNumber = value;
            }
        }

        public override string OtherTelephoneNumber
        {
            get
            {
                return Item.OtherTelephoneNumber;
            }

            set
            {
                Item.OtherTelephoneNumber = value;
            }
        }

        /// <summary>
        /// Numeric form of the version, as an int. OutlookVersion above returns text instead.
        /// </summary>
        public override int OutlookInternalVersion
        {
            get
            {
                return Item.OutlookInternalVersion;
            }
        }

        public override string PagerNumber
        {
            get
            {
                return Item.PagerNumber;
            }

            set
            {
                Item.PagerNumber = value;
            }
        }

        /// <summary>
        /// Returns the item's parent as an untyped object, so callers must cast it. Dispose does
        /// not release it.
        /// </summary>
        public override object Parent
        {
            get
            {
                return Item.Parent;
            }
        }

        public override string PersonalHomePage
        {
            get
            {
                return Item.PersonalHomePage;
            }

            set
            {
                Item.PersonalHomePage = value;
            }
        }

        public override string PrimaryTelephoneNumber
        {
            get
            {
                return Item.PrimaryTelephoneNumber;
            }

            set
            {
                Item.PrimaryTelephoneNumber = value;
            }
        }

        public override string Profession
        {
            get
            {
                return Item.Profession;
            }

            set
            {
                Item.Profession = value;
            }
        }

        /// <summary>
        /// Returns Outlook's property accessor object for the item, live on each read.
        /// </summary>
        public override PropertyAccessor PropertyAccessor
        {
            get
            {
                return Item.PropertyAccessor;
            }
        }

        public override string RadioTelephoneNumber
        {
            get
            {
                return Item.RadioTelephoneNumber;
            }

            set
            {
                Item.RadioTelephoneNumber = value;
            }
        }

        public override string ReferredBy
        {
            get
            {
                return Item.ReferredBy;
            }

            set
            {
                Item.ReferredBy = value;
            }
        }

        /// <summary>
        /// The four reminder settings plus ReminderTime are independent. Setting ReminderTime does
        /// not turn on ReminderSet through this wrapper.
        /// </summary>
        public override bool ReminderOverrideDefault
        {
            get
            {
                return Item.ReminderOverrideDefault;
            }

            set
            {
                Item.ReminderOverrideDefault = value;
            }
        }

        public override bool ReminderPlaySound
        {
            get
            {
                return Item.ReminderPlaySound;
            }

            set
            {
                Item.ReminderPlaySound = value;
            }
        }

        public override bool ReminderSet
        {
            get
            {
                return Item.ReminderSet;
            }

            set
            {
                Item.ReminderSet = value;
            }
        }

        public override string ReminderSoundFile
        {
            get
            {
                return Item.ReminderSoundFile;
            }

            set
            {
                Item.ReminderSoundFile = value;
            }
        }

        public override DateTime ReminderTime
        {
            get
            {
                return Item.ReminderTime;
            }

            set
            {
                Item.ReminderTime = value;
            }
        }

        /// <summary>
        /// Typed as object in both directions. Whatever Outlook returns is handed back, and
        /// whatever is assigned is passed on with no conversion.
        /// </summary>
        public override object RTFBody
        {
            get
            {
                return Item.RTFBody;
            }

            set
            {
                Item.RTFBody = value;
            }
        }

        /// <summary>
        /// Read-only. Setters in this region change the item in memory, and calling Save is what
        /// brings this back to a saved state.
        /// </summary>
        public override bool Saved
        {
            get
            {
                return Item.Saved;
            }
        }

        /// <summary>
        /// The OlMailingAddress value is forwarded unchecked. It picks one of the address groups
        /// above.
        /// </summary>
        public override OlMailingAddress SelectedMailingAddress
        {
            get
            {
                return Item.SelectedMailingAddress;
            }

            set
            {
                Item.SelectedMailingAddress = value;
            }
        }

        /// <summary>
        /// The OlSensitivity enum value is forwarded unchecked, in both directions.
        /// </summary>
        public override OlSensitivity Sensitivity
        {
            get
            {
                return Item.Sensitivity;
            }

            set
            {
                Item.Sensitivity = value;
            }
        }

        /// <summary>
        /// Returns the Outlook NameSpace session object. As with Application, this reference is not
        /// released by Dispose.
        /// </summary>
        public override NameSpace Session
        {
            get
            {
                return Item.Session;
            }
        }

        public override string Spouse
        {
            get
            {
                return Item.Spouse;
            }

            set
            {
                Item.Spouse = value;
            }
        }

        public override string Suffix
        {
            get
            {
                return Item.Suffix;
            }

            set
            {
                Item.Suffix = value;
            }
        }

        /// <summary>
        /// The task date and subject properties work with MarkAsTask and ClearTaskFlag below. The
        /// wrapper writes them directly and does not check that due date, start date and completion
        /// date are in order.
        /// </summary>
        public override DateTime TaskCompletedDate
        {
            get
            {
                return Item.TaskCompletedDate;
            }

            set
            {
                Item.TaskCompletedDate = value;
            }
        }

        public override DateTime TaskDueDate
        {
            get
            {
                return Item.TaskDueDate;
            }

            set
            {
                Item.TaskDueDate = value;
            }
        }

        public override DateTime TaskStartDate
        {
            get
            {
                return Item.TaskStartDate;
            }

            set
            {
                Item.TaskStartDate = value;
            }
        }

        public override string TaskSubject
        {
            get
            {
                return Item.TaskSubject;
            }

            set
            {
                Item.TaskSubject = value;
            }
        }

        public override string TelexNumber
        {
            get
            {
                return Item.TelexNumber;
            }

            set
            {
                Item.TelexNumber = value;
            }
        }

        public override string Title
        {
            get
            {
                return Item.Title;
            }

            set
            {
                Item.Title = value;
            }
        }

        /// <summary>
        /// A DateTime used as an ordering value, forwarded like the other dates.
        /// </summary>
        public override DateTime ToDoTaskOrdinal
        {
            get
            {
                return Item.ToDoTaskOrdinal;
            }

            set
            {
                Item.ToDoTaskOrdinal = value;
            }
        }

        public override string TTYTDDTelephoneNumber
        {
            get
            {
                return Item.TTYTDDTelephoneNumber;
            }

            set
            {
                Item.TTYTDDTelephoneNumber = value;
            }
        }

        /// <summary>
        /// Settable read state, a plain bool passed through.
        /// </summary>
        public override bool UnRead
        {
            get
            {
                return Item.UnRead;
            }

            set
            {
                Item.UnRead = value;
            }
        }

        /// <summary>
        /// User1 to User4 are four independent free-text slots, stored exactly as given.
        /// </summary>
        public override string User1
        {
            get
            {
                return Item.User1;
            }

            set
            {
                Item.User1 = value;
            }
        }

        public override string User2
        {
            get
            {
                return Item.User2;
            }

            set
            {
                Item.User2 = value;
            }
        }

        public override string User3
        {
            get
            {
                return Item.User3;
            }

            set
            {
                Item.User3 = value;
            }
        }

        public override string User4
        {
            get
            {
                return Item.User4;
            }

            set
            {
                Item.User4 = value;
            }
        }

        /// <summary>
        /// The certificate is exchanged as a string with no decoding or validation in the wrapper.
        /// </summary>
        public override string UserCertificate
        {
            get
            {
                return Item.UserCertificate;
            }

            set
            {
                Item.UserCertificate = value;
            }
        }

        /// <summary>
        /// The user-defined property collection. Item_CustomPropertyChange reports changes made
        /// through it.
        /// </summary>
        public override UserProperties UserProperties
        {
            get
            {
                return Item.UserProperties;
            }
        }

        public override string WebPage
        {
            get
            {
                return Item.WebPage;
            }

            set
            {
                Item.WebPage = value;
            }
        }

        /// <summary>
        /// The three Yomi fields are plain settable strings, kept separate from CompanyName,
        /// FirstName and LastName.
        /// </summary>
        public override string YomiCompanyName
        {
            get
            {
                return Item.YomiCompanyName;
            }

            set
            {
                Item.YomiCompanyName = value;
            }
        }

        public override string YomiFirstName
        {
            get
            {
                return Item.YomiFirstName;
            }

            set
            {
                Item.YomiFirstName = value;
            }
        }

        public override string YomiLastName
        {
            get
            {
                return Item.YomiLastName;
            }

            set
            {
                Item.YomiLastName = value;
            }
        }

        #endregion

        #region "Methods"

        /// <summary>
        /// Path goes to Outlook as given, with no check here that the file exists. Any failure
        /// surfaces as the exception Outlook raises.
        /// </summary>
        public override void AddBusinessCardLogoPicture(string Path)
        {
            Item.AddBusinessCardLogoPicture(Path);
        }

        /// <summary>
        /// Adds a picture from Path, after which HasPicture reflects the change. Errors come from
        /// Outlook, not from the wrapper.
        /// </summary>
        public override void AddPicture(string Path)
        {
            Item.AddPicture(Path);
        }

        /// <summary>
        /// Clears the task marking set by MarkAsTask, which changes what IsMarkedAsTask reports.
        /// </summary>
        public override void ClearTaskFlag()
        {
            Item.ClearTaskFlag();
        }

        /// <summary>
        /// Closing the item does not dispose this wrapper. Item still holds the same COM reference,
        /// and Dispose must still be called to detach events and release it.
        /// </summary>
        public override void Close(OlInspectorClose SaveMode)
        {
            Item.Close(SaveMode);
        }

        /// <summary>
        /// Returns Outlook's copy as a plain object. It is not wrapped, and it is not released by
        /// this wrapper's Dispose.
        /// </summary>
        public override object Copy()
        {
            return Item.Copy();
        }

        /// <summary>
        /// Deletes the item in Outlook but leaves Item pointing at the same COM object. The wrapper
        /// still needs Dispose to release it.
        /// </summary>
        public override void Delete()
        {
            Item.Delete();
        }

        /// <summary>
        /// Modal is forwarded unchanged, null included. Only SaveAs below maps a null optional
        /// argument to Type.Missing.
        /// </summary>
        public override void Display(object Modal = null)
        {
            Item.Display(Modal);
        }

        /// <summary>
        /// Both forwarding methods return a new MailItem COM object that is not wrapped. The caller
        /// owns it and must release it.
        /// </summary>
        public override MailItem ForwardAsBusinessCard()
        {
            return Item.ForwardAsBusinessCard();
        }

        public override MailItem ForwardAsVcard()
        {
            return Item.ForwardAsVcard();
        }

        /// <summary>
        /// Returns the Conversation object Outlook gives for the item, or whatever it returns when
        /// there is none, with no checks added.
        /// </summary>
        public override Conversation GetConversation()
        {
            return Item.GetConversation();
        }

        /// <summary>
        /// The OlMarkInterval value is passed on unchecked. Afterwards IsMarkedAsTask and the Task
        /// properties reflect the mark.
        /// </summary>
        public override void MarkAsTask(OlMarkInterval MarkInterval)
        {
            Item.MarkAsTask(MarkInterval);
        }

        /// <summary>
        /// Returns the result of Outlook's Move. Item is not reassigned, so after a move this
        /// wrapper still refers to the object it held before.
        /// </summary>
        public override object Move(MAPIFolder DestFldr)
        {
            return Item.Move(DestFldr);            
        }

        /// <summary>
        /// Sends the item to print through Outlook. The wrapper adds nothing.
        /// </summary>
        public override void PrintOut()
        {
            Item.PrintOut();
        }

        /// <summary>
        /// Removes the contact picture, so HasPicture changes. RemovePicture and AddPicture are the
        /// only members here that alter it.
        /// </summary>
        public override void RemovePicture()
        {
            Item.RemovePicture();
        }

        /// <summary>
        /// Resets the business card, which affects BusinessCardLayoutXml and the related card
        /// properties Outlook maintains.
        /// </summary>
        public override void ResetBusinessCard()
        {
            Item.ResetBusinessCard();
        }

        /// <summary>
        /// Stores all changes made through the setters above. Without it, those changes stay only
        /// in the item in memory.
        /// </summary>
        public override void Save()
        {
            Item.Save();
        }

        /// <summary>
        /// The parameter named Type hides System.Type inside this method, which is why the fully
        /// qualified name is used below.
        /// </summary>
        public override void SaveAs(string Path, object Type = null)
        {
            // A null Type means the caller did not choose a format. For example, SaveAs(path)
            // arrives here with Type null and goes to the first branch.
            if(Type == null)
            {
                // Type.Missing tells COM interop that the optional argument was omitted, so
                // Outlook applies its own default format instead of receiving a null it would have
                // to interpret.
                Item.SaveAs(Path, Type: System.Type.Missing);
            }
            else
            {
                // A caller-supplied value, such as an OlSaveAsType member boxed as object, is
                // passed through without a check.
                Item.SaveAs(Path, Type);
            }
        }

        /// <summary>
        /// Writes the card image to Path. No check is made here that the path exists or can be
        /// written.
        /// </summary>
        public override void SaveBusinessCardImage(string Path)
        {
            Item.SaveBusinessCardImage(Path);
        }

        /// <summary>
        /// These Show methods open Outlook dialogs for the item, so they need a running Outlook
        /// session and do nothing beyond forwarding.
        /// </summary>
        public override void ShowBusinessCardEditor()
        {
            Item.ShowBusinessCardEditor();
        }

        public override void ShowCategoriesDialog()
        {
            Item.ShowCategoriesDialog();
        }

        /// <summary>
        /// The OlContactPhoneNumber value picks which phone field the dialog checks, and it is
        /// forwarded unchecked.
        /// </summary>
        public override void ShowCheckPhoneDialog(OlContactPhoneNumber PhoneNumber)
        {
            Item.ShowCheckPhoneDialog(PhoneNumber);
        }

        #endregion

        #region "Events"

        /// <summary>
        /// Field-like events, overriding declarations on the base type. Each is null while it has
        /// no subscribers, which is exactly what the null tests in the Item_ handlers check. Each
        /// one is raised only by its matching Item_ handler.
        /// </summary>
        public override event ItemEvents_10_AfterWriteEventHandler AfterWrite;
        public override event ItemEvents_10_AttachmentAddEventHandler AttachmentAdd;
        public override event ItemEvents_10_AttachmentReadEventHandler AttachmentRead;
        public override event ItemEvents_10_AttachmentRemoveEventHandler AttachmentRemove;
        public override event ItemEvents_10_BeforeAttachmentAddEventHandler BeforeAttachmentAdd;
        public override event ItemEvents_10_BeforeAttachmentPreviewEventHandler BeforeAttachmentPreview;
        public override event ItemEvents_10_BeforeAttachmentReadEventHandler BeforeAttachmentRead;
        public override event ItemEvents_10_BeforeAttachmentSaveEventHandler BeforeAttachmentSave;
        public override event ItemEvents_10_BeforeAttachmentWriteToTempFileEventHandler BeforeAttachmentWriteToTempFile;
        public override event ItemEvents_10_BeforeAutoSaveEventHandler BeforeAutoSave;
        public override event ItemEvents_10_BeforeCheckNamesEventHandler BeforeCheckNames;
        public override event ItemEvents_10_BeforeDeleteEventHandler BeforeDelete;
        public override event ItemEvents_10_BeforeReadEventHandler BeforeRead;
        public override event ItemEvents_10_CustomActionEventHandler CustomAction;
        /// <summary>
        /// Named ForwardItem rather than Forward. Item_Forward is the handler that raises it.
        /// </summary>
        public override event ItemEvents_10_ForwardEventHandler ForwardItem;
        public override event ItemEvents_10_CustomPropertyChangeEventHandler CustomPropertyChange;
        public override event ItemEvents_10_OpenEventHandler Open;
        public override event ItemEvents_10_PropertyChangeEventHandler PropertyChange;
        public override event ItemEvents_10_ReadEventHandler Read;
        /// <summary>
        /// ReplyAllItem and ReplyItem below are raised by Item_ReplyAll and Item_Reply. Both keep
        /// the Item suffix that the handler names leave out.
        /// </summary>
        public override event ItemEvents_10_ReplyAllEventHandler ReplyAllItem;
        public override event ItemEvents_10_ReplyEventHandler ReplyItem;
        public override event ItemEvents_10_UnloadEventHandler Unload;
        public override event ItemEvents_10_WriteEventHandler Write;

        #endregion

        #region "Disposable"

        protected override void Dispose(bool disposing)
        {
            // On the finalizer thread (disposing false) the item and its events are managed objects that may be gone;
            // after a first Dispose, Item is null and there is nothing left to detach or release.
            if (!disposing || Item == null) { base.Dispose(disposing); return; }
            // Runs while Item still refers to the contact, so anything UnRegisterEvents needs from
            // Item is still there. After the lines below, Item is null.
            UnRegisterEvents();
            // The base type's cleanup runs after the events are detached and before the COM object
            // is released.
            base.Dispose(disposing);
            // Decrements the reference count on the runtime callable wrapper. That wrapper is the
            // same object the constructor stored, so if the count reaches zero, the caller's own
            // ContactItem reference also becomes unusable.
            Marshal.ReleaseComObject(Item);
            // Clearing Item is what makes a second Dispose take the early return. From here on,
            // any property or method that touches Item throws NullReferenceException.
            Item = null;
        }
        #endregion
    }
}
