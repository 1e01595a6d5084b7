/*
 * Wraps one Outlook task item so it can be handled through the OutlookMessageItemWrapper base type
 * like other message items. The constructor stores the COM item and calls RegisterEvents. The
 * private Item_ methods have the signatures of the item's Outlook events, and each one re-raises
 * its event through the matching public event of this wrapper, passing any ref Cancel flag along
 * so subscribers can veto the action. Properties and methods forward straight to the COM item with
 * no caching, so every read goes to Outlook. Dispose calls UnRegisterEvents, releases the COM
 * reference and clears Item, after which member access fails.
 */
using System;
using System.Runtime.InteropServices;
using Microsoft.Office.Interop.Outlook;

namespace OutlookMessageWrapper
{
    /// <summary>
    /// Wraps an Outlook TaskItem
    /// <para>Note: this object must be kept alive for all internal event handles to work.</para>
    /// </summary>
    partial class OutlookTaskItem : OutlookMessageItemWrapper
    {
        /// <summary>
        /// The live COM task object that every member reads and writes. It is null after Dispose,
        /// so any property or method used afterwards throws NullReferenceException. Assigning it
        /// directly skips the RegisterEvents call that the constructor makes.
        /// </summary>
        public TaskItem Item { get; set; }

        /// <summary>
        /// olTask is stored in Item before RegisterEvents runs, so registration works against the
        /// item this wrapper forwards to. No null check is made, so a null olTask gives a wrapper
        /// whose members all throw on use.
        /// </summary>
        public OutlookTaskItem(TaskItem olTask)
        {
            this.Item = olTask;
            this.RegisterEvents();
        }

        /// <summary>
        /// These events are raised only by the private Item_ methods below. If an event has no
        /// subscriber, the notification from Outlook is received and then dropped.
        /// </summary>
        public override event ItemEvents_10_AfterWriteEventHandler AfterWrite;

        public override event ItemEvents_10_AttachmentAddEventHandler AttachmentAdd;

        public override event ItemEvents_10_AttachmentReadEventHandler AttachmentRead;

        public override event ItemEvents_10_AttachmentRemoveEventHandler AttachmentRemove;

        /// <summary>
        /// Handlers of the Before events receive Cancel by reference. Setting it to true travels
        /// back through the Item_ method to Outlook, which then abandons the attachment operation.
        /// </summary>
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
        /// ForwardItem, ReplyItem and ReplyAllItem are fed by Item_Forward, Item_Reply and
        /// Item_ReplyAll. The object passed to subscribers is whatever Outlook handed to those
        /// methods, unchanged.
        /// </summary>
        public override event ItemEvents_10_ForwardEventHandler ForwardItem;

        public override event ItemEvents_10_CustomPropertyChangeEventHandler CustomPropertyChange;

        public override event ItemEvents_10_OpenEventHandler Open;

        public override event ItemEvents_10_PropertyChangeEventHandler PropertyChange;

        public override event ItemEvents_10_ReadEventHandler Read;

        public override event ItemEvents_10_ReplyAllEventHandler ReplyAllItem;

        public override event ItemEvents_10_ReplyEventHandler ReplyItem;

        public override event ItemEvents_10_UnloadEventHandler Unload;

        public override event ItemEvents_10_WriteEventHandler Write;

        // events handlers

        void Item_ReplyAll(object Response, ref bool Cancel)
        {
            // With no subscriber, the null test drops the notification and Cancel keeps the value
            // Outlook passed in. With several subscribers, the ref Cancel is shared along the
            // delegate chain, so each handler sees the value left by the previous one. Only the
            // final value reaches Outlook; for example, if the first handler sets true and the
            // second sets false, the reply proceeds.
            if (ReplyAllItem != null) ReplyAllItem(Response, ref Cancel);
        }

        void Item_Reply(object Response, ref bool Cancel)
        {
            if (ReplyItem != null) ReplyItem(Response, ref Cancel);
        }

        void Item_Forward(object Forward, ref bool Cancel)
        {
            if (ForwardItem != null) ForwardItem(Forward, ref Cancel);
        }

        /// <summary>
        /// A handler that sets Cancel to true here makes Outlook skip the save. That gives
        /// subscribers a place to check or adjust fields before the write happens.
        /// </summary>
        void Item_Write(ref bool Cancel)
        {
            if (Write != null) Write(ref Cancel);
        }

        /// <summary>
        /// Takes no arguments and has no Cancel, so subscribers can only observe the unload, not
        /// prevent it.
        /// </summary>
        void Item_Unload()
        {
            if (Unload != null) Unload();
        }

        void Item_Read()
        {
            if (Read != null) Read();
        }

