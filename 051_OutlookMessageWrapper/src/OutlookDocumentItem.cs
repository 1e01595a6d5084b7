/*
 * Adapts an Outlook DocumentItem COM object to the OutlookMessageItemWrapper surface, so callers
 * can treat it like other wrapped items. Every overridden property and method reads from or
 * forwards to the Item reference at the moment of the call, with no caching. The private Item_
 * methods have the ItemEvents_10 handler shapes and relay each notification to the wrapper's own
 * event of the same shape, passing Cancel by reference so subscribers' answers flow back. The
 * constructor stores the item and then calls RegisterEvents; Dispose calls UnRegisterEvents,
 * releases the COM reference and clears Item, which also marks the instance as disposed.
 */
using System;
using System.Runtime.InteropServices;
using Outlook = Microsoft.Office.Interop.Outlook;

namespace OutlookMessageWrapper
{
    partial class OutlookDocumentItem : OutlookMessageItemWrapper
    {
        /// <summary>
        /// The setter is public. Assigning a new item here bypasses the constructor. Assigning null
        /// makes Dispose treat the instance as already disposed, so it skips UnRegisterEvents and
        /// the COM release.
        /// </summary>
        public Outlook.DocumentItem Item { get; set; }

        /// <summary>
        /// A null olDocument is accepted. Every property and method then throws
        /// NullReferenceException on first use, and Dispose skips its cleanup because Item is null.
        /// </summary>
        public OutlookDocumentItem(Outlook.DocumentItem olDocument)
        {
            Item = olDocument;
            // Runs after Item is assigned, so Item is already set when RegisterEvents executes.
            // UnRegisterEvents in Dispose is its counterpart.
            RegisterEvents();
        }

        #region Events
        /// <summary>
        /// Each relay below reads the matching event field and does nothing when no one has
        /// subscribed. Otherwise it invokes every subscriber, in subscription order, with the
        /// arguments it received.
        /// </summary>
        private void Item_ReplyAll(object Response, ref bool Cancel)
        {
            if (ReplyAllItem != null)
            {
                // Cancel is passed by reference through the whole multicast invocation, so each
                // subscriber sees the value left by the one before it, and the last assignment is
                // what returns to the caller. For example, if the first handler sets true and a
                // second sets false, the caller gets false.
                ReplyAllItem(Response, ref Cancel);
            }
        }

        /// <summary>
        /// The wrapper surfaces Outlook's Reply, ReplyAll and Forward notifications under the names
        /// ReplyItem, ReplyAllItem and ForwardItem. The other relays keep Outlook's event names.
        /// </summary>
        private void Item_Reply(object Response, ref bool Cancel)
        {
            if (this.ReplyItem != null)
            {
                ReplyItem(Response, ref Cancel);
            }
        }

        private void Item_Forward(object Forward, ref bool Cancel)
        {
            if (ForwardItem != null)
            {
                ForwardItem(Forward, ref Cancel);
            }
        }

        /// <summary>
        /// Write, BeforeAutoSave and the other Before relays pass Cancel by reference, so a
        /// subscriber can set it to true to ask Outlook to stop the action that raised the event.
        /// </summary>
        private void Item_Write(ref bool Cancel)
        {
            if (this.Write != null)
            {
                this.Write(ref Cancel);
            }
        }

        /// <summary>
        /// Relays without a Cancel parameter, such as Unload, Read and AfterWrite, are
        /// notifications only, and subscribers cannot stop anything through them.
        /// </summary>
        private void Item_Unload()
        {
            if (Unload != null)
            {
                Unload();
            }
        }

        private void Item_Read()
        {
            if (Read != null)
            {
                Read();
            }
        }

        private void Item_PropertyChange(string Name)
        {
            if (PropertyChange != null)
            {
                PropertyChange(Name);
            }
        }

        private void Item_Open(ref bool Cancel)
        {
            if (Open != null)
            {
                Open(ref Cancel);
            }
        }

        private void Item_CustomPropertyChange(string Name)
        {
            if (CustomPropertyChange != null)
            {
                CustomPropertyChange(Name);
            }
        }

        /// <summary>
        /// Action and Response are relayed as untyped objects with no cast or check, so subscribers
        /// decide how to interpret them.
        /// </summary>
        private void Item_CustomAction(object Action, object Response, ref bool Cancel)
        {
            if (CustomAction != null)
            {
                CustomAction(Action, Response, ref Cancel);
            }
        }

        private void Item_BeforeRead()
        {
            if (BeforeRead != null)
            {
                BeforeRead();
            }
        }

        /// <summary>
        /// The parameter named Item hides the Item property within this method, so BeforeDelete
        /// receives the object supplied with the event rather than this.Item.
        /// </summary>
        private void Item_BeforeDelete(object Item, ref bool Cancel)
        {
            if (BeforeDelete != null)
            {
                BeforeDelete(Item, ref Cancel);
            }
        }

