/*
 * Wraps an Outlook PostItem behind the OutlookMessageItemWrapper base type, overriding its events,
 * properties and methods. Nearly every member passes straight through to the wrapped COM object,
 * while Forward and Reply hand their results to OutlookMessageItemFactory so callers get wrappers
 * back. The private Item_ handlers match the item's event signatures and re-raise each one on the
 * wrapper's public event of the same name. The constructor calls RegisterEvents; Dispose calls
 * UnRegisterEvents before releasing the COM object and clearing Item.
 */
using Microsoft.Office.Interop.Outlook;
using System;

namespace OutlookMessageWrapper
{
    partial class OutlookPostItem : OutlookMessageItemWrapper
    {
        /// <summary>
        /// The wrapped COM object that every member below reads from or calls into. Dispose
        /// null-checks it to tell a first call from a repeated one, so assigning it from outside
        /// also changes what Dispose will release.
        /// </summary>
        public PostItem Item { get; set; }
        /// <summary>
        /// RegisterEvents runs as soon as the item is stored, so events are live once the wrapper
        /// exists; the matching UnRegisterEvents call is made only from Dispose.
        /// </summary>
        public OutlookPostItem(PostItem olPost)
        {
            this.Item = olPost;
            RegisterEvents();
        }

        /// <summary>
        /// Each public event is raised only by the private Item_ handler whose name matches.
        /// ReplyAllItem and SendItem carry those names in place of Outlook's ReplyAll and Send.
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
        public override event ItemEvents_10_CustomPropertyChangeEventHandler CustomPropertyChange;
        public override event ItemEvents_10_OpenEventHandler Open;
        public override event ItemEvents_10_PropertyChangeEventHandler PropertyChange;
        public override event ItemEvents_10_ReadEventHandler Read;
        public override event ItemEvents_10_ReplyAllEventHandler ReplyAllItem;
        public override event ItemEvents_10_SendEventHandler SendItem;
        public override event ItemEvents_10_UnloadEventHandler Unload;
        public override event ItemEvents_10_WriteEventHandler Write;

        /// <summary>
        /// Every handler checks for subscribers first, because invoking an event with no handlers
        /// would throw NullReferenceException. Cancel is passed by reference, so a subscriber that
        /// sets it to true sends that value back through the item's event, and Outlook cancels the
        /// write.
        /// </summary>
        private void Item_Write(ref bool Cancel)
        {
            if (Write != null)
                Write(ref Cancel);
        }

        /// <summary>
        /// Forwards the send event; a subscriber setting Cancel to true stops the send.
        /// </summary>
        private void Item_SendItem(ref bool Cancel)
        {
            if (SendItem != null)
                SendItem(ref Cancel);
        }

        /// <summary>
        /// Response is the reply item that Outlook created, passed through unchanged as an object.
        /// </summary>
        private void Item_ReplyAllItem(object Response, ref bool Cancel)
        {
            if (ReplyAllItem != null)
                ReplyAllItem(Response, ref Cancel);
        }

        /// <summary>
        /// Handlers without a Cancel parameter only notify subscribers and cannot stop the action.
        /// </summary>
        private void Item_Unload()
        {
            if (Unload != null)
                Unload();
        }

        private void Item_Read()
        {
            if (Read != null)
                Read();
        }

        /// <summary>
        /// Name is the name of the built-in property that changed; custom properties arrive through
        /// Item_CustomPropertyChange instead.
        /// </summary>
        private void Item_PropertyChange(string Name)
        {
            if (PropertyChange != null)
                PropertyChange(Name);
        }

        private void Item_Open(ref bool Cancel)
        {
            if (Open != null)
                Open(ref Cancel);
        }

        private void Item_CustomPropertyChange(string Name)
        {
            if (CustomPropertyChange != null)
                CustomPropertyChange(Name);
        }

