/*
 * Wraps one Outlook MailItem behind the OutlookMessageItemWrapper base type, so callers can handle
 * mail the same way as the other item kinds the factory produces. Every property passes straight
 * through to the live COM item with no caching, so each read or write is a COM call. The
 * constructor stores the item and then calls RegisterEvents. The private Item_* handlers re-raise
 * item events through the wrapper's own events and pass any ref Cancel flag back to the caller.
 * Forward, Reply and ReplyAll send their new items through OutlookMessageItemFactory, and Dispose
 * detaches events, releases the COM reference and sets Item to null.
 */
using System;
using System.Runtime.InteropServices;
using Outlook = Microsoft.Office.Interop.Outlook;

namespace OutlookMessageWrapper
{
    public partial class OutlookMailItem : OutlookMessageItemWrapper
    {
        /// <summary>
        /// Holds the underlying COM item, and every member below dereferences it. Once Dispose sets
        /// it to null, any property or method call throws NullReferenceException. Assigning a
        /// different item through this setter runs no event registration, because only the
        /// constructor calls RegisterEvents.
        /// </summary>
        public Outlook.MailItem Item { get; set; }

        /// <summary>
        /// The argument is stored without a null check.
        /// </summary>
        public OutlookMailItem(Outlook.MailItem olMail)
        {
            this.Item = olMail;
            // Runs after Item is assigned, so the item is already in place when registration
            // happens. The registration lasts until Dispose calls UnRegisterEvents.
            this.RegisterEvents();
        }

        #region Overrided Events

        /// <summary>
        /// Each override gives this class its own event backing field. Subscribers attach here, and
        /// the matching private Item_* method is the only code in this class that raises it.
        /// </summary>
        public override event Outlook.ItemEvents_10_AfterWriteEventHandler AfterWrite;
        public override event Outlook.ItemEvents_10_AttachmentAddEventHandler AttachmentAdd;
        public override event Outlook.ItemEvents_10_AttachmentReadEventHandler AttachmentRead;
        public override event Outlook.ItemEvents_10_AttachmentRemoveEventHandler AttachmentRemove;
        public override event Outlook.ItemEvents_10_BeforeAttachmentAddEventHandler BeforeAttachmentAdd;
        public override event Outlook.ItemEvents_10_BeforeAttachmentPreviewEventHandler BeforeAttachmentPreview;
        public override event Outlook.ItemEvents_10_BeforeAttachmentReadEventHandler BeforeAttachmentRead;
        public override event Outlook.ItemEvents_10_BeforeAttachmentSaveEventHandler BeforeAttachmentSave;
        public override event Outlook.ItemEvents_10_BeforeAttachmentWriteToTempFileEventHandler BeforeAttachmentWriteToTempFile;
        public override event Outlook.ItemEvents_10_BeforeAutoSaveEventHandler BeforeAutoSave;
        public override event Outlook.ItemEvents_10_BeforeCheckNamesEventHandler BeforeCheckNames;
        public override event Outlook.ItemEvents_10_BeforeDeleteEventHandler BeforeDelete;
        public override event Outlook.ItemEvents_10_BeforeReadEventHandler BeforeRead;
        public override event Outlook.ItemEvents_10_CustomActionEventHandler CustomAction;
        public override event Outlook.ItemEvents_10_CustomPropertyChangeEventHandler CustomPropertyChange;
        public override event Outlook.ItemEvents_10_OpenEventHandler Open;
        public override event Outlook.ItemEvents_10_PropertyChangeEventHandler PropertyChange;
        public override event Outlook.ItemEvents_10_UnloadEventHandler Unload;
        public override event Outlook.ItemEvents_10_WriteEventHandler Write;
        public override event Outlook.ItemEvents_10_ReadEventHandler Read;

        /// <summary>
        /// Each Item_* handler has the signature of the Outlook ItemEvents_10 delegate of the same
        /// name, so it can be attached to the item's events. With no subscriber the call is skipped
        /// and Cancel keeps the value Outlook passed in. A subscriber that sets Cancel to true
        /// hands that value back through the ref argument.
        /// </summary>
        private void Item_Write(ref bool Cancel)
        {
            if (this.Write != null)
                this.Write(ref Cancel);
        }
        /// <summary>
        /// Has no arguments and no Cancel flag, so subscribers are only notified and cannot
        /// influence anything through this call.
        /// </summary>
        private void Item_Unload()
        {
            if (this.Unload != null)
                this.Unload();
        }