        private void Item_BeforeCheckNames(ref bool Cancel)
        {
            if (this.BeforeCheckNames != null)
            {
                BeforeCheckNames(ref Cancel);
            }
        }

        private void Item_BeforeAutoSave(ref bool Cancel)
        {
            if (this.BeforeAutoSave != null)
            {
                BeforeAutoSave(ref Cancel);
            }
        }

        /// <summary>
        /// The attachment relays hand subscribers the same Attachment reference they were given.
        /// This wrapper neither releases it nor keeps it.
        /// </summary>
        private void Item_BeforeAttachmentWriteToTempFile(Microsoft.Office.Interop.Outlook.Attachment Attachment, ref bool Cancel)
        {
            if (this.BeforeAttachmentWriteToTempFile != null)
            {
                BeforeAttachmentWriteToTempFile(Attachment, ref Cancel);
            }
        }

        private void Item_BeforeAttachmentSave(Microsoft.Office.Interop.Outlook.Attachment Attachment, ref bool Cancel)
        {
            if (BeforeAttachmentSave != null)
            {
                BeforeAttachmentSave(Attachment, ref Cancel);
            }
        }

        private void Item_BeforeAttachmentRead(Microsoft.Office.Interop.Outlook.Attachment Attachment, ref bool Cancel)
        {
            if (BeforeAttachmentRead != null)
            {
                BeforeAttachmentRead(Attachment, ref Cancel);
            }
        }

        private void Item_BeforeAttachmentPreview(Microsoft.Office.Interop.Outlook.Attachment Attachment, ref bool Cancel)
        {
            if (BeforeAttachmentPreview != null)
            {
                BeforeAttachmentPreview(Attachment, ref Cancel);
            }
        }

        private void Item_BeforeAttachmentAdd(Microsoft.Office.Interop.Outlook.Attachment Attachment, ref bool Cancel)
        {
            if (BeforeAttachmentAdd != null)
            {
                BeforeAttachmentAdd(Attachment, ref Cancel);
            }
        }

        private void Item_AttachmentRemove(Microsoft.Office.Interop.Outlook.Attachment Attachment)
        {
            if (AttachmentRemove != null)
            {
                AttachmentRemove(Attachment);
            }
        }

        private void Item_AttachmentRead(Microsoft.Office.Interop.Outlook.Attachment Attachment)
        {
            if (AttachmentRead != null)
            {
                AttachmentRead(Attachment);
            }
        }

        private void Item_AttachmentAdd(Microsoft.Office.Interop.Outlook.Attachment Attachment)
        {
            if (AttachmentAdd != null)
            {
                AttachmentAdd(Attachment);
            }
        }

        private void Item_AfterWrite()
        {
            if (AfterWrite != null)
            {
                AfterWrite();
            }
        }
        #endregion

        #region Properties
        /// <summary>
        /// Properties in this region have no backing state of their own. Each get or set goes
        /// straight to the COM item, so values reflect the item at the moment of access, and a
        /// setter changes the item itself.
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
        /// EntryID, OutlookVersion, Size, the timestamps and the other get-only overrides expose no
        /// setter, so through this wrapper they can only be read.
        /// </summary>
        public override string EntryID
        {
            get { return Item.EntryID; }
        }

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

        public override string OutlookVersion
        {
            get { return Item.OutlookVersion; }
        }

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

        public override int Size
        {
            get { return Item.Size; }
        }

        public override DateTime CreationTime
        {
            get { return Item.CreationTime; }
        }

        public override DateTime LastModificationTime
        {
            get { return Item.LastModificationTime; }
        }

        public override Outlook.Application Application
        {
            get { return Item.Application; }
        }

        public override Outlook.Actions Actions
        {
            get { return Item.Actions; }
        }

        public override Outlook.Attachments Attachments
        {
            get { return Item.Attachments; }
        }


        public override bool AutoResolvedWinner
        {
            get { return Item.AutoResolvedWinner; }
        }

        public override string BillingInformation
        {
            get { return Item.BillingInformation; }
            set { Item.BillingInformation = value; }
        }

        public override string Categories
        {
            get { return Item.Categories; }
            set { Item.Categories = value; }
        }

        public override Outlook.OlObjectClass Class
        {
            get { return Item.Class; }
        }

        public override string Companies
        {
            get { return Item.Companies; }
            set { Item.Companies = value; }
        }

        public override Outlook.Conflicts Conflicts
        {
            get { return Item.Conflicts; }
        }

        public override string ConversationIndex
        {
            get { return Item.ConversationIndex; }
        }

        public override string ConversationTopic
        {
            get { return Item.ConversationTopic; }
        }

        public override Outlook.OlDownloadState DownloadState
        {
            get { return Item.DownloadState; }
        }

        public override Outlook.FormDescription FormDescription
        {
            get { return Item.FormDescription; }
        }

