/*
 * Wraps one Outlook appointment so that code written against OutlookMessageItemWrapper can use it
 * like the other item kinds. The constructor stores the COM item and calls RegisterEvents. The
 * private Item_ handlers relay item events to the same-named events declared at the end, and they
 * pass any ref Cancel flag through so a subscriber can stop the action. Every property and method
 * override forwards to Item and caches nothing, so each read shows the item's current state.
 * Dispose tears this down in a fixed order: UnRegisterEvents, base cleanup, release of the COM
 * reference, then clearing Item.
 */
using Microsoft.Office.Interop.Outlook;
using System;


namespace OutlookMessageWrapper
{
    partial class OutlookAppointmentItem : OutlookMessageItemWrapper
    {
        /// <summary>
        /// The COM appointment that every member below forwards to. Dispose sets it to null, and
        /// after that any property or method here that dereferences it throws
        /// NullReferenceException instead of reaching Outlook.
        /// </summary>
        public Microsoft.Office.Interop.Outlook.AppointmentItem Item { get; set; }

        /// <summary>
        /// The caller hands the appointment over. Dispose later passes it to
        /// Marshal.ReleaseComObject, so the caller should not keep using that same runtime wrapper
        /// once this object is disposed.
        /// </summary>
        public OutlookAppointmentItem(Microsoft.Office.Interop.Outlook.AppointmentItem olAppointment)
        {
            Item = olAppointment;
            // Runs after Item is set. Dispose calls UnRegisterEvents as the matching step before
            // it releases the item.
            this.RegisterEvents();
        }

        #region Overrides of Outlook Item event handlers

        /// <summary>
        /// Each Item_ handler follows one pattern. If nothing has subscribed, the event field is
        /// null and the call is skipped; otherwise the subscribers run in the order they
        /// subscribed. Where there is a ref bool Cancel, the same variable passes through every
        /// subscriber. If the first subscriber sets it to true and the second does nothing, the
        /// handler's caller sees true, but a later subscriber can still set it back to false.
        /// </summary>
        private void Item_ReplyAll(object Response, ref bool Cancel)
        {
            if(ReplyAllItem != null)
            {
                // Response is passed on as the plain object it arrives as, and subscribers cast it
                // to a reply item themselves.
                ReplyAllItem(Response, ref Cancel);
            }
        }

        private void Item_Reply(object Response, ref bool Cancel)
        {
            if(ReplyItem != null)
            {
                ReplyItem(Response, ref Cancel);
            }
        }

        /// <summary>
        /// Forward is handed on untouched as object; the wrapper neither wraps it in its own type
        /// nor releases it.
        /// </summary>
        private void Item_Forward(object Forward, ref bool Cancel)
        {
            if(ForwardItem != null)
            {
                ForwardItem(Forward, ref Cancel);
            }
        }

        private void Item_Write(ref bool Cancel)
        {
            if(Write != null)
            {
                Write(ref Cancel);
            }
        }

        private void Item_Unload()
        {
            if(Unload != null)
            {
                Unload();
            }
        }

        private void Item_Read()
        {
            if(Read != null)
            {
                Read();
            }
        }

        /// <summary>
        /// PropertyChange and CustomPropertyChange carry only the property name, so subscribers
        /// read the new value through this wrapper's properties or through Item.
        /// </summary>
        private void Item_PropertyChange(string Name)
        {
            if(PropertyChange != null)
            {
                PropertyChange(Name);
            }
        }

        private void Item_Open(ref bool Cancel)
        {
            if(Open != null)
            {
                Open(ref Cancel);
            }
        }

        private void Item_CustomPropertyChange(string Name)
        {
            if(CustomPropertyChange != null)
            {
                CustomPropertyChange(Name);
            }
        }

        /// <summary>
        /// Action and Response pass through as object, and the wrapper does not inspect them before
        /// the subscribers see them.
        /// </summary>
        private void Item_CustomAction(object Action, object Response, ref bool Cancel)
        {
            if(CustomAction != null)
            {
                CustomAction(Action, Response, ref Cancel);
            }
        }