        private void Item_Read()
        {
            if (this.Read != null)
                this.Read();
        }

        /// <summary>
        /// Name is forwarded exactly as received, so subscribers compare it against the property
        /// names Outlook reports.
        /// </summary>
        private void Item_PropertyChange(string Name)
        {
            if (this.PropertyChange != null)
                this.PropertyChange(Name);
        }

        /// <summary>
        /// All handlers attached to Open share one ref Cancel variable, so a later subscriber can
        /// reset a true value set by an earlier one. The last write wins.
        /// </summary>
        private void Item_Open(ref bool Cancel)
        {
            if (this.Open != null)
                this.Open(ref Cancel);
        }

        /// <summary>
        /// Mirrors PropertyChange but carries the name of a user-defined property, again passed on
        /// unchanged.
        /// </summary>
        private void Item_CustomPropertyChange(string Name)
        {
            if (this.CustomPropertyChange != null)
                this.CustomPropertyChange(Name);
        }

        /// <summary>
        /// Action and Response are typed object and are passed through untouched, with no casting
        /// or wrapping by this class.
        /// </summary>
        private void Item_CustomAction(object Action, object Response, ref bool Cancel)
        {
            if (this.CustomAction != null)
                this.CustomAction(Action, Response, ref Cancel);
        }

        private void Item_BeforeRead()
        {
            if (this.BeforeRead != null)
                this.BeforeRead();
        }

        /// <summary>
        /// The Item parameter is the item object supplied with the event, not this wrapper, and it
        /// hides the Item property inside this method. It is forwarded as received, together with
        /// the shared Cancel flag.
        /// </summary>
        private void Item_BeforeDelete(object Item, ref bool Cancel)
        {
            if (this.BeforeDelete != null)
                this.BeforeDelete(Item, ref Cancel);
        }

        /// <summary>
        /// As with the other Before* handlers, the only effect is forwarding Cancel, so any veto
        /// comes from subscribers.
        /// </summary>
        private void Item_BeforeCheckNames(ref bool Cancel)
        {
            if (this.BeforeCheckNames != null)
                this.BeforeCheckNames(ref Cancel);
        }

        private void Item_BeforeAutoSave(ref bool Cancel)
        {
            if (this.BeforeAutoSave != null)
                this.BeforeAutoSave(ref Cancel);
        }

        /// <summary>
        /// The attachment handlers pass the raw Outlook.Attachment on; this class neither wraps it
        /// nor releases it. Any release of that COM reference is left to the subscriber.
        /// </summary>
        private void Item_BeforeAttachmentWriteToTempFile(Outlook.Attachment Attachment, ref bool Cancel)
        {
            if (this.BeforeAttachmentWriteToTempFile != null)
                this.BeforeAttachmentWriteToTempFile(Attachment, ref Cancel);
        }

        private void Item_BeforeAttachmentSave(Outlook.Attachment Attachment, ref bool Cancel)
        {
            if (this.BeforeAttachmentSave != null)
                this.BeforeAttachmentSave(Attachment, ref Cancel);
        }

        private void Item_BeforeAttachmentRead(Outlook.Attachment Attachment, ref bool Cancel)
        {
            if (this.BeforeAttachmentRead != null)
                this.BeforeAttachmentRead(Attachment, ref Cancel);
        }

        private void Item_BeforeAttachmentPreview(Outlook.Attachment Attachment, ref bool Cancel)
        {
            if (this.BeforeAttachmentPreview != null)
                this.BeforeAttachmentPreview(Attachment, ref Cancel);
        }

        private void Item_BeforeAttachmentAdd(Outlook.Attachment Attachment, ref bool Cancel)
        {
            if (this.BeforeAttachmentAdd != null)
                this.BeforeAttachmentAdd(Attachment, ref Cancel);
        }

        /// <summary>
        /// Handlers without a Cancel parameter only report that the operation happened and cannot
        /// stop it.
        /// </summary>
        private void Item_AttachmentRemove(Outlook.Attachment Attachment)
        {
            if (this.AttachmentRemove != null)
                this.AttachmentRemove(Attachment);
        }