        /// <summary>
        /// GetInspector is surfaced as a property, as on the interop item, and returns whatever
        /// inspector object the item provides.
        /// </summary>
        public override Outlook.Inspector GetInspector
        {
            get { return Item.GetInspector; }
        }

        public override Outlook.OlImportance Importance
        {
            get { return Item.Importance; }
            set { Item.Importance = value; }
        }

        public override bool IsConflict
        {
            get { return Item.IsConflict; }
        }

        public override Outlook.ItemProperties ItemProperties
        {
            get { return Item.ItemProperties; }
        }

        public override Outlook.Links Links
        {
            get { return Item.Links; }
        }

        public override object MAPIOBJECT
        {
            get { return Item.MAPIOBJECT; }
        }

        public override Outlook.OlRemoteStatus MarkForDownload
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

        public override int OutlookInternalVersion
        {
            get { return Item.OutlookInternalVersion; }
        }

        public override object Parent
        {
            get { return Item.Parent; }
        }

        public override Outlook.PropertyAccessor PropertyAccessor
        {
            get { return Item.PropertyAccessor; }
        }

        public override bool Saved
        {
            get { return Item.Saved; }
        }

        public override Outlook.OlSensitivity Sensitivity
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

        public override Outlook.NameSpace Session
        {
            get { return Item.Session; }
        }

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

        public override Outlook.UserProperties UserProperties
        {
            get { return Item.UserProperties; }
        }
        #endregion


        #region Methods
        /// <summary>
        /// Methods in this region forward their arguments to the same-named call on Item and return
        /// its result where there is one. None of them wraps a returned object.
        /// </summary>
        public override void Close(Outlook.OlInspectorClose SaveMode)
        {
            Item.Close(SaveMode);
        }

        /// <summary>
        /// Copy and Move return the raw objects from the interop call, not OutlookDocumentItem
        /// wrappers. Callers that want the wrapper's events or Dispose on the result need to wrap
        /// it themselves.
        /// </summary>
        public override object Copy()
        {
            return Item.Copy();
        }

        public override void Delete()
        {
            Item.Delete();
        }

        /// <summary>
        /// Modal is passed on as given, including the default null.
        /// </summary>
        public override void Display(object Modal = null)
        {
            Item.Display(Modal);
        }

        public override object Move(Outlook.MAPIFolder DestFldr)
        {
            return Item.Move(DestFldr);
        }

        public override void PrintOut()
        {
            Item.PrintOut();
        }

        public override void Save()
        {
            Item.Save();
        }

        /// <summary>
        /// The parameter named Type hides System.Type, which is why the fully qualified
        /// System.Type.Missing is written below.
        /// </summary>
        public override void SaveAs(string Path, object Type = null)
        {
            // When no Type is given, Type.Missing is sent so the interop call treats the optional
            // format argument as omitted and applies its default. Otherwise the caller's value is
            // forwarded unchanged.
            if (Type == null)
                Item.SaveAs(Path, System.Type.Missing);
            else Item.SaveAs(Path, Type);
        }

        public override void ShowCategoriesDialog()
        {
            Item.ShowCategoriesDialog();
        }
        #endregion

        protected override void Dispose(bool disposing)
        {
            // On the finalizer thread (disposing false) the item and its events are managed objects that may be gone;
            // after a first Dispose, Item is null and there is nothing left to detach or release.
            if (!disposing || Item == null) { base.Dispose(disposing); return; }
            // UnRegisterEvents runs while Item still refers to the live COM object, before base
            // disposal and before the reference is released and cleared.
            this.UnRegisterEvents();
            base.Dispose(disposing);
            // Releases this wrapper's reference to the runtime callable wrapper for the document
            // item. After this line, any property or method call on this instance throws, because
            // Item is set to null just below.
            Marshal.ReleaseComObject(Item);
            // Clearing Item makes a second Dispose call take the early return above, so
            // UnRegisterEvents and ReleaseComObject run at most once for each assigned item.
            Item = null;
        }

        #region EventHandles
        /// <summary>
        /// These are field-like overrides of the base class events. Subscribers attach here, and
        /// the Item_ relays above invoke these backing fields directly.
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

        public override event Outlook.ItemEvents_10_ForwardEventHandler ForwardItem;

        public override event Outlook.ItemEvents_10_CustomPropertyChangeEventHandler CustomPropertyChange;

        public override event Outlook.ItemEvents_10_OpenEventHandler Open;

        public override event Outlook.ItemEvents_10_PropertyChangeEventHandler PropertyChange;

        public override event Outlook.ItemEvents_10_ReadEventHandler Read;

        public override event Outlook.ItemEvents_10_ReplyAllEventHandler ReplyAllItem;

        public override event Outlook.ItemEvents_10_ReplyEventHandler ReplyItem;

        public override event Outlook.ItemEvents_10_UnloadEventHandler Unload;

        public override event Outlook.ItemEvents_10_WriteEventHandler Write;
        #endregion
    }
}