        /// <summary>
        /// Name is the name of the built-in property that changed. Changes to user-defined fields
        /// arrive through Item_CustomPropertyChange instead.
        /// </summary>
        void Item_PropertyChange(string Name)
        {
            if (PropertyChange != null) PropertyChange(Name);
        }

        void Item_Open(ref bool Cancel)
        {
            if (Open != null) Open(ref Cancel);
        }

        void Item_CustomPropertyChange(string Name)
        {
            if (CustomPropertyChange != null) CustomPropertyChange(Name);
        }

        /// <summary>
        /// Action and Response are passed through untouched. A subscriber that sets Cancel stops
        /// Outlook from carrying out the custom action.
        /// </summary>
        void Item_CustomAction(object Action, object Response, ref bool Cancel)
        {
            if (CustomAction != null) CustomAction(Action, Response, ref Cancel);
        }

        void Item_BeforeRead()
        {
            if (BeforeRead != null) BeforeRead();
        }

        /// <summary>
        /// The Item parameter is the object about to be deleted. Inside this method it hides the
        /// Item property of the wrapper, so the wrapped task has to be reached as this.Item here.
        /// </summary>
        void Item_BeforeDelete(object Item, ref bool Cancel)
        {
            if (BeforeDelete != null) BeforeDelete(Item, ref Cancel);
        }

        void Item_BeforeCheckNames(ref bool Cancel)
        {
            if (BeforeCheckNames != null) BeforeCheckNames(ref Cancel);
        }

        /// <summary>
        /// Setting Cancel in a BeforeAutoSave subscriber skips that automatic save only. Later
        /// auto-saves raise the event again.
        /// </summary>
        void Item_BeforeAutoSave(ref bool Cancel)
        {
            if (BeforeAutoSave != null) BeforeAutoSave(ref Cancel);
        }

        /// <summary>
        /// Each attachment handler hands the Attachment COM object to subscribers without releasing
        /// it. Subscribers share that reference with Outlook and should not keep it beyond the
        /// callback.
        /// </summary>
        void Item_BeforeAttachmentWriteToTempFile(Attachment Attachment, ref bool Cancel)
        {
            if (BeforeAttachmentWriteToTempFile != null) BeforeAttachmentWriteToTempFile(Attachment, ref Cancel);
        }

        void Item_BeforeAttachmentSave(Attachment Attachment, ref bool Cancel)
        {
            if (BeforeAttachmentSave != null) BeforeAttachmentSave(Attachment, ref Cancel);
        }

        void Item_BeforeAttachmentRead(Attachment Attachment, ref bool Cancel)
        {
            if (BeforeAttachmentRead != null) BeforeAttachmentRead(Attachment, ref Cancel);
        }

        void Item_BeforeAttachmentPreview(Attachment Attachment, ref bool Cancel)
        {
            if (BeforeAttachmentPreview != null) BeforeAttachmentPreview(Attachment, ref Cancel);
        }

        void Item_BeforeAttachmentAdd(Attachment Attachment, ref bool Cancel)
        {
            if (BeforeAttachmentAdd != null) BeforeAttachmentAdd(Attachment, ref Cancel);
        }

        /// <summary>
        /// AttachmentRemove, AttachmentRead and AttachmentAdd have no Cancel parameter, so they
        /// report an attachment change that has already taken place.
        /// </summary>
        void Item_AttachmentRemove(Attachment Attachment)
        {
            if (AttachmentRemove != null) AttachmentRemove(Attachment);
        }

        void Item_AttachmentRead(Attachment Attachment)
        {
            if (AttachmentRead != null) AttachmentRead(Attachment);
        }

        void Item_AttachmentAdd(Attachment Attachment)
        {
            if (AttachmentAdd != null) AttachmentAdd(Attachment);
        }

        /// <summary>
        /// AfterWrite has no Cancel because the save has already finished. It is the place to react
        /// to stored data rather than veto it.
        /// </summary>
        void Item_AfterWrite()
        {
            if (AfterWrite != null) AfterWrite();
        }

        //  properties