        /// <summary>
        /// Action and Response come from Outlook as plain objects and reach subscribers without
        /// conversion.
        /// </summary>
        private void Item_CustomAction(object Action, object Response, ref bool Cancel)
        {
            if (CustomAction != null)
                CustomAction(Action, Response, ref Cancel);
        }

        private void Item_BeforeRead()
        {
            if (BeforeRead != null)
                BeforeRead();
        }

        /// <summary>
        /// The parameter named Item shadows the wrapper's Item property, so within this method Item
        /// means the object being deleted, not the wrapped PostItem.
        /// </summary>
        private void Item_BeforeDelete(object Item, ref bool Cancel)
        {
            if (BeforeDelete != null)
                BeforeDelete(Item, ref Cancel);
        }

        private void Item_BeforeCheckNames(ref bool Cancel)
        {
            if (BeforeCheckNames != null)
                BeforeCheckNames(ref Cancel);
        }

        private void Item_BeforeAutoSave(ref bool Cancel)
        {
            if (BeforeAutoSave != null)
                BeforeAutoSave(ref Cancel);
        }

        /// <summary>
        /// The attachment handlers below all pass Outlook's Attachment object straight through; the
        /// Before ones also pass Cancel by reference so a subscriber can block that step.
        /// </summary>
        private void Item_BeforeAttachmentWriteToTempFile(Attachment Attachment, ref bool Cancel)
        {
            if (BeforeAttachmentWriteToTempFile != null)
                BeforeAttachmentWriteToTempFile(Attachment, ref Cancel);
        }

        private void Item_BeforeAttachmentSave(Attachment Attachment, ref bool Cancel)
        {
            if (BeforeAttachmentSave != null)
                BeforeAttachmentSave(Attachment, ref Cancel);
        }

        private void Item_BeforeAttachmentRead(Attachment Attachment, ref bool Cancel)
        {
            if (BeforeAttachmentRead != null)
                BeforeAttachmentRead(Attachment, ref Cancel);
        }

        private void Item_BeforeAttachmentPreview(Attachment Attachment, ref bool Cancel)
        {
            if (BeforeAttachmentPreview != null)
                BeforeAttachmentPreview(Attachment, ref Cancel);
        }

        private void Item_BeforeAttachmentAdd(Attachment Attachment, ref bool Cancel)
        {
            if (BeforeAttachmentAdd != null)
                BeforeAttachmentAdd(Attachment, ref Cancel);
        }

        /// <summary>
        /// Notification only; the attachment is already removed when this runs.
        /// </summary>
        private void Item_AttachmentRemove(Attachment Attachment)
        {
            if (AttachmentRemove != null)
                AttachmentRemove(Attachment);
        }

        private void Item_AttachmentRead(Attachment Attachment)
        {
            if (AttachmentRead != null)
                AttachmentRead(Attachment);
        }

        private void Item_AttachmentAdd(Attachment Attachment)
        {
            if (AttachmentAdd != null)
                AttachmentAdd(Attachment);
        }
        /// <summary>
        /// Raised after a save finishes, so no Cancel is offered.
        /// </summary>
        private void Item_AfterWrite()
        {
            if (AfterWrite != null)
                AfterWrite();
        }
        /// <summary>
        /// Properties are not cached: each get or set is a fresh call on the COM object, so reads
        /// always show the item's current state and throw once Dispose has cleared Item.
        /// </summary>
        public override string Subject { get => Item.Subject; set => Item.Subject = value; }
        public override string EntryID => Item.EntryID;
        public override string MessageClass { get => Item.MessageClass; set => Item.MessageClass = value; }
        public override string OutlookVersion => Item.OutlookVersion;

        public override string Body { get => Item.Body; set => Item.Body = value; }
        public override int Size => Item.Size;

        public override DateTime CreationTime => Item.CreationTime;

        public override DateTime LastModificationTime => Item.LastModificationTime;

        /// <summary>
        /// Properties that return COM objects, such as Application, Actions and Attachments, return
        /// Outlook's objects themselves, not wrappers, so the caller is responsible for releasing
        /// them.
        /// </summary>
        public override Application Application => Item.Application;