        private void Item_BeforeRead()
        {
            if(BeforeRead != null)
            {
                BeforeRead();
            }
        }

        /// <summary>
        /// The parameter named Item hides the Item property inside this method. The Item passed to
        /// BeforeDelete is therefore the argument received here, not this.Item.
        /// </summary>
        private void Item_BeforeDelete(object Item, ref bool Cancel)
        {
            if(BeforeDelete != null)
            {
                BeforeDelete(Item, ref Cancel);
            }
        }

        private void Item_BeforeCheckNames(ref bool Cancel)
        {
            if(BeforeCheckNames != null)
            {
                BeforeCheckNames(ref Cancel);
            }
        }

        private void Item_BeforeAutoSave(ref bool Cancel)
        {
            if(BeforeAutoSave != null)
            {
                BeforeAutoSave(ref Cancel);
            }
        }

        /// <summary>
        /// Each attachment handler passes the Attachment along exactly as received; this wrapper
        /// does not wrap it, hold on to it or release it.
        /// </summary>
        private void Item_BeforeAttachmentWriteToTempFile(Microsoft.Office.Interop.Outlook.Attachment Attachment, ref bool Cancel)
        {
            if(BeforeAttachmentWriteToTempFile != null)
            {
                BeforeAttachmentWriteToTempFile(Attachment, ref Cancel);
            }
        }

        private void Item_BeforeAttachmentSave(Microsoft.Office.Interop.Outlook.Attachment Attachment, ref bool Cancel)
        {
            if(BeforeAttachmentSave != null)
            {
                BeforeAttachmentSave(Attachment, ref Cancel);
            }
        }

        private void Item_BeforeAttachmentRead(Microsoft.Office.Interop.Outlook.Attachment Attachment, ref bool Cancel)
        {
            if(BeforeAttachmentRead != null)
            {
                BeforeAttachmentRead(Attachment, ref Cancel);
            }
        }

        private void Item_BeforeAttachmentPreview(Microsoft.Office.Interop.Outlook.Attachment Attachment, ref bool Cancel)
        {
            if(BeforeAttachmentPreview != null)
            {
                BeforeAttachmentPreview(Attachment, ref Cancel);
            }
        }

        private void Item_BeforeAttachmentAdd(Microsoft.Office.Interop.Outlook.Attachment Attachment, ref bool Cancel)
        {
            if(BeforeAttachmentAdd != null)
            {
                BeforeAttachmentAdd(Attachment, ref Cancel);
            }
        }

        private void Item_AttachmentRemove(Microsoft.Office.Interop.Outlook.Attachment Attachment)
        {
            if(AttachmentRemove != null)
            {
                AttachmentRemove(Attachment);
            }
        }

        private void Item_AttachmentRead(Microsoft.Office.Interop.Outlook.Attachment Attachment)
        {
            if(AttachmentRead != null)
            {
                AttachmentRead(Attachment);
            }
        }

        private void Item_AttachmentAdd(Microsoft.Office.Interop.Outlook.Attachment Attachment)
        {
            if(AttachmentAdd != null)
            {
                AttachmentAdd(Attachment);
            }
        }

        /// <summary>
        /// AfterWrite, like the other handlers without a ref Cancel, lets subscribers observe the
        /// event but not stop it.
        /// </summary>
        private void Item_AfterWrite()
        {
            if(AfterWrite != null)
            {
                AfterWrite();
            }
        }

        #endregion

        #region Overrides of Outlook Item properties

        /// <summary>
        /// Each property is a direct pass-through. A getter reads from Item and a setter writes to
        /// Item on every call, so two reads can differ if Outlook or other code changed the item in
        /// between. A property with only a getter, such as EntryID, cannot be set through this
        /// wrapper.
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
        /// Application, Actions, Attachments, Session, Parent and the other object-valued getters
        /// return whatever COM objects Item returns. Dispose releases only Item, not these objects.
        /// </summary>
        public override Microsoft.Office.Interop.Outlook.Application Application => Item.Application;

        public override Actions Actions => Item.Actions;