        private void Item_AttachmentRead(Outlook.Attachment Attachment)
        {
            if (this.AttachmentRead != null)
                this.AttachmentRead(Attachment);
        }

        private void Item_AttachmentAdd(Outlook.Attachment Attachment)
        {
            if (this.AttachmentAdd != null)
                this.AttachmentAdd(Attachment);
        }

        /// <summary>
        /// Takes no arguments and offers no veto. Any cancellation of a save has to happen in a
        /// Write subscriber, before this point.
        /// </summary>
        private void Item_AfterWrite()
        {
            if (this.AfterWrite != null)
                this.AfterWrite();
        }

        #endregion

        #region Properties

        /// <summary>
        /// Each property reads or writes the COM item on every access. Setters change the item but
        /// never call Save, so changes stay unsaved until Save, SaveAs or Send is called.
        /// </summary>
        public override string Subject { get { return this.Item.Subject; } set { this.Item.Subject = value; } }
        /// <summary>
        /// Get-only properties expose values this wrapper only reads, and they have no setter to
        /// override.
        /// </summary>
        public override string EntryID { get { return this.Item.EntryID; } }
        public override string MessageClass { get { return this.Item.MessageClass; } set { this.Item.MessageClass = value; } }
        public override string OutlookVersion { get { return this.Item.OutlookVersion; } }
        public override string Body { get { return this.Item.Body; } set { this.Item.Body = value; } }
        public override int Size { get { return this.Item.Size; } }
        public override DateTime CreationTime { get { return this.Item.CreationTime; } }
        public override DateTime LastModificationTime { get { return this.Item.LastModificationTime; } }
        /// <summary>
        /// Properties that return Outlook objects hand back COM references that this wrapper
        /// neither tracks nor releases. Callers that want those references freed must release them
        /// themselves.
        /// </summary>
        public override Outlook.Application Application { get { return this.Item.Application; } }
        public override Outlook.Actions Actions { get { return this.Item.Actions; } }
        public override bool AlternateRecipientAllowed { get { return this.Item.AlternateRecipientAllowed; } set { this.Item.AlternateRecipientAllowed = value; } }
        public override Outlook.Attachments Attachments { get { return this.Item.Attachments; } }
        public override bool AutoForwarded { get { return this.Item.AutoForwarded; } set { this.Item.AutoForwarded = value; } }
        public override bool AutoResolvedWinner { get { return this.Item.AutoResolvedWinner; } }
        public override string BCC { get { return this.Item.BCC; } set { this.Item.BCC = value; } }
        public override string BillingInformation { get { return this.Item.BillingInformation; } set { this.Item.BillingInformation = value; } }
        public override Outlook.OlBodyFormat BodyFormat { get { return this.Item.BodyFormat; } set { this.Item.BodyFormat = value; } }
        public override string Categories { get { return this.Item.Categories; } set { this.Item.Categories = value; } }
        public override string CC { get { return this.Item.CC; } set { this.Item.CC = value; } }
        public override Outlook.OlObjectClass Class { get { return this.Item.Class; } }
        public override string Companies { get { return this.Item.Companies; } set { this.Item.Companies = value; } }
        public override Outlook.Conflicts Conflicts { get { return this.Item.Conflicts; } }
        public override string ConversationID { get { return this.Item.ConversationID; } }
        public override string ConversationIndex { get { return this.Item.ConversationIndex; } }
        public override string ConversationTopic { get { return this.Item.ConversationTopic; } }
        public override DateTime DeferredDeliveryTime { get { return this.Item.DeferredDeliveryTime; } set { this.Item.DeferredDeliveryTime = value; } }
        public override bool DeleteAfterSubmit { get { return this.Item.DeleteAfterSubmit; } set { this.Item.DeleteAfterSubmit = value; } }
        public override Outlook.OlDownloadState DownloadState { get { return this.Item.DownloadState; } }
        public override bool EnableSharedAttachments { get { return this.Item.EnableSharedAttachments; } set { this.Item.EnableSharedAttachments = value; } }
        public override DateTime ExpiryTime { get { return this.Item.ExpiryTime; } set { this.Item.ExpiryTime = value; } }
        public override DateTime FlagDueBy { get { return this.Item.FlagDueBy; } set { this.Item.FlagDueBy = value; } }
        public override Outlook.OlFlagIcon FlagIcon { get { return this.Item.FlagIcon; } set { this.Item.FlagIcon = value; } }
        public override string FlagRequest { get { return this.Item.FlagRequest; } set { this.Item.FlagRequest = value; } }
        public override Outlook.OlFlagStatus FlagStatus { get { return this.Item.FlagStatus; } set { this.Item.FlagStatus = value; } }
        public override Outlook.FormDescription FormDescription { get { return this.Item.FormDescription; } }
        public override Outlook.Inspector GetInspector { get { return this.Item.GetInspector; } }
        public override bool HasCoverSheet { get { return this.Item.HasCoverSheet; } set { this.Item.HasCoverSheet = value; } }
        public override string HTMLBody { get { return this.Item.HTMLBody; } set { this.Item.HTMLBody = value; } }
        public override Outlook.OlImportance Importance { get { return this.Item.Importance; } set { this.Item.Importance = value; } }
        public override int InternetCodepage { get { return this.Item.InternetCodepage; } set { this.Item.InternetCodepage = value; } }
        public override bool IsConflict { get { return this.Item.IsConflict; } }
        public override bool IsIPFax { get { return this.Item.IsIPFax; } set { this.Item.IsIPFax = value; } }
        public override bool IsMarkedAsTask { get { return this.Item.IsMarkedAsTask; } }
        public override Outlook.ItemProperties ItemProperties { get { return this.Item.ItemProperties; } }
        public override Outlook.Links Links { get { return this.Item.Links; } }
        /// <summary>
        /// Returned as a plain object with no conversion.
        /// </summary>
        public override object MAPIOBJECT { get { return this.Item.MAPIOBJECT; } }
        public override Outlook.OlRemoteStatus MarkForDownload { get { return this.Item.MarkForDownload; } set { this.Item.MarkForDownload = value; } }
        public override string Mileage { get { return this.Item.Mileage; } set { this.Item.Mileage = value; } }
        public override bool NoAging { get { return this.Item.NoAging; } set { this.Item.NoAging = value; } }
        public override bool OriginatorDeliveryReportRequested { get { return this.Item.OriginatorDeliveryReportRequested; } set { this.Item.OriginatorDeliveryReportRequested = value; } }
        public override int OutlookInternalVersion { get { return this.Item.OutlookInternalVersion; } }
        public override object Parent { get { return this.Item.Parent; } }
        public override Outlook.OlPermission Permission { get { return this.Item.Permission; } set { this.Item.Permission = value; } }
        public override Outlook.OlPermissionService PermissionService { get { return this.Item.PermissionService; } set { this.Item.PermissionService = value; } }
        public override string PermissionTemplateGuid { get { return this.Item.PermissionTemplateGuid; } set { this.Item.PermissionTemplateGuid = value; } }
        public override Outlook.PropertyAccessor PropertyAccessor { get { return this.Item.PropertyAccessor; } }
        public override bool ReadReceiptRequested { get { return this.Item.ReadReceiptRequested; } set { this.Item.ReadReceiptRequested = value; } }
        public override string ReceivedByEntryID { get { return this.Item.ReceivedByEntryID; } }
        public override string ReceivedByName { get { return this.Item.ReceivedByName; } }
        public override string ReceivedOnBehalfOfEntryID { get { return this.Item.ReceivedOnBehalfOfEntryID; } }
        public override string ReceivedOnBehalfOfName { get { return this.Item.ReceivedOnBehalfOfName; } }
        public override DateTime ReceivedTime { get { return this.Item.ReceivedTime; } }
        public override bool RecipientReassignmentProhibited { get { return this.Item.RecipientReassignmentProhibited; } set { this.Item.RecipientReassignmentProhibited = value; } }
        public override Outlook.Recipients Recipients { get { return this.Item.Recipients; } }
        public override bool ReminderOverrideDefault { get { return this.Item.ReminderOverrideDefault; } set { this.Item.ReminderOverrideDefault = value; } }
        public override bool ReminderPlaySound { get { return this.Item.ReminderPlaySound; } set { this.Item.ReminderPlaySound = value; } }
        public override bool ReminderSet { get { return this.Item.ReminderSet; } set { this.Item.ReminderSet = value; } }
        public override string ReminderSoundFile { get { return this.Item.ReminderSoundFile; } set { this.Item.ReminderSoundFile = value; } }
        public override DateTime ReminderTime { get { return this.Item.ReminderTime; } set { this.Item.ReminderTime = value; } }
        public override Outlook.OlRemoteStatus RemoteStatus { get { return this.Item.RemoteStatus; } set { this.Item.RemoteStatus = value; } }
        public override string ReplyRecipientNames { get { return this.Item.ReplyRecipientNames; } }
        public override Outlook.Recipients ReplyRecipients { get { return this.Item.ReplyRecipients; } }
        public override DateTime RetentionExpirationDate { get { return this.Item.RetentionExpirationDate; } }
        public override string RetentionPolicyName { get { return this.Item.RetentionPolicyName; } }
        /// <summary>
        /// Typed object and forwarded as is; the wrapper does not interpret the RTF content.
        /// </summary>
        public override object RTFBody { get { return this.Item.RTFBody; } set { this.Item.RTFBody = value; } }
        public override bool Saved { get { return this.Item.Saved; } }
        public override Outlook.MAPIFolder SaveSentMessageFolder { get { return this.Item.SaveSentMessageFolder; } set { this.Item.SaveSentMessageFolder = value; } }
        public override Outlook.AddressEntry Sender { get { return this.Item.Sender; } set { this.Item.Sender = value; } }
        public override string SenderEmailAddress { get { return this.Item.SenderEmailAddress; } }
        public override string SenderEmailType { get { return this.Item.SenderEmailType; } }
        public override string SenderName { get { return this.Item.SenderName; } }
        public override Outlook.Account SendUsingAccount { get { return this.Item.SendUsingAccount; } set { this.Item.SendUsingAccount = value; } }
        public override Outlook.OlSensitivity Sensitivity { get { return this.Item.Sensitivity; } set { this.Item.Sensitivity = value; } }
        public override bool Sent { get { return this.Item.Sent; } }
        public override DateTime SentOn { get { return this.Item.SentOn; } }
        public override string SentOnBehalfOfName { get { return this.Item.SentOnBehalfOfName; } set { this.Item.SentOnBehalfOfName = value; } }
        public override Outlook.NameSpace Session { get { return this.Item.Session; } }
        public override bool Submitted { get { return this.Item.Submitted; } }
        public override DateTime TaskCompletedDate { get { return this.Item.TaskCompletedDate; } set { this.Item.TaskCompletedDate = value; } }
        public override DateTime TaskDueDate { get { return this.Item.TaskDueDate; } set { this.Item.TaskDueDate = value; } }
        public override DateTime TaskStartDate { get { return this.Item.TaskStartDate; } set { this.Item.TaskStartDate = value; } }
        public override string TaskSubject { get { return this.Item.TaskSubject; } set { this.Item.TaskSubject = value; } }
        public override string To { get { return this.Item.To; } set { this.Item.To = value; } }
        public override DateTime ToDoTaskOrdinal { get { return this.Item.ToDoTaskOrdinal; } set { this.Item.ToDoTaskOrdinal = value; } }
        public override bool UnRead { get { return this.Item.UnRead; } set { this.Item.UnRead = value; } }
        public override Outlook.UserProperties UserProperties { get { return this.Item.UserProperties; } }
        public override string VotingOptions { get { return this.Item.VotingOptions; } set { this.Item.VotingOptions = value; } }
        public override string VotingResponse { get { return this.Item.VotingResponse; } set { this.Item.VotingResponse = value; } }