        public override Actions Actions => Item.Actions;

        public override Attachments Attachments => Item.Attachments;

        public override bool AutoResolvedWinner => Item.AutoResolvedWinner;

        public override string BillingInformation { get => Item.BillingInformation; set => Item.BillingInformation = value; }
        public override OlBodyFormat BodyFormat { get => Item.BodyFormat; set => Item.BodyFormat = value; }
        public override string Categories { get => Item.Categories; set => Item.Categories = value; }
        public override OlObjectClass Class => Item.Class;

        public override string Companies { get => Item.Companies; set => Item.Companies = value; }
        public override Conflicts Conflicts => Item.Conflicts;

        public override string ConversationID => Item.ConversationID;

        public override string ConversationIndex => Item.ConversationIndex;

        public override string ConversationTopic => Item.ConversationTopic;

        public override OlDownloadState DownloadState => Item.DownloadState;

        public override DateTime ExpiryTime { get => Item.ExpiryTime; set => Item.ExpiryTime = value; }
        public override FormDescription FormDescription => Item.FormDescription;

        /// <summary>
        /// Exposed as a property with the same name as Outlook's GetInspector member.
        /// </summary>
        public override Inspector GetInspector => Item.GetInspector;

        public override string HTMLBody { get => Item.HTMLBody; set => Item.HTMLBody = value; }
        public override OlImportance Importance { get => Item.Importance; set => Item.Importance = value; }
        public override int InternetCodepage { get => Item.InternetCodepage; set => Item.InternetCodepage = value; }
        public override bool IsConflict => Item.IsConflict;

        public override bool IsMarkedAsTask => Item.IsMarkedAsTask;

        public override ItemProperties ItemProperties => Item.ItemProperties;

        public override Links Links => Item.Links;

        /// <summary>
        /// Returns the underlying MAPI object as an untyped object, exactly as Outlook supplies it.
        /// </summary>
        public override object MAPIOBJECT => Item.MAPIOBJECT;

        public override OlRemoteStatus MarkForDownload { get => Item.MarkForDownload; set => Item.MarkForDownload = value; }
        public override string Mileage { get => Item.Mileage; set => Item.Mileage = value; }
        public override bool NoAging { get => Item.NoAging; set => Item.NoAging = value; }
        public override int OutlookInternalVersion => Item.OutlookInternalVersion;

        public override object Parent => Item.Parent;

        public override PropertyAccessor PropertyAccessor => Item.PropertyAccessor;

        public override DateTime ReceivedTime => Item.ReceivedTime;

        public override bool ReminderOverrideDefault { get => Item.ReminderOverrideDefault; set => Item.ReminderOverrideDefault = value; }
        public override bool ReminderPlaySound { get => Item.ReminderPlaySound; set => Item.ReminderPlaySound = value; }
        public override bool ReminderSet { get => Item.ReminderSet; set => Item.ReminderSet = value; }
        public override string ReminderSoundFile { get => Item.ReminderSoundFile; set => Item.ReminderSoundFile = value; }
        public override DateTime ReminderTime { get => Item.ReminderTime; set => Item.ReminderTime = value; }
        /// <summary>
        /// RTFBody is typed object because Outlook returns the RTF content as a byte array wrapped
        /// in an object.
        /// </summary>
        public override object RTFBody { get => Item.RTFBody; set => Item.RTFBody = value; }
        public override bool Saved => Item.Saved;

        public override string SenderEmailAddress => Item.SenderEmailAddress;

        public override string SenderEmailType => Item.SenderEmailType;

        public override string SenderName => Item.SenderName;

        public override OlSensitivity Sensitivity { get => Item.Sensitivity; set => Item.Sensitivity = value; }
        public override DateTime SentOn => Item.SentOn;

        public override NameSpace Session => Item.Session;