        public override bool AllDayEvent { get => Item.AllDayEvent; set => Item.AllDayEvent = value; }

        public override Attachments Attachments => Item.Attachments;

        public override bool AutoResolvedWinner => Item.AutoResolvedWinner;

        public override string BillingInformation { get => Item.BillingInformation; set => Item.BillingInformation = value; }

        public override OlBusyStatus BusyStatus { get => Item.BusyStatus; set => Item.BusyStatus = value; }

        public override string Categories { get => Item.Categories; set => Item.Categories = value; }

        public override OlObjectClass Class => Item.Class;

        public override string Companies { get => Item.Companies; set => Item.Companies = value; }

        public override bool ConferenceServerAllowExternal { get => Item.ConferenceServerAllowExternal; set => Item.ConferenceServerAllowExternal = value; }

        public override string ConferenceServerPassword { get => Item.ConferenceServerPassword; set => Item.ConferenceServerPassword = value; }

        public override Conflicts Conflicts => Item.Conflicts;

        public override string ConversationID => Item.ConversationID;

        public override string ConversationIndex => Item.ConversationIndex;

        public override string ConversationTopic => Item.ConversationTopic;

        public override OlDownloadState DownloadState => Item.DownloadState;

        public override int Duration { get => Item.Duration; set => Item.Duration = value; }

        /// <summary>
        /// Start, End, Duration and their time-zone and UTC forms each map to their own property on
        /// Item. This wrapper adds no logic to keep them consistent, so any link between them comes
        /// from Outlook.
        /// </summary>
        public override DateTime End { get => Item.End; set => Item.End = value; }

        public override DateTime EndInEndTimeZone { get => Item.EndInEndTimeZone; set => Item.EndInEndTimeZone = value; }

        public override Microsoft.Office.Interop.Outlook.TimeZone EndTimeZone { get => Item.EndTimeZone; set => Item.EndTimeZone = value; }

        public override DateTime EndUTC { get => Item.EndUTC; set => Item.EndUTC = value; }

        public override bool ForceUpdateToAllAttendees { get => Item.ForceUpdateToAllAttendees; set => Item.ForceUpdateToAllAttendees = value; }

        public override FormDescription FormDescription => Item.FormDescription;

        public override Microsoft.Office.Interop.Outlook.Inspector GetInspector => Item.GetInspector;

        public override string GlobalAppointmentID => Item.GlobalAppointmentID;

        public override OlImportance Importance { get => Item.Importance; set => Item.Importance = value; }

        public override int InternetCodepage { get => Item.InternetCodepage; set => Item.InternetCodepage = value; }

        public override bool IsConflict => Item.IsConflict;

        public override bool IsOnlineMeeting { get => Item.IsOnlineMeeting; set => Item.IsOnlineMeeting = value; }

        /// <summary>
        /// IsRecurring is read-only here. Recurrence is changed through the pattern from
        /// GetRecurrencePattern and removed with ClearRecurrencePattern.
        /// </summary>
        public override bool IsRecurring => Item.IsRecurring;

        public override ItemProperties ItemProperties => Item.ItemProperties;

        public override Links Links => Item.Links;

        public override string Location { get => Item.Location; set => Item.Location = value; }

        public override object MAPIOBJECT => Item.MAPIOBJECT;

        public override OlRemoteStatus MarkForDownload { get => Item.MarkForDownload; set => Item.MarkForDownload = value; }

        public override OlMeetingStatus MeetingStatus { get => Item.MeetingStatus; set => Item.MeetingStatus = value; }

        public override string MeetingWorkspaceURL => Item.MeetingWorkspaceURL;

        public override string Mileage { get => Item.Mileage; set => Item.Mileage = value; }

        public override bool NetMeetingAutoStart { get => Item.NetMeetingAutoStart; set => Item.NetMeetingAutoStart = value; }

        public override string NetMeetingDocPathName { get => Item.NetMeetingDocPathName; set => Item.NetMeetingDocPathName = value; }

        public override string NetMeetingOrganizerAlias { get => Item.NetMeetingOrganizerAlias; set => Item.NetMeetingOrganizerAlias = value; }