        public override string Subject
        {
            // Getters and setters go straight to the COM item, so values are never stale, and
            // setting a value changes only the in-memory item until Save is called.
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
        /// Read-only because Outlook assigns the identifier. A new task that has not yet been saved
        /// may not have one.
        /// </summary>
        public override string EntryID => Item.EntryID;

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

        public override string OutlookVersion => Item.OutlookVersion;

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

        public override int Size => Item.Size;

        public override DateTime CreationTime => Item.CreationTime;

        public override DateTime LastModificationTime => Item.LastModificationTime;

        /// <summary>
        /// Object-valued properties such as Application, Actions and Attachments return COM objects
        /// that this wrapper neither tracks nor releases. Whatever the caller receives, the caller
        /// owns.
        /// </summary>
        public override Application Application => Item.Application;

        public override Actions Actions => Item.Actions;

        public override Attachments Attachments => Item.Attachments;

        public override bool AutoResolvedWinner => Item.AutoResolvedWinner;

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

        public override OlObjectClass Class => Item.Class;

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

        public override Conflicts Conflicts => Item.Conflicts;

        public override string ConversationID => Item.ConversationID;

        public override string ConversationIndex => Item.ConversationIndex;

        public override string ConversationTopic => Item.ConversationTopic;

        public override OlDownloadState DownloadState => Item.DownloadState;

        public override FormDescription FormDescription => Item.FormDescription;

        /// <summary>
        /// Despite the property-style name, this returns the Inspector for the item each time it is
        /// read.
        /// </summary>
        public override Inspector GetInspector => Item.GetInspector;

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

        /// <summary>
        /// Forwarded without checking. Outlook decides which code page values it accepts.
        /// </summary>
        public override int InternetCodepage
        {
            get
            {
                return Item.InternetCodepage;
            }
            set
            {
                Item.InternetCodepage = value;
            }
        }

        public override bool IsConflict => Item.IsConflict;

        public override ItemProperties ItemProperties => Item.ItemProperties;

        public override Links Links => Item.Links;

        public override object MAPIOBJECT => Item.MAPIOBJECT;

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

        public override int OutlookInternalVersion => Item.OutlookInternalVersion;

        /// <summary>
        /// Returned as a plain object because the container type is not fixed. Callers must cast it
        /// to the folder or other type they expect.
        /// </summary>
        public override object Parent => Item.Parent;

        public override PropertyAccessor PropertyAccessor => Item.PropertyAccessor;

        public override Recipients Recipients => Item.Recipients;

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
        /// RTFBody travels as an object in both directions, exactly as the COM property defines it.
        /// No conversion to or from text is done here.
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
        /// Read-only. It reflects whether the item has unsaved changes, which the setters above can
        /// create.
        /// </summary>
        public override bool Saved => Item.Saved;

        public override Account SendUsingAccount
        {
            get
            {
                return Item.SendUsingAccount;
            }
            set
            {
                Item.SendUsingAccount = value;
            }
        }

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

        public override NameSpace Session => Item.Session;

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

        public override UserProperties UserProperties => Item.UserProperties;

        /// <summary>
        /// ActualWork is an int passed straight to Outlook. Its unit and range are whatever Outlook
        /// applies to this field.
        /// </summary>
        public override int ActualWork
        {
            get
            {
                return Item.ActualWork;
            }
            set
            {
                Item.ActualWork = value;
            }
        }

        public override string CardData
        {
            get
            {
                return Item.CardData;
            }
            set
            {
                Item.CardData = value;
            }
        }

        public override bool Complete
        {
            get
            {
                return Item.Complete;
            }
            set
            {
                Item.Complete = value;
            }
        }

        public override string ContactNames
        {
            get
            {
                return Item.ContactNames;
            }
            set
            {
                Item.ContactNames = value;
            }
        }

        public override string Contacts
        {
            get
            {
                return Item.Contacts;
            }
            set
            {
                Item.Contacts = value;
            }
        }

        public override DateTime DateCompleted
        {
            get
            {
                return Item.DateCompleted;
            }
            set
            {
                Item.DateCompleted = value;
            }
        }

        /// <summary>
        /// DelegationState, Delegator, Ownership and ResponseState are read-only here. They change
        /// through Assign, Respond and CancelResponseState rather than by assignment.
        /// </summary>
        public override OlTaskDelegationState DelegationState => Item.DelegationState;

        public override string Delegator => Item.Delegator;

        public override DateTime DueDate
        {
            get
            {
                return Item.DueDate;
            }
            set
            {
                Item.DueDate = value;
            }
        }

        public override bool IsRecurring => Item.IsRecurring;

        public override string Owner
        {
            get
            {
                return Item.Owner;
            }
            set
            {
                Item.Owner = value;
            }
        }

        public override OlTaskOwnership Ownership => Item.Ownership;

        /// <summary>
        /// PercentComplete is forwarded unchecked. Range checks, and any effect on Status or
        /// Complete, happen inside Outlook.
        /// </summary>
        public override int PercentComplete
        {
            get
            {
                return Item.PercentComplete;
            }
            set
            {
                Item.PercentComplete = value;
            }
        }

        public override OlTaskResponse ResponseState => Item.ResponseState;

        public override string Role
        {
            get
            {
                return Item.Role;
            }
            set
            {
                Item.Role = value;
            }
        }

        public override string SchedulePlusPriority
        {
            get
            {
                return Item.SchedulePlusPriority;
            }
            set
            {
                Item.SchedulePlusPriority = value;
            }
        }

        public override DateTime StartDate
        {
            get
            {
                return Item.StartDate;
            }
            set
            {
                Item.StartDate = value;
            }
        }

        /// <summary>
        /// Status can be set directly, and Outlook may adjust related fields such as Complete in
        /// response.
        /// </summary>
        public override OlTaskStatus Status
        {
            get
            {
                return Item.Status;
            }
            set
            {
                Item.Status = value;
            }
        }

        public override string StatusOnCompletionRecipients
        {
            get
            {
                return Item.StatusOnCompletionRecipients;
            }
            set
            {
                Item.StatusOnCompletionRecipients = value;
            }
        }

        public override string StatusUpdateRecipients
        {
            get
            {
                return Item.StatusUpdateRecipients;
            }
            set
            {
                Item.StatusUpdateRecipients = value;
            }
        }

        public override bool TeamTask
        {
            get
            {
                return Item.TeamTask;
            }
            set
            {
                Item.TeamTask = value;
            }
        }

        // methods

        public override void Close(OlInspectorClose SaveMode)
        {
            // SaveMode decides whether pending changes are saved, discarded or confirmed with the
            // user. The wrapper and its event hooks stay alive after the close.
            Item.Close(SaveMode);
        }

        public override object Copy()
        {
            return Item.Copy();
        }

        public override void Delete()
        {
            Item.Delete();
        }

        /// <summary>
        /// The call goes through the _TaskItem interface. Modal defaults to null and is passed on
        /// as is; unlike SaveAs below, it is never left out.
        /// </summary>
        public override void Display(object Modal = null)
        {
            ((_TaskItem)Item).Display(Modal);
        }

        public override Conversation GetConversation()
        {
            return Item.GetConversation();
        }

        public override object Move(MAPIFolder DestFldr)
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

        public override void SaveAs(string Path, object Type = null)
        {
            // When Type is null, the one-argument overload is used so the COM optional argument is
            // omitted and Outlook picks its default format. Otherwise the caller's Type value is
            // passed through unchanged.
            if (Type == null)
            {
                ((_TaskItem)Item).SaveAs(Path);
            }
            else
            {
                ((_TaskItem)Item).SaveAs(Path, Type);
            }
        }

        /// <summary>
        /// TaskItem also carries a Send event from its event interface. Casting to _TaskItem makes
        /// the name refer unambiguously to the Send method.
        /// </summary>
        public override void Send()
        {
            ((_TaskItem)Item).Send();
        }

        public override void ShowCategoriesDialog()
        {
            Item.ShowCategoriesDialog();
        }

        /// <summary>
        /// Returns the TaskItem that Outlook gives back. It is a raw COM item, not wrapped in an
        /// OutlookTaskItem, so none of this class's event forwarding applies to it.
        /// </summary>
        public override TaskItem Assign()
        {
            return Item.Assign();
        }

        public override void CancelResponseState()
        {
            Item.CancelResponseState();
        }

        public override void ClearRecurrencePattern()
        {
            Item.ClearRecurrencePattern();
        }

        public override RecurrencePattern GetRecurrencePattern()
        {
            return Item.GetRecurrencePattern();
        }

        public override void MarkComplete()
        {
            Item.MarkComplete();
        }

        /// <summary>
        /// fNoUI and fAdditionalTextDialog are passed through as objects and control how much user
        /// interface Outlook shows while responding. As with Assign, the returned TaskItem is not
        /// wrapped.
        /// </summary>
        public override TaskItem Respond(OlTaskResponse Response, object fNoUI, object fAdditionalTextDialog)
        {
            return Item.Respond(Response, fNoUI, fAdditionalTextDialog);
        }

        /// <summary>
        /// Returns Outlook's result for skipping the current occurrence of a recurring task.
        /// </summary>
        public override bool SkipRecurrence()
        {
            return Item.SkipRecurrence();
        }

        public override object StatusReport()
        {
            return Item.StatusReport();
        }

        protected override void Dispose(bool disposing)
        {
            // On the finalizer thread (disposing false) the item and its events are managed objects that may be gone;
            // after a first Dispose, Item is null and there is nothing left to detach or release.
            if (!disposing || Item == null) { base.Dispose(disposing); return; }
            // Events are detached first, while Item still refers to the live COM object the
            // handlers were attached to. Reversing this order would try to unhook from a released
            // reference.
            this.UnRegisterEvents();
            base.Dispose(disposing);
            // Releases this wrapper's reference to the task. The next line nulls Item, so a second
            // Dispose hits the guard above and does not release again.
            Marshal.ReleaseComObject(this.Item);
            this.Item = null;
        }

    }
}