        #endregion

        #region Method

        /// <summary>
        /// These methods pass through to the item. Copy, Move and GetConversation return Outlook
        /// objects unwrapped, while Forward, Reply and ReplyAll return new wrappers.
        /// </summary>
        public override void AddBusinessCard(Outlook.ContactItem contact)
        {
            this.Item.AddBusinessCard(contact);
        }

        public override void ClearConversationIndex()
        {
            this.Item.ClearConversationIndex();
        }

        public override void ClearTaskFlag()
        {
            this.Item.ClearTaskFlag();
        }

        /// <summary>
        /// Closing the inspector does not dispose this wrapper, so Item stays referenced and events
        /// stay registered until Dispose.
        /// </summary>
        public override void Close(Outlook.OlInspectorClose SaveMode)
        {
            this.Item.Close(SaveMode);
        }

        /// <summary>
        /// The copy comes back as a plain object. It is not wrapped, gets no events from this class
        /// and is not released by Dispose.
        /// </summary>
        public override object Copy()
        {
            return this.Item.Copy();
        }

        /// <summary>
        /// After Delete the wrapper still holds Item. Dispose is still needed to detach events and
        /// release the reference.
        /// </summary>
        public override void Delete()
        {
            this.Item.Delete();
        }

        /// <summary>
        /// Modal is handed to Outlook as given, including the null default when the caller omits
        /// it.
        /// </summary>
        public override void Display(object Modal = null)
        {
            this.Item.Display(Modal);
        }