        public override string NetMeetingServer { get => Item.NetMeetingServer; set => Item.NetMeetingServer = value; }

        public override OlNetMeetingType NetMeetingType { get => Item.NetMeetingType; set => Item.NetMeetingType = value; }

        public override string NetShowURL { get => Item.NetShowURL; set => Item.NetShowURL = value; }

        public override bool NoAging { get => Item.NoAging; set => Item.NoAging = value; }

        public override string OptionalAttendees { get => Item.OptionalAttendees; set => Item.OptionalAttendees = value; }

        /// <summary>
        /// Organizer has only a getter, so it cannot be assigned through the wrapper. GetOrganizer
        /// returns the organizer as an AddressEntry.
        /// </summary>
        public override string Organizer { get => Item.Organizer; }

        public override int OutlookInternalVersion => Item.OutlookInternalVersion;

        public override object Parent => Item.Parent;

        public override PropertyAccessor PropertyAccessor => Item.PropertyAccessor;

        public override Recipients Recipients => Item.Recipients;

        public override OlRecurrenceState RecurrenceState => Item.RecurrenceState;

        public override int ReminderMinutesBeforeStart { get => Item.ReminderMinutesBeforeStart; set => Item.ReminderMinutesBeforeStart = value; }

        public override bool ReminderOverrideDefault { get => Item.ReminderOverrideDefault; set => Item.ReminderOverrideDefault = value; }

        public override bool ReminderPlaySound { get => Item.ReminderPlaySound; set => Item.ReminderPlaySound = value; }

        public override bool ReminderSet { get => Item.ReminderSet; set => Item.ReminderSet = value; }

        public override string ReminderSoundFile { get => Item.ReminderSoundFile; set => Item.ReminderSoundFile = value; }

        public override DateTime ReplyTime { get => Item.ReplyTime; set => Item.ReplyTime = value; }

        public override string RequiredAttendees { get => Item.RequiredAttendees; set => Item.RequiredAttendees = value; }

        public override string Resources { get => Item.Resources; set => Item.Resources = value; }

        public override bool ResponseRequested { get => Item.ResponseRequested; set => Item.ResponseRequested = value; }

        public override OlResponseStatus ResponseStatus => Item.ResponseStatus;

        /// <summary>
        /// RTFBody is typed as object, and the value read or written is passed through as is.
        /// </summary>
        public override object RTFBody { get => Item.RTFBody; set => Item.RTFBody = value; }

        public override bool Saved => Item.Saved;

        public override Microsoft.Office.Interop.Outlook.Account SendUsingAccount { get => Item.SendUsingAccount; set => Item.SendUsingAccount = value; }

        public override OlSensitivity Sensitivity { get => Item.Sensitivity; set => Item.Sensitivity = value; }

        public override Microsoft.Office.Interop.Outlook.NameSpace Session => Item.Session;

        public override DateTime Start { get => Item.Start; set => Item.Start = value; }

        public override DateTime StartInStartTimeZone { get => Item.StartInStartTimeZone; set => Item.StartInStartTimeZone = value; }

        public override Microsoft.Office.Interop.Outlook.TimeZone StartTimeZone { get => Item.StartTimeZone; set => Item.StartTimeZone = value; }

        public override DateTime StartUTC { get => Item.StartUTC; set => Item.StartUTC = value; }

        public override bool UnRead { get => Item.UnRead; set => Item.UnRead = value; }

        public override UserProperties UserProperties => Item.UserProperties;

        #endregion

        #region Overrides of Outlook Items Methods

        /// <summary>
        /// Each method forwards to Item and returns Item's result unchanged. COM objects that come
        /// back, such as the copy from Copy or the item from Move, are not wrapped in this type,
        /// are not released by this wrapper, and raise no events through it.
        /// </summary>
        public override void ClearRecurrencePattern()
        {
            Item.ClearRecurrencePattern();
        }

        public override void Close(OlInspectorClose SaveMode)
        {
            Item.Close(SaveMode);
        }