        public override DateTime TaskCompletedDate { get => Item.TaskCompletedDate; set => Item.TaskCompletedDate = value; }
        public override DateTime TaskDueDate { get => Item.TaskDueDate; set => Item.TaskDueDate = value; }
        public override DateTime TaskStartDate { get => Item.TaskStartDate; set => Item.TaskStartDate = value; }
        public override string TaskSubject { get => Item.TaskSubject; set => Item.TaskSubject = value; }
        public override DateTime ToDoTaskOrdinal { get => Item.ToDoTaskOrdinal; set => Item.ToDoTaskOrdinal = value; }
        public override bool UnRead { get => Item.UnRead; set => Item.UnRead = value; }
        public override UserProperties UserProperties => Item.UserProperties;

        /// <summary>
        /// Each method below makes a single call on the wrapped item, adding no checks or state of
        /// its own.
        /// </summary>
        public override void ClearConversationIndex()
        {
            Item.ClearConversationIndex();
        }

        public override void ClearTaskFlag()
        {
            Item.ClearTaskFlag();
        }

        public override void Close(OlInspectorClose SaveMode)
        {
            Item.Close(SaveMode);
        }

        /// <summary>
        /// Unlike Forward and Reply, the copy comes back as Outlook's raw object, not as a wrapper.
        /// </summary>
        public override object Copy()
            => Item.Copy();

        public override void Delete()
        {
            Item.Delete();
        }

        /// <summary>
        /// A null Modal is passed through as is, leaving the choice of modal or modeless display to
        /// Outlook.
        /// </summary>
        public override void Display(object Modal = null)
        {
            Item.Display(Modal);
        }

        /// <summary>
        /// The new item from Item.Forward is handed to the factory, so callers get an
        /// OutlookMessageItemWrapper of whatever type the factory picks for it.
        /// </summary>
        public override OutlookMessageItemWrapper Forward()
            => OutlookMessageItemFactory.GetMessageItem(Item.Forward());

        public override Conversation GetConversation()
            => Item.GetConversation();

        public override void MarkAsTask(OlMarkInterval MarkInterval)
        {
            Item.MarkAsTask(MarkInterval);
        }

        /// <summary>
        /// The moved item comes back as Outlook's raw object, not as a wrapper.
        /// </summary>
        public override object Move(MAPIFolder DestFldr)
           => Item.Move(DestFldr);

        public override void PrintOut()
        {
            Item.PrintOut();
        }

        /// <summary>
        /// Follows the same path as Forward: the reply created by Outlook is wrapped by the factory
        /// before it is returned.
        /// </summary>
        public override OutlookMessageItemWrapper Reply()
        => OutlookMessageItemFactory.GetMessageItem(Item.Reply());
        public override bool SetACLs()
            => Item.SetACLs();

        public override void Post()
        {
            Item.Post();
        }

        public override void Save()
        {
            Item.Save();
        }

        /// <summary>
        /// A null Type calls the one-argument overload so Outlook uses its default format. For
        /// example, SaveAs("post.msg") calls Item.SaveAs("post.msg"), while SaveAs("post.msg",
        /// format) passes both arguments.
        /// </summary>
        public override void SaveAs(string Path, object Type = null)
        {
            if (Type == null)
                Item.SaveAs(Path);
            else Item.SaveAs(Path, Type);
        }

        public override void ShowCategoriesDialog()
        {
            Item.ShowCategoriesDialog();
        }

        protected override void Dispose(bool disposing)
        {
            // On the finalizer thread (disposing false) the item and its events are managed objects that may be gone;
            // after a first Dispose, Item is null and there is nothing left to detach or release.
            if (!disposing || Item == null) { base.Dispose(disposing); return; }
            // Events are detached while Item is still a live COM object; detaching after
            // ReleaseComObject would call into a released object.
            UnRegisterEvents();
            base.Dispose(disposing);
            // Releases this wrapper's hold on the runtime callable wrapper for the item, so the
            // COM object does not stay alive until garbage collection.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(Item);
            // Clearing Item makes any later member call fail with a NullReferenceException instead
            // of reaching a released COM object.
            Item = null;
        }
    }
}