        /// <summary>
        /// The forwarded item is passed through the factory; for a MailItem the factory builds a
        /// new OutlookMailItem that registers its own events. The caller owns that new wrapper and
        /// must dispose it. If the factory does not match the type it returns null.
        /// </summary>
        public override OutlookMessageItemWrapper Forward()
        {
            return OutlookMessageItemFactory.GetMessageItem(this.Item.Forward());
        }

        public override Outlook.Conversation GetConversation()
        {
            return this.Item.GetConversation();
        }

        public override void MarkAsTask(Outlook.OlMarkInterval MarkInterval)
        {
            this.Item.MarkAsTask(MarkInterval);
        }

        /// <summary>
        /// The returned object is not wrapped, and this wrapper keeps its existing Item reference.
        /// </summary>
        public override object Move(Outlook.MAPIFolder DestFldr)
        {
            return this.Item.Move(DestFldr);
        }

        public override void PrintOut()
        {
            this.Item.PrintOut();
        }

        /// <summary>
        /// Follows the same pattern as Forward: the reply draft becomes a new, caller-owned
        /// wrapper, or null if its type is not matched.
        /// </summary>
        public override OutlookMessageItemWrapper Reply()
        {
            return OutlookMessageItemFactory.GetMessageItem(this.Item.Reply());
        }