        public override object Copy()
        {
            return Item.Copy();
        }

        /// <summary>
        /// CopyTo returns the raw AppointmentItem that Outlook creates, not a new
        /// OutlookAppointmentItem. A caller who wants events or disposal for the copy has to wrap
        /// it separately.
        /// </summary>
        public override AppointmentItem CopyTo(MAPIFolder DestinationFolder, OlAppointmentCopyOptions CopyOptions)
        {
            return Item.CopyTo(DestinationFolder, CopyOptions);
        }

        public override void Delete()
        {
            Item.Delete();
        }

        /// <summary>
        /// Display, Respond, SaveAs and Send are called through the _AppointmentItem interface,
        /// which declares these methods. Modal is passed on as given, including its default of
        /// null.
        /// </summary>
        public override void Display(object Modal = null)
        {
            ((_AppointmentItem)Item).Display(Modal);
        }

        public override MailItem ForwardAsVcal()
        {
            return Item.ForwardAsVcal();
        }

        public override Conversation GetConversation()
        {
            return Item.GetConversation();
        }

        public override AddressEntry GetOrganizer()
        {
            return Item.GetOrganizer();
        }

        public override RecurrencePattern GetRecurrencePattern()
        {
            return Item.GetRecurrencePattern();
        }

        /// <summary>
        /// Move returns the item in the destination folder as object, while Item still refers to
        /// the object it held before the move.
        /// </summary>
        public override object Move(MAPIFolder DestFldr)
        {
            return Item.Move(DestFldr);
        }

        public override void PrintOut()
        {
            Item.PrintOut();
        }

        /// <summary>
        /// fNoUI and fAdditionalTextDialog default to null and reach Respond unchanged. The
        /// returned MeetingItem is not wrapped or released here.
        /// </summary>
        public override MeetingItem Respond(OlMeetingResponse Response, object fNoUI = null, object fAdditionalTextDialog = null)
        {
            return ((_AppointmentItem)Item).Respond(Response, fNoUI, fAdditionalTextDialog);
        }

        public override void Save()
        {
            Item.Save();
        }

        /// <summary>
        /// If Type is null, it is replaced with Type.Missing, which COM interop sends as an omitted
        /// optional argument, so Outlook picks the save format itself. For example, SaveAs(path)
        /// takes the first branch, while SaveAs(path, OlSaveAsType.olICal) takes the second and
        /// passes the format on unchanged.
        /// </summary>
        public override void SaveAs(string Path, object Type = null)
        {
            if(Type == null)
            {
                ((_AppointmentItem)Item).SaveAs(Path, System.Type.Missing);
            }
            else
            {
                ((_AppointmentItem)Item).SaveAs(Path, Type);
            }
        }

        /// <summary>
        /// AppointmentItem also inherits the item event interface, which has a Send event. Calling
        /// Item.Send() directly would be ambiguous between the method and the event, so the call
        /// goes through _AppointmentItem to bind to the method.
        /// </summary>
        public override void Send()
        {
            ((_AppointmentItem)Item).Send();
        }

        public override void ShowCategoriesDialog()
        {
            Item.ShowCategoriesDialog();
        }

        #endregion

        /// <summary>
        /// Dispose is the only place the COM reference is released, and its steps must keep their
        /// order; the early return handles the finalizer path and repeated calls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // On the finalizer thread (disposing false) the item and its events are managed objects that may be gone;
            // after a first Dispose, Item is null and there is nothing left to detach or release.
            if (!disposing || Item == null) { base.Dispose(disposing); return; }
            // Events are detached while Item is still a live reference. Detaching them after
            // ReleaseComObject would touch a runtime wrapper that may already be separated from
            // its COM object and could throw.
            this.UnRegisterEvents();
            // Base cleanup runs before the release, so any base logic that goes through the
            // overridden members still finds Item set and usable.
            base.Dispose(disposing);
            // ReleaseComObject lowers the runtime wrapper's reference count. Once the count
            // reaches zero, every managed reference to that same wrapper, including the one passed
            // to the constructor, can no longer call into Outlook.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(Item);
            // Without this, a second Dispose would pass the null check and try to detach events
            // from the same wrapper and release it again.
            this.Item = null;
        }

