/*
 * Defines an abstract, disposable base type that puts the properties, events and methods of mail,
 * appointment, task, post and contact items behind one wrapper type. Subclasses must supply the
 * nine abstract core properties, such as Subject, Body, EntryID and Application. The item-specific
 * members are virtual auto-properties or virtual methods with empty or default-returning bodies,
 * so a subclass overrides only what its item kind supports. Each event starts with an empty
 * delegate, so raising it inside this class needs no null check. Disposal follows the standard
 * pattern: Dispose and the finalizer both route into Dispose(bool), which only records that
 * disposal happened.
 */
using Microsoft.Office.Interop.Outlook;
using System;

namespace OutlookMessageWrapper
{
    /// <summary>
    /// This is an abstract class representing an Outlook message wrapper.
    /// </summary>
    public abstract class OutlookMessageItemWrapper
        : IDisposable
    {
        #region Disposed Flag
        /// <summary>
        /// Set once by Dispose(bool) and never cleared, so repeated Dispose calls, or a finalizer
        /// run after a Dispose, do nothing further. It is private, so subclasses cannot read it and
        /// need their own guard if their cleanup must run only once.
        /// </summary>
        private bool isDisposed;

        /// <summary>
        /// Disposes the message.
        /// </summary>
        public void Dispose()
        {
            // Passing true tells Dispose(bool) that the call came from user code rather than the
            // finalizer. Overrides can then release other managed objects, which is not safe
            // during finalization because those objects may already have been collected.
            Dispose(true);
            // Removes this instance from the finalization queue after explicit disposal, so the
            // destructor below runs only for wrappers that were never disposed.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// The one cleanup hook for subclasses. It receives true from Dispose() and false from the
        /// finalizer. In this base the argument is ignored, and the only effect is setting the
        /// disposed flag.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            // Makes the method idempotent. A second call, for example Dispose followed by a late
            // finalizer, finds the flag already set and returns without doing anything.
            if (!this.isDisposed)
            {
                // Nothing is released here, because this class holds no resources of its own.
                // Setting the flag is the whole effect of base disposal.
                this.isDisposed = true;
            }
        }

        /// <summary>
        /// Destructor for finalizing.
        /// </summary>
        ~OutlookMessageItemWrapper()
        {
            // Passes false because at finalization time other managed objects, such as interop
            // wrappers held by a subclass, may already be finalized and must not be touched.
            Dispose(false);
        }
        #endregion

        #region Core Properties
        /// <summary>
        /// Gets or sets the subject of the item.
        /// </summary>
        public abstract string Subject { get; set; }

        /// <summary>
        /// Gets the entry identifier of the item.
        /// </summary>
        public abstract string EntryID { get; }

        /// <summary>
        /// Gets or sets the message class of the item.
        /// </summary>
        public abstract string MessageClass { get; set; }

        /// <summary>
        /// Gets the Outlook version the item belongs to.
        /// </summary>
        public abstract string OutlookVersion { get; }

        /// <summary>
        /// Gets or sets the body of the item.
        /// </summary>
        public abstract string Body { get; set; }

        /// <summary>
        /// Gets the size of the item.
        /// </summary>
        public abstract int Size { get; }

        /// <summary>
        /// Gets the creation time of the item.
        /// </summary>
        public abstract DateTime CreationTime { get; }

        /// <summary>
        /// Gets the last modification time of the item.
        /// </summary>
        public abstract DateTime LastModificationTime { get; }

        /// <summary>
        /// Gets the Outlook application of the item.
        /// </summary>
        public abstract Application Application { get; }
        #endregion

        // ItemEvents_10 Member(s)
        #region ItemEvents_ Event Handler(s)
        /// <summary>
        /// Event that is invoked after the current item is saved.
        /// </summary>
        public virtual event ItemEvents_10_AfterWriteEventHandler AfterWrite = delegate { };

        /// <summary>
        /// Event that is invoked after an attachment is added to the
        /// current item.
        /// </summary>
        public virtual event ItemEvents_10_AttachmentAddEventHandler AttachmentAdd = delegate { };

        /// <summary>
        /// Event that is invoked after an attachment is viewed inline in
        /// the item inspector.
        /// </summary>
        public virtual event ItemEvents_10_AttachmentReadEventHandler AttachmentRead = delegate { };

        /// <summary>
        /// Event that is invoked after an attachment is removed from the current item.
        /// </summary>
        public virtual event ItemEvents_10_AttachmentRemoveEventHandler AttachmentRemove = delegate { };

        /// <summary>
        /// Event that is invoked before an attachment is added to the current item.
        /// </summary>
        public virtual event ItemEvents_10_BeforeAttachmentAddEventHandler BeforeAttachmentAdd = delegate { };

        /// <summary>
        /// Event that is invoked before an attachment is automatically viewed in
        /// the inspector for the item.
        /// </summary>
        public virtual event ItemEvents_10_BeforeAttachmentPreviewEventHandler BeforeAttachmentPreview = delegate { };

        /// <summary>
        /// Event that is invoked before an attachment is viewed inline in the item
        /// inspector.
        /// </summary>

        public virtual event ItemEvents_10_BeforeAttachmentReadEventHandler BeforeAttachmentRead = delegate { };

        /// <summary>
        /// Event that is invoked before an attachment is saved to the file system.
        /// </summary>
        public virtual event ItemEvents_10_BeforeAttachmentSaveEventHandler BeforeAttachmentSave = delegate { };

        /// <summary>
        /// Event that is invoked before an attachment is saved to temporary location.
        /// </summary>
        public virtual event ItemEvents_10_BeforeAttachmentWriteToTempFileEventHandler BeforeAttachmentWriteToTempFile = delegate { };

        /// <summary>
        /// Event that is invoked before the current item is automatically saved.
        /// </summary>
        public virtual event ItemEvents_10_BeforeAutoSaveEventHandler BeforeAutoSave = delegate { };

        /// <summary>
        /// Event that is invoked before the Name Check feature is performed.
        /// </summary>
        public virtual event ItemEvents_10_BeforeCheckNamesEventHandler BeforeCheckNames = delegate { };

        /// <summary>
        /// Event that is invoked before the current item is deleted.
        /// </summary>
        public virtual event ItemEvents_10_BeforeDeleteEventHandler BeforeDelete = delegate { };

        /// <summary>
        /// Event that is invoked before the current item is read.
        /// </summary>
        public virtual event ItemEvents_10_BeforeReadEventHandler BeforeRead = delegate { };

        /// <summary>
        /// Event that is invoked when the current composition item is closed
        /// or when an item is displayed in an inspector and a different item
        /// is loaded into the inspector.
        /// </summary>
        public virtual event ItemEvents_10_CloseEventHandler CloseItem = delegate { };

        /// <summary>
        /// Event that is invoked when a custom action is invoked from the Choose
        /// Action menu command.
        /// </summary>
        public virtual event ItemEvents_10_CustomActionEventHandler CustomAction = delegate { };

        /// <summary>
        /// Event that is invoked when a user-defined property associated with the
        /// current item is changed.
        /// </summary>
        public virtual event ItemEvents_10_CustomPropertyChangeEventHandler CustomPropertyChange = delegate { };

        /// <summary>
        /// Event that is invoked when the current item is forwarded.
        /// </summary>
        public virtual event ItemEvents_10_ForwardEventHandler ForwardItem = delegate { };

        /// <summary>
        /// Event that is invoked after the current item is automatically
        /// loaded into an inspector.
        /// </summary>
        public virtual event ItemEvents_10_OpenEventHandler Open = delegate { };

        /// <summary>
        /// Event that is invoked when the value of a property of the current
        /// item is changed.
        /// </summary>
        public virtual event ItemEvents_10_PropertyChangeEventHandler PropertyChange = delegate { };

        /// <summary>
        /// Event that is invoked when the current form is viewed in an inspector.
        /// </summary>
        public virtual event ItemEvents_10_ReadEventHandler Read = delegate { };

        /// <summary>
        /// Event that is invoked when the current item is replied to.
        /// </summary>
        public virtual event ItemEvents_10_ReplyEventHandler ReplyItem = delegate { };

        /// <summary>
        /// Event that is invoked when the reply to all method is invoked to respond
        /// to the current item.
        /// </summary>
        public virtual event ItemEvents_10_ReplyAllEventHandler ReplyAllItem = delegate { };

        /// <summary>
        /// Event that is invoked when the send method is called.
        /// </summary>
        public virtual event ItemEvents_10_SendEventHandler SendItem = delegate { };

        /// <summary>
        /// Event that is invoked when the inspector window for the current item
        /// is closed.
        /// </summary>
        public virtual event ItemEvents_10_UnloadEventHandler Unload = delegate { };

        /// <summary>
        /// Event that is invoked when a Write method is called (such as the Save,
        /// SaveAs, or Close methods).
        /// </summary>
        public virtual event ItemEvents_10_WriteEventHandler Write = delegate { };
        #endregion

        // _MailItem Member(s)
        #region Members from _MailItem
        public virtual Actions Actions { get; private set; }
        /// <summary>
        /// Mail-item properties from here on are plain virtual auto-properties with no link to an
        /// underlying Outlook item. Each read returns the last value stored on this wrapper, or the
        /// type default (false, null, zero or DateTime.MinValue) until something sets it or a
        /// subclass overrides it.
        /// </summary>
        public virtual bool AlternateRecipientAllowed { get; set; }
        /// <summary>
        /// The setter is private and no member of this class assigns it, so in the base this always
        /// reads null. A subclass can override only the getter, because the private setter is not
        /// visible to it.
        /// </summary>
        public virtual Attachments Attachments { get; private set; }
        public virtual bool AutoForwarded { get; set; }
        /// <summary>
        /// Read-only to outside code through the private setter, and never assigned here, so the
        /// base value stays false.
        /// </summary>
        public virtual bool AutoResolvedWinner { get; private set; }
        public virtual string BCC { get; set; }
        public virtual string BillingInformation { get; set; }
        /// <summary>
        /// An enum-typed auto-property, so an unset wrapper reports the enum value 0.
        /// </summary>
        public virtual OlBodyFormat BodyFormat { get; set; }
        public virtual string Categories { get; set; }
        public virtual string CC { get; set; }
        public virtual OlObjectClass Class { get; private set; }
        public virtual string Companies { get; set; }
        public virtual Conflicts Conflicts { get; private set; }
        public virtual string ConversationID { get; private set; }
        public virtual string ConversationIndex { get; private set; }
        public virtual string ConversationTopic { get; private set; }
        /// <summary>
        /// An unset time property reads DateTime.MinValue, not null, so callers cannot tell "not
        /// set" from a real value unless the subclass chooses a different value.
        /// </summary>
        public virtual DateTime DeferredDeliveryTime { get; set; }
        public virtual bool DeleteAfterSubmit { get; set; }
        public virtual OlDownloadState DownloadState { get; private set; }
        public virtual bool EnableSharedAttachments { get; set; }
        public virtual DateTime ExpiryTime { get; set; }
        public virtual DateTime FlagDueBy { get; set; }
        public virtual OlFlagIcon FlagIcon { get; set; }
        public virtual string FlagRequest { get; set; }
        public virtual OlFlagStatus FlagStatus { get; set; }
        public virtual FormDescription FormDescription { get; private set; }
        /// <summary>
        /// A property rather than a method call. With its private setter and no assignment in this
        /// class, it reads null unless overridden.
        /// </summary>
        public virtual Inspector GetInspector { get; private set; }
        public virtual bool HasCoverSheet { get; set; }
        public virtual string HTMLBody { get; set; }
        public virtual OlImportance Importance { get; set; }
        public virtual int InternetCodepage { get; set; }
        public virtual bool IsConflict { get; private set; }
        public virtual bool IsIPFax { get; set; }
        public virtual bool IsMarkedAsTask { get; private set; }
        public virtual ItemProperties ItemProperties { get; private set; }
        public virtual Links Links { get; private set; }
        /// <summary>
        /// Typed as object, with a private setter and no assignment here, so the base always yields
        /// null.
        /// </summary>
        public virtual object MAPIOBJECT { get; private set; }
        public virtual OlRemoteStatus MarkForDownload { get; set; }
        public virtual string Mileage { get; set; }
        public virtual bool NoAging { get; set; }
        public virtual bool OriginatorDeliveryReportRequested { get; set; }
        public virtual int OutlookInternalVersion { get; private set; }
        /// <summary>
        /// Stays null in the base, since only this class could set it and no member does.
        /// </summary>
        public virtual object Parent { get; private set; }
        public virtual OlPermission Permission { get; set; }
        public virtual OlPermissionService PermissionService { get; set; }
        public virtual string PermissionTemplateGuid { get; set; }
        public virtual PropertyAccessor PropertyAccessor { get; private set; }
        public virtual bool ReadReceiptRequested { get; set; }
        public virtual string ReceivedByEntryID { get; private set; }
        public virtual string ReceivedByName { get; private set; }
        public virtual string ReceivedOnBehalfOfEntryID { get; private set; }
        public virtual string ReceivedOnBehalfOfName { get; private set; }
        public virtual DateTime ReceivedTime { get; private set; }
        public virtual bool RecipientReassignmentProhibited { get; set; }
        public virtual Recipients Recipients { get; private set; }
        public virtual bool ReminderOverrideDefault { get; set; }
        public virtual bool ReminderPlaySound { get; set; }
        public virtual bool ReminderSet { get; set; }
        public virtual string ReminderSoundFile { get; set; }
        public virtual DateTime ReminderTime { get; set; }
        public virtual OlRemoteStatus RemoteStatus { get; set; }
        public virtual string ReplyRecipientNames { get; private set; }
        public virtual Recipients ReplyRecipients { get; private set; }
        public virtual DateTime RetentionExpirationDate { get; private set; }
        public virtual string RetentionPolicyName { get; private set; }
        /// <summary>
        /// Typed as object, so any value can be stored and no format is checked by this class.
        /// </summary>
        public virtual object RTFBody { get; set; }
        /// <summary>
        /// Not updated by Save or SaveAs, which are empty here. It stays false unless a subclass
        /// overrides the getter.
        /// </summary>
        public virtual bool Saved { get; private set; }
        public virtual MAPIFolder SaveSentMessageFolder { get; set; }
        public virtual AddressEntry Sender { get; set; }
        public virtual string SenderEmailAddress { get; private set; }
        public virtual string SenderEmailType { get; private set; }
        public virtual string SenderName { get; private set; }
        public virtual Account SendUsingAccount { get; set; }
        public virtual OlSensitivity Sensitivity { get; set; }
        /// <summary>
        /// Stays false in the base. Send does not change it, and no member of this class assigns
        /// it.
        /// </summary>
        public virtual bool Sent { get; private set; }
        public virtual DateTime SentOn { get; private set; }
        public virtual string SentOnBehalfOfName { get; set; }
        /// <summary>
        /// A private-setter property that is never assigned here, so it reads null unless a
        /// subclass overrides it.
        /// </summary>
        public virtual NameSpace Session { get; private set; }
        public virtual bool Submitted { get; private set; }
        public virtual DateTime TaskCompletedDate { get; set; }
        public virtual DateTime TaskDueDate { get; set; }
        public virtual DateTime TaskStartDate { get; set; }
        public virtual string TaskSubject { get; set; }
        public virtual string To { get; set; }
        /// <summary>
        /// Typed as DateTime, so an unset value reads DateTime.MinValue.
        /// </summary>
        public virtual DateTime ToDoTaskOrdinal { get; set; }
        public virtual bool UnRead { get; set; }
        public virtual UserProperties UserProperties { get; private set; }
        public virtual string VotingOptions { get; set; }
        public virtual string VotingResponse { get; set; }

        // _MailItem Method(s)
        public virtual void AddBusinessCard(ContactItem contact)
        {
        }
        /// <summary>
        /// The mail-item methods below do nothing in the base. Void methods return at once, and the
        /// others return default, which is null for reference types. Callers of an unoverridden
        /// wrapper therefore get no effect and no exception.
        /// </summary>
        public virtual void ClearConversationIndex()
        {
        }
        public virtual void ClearTaskFlag()
        {
        }
        public virtual void Close(OlInspectorClose SaveMode)
        {
        }
        /// <summary>
        /// Returns null in the base, so callers must check the result before using the copy.
        /// </summary>
        public virtual object Copy()
        {
            return default;
        }
        public virtual void Delete()
        {
        }
        /// <summary>
        /// Modal is optional and defaults to null. The base ignores it and shows nothing.
        /// </summary>
        public virtual void Display(object Modal = null)
        {
        }
        /// <summary>
        /// Returns null unless overridden. Typing the result as the wrapper, not as an interop
        /// item, lets subclasses hand back a wrapped forward.
        /// </summary>
        public virtual OutlookMessageItemWrapper Forward()
        {
            return default;
        }
        /// <summary>
        /// Returns null in the base, so no conversation object is available unless a subclass
        /// provides one.
        /// </summary>
        public virtual Conversation GetConversation()
        {
            return default;
        }
        public virtual void MarkAsTask(OlMarkInterval MarkInterval)
        {
        }
        /// <summary>
        /// Returns null in the base, and the item's state is not changed.
        /// </summary>
        public virtual object Move(MAPIFolder DestFldr)
        {
            return default;
        }
        public virtual void PrintOut()
        {
        }
        /// <summary>
        /// Returns null unless a subclass overrides it. The ReplyItem event is not raised here.
        /// </summary>
        public virtual OutlookMessageItemWrapper Reply()
        {
            return default;
        }
        /// <summary>
        /// Like Reply, it yields null in the base and raises no event.
        /// </summary>
        public virtual OutlookMessageItemWrapper ReplyAll()
        {
            return default;
        }
        /// <summary>
        /// Has no effect in the base. It neither persists anything nor changes the Saved property.
        /// </summary>
        public virtual void Save()
        {
        }
        /// <summary>
        /// Type is optional and defaults to null. Both arguments are ignored here, and no file is
        /// written.
        /// </summary>
        public virtual void SaveAs(string Path, object Type = null)
        {
        }
        /// <summary>
        /// Does nothing in the base. It does not raise SendItem and does not change Sent or
        /// Submitted.
        /// </summary>
        public virtual void Send()
        {
        }
        public virtual void ShowCategoriesDialog()
        {
        }
        #endregion

        // _AppointmentItem Member(s)
        #region Members from _AppointmentItem
        public virtual bool AllDayEvent { get; set; }
        /// <summary>
        /// Appointment-item properties from here on are independent auto-properties. Storing one
        /// does not update any related value, such as End from Start and Duration.
        /// </summary>
        public virtual OlBusyStatus BusyStatus { get; set; }
        public virtual bool ConferenceServerAllowExternal { get; set; }
        public virtual string ConferenceServerPassword { get; set; }
        /// <summary>
        /// Plain int storage with no range check. Setting Duration to 60 leaves Start and End
        /// exactly as they were.
        /// </summary>
        public virtual int Duration { get; set; }
        /// <summary>
        /// Not derived from Start plus Duration in the base. It holds whatever was last assigned,
        /// or DateTime.MinValue.
        /// </summary>
        public virtual DateTime End { get; set; }
        public virtual DateTime EndInEndTimeZone { get; set; }
        /// <summary>
        /// Fully qualified because "using System" also brings System.TimeZone into scope. A bare
        /// TimeZone would be ambiguous between the two namespaces.
        /// </summary>
        public virtual Microsoft.Office.Interop.Outlook.TimeZone EndTimeZone { get; set; }
        /// <summary>
        /// Stored separately from End and EndInEndTimeZone. No time-zone conversion links the three
        /// values in this class.
        /// </summary>
        public virtual DateTime EndUTC { get; set; }
        public virtual bool ForceUpdateToAllAttendees { get; set; }
        /// <summary>
        /// Private setter and no assignment in this class, so it reads null unless overridden.
        /// </summary>
        public virtual string GlobalAppointmentID { get; private set; }
        public virtual bool IsOnlineMeeting { get; set; }
        public virtual bool IsRecurring { get; private set; }
        public virtual string Location { get; set; }
        public virtual OlMeetingStatus MeetingStatus { get; set; }
        public virtual string MeetingWorkspaceURL { get; private set; }
        public virtual bool NetMeetingAutoStart { get; set; }
        public virtual string NetMeetingDocPathName { get; set; }
        public virtual string NetMeetingOrganizerAlias { get; set; }
        public virtual string NetMeetingServer { get; set; }
        public virtual OlNetMeetingType NetMeetingType { get; set; }
        public virtual string NetShowURL { get; set; }
        public virtual string OptionalAttendees { get; set; }
        public virtual string Organizer { get; private set; }
        public virtual OlRecurrenceState RecurrenceState { get; private set; }
        public virtual int ReminderMinutesBeforeStart { get; set; }
        public virtual DateTime ReplyTime { get; set; }
        public virtual string RequiredAttendees { get; set; }
        public virtual string Resources { get; set; }
        public virtual bool ResponseRequested { get; set; }
        public virtual OlResponseStatus ResponseStatus { get; private set; }
        /// <summary>
        /// Independent of StartUTC and StartInStartTimeZone. Assigning one leaves the others
        /// unchanged.
        /// </summary>
        public virtual DateTime Start { get; set; }
        public virtual DateTime StartInStartTimeZone { get; set; }
        /// <summary>
        /// Fully qualified for the same reason as EndTimeZone: System.TimeZone is also in scope.
        /// </summary>
        public virtual Microsoft.Office.Interop.Outlook.TimeZone StartTimeZone { get; set; }
        public virtual DateTime StartUTC { get; set; }

        // _AppointmentItem Method(s)
        public virtual void ClearRecurrencePattern()
        {
        }
        /// <summary>
        /// Returns a raw interop AppointmentItem rather than a wrapper. In the base the result is
        /// null.
        /// </summary>
        public virtual AppointmentItem CopyTo(MAPIFolder DestinationFolder, OlAppointmentCopyOptions CopyOptions)
        {
            return default;
        }
        /// <summary>
        /// Returns null in the base, so no forwarded mail is created.
        /// </summary>
        public virtual MailItem ForwardAsVcal()
        {
            return default;
        }
        public virtual AddressEntry GetOrganizer()
        {
            return default;
        }
        public virtual RecurrencePattern GetRecurrencePattern()
        {
            return default;
        }
        /// <summary>
        /// Both flag arguments are optional objects that default to null. The base ignores all
        /// arguments and returns null.
        /// </summary>
        public virtual MeetingItem Respond(OlMeetingResponse Response, object fNoUI = null, object fAdditionalTextDialog = null)
        {
            return default;
        }
        #endregion

        // _TaskItem Member(s)
        #region Members from _TaskItem
        public virtual int ActualWork { get; set; }
        /// <summary>
        /// Task-item properties from here on are independent auto-properties. None of them
        /// validates its value or keeps related task fields in step.
        /// </summary>
        public virtual string CardData { get; set; }
        /// <summary>
        /// Not linked to PercentComplete, Status or DateCompleted. Setting it to true leaves those
        /// values unchanged.
        /// </summary>
        public virtual bool Complete { get; set; }
        public virtual string ContactNames { get; set; }
        public virtual string Contacts { get; set; }
        public virtual DateTime DateCompleted { get; set; }
        public virtual OlTaskDelegationState DelegationState { get; private set; }
        public virtual string Delegator { get; private set; }
        public virtual DateTime DueDate { get; set; }
        public virtual int Ordinal { get; set; }
        public virtual string Owner { get; set; }
        public virtual OlTaskOwnership Ownership { get; private set; }
        /// <summary>
        /// Accepts any int. No 0–100 range is enforced in this class, so a value such as 150 is
        /// stored as given.
        /// </summary>
        public virtual int PercentComplete { get; set; }
        public virtual OlTaskResponse ResponseState { get; private set; }
        public virtual string Role { get; set; }
        public virtual string SchedulePlusPriority { get; set; }
        public virtual DateTime StartDate { get; set; }
        public virtual OlTaskStatus Status { get; set; }
        public virtual string StatusOnCompletionRecipients { get; set; }
        public virtual string StatusUpdateRecipients { get; set; }
        public virtual bool TeamTask { get; set; }
        /// <summary>
        /// Stored separately from ActualWork, with no check that either value is non-negative.
        /// </summary>
        public virtual int TotalWork { get; set; }

        // _TaskItem Method(s)
        public virtual TaskItem Assign()
        {
            // Returns null in the base, so no assignment item is produced.
            return default;
        }
        public virtual void CancelResponseState()
        {
        }
        public virtual void MarkComplete()
        {
        }
        /// <summary>
        /// An overload of Respond that differs from the appointment version by its OlTaskResponse
        /// parameter type. Here both flag arguments are required, because they have no default
        /// values.
        /// </summary>
        public virtual TaskItem Respond(OlTaskResponse Response, object fNoUI, object fAdditionalTextDialog)
        {
            return default;
        }
        public virtual object StatusReport()
        {
            return default;
        }
        /// <summary>
        /// Returns false in the base, so callers see the recurrence as not skipped.
        /// </summary>
        public virtual bool SkipRecurrence()
        {
            return false; ;
        }
        #endregion

        // _PostItem Member(s)
        #region Members from _PostItem
        public virtual string Account { get; set; }
        /// <summary>
        /// Post-item method that does nothing in the base.
        /// </summary>
        public virtual void Post()
        {
        }
        /// <summary>
        /// Returns false unless overridden, so callers see the call as unsuccessful.
        /// </summary>
        public virtual bool SetACLs()
        {
            return false;
        }
        #endregion

        // _ContactItem Member(s)
        #region Members from _ContactItem
        public virtual DateTime Anniversary { get; set; }
        /// <summary>
        /// Contact-item properties from here on are independent auto-properties. Composite names,
        /// addresses and e-mail fields are not derived from one another.
        /// </summary>
        public virtual string AssistantName { get; set; }
        public virtual string AssistantTelephoneNumber { get; set; }
        /// <summary>
        /// Unset, this reads DateTime.MinValue rather than an empty value.
        /// </summary>
        public virtual DateTime Birthday { get; set; }
        public virtual string Business2TelephoneNumber { get; set; }
        public virtual string BusinessAddress { get; set; }
        public virtual string BusinessAddressCity { get; set; }
        public virtual string BusinessAddressCountry { get; set; }
        public virtual string BusinessAddressPostalCode { get; set; }
        public virtual string BusinessAddressPostOfficeBox { get; set; }
        public virtual string BusinessAddressState { get; set; }
        public virtual string BusinessAddressStreet { get; set; }
        public virtual string BusinessCardLayoutXml { get; set; }
        /// <summary>
        /// Private setter and never assigned here, so the base reports enum value 0.
        /// </summary>
        public virtual OlBusinessCardType BusinessCardType { get; private set; }
        public virtual string BusinessFaxNumber { get; set; }
        public virtual string BusinessHomePage { get; set; }
        public virtual string BusinessTelephoneNumber { get; set; }
        public virtual string CallbackTelephoneNumber { get; set; }
        public virtual string CarTelephoneNumber { get; set; }
        public virtual string Children { get; set; }
        /// <summary>
        /// This composite name and the similar ones below are not built from FirstName, LastName or
        /// CompanyName. Their private setters are never called here, so each reads null unless
        /// overridden.
        /// </summary>
        public virtual string CompanyAndFullName { get; private set; }
        public virtual string CompanyLastFirstNoSpace { get; private set; }
        public virtual string CompanyLastFirstSpaceOnly { get; private set; }
        public virtual string CompanyMainTelephoneNumber { get; set; }
        public virtual string CompanyName { get; set; }
        public virtual string ComputerNetworkName { get; set; }
        public virtual string CustomerID { get; set; }
        public virtual string Department { get; set; }
        /// <summary>
        /// Setting this does not fill Email1EntryID, Email1DisplayName or Email1AddressType. Each
        /// of them keeps its own stored value.
        /// </summary>
        public virtual string Email1Address { get; set; }
        public virtual string Email1AddressType { get; set; }
        public virtual string Email1DisplayName { get; set; }
        /// <summary>
        /// Private setter with no assignment here, so it stays null even after Email1Address is
        /// set.
        /// </summary>
        public virtual string Email1EntryID { get; private set; }
        public virtual string Email2Address { get; set; }
        public virtual string Email2AddressType { get; set; }
        public virtual string Email2DisplayName { get; set; }
        public virtual string Email2EntryID { get; private set; }
        public virtual string Email3Address { get; set; }
        public virtual string Email3AddressType { get; set; }
        public virtual string Email3DisplayName { get; set; }
        public virtual string Email3EntryID { get; private set; }
        public virtual string FileAs { get; set; }
        public virtual string FirstName { get; set; }
        public virtual string FTPSite { get; set; }
        public virtual string FullName { get; set; }
        public virtual string FullNameAndCompany { get; private set; }
        /// <summary>
        /// Enum-typed, so an unset wrapper reports the enum value 0.
        /// </summary>
        public virtual OlGender Gender { get; set; }
        public virtual string GovernmentIDNumber { get; set; }
        public virtual bool HasPicture { get; private set; }
        public virtual string Hobby { get; set; }
        public virtual string Home2TelephoneNumber { get; set; }
        public virtual string HomeAddress { get; set; }
        public virtual string HomeAddressCity { get; set; }
        public virtual string HomeAddressCountry { get; set; }
        public virtual string HomeAddressPostalCode { get; set; }
        public virtual string HomeAddressPostOfficeBox { get; set; }
        public virtual string HomeAddressState { get; set; }
        public virtual string HomeAddressStreet { get; set; }
        public virtual string HomeFaxNumber { get; set; }
        public virtual string HomeTelephoneNumber { get; set; }
        public virtual string IMAddress { get; set; }
        public virtual string Initials { get; set; }
        public virtual string InternetFreeBusyAddress { get; set; }
        public virtual string ISDNNumber { get; set; }
        public virtual string JobTitle { get; set; }
        public virtual bool Journal { get; set; }
        public virtual string Language { get; set; }
        /// <summary>
        /// Read-only outside this class and never assigned in it, so it is null unless a subclass
        /// overrides the getter.
        /// </summary>
        public virtual string LastFirstAndSuffix { get; private set; }
        public virtual string LastFirstNoSpace { get; private set; }
        public virtual string LastFirstNoSpaceAndSuffix { get; private set; }
        public virtual string LastFirstNoSpaceCompany { get; private set; }
        public virtual string LastFirstSpaceOnly { get; private set; }
        public virtual string LastFirstSpaceOnlyCompany { get; private set; }
        public virtual string LastName { get; set; }
        public virtual string LastNameAndFirstName { get; private set; }
        public virtual string MailingAddress { get; set; }
        public virtual string MailingAddressCity { get; set; }
        public virtual string MailingAddressCountry { get; set; }
        public virtual string MailingAddressPostalCode { get; set; }
        public virtual string MailingAddressPostOfficeBox { get; set; }
        public virtual string MailingAddressState { get; set; }
        public virtual string MailingAddressStreet { get; set; }
        public virtual string ManagerName { get; set; }
        public virtual string MiddleName { get; set; }
        public virtual string MobileTelephoneNumber { get; set; }
        public virtual string NetMeetingAlias { get; set; }
        public virtual string NickName { get; set; }
        public virtual string OfficeLocation { get; set; }
        public virtual string OrganizationalIDNumber { get; set; }
        public virtual string OtherAddress { get; set; }
        public virtual string OtherAddressCity { get; set; }
        public virtual string OtherAddressCountry { get; set; }
        public virtual string OtherAddressPostalCode { get; set; }
        public virtual string OtherAddressPostOfficeBox { get; set; }
        public virtual string OtherAddressState { get; set; }
        public virtual string OtherAddressStreet { get; set; }
        public virtual string OtherFaxNumber { get; set; }
        public virtual string OtherTelephoneNumber { get; set; }
        public virtual string PagerNumber { get; set; }
        public virtual string PersonalHomePage { get; set; }
        public virtual string PrimaryTelephoneNumber { get; set; }
        public virtual string Profession { get; set; }
        public virtual string RadioTelephoneNumber { get; set; }
        public virtual string ReferredBy { get; set; }
        /// <summary>
        /// Only stores the chosen enum value. It does not copy any of the address fields into
        /// MailingAddress.
        /// </summary>
        public virtual OlMailingAddress SelectedMailingAddress { get; set; }
        public virtual string Spouse { get; set; }
        public virtual string Suffix { get; set; }
        public virtual string TelexNumber { get; set; }
        public virtual string Title { get; set; }
        public virtual string TTYTDDTelephoneNumber { get; set; }
        /// <summary>
        /// User1 to User4 are four separate free-form string slots with no validation.
        /// </summary>
        public virtual string User1 { get; set; }
        public virtual string User2 { get; set; }
        public virtual string User3 { get; set; }
        public virtual string User4 { get; set; }
        public virtual string UserCertificate { get; set; }
        public virtual string WebPage { get; set; }
        public virtual string YomiCompanyName { get; set; }
        public virtual string YomiFirstName { get; set; }
        public virtual string YomiLastName { get; set; }

        // _ContactItem Method(s)
        public virtual void AddBusinessCardLogoPicture(string Path)
        {
        }
        /// <summary>
        /// Ignores Path in the base. HasPicture is not updated, since its setter is private and
        /// never called.
        /// </summary>
        public virtual void AddPicture(string Path)
        {
        }
        /// <summary>
        /// Returns null in the base, so no mail item is created.
        /// </summary>
        public virtual MailItem ForwardAsBusinessCard()
        {
            return default;
        }
        public virtual MailItem ForwardAsVcard()
        {
            return default;
        }
        /// <summary>
        /// Has no effect in the base, and HasPicture is unchanged.
        /// </summary>
        public virtual void RemovePicture()
        {
        }
        public virtual void ResetBusinessCard()
        {
        }
        /// <summary>
        /// Ignores Path, and no image file is written in the base.
        /// </summary>
        public virtual void SaveBusinessCardImage(string Path)
        {
        }
        public virtual void ShowBusinessCardEditor()
        {
        }
        /// <summary>
        /// Shows no dialog in the base, and the PhoneNumber argument is ignored.
        /// </summary>
        public virtual void ShowCheckPhoneDialog(OlContactPhoneNumber PhoneNumber)
        {
        }
        #endregion
    }
}