        /// <summary>
        /// Wrapped in the same way as Reply; only the Outlook call differs.
        /// </summary>
        public override OutlookMessageItemWrapper ReplyAll()
        {
            return OutlookMessageItemFactory.GetMessageItem(this.Item.ReplyAll());
        }

        public override void Save()
        {
            this.Item.Save();
        }

        /// <summary>
        /// When Type is null the one-argument overload is used, so the optional COM argument is
        /// left out rather than passed as null. Any other value is forwarded as the save format.
        /// </summary>
        public override void SaveAs(string Path, object Type = null)
        {
            if (Type == null)
                this.Item.SaveAs(Path);
            else
                this.Item.SaveAs(Path, Type);
        }

        /// <summary>
        /// Sending does not dispose this wrapper. Dispose is still required to detach events and
        /// release Item.
        /// </summary>
        public override void Send()
        {
            this.Item.Send();
        }

        public override void ShowCategoriesDialog()
        {
            this.Item.ShowCategoriesDialog();
        }
        #endregion
        #region IDisposable

        protected override void Dispose(bool disposing)
        {
            // On the finalizer thread (disposing false) the item and its events are managed objects that may be gone;
            // after a first Dispose, Item is null and there is nothing left to detach or release.
            if (!disposing || Item == null) { base.Dispose(disposing); return; }
            // Events are detached while Item still holds a live reference, before the COM object
            // is released and before the field is cleared.
            this.UnRegisterEvents();

            // Runs before the release, so base cleanup still sees a non-null Item.
            base.Dispose(disposing);

            // ReleaseComObject decrements the runtime callable wrapper's count. Any other holder
            // of the same RCW, for example code that read the Item property, will find it unusable
            // afterward.
            Marshal.ReleaseComObject(this.Item);
            // Clearing Item makes any later Dispose call take the early return, so the COM release
            // happens at most once per wrapper.
            this.Item = null;
        }

        #endregion
    }
}