        //
        // Summary:
        //     Occurs after the item is saved to a folder.
        public override event ItemEvents_10_AfterWriteEventHandler AfterWrite;
        //
        // Summary:
        //     Occurs when an Attachment is added to the attachment collection of the item
        public override event ItemEvents_10_AttachmentAddEventHandler AttachmentAdd;
        //
        // Summary:
        //     Occurs when an Attachment is opened.
        public override event ItemEvents_10_AttachmentReadEventHandler AttachmentRead;
        //
        // Summary:
        //     Occurs when an Attachment is removed from the attachment collection of the item
        public override event ItemEvents_10_AttachmentRemoveEventHandler AttachmentRemove;
        //
        // Summary:
        //     Occurs before an Attachment is added to the attachment collection of the item
        public override event ItemEvents_10_BeforeAttachmentAddEventHandler BeforeAttachmentAdd;
        //
        // Summary:
        //     Occurs before an Attachment is previewed.
        public override event ItemEvents_10_BeforeAttachmentPreviewEventHandler BeforeAttachmentPreview;
        //
        // Summary:
        //     Occurs before an Attachment is opened.
        public override event ItemEvents_10_BeforeAttachmentReadEventHandler BeforeAttachmentRead;
        //
        // Summary:
        //     Occurs before an Attachment is saved.
        public override event ItemEvents_10_BeforeAttachmentSaveEventHandler BeforeAttachmentSave;
        //
        // Summary:
        //     Occurs before an Attachment is written to a temporary file on the hard disk.
        public override event ItemEvents_10_BeforeAttachmentWriteToTempFileEventHandler BeforeAttachmentWriteToTempFile;
        //
        // Summary:
        //     Occurs before Outlook saves an item automatically.
        public override event ItemEvents_10_BeforeAutoSaveEventHandler BeforeAutoSave;
        //
        // Summary:
        //     Occurs before the recipient names of the item are resolved.
        public override event ItemEvents_10_BeforeCheckNamesEventHandler BeforeCheckNames;
        //
        // Summary:
        //     Occurs before an item is moved to the Deleted Items folder, or permanently deleted
        //     if the item is already in the Deleted Items folder.
        public override event ItemEvents_10_BeforeDeleteEventHandler BeforeDelete;
        //
        // Summary:
        //     Occurs before the item is opened.
        public override event ItemEvents_10_BeforeReadEventHandler BeforeRead;
        //
        // Summary:
        //     Occurs when a custom action of the item is executed.
        public override event ItemEvents_10_CustomActionEventHandler CustomAction;
        //
        // Summary:
        //     Occurs when the item is forwarded.
        public override event ItemEvents_10_ForwardEventHandler ForwardItem;
        //
        // Summary:
        //     Occurs when the value of a custom property on the item changes.
        public override event ItemEvents_10_CustomPropertyChangeEventHandler CustomPropertyChange;
        //
        // Summary:
        //     Occurs when the item is opened.
        public override event ItemEvents_10_OpenEventHandler Open;
        //
        // Summary:
        //     Occurs when the value of any property on the item changes.
        public override event ItemEvents_10_PropertyChangeEventHandler PropertyChange;
        //
        // Summary:
        //     Occurs when the item is opened for viewing.
        public override event ItemEvents_10_ReadEventHandler Read;
        //
        // Summary:
        //     Occurs when the reply to all response item is added for this item.
        public override event ItemEvents_10_ReplyAllEventHandler ReplyAllItem;
        //
        // Summary:
        //     Occurs when the reply response item is added for this item.
        public override event ItemEvents_10_ReplyEventHandler ReplyItem;
        //
        // Summary:
        //     Occurs when the item form is about to be unloaded.
        public override event ItemEvents_10_UnloadEventHandler Unload;
        //
        // Summary:
        //     Occurs when the item is saved.
        public override event ItemEvents_10_WriteEventHandler Write;

    }
}
