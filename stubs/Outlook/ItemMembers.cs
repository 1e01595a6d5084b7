// Stand-in for Outlook (Microsoft.Office.Interop.Outlook): not Outlook. The further members of the items that
// 051 (OutlookMessageWrapper) forwards: values are kept in the item file like the others (Items.cs); the other
// Outlook objects they hand out are plain classes without members; user interface and server actions do nothing.
using System;

namespace Microsoft.Office.Interop.Outlook
{
    /// <summary>
    /// These enums have no named members here, unlike Outlook's, so a value is just the number
    /// stored with the item, cast back, and 0 when none is stored.
    /// </summary>
    public enum OlAppointmentCopyOptions { }
    public enum OlBodyFormat { }
    public enum OlBusinessCardType { }
    public enum OlBusyStatus { }
    public enum OlContactPhoneNumber { }
    public enum OlDownloadState { }
    public enum OlFlagIcon { }
    public enum OlFlagStatus { }
    public enum OlGender { }
    public enum OlImportance { olImportanceLow = 0, olImportanceNormal = 1, olImportanceHigh = 2 }
    public enum OlMailingAddress { }
    public enum OlMarkInterval { }
    public enum OlMeetingResponse { }
    public enum OlMeetingStatus { }
    public enum OlNetMeetingType { }
    public enum OlObjectClass { }
    public enum OlPermission { }
    public enum OlPermissionService { }
    public enum OlRecurrenceState { }
    public enum OlRemoteStatus { }
    public enum OlResponseStatus { }
    public enum OlSensitivity { }
    public enum OlTaskDelegationState { }
    public enum OlTaskOwnership { }
    public enum OlTaskResponse { }
    public enum OlTaskStatus { }
    /// <summary>
    /// These classes are empty here, while Outlook's have members. The item properties of these
    /// types are plain fields that stay null until something is assigned.
    /// </summary>
    public class Account { }
    public class Actions { }
    public class Conflicts { }
    public class Conversation { }
    public class FormDescription { }
    public class Inspector { }
    public class ItemProperties { }
    public class Links { }
    public class MeetingItem { }
    public class PropertyAccessor { }
    public class RecurrencePattern { }
    public class TimeZone { }
    public enum OlUserPropertyType { olText = 1 }

    /// <summary>A named value the user put on an item, kept with the item's values (file line "User.Name: value").</summary>
    public class UserProperty
    {
        readonly OutlookItem _item;
        internal UserProperty(OutlookItem item, string name) { _item = item; Name = name; }
        public string Name { get; }
        /// <summary>
        /// Whatever is set is stored as invariant-culture text, so Value gives back that text
        /// rather than a value of the property's declared type as in Outlook.
        /// </summary>
        public object Value { get => _item.Props[UserProperties.Key(Name)]; set => _item.Props[UserProperties.Key(Name)] = Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture); }
    }

    /// <summary>The user's own named values of an item; saved with it, and Items.Restrict filters on them.</summary>
    public class UserProperties
    {
        readonly OutlookItem _item;
        internal UserProperties(OutlookItem item) { _item = item; }
        internal static string Key(string name) => "User." + name;

        public UserProperty Add(string name, OlUserPropertyType type)
        {
            // The type argument is ignored, so every user property holds text. Adding a name that
            // already exists keeps its value and returns a new wrapper for it.
            if (!_item.Props.ContainsKey(Key(name))) _item.Props[Key(name)] = "";
            return new UserProperty(_item, name);
        }

        /// <summary>
        /// The index is always used as a name, so a number finds a property only if one is named by
        /// that number, whereas Outlook also accepts a 1-based position. A missing name gives null.
        /// </summary>
        public UserProperty this[object index] => _item.Props.ContainsKey(Key(index.ToString())) ? new UserProperty(_item, index.ToString()) : null;
    }

    public partial class MailItem
    {
        /// <summary>
        /// Outlook fills OutlookVersion, Size, CreationTime and LastModificationTime itself and
        /// makes them read-only; here they are stored values like the others and change only when
        /// set.
        /// </summary>
        public string OutlookVersion { get => Get(); set => Set(value); }
        public int Size { get => (int)GetInt(); set => Set(value.ToString()); }
        public DateTime CreationTime { get => GetDate(); set => SetDate(value); }
        public DateTime LastModificationTime { get => GetDate(); set => SetDate(value); }
        /// <summary>
        /// Application, Session and the other object-valued properties are plain fields that stay
        /// null until assigned, whereas Outlook supplies its own objects for them.
        /// </summary>
        public Application Application { get; set; }
        public Actions Actions { get; set; }
        public bool AlternateRecipientAllowed { get => Get() == "True"; set => Set(value.ToString()); }
        public bool AutoForwarded { get => Get() == "True"; set => Set(value.ToString()); }
        public bool AutoResolvedWinner { get => Get() == "True"; set => Set(value.ToString()); }
        public string BCC { get => Get(); set => Set(value); }
        public string BillingInformation { get => Get(); set => Set(value); }
        public OlBodyFormat BodyFormat { get => (OlBodyFormat)GetInt(); set => Set(((int)value).ToString()); }
        public string CC { get => Get(); set => Set(value); }
        public OlObjectClass Class { get => (OlObjectClass)GetInt(); set => Set(((int)value).ToString()); }
        public string Companies { get => Get(); set => Set(value); }
        public Conflicts Conflicts { get; set; }
        public string ConversationID { get => Get(); set => Set(value); }
        public string ConversationIndex { get => Get(); set => Set(value); }
        public string ConversationTopic { get => Get(); set => Set(value); }
        public DateTime DeferredDeliveryTime { get => GetDate(); set => SetDate(value); }
        public bool DeleteAfterSubmit { get => Get() == "True"; set => Set(value.ToString()); }
        public OlDownloadState DownloadState { get => (OlDownloadState)GetInt(); set => Set(((int)value).ToString()); }
        public bool EnableSharedAttachments { get => Get() == "True"; set => Set(value.ToString()); }
        public DateTime ExpiryTime { get => GetDate(); set => SetDate(value); }
        public DateTime FlagDueBy { get => GetDate(); set => SetDate(value); }
        public OlFlagIcon FlagIcon { get => (OlFlagIcon)GetInt(); set => Set(((int)value).ToString()); }
        public string FlagRequest { get => Get(); set => Set(value); }
        public OlFlagStatus FlagStatus { get => (OlFlagStatus)GetInt(); set => Set(((int)value).ToString()); }
        public FormDescription FormDescription { get; set; }
        public Inspector GetInspector { get; set; }
        public bool HasCoverSheet { get => Get() == "True"; set => Set(value.ToString()); }
        /// <summary>
        /// HTMLBody is stored apart from Body and BodyFormat. In Outlook, setting HTMLBody also
        /// changes Body and switches BodyFormat to HTML.
        /// </summary>
        public string HTMLBody { get => Get(); set => Set(value); }
        public OlImportance Importance { get => (OlImportance)GetInt(); set => Set(((int)value).ToString()); }
        public int InternetCodepage { get => (int)GetInt(); set => Set(value.ToString()); }
        public bool IsConflict { get => Get() == "True"; set => Set(value.ToString()); }
        public bool IsIPFax { get => Get() == "True"; set => Set(value.ToString()); }
        public bool IsMarkedAsTask { get => Get() == "True"; set => Set(value.ToString()); }
        public ItemProperties ItemProperties { get; set; }
        public Links Links { get; set; }
        public object MAPIOBJECT { get; set; }
        public OlRemoteStatus MarkForDownload { get => (OlRemoteStatus)GetInt(); set => Set(((int)value).ToString()); }
        public string Mileage { get => Get(); set => Set(value); }
        public bool NoAging { get => Get() == "True"; set => Set(value.ToString()); }
        public bool OriginatorDeliveryReportRequested { get => Get() == "True"; set => Set(value.ToString()); }
        public int OutlookInternalVersion { get => (int)GetInt(); set => Set(value.ToString()); }
        public OlPermission Permission { get => (OlPermission)GetInt(); set => Set(((int)value).ToString()); }
        public OlPermissionService PermissionService { get => (OlPermissionService)GetInt(); set => Set(((int)value).ToString()); }
        public string PermissionTemplateGuid { get => Get(); set => Set(value); }
        public PropertyAccessor PropertyAccessor { get; set; }
        public bool ReadReceiptRequested { get => Get() == "True"; set => Set(value.ToString()); }
        public string ReceivedByEntryID { get => Get(); set => Set(value); }
        public string ReceivedByName { get => Get(); set => Set(value); }
        public string ReceivedOnBehalfOfEntryID { get => Get(); set => Set(value); }
        public string ReceivedOnBehalfOfName { get => Get(); set => Set(value); }
        public bool RecipientReassignmentProhibited { get => Get() == "True"; set => Set(value.ToString()); }
        public bool ReminderOverrideDefault { get => Get() == "True"; set => Set(value.ToString()); }
        public bool ReminderPlaySound { get => Get() == "True"; set => Set(value.ToString()); }
        public bool ReminderSet { get => Get() == "True"; set => Set(value.ToString()); }
        public string ReminderSoundFile { get => Get(); set => Set(value); }
        public DateTime ReminderTime { get => GetDate(); set => SetDate(value); }
        public OlRemoteStatus RemoteStatus { get => (OlRemoteStatus)GetInt(); set => Set(((int)value).ToString()); }
        public string ReplyRecipientNames { get => Get(); set => Set(value); }
        public Recipients ReplyRecipients { get; set; }
        public DateTime RetentionExpirationDate { get => GetDate(); set => SetDate(value); }
        public string RetentionPolicyName { get => Get(); set => Set(value); }
        /// <summary>
        /// RTFBody is held only on this object, not among the stored values, and it is not derived
        /// from the body as Outlook's is.
        /// </summary>
        public object RTFBody { get; set; }
        /// <summary>
        /// Saved can be set here, though Outlook keeps it read-only and works it out from whether
        /// the item has unsaved changes.
        /// </summary>
        public bool Saved { get => Get() == "True"; set => Set(value.ToString()); }
        public MAPIFolder SaveSentMessageFolder { get; set; }
        public string SenderEmailType { get => Get(); set => Set(value); }
        public string SenderName { get => Get(); set => Set(value); }
        public Account SendUsingAccount { get; set; }
        public OlSensitivity Sensitivity { get => (OlSensitivity)GetInt(); set => Set(((int)value).ToString()); }
        /// <summary>
        /// Sent and Submitted can be set here, though Outlook keeps both read-only and sets them
        /// itself when the item is sent.
        /// </summary>
        public bool Sent { get => Get() == "True"; set => Set(value.ToString()); }
        public string SentOnBehalfOfName { get => Get(); set => Set(value); }
        public NameSpace Session { get; set; }
        public bool Submitted { get => Get() == "True"; set => Set(value.ToString()); }
        /// <summary>
        /// MarkAsTask and ClearTaskFlag do nothing here, so the task dates and TaskSubject change
        /// only when set. Outlook's flag methods fill or clear them.
        /// </summary>
        public DateTime TaskCompletedDate { get => GetDate(); set => SetDate(value); }
        public DateTime TaskDueDate { get => GetDate(); set => SetDate(value); }
        public DateTime TaskStartDate { get => GetDate(); set => SetDate(value); }
        public string TaskSubject { get => Get(); set => Set(value); }
        public DateTime ToDoTaskOrdinal { get => GetDate(); set => SetDate(value); }
        public bool UnRead { get => Get() == "True"; set => Set(value.ToString()); }
        public string VotingOptions { get => Get(); set => Set(value); }
        public string VotingResponse { get => Get(); set => Set(value); }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void AddBusinessCard(ContactItem contact) { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void ClearConversationIndex() { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void ClearTaskFlag() { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void Display(object Modal = null) { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public Conversation GetConversation() => null;
        /// <summary>User interface or server action: does nothing here.</summary>
        public void MarkAsTask(OlMarkInterval MarkInterval) { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void PrintOut() { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void ShowCategoriesDialog() { }
    }

    public partial class AppointmentItem
    {
        public string OutlookVersion { get => Get(); set => Set(value); }
        public int Size { get => (int)GetInt(); set => Set(value.ToString()); }
        public DateTime CreationTime { get => GetDate(); set => SetDate(value); }
        public DateTime LastModificationTime { get => GetDate(); set => SetDate(value); }
        public Application Application { get; set; }
        public Actions Actions { get; set; }
        public bool AutoResolvedWinner { get => Get() == "True"; set => Set(value.ToString()); }
        public string BillingInformation { get => Get(); set => Set(value); }
        public OlBusyStatus BusyStatus { get => (OlBusyStatus)GetInt(); set => Set(((int)value).ToString()); }
        public OlObjectClass Class { get => (OlObjectClass)GetInt(); set => Set(((int)value).ToString()); }
        public string Companies { get => Get(); set => Set(value); }
        public bool ConferenceServerAllowExternal { get => Get() == "True"; set => Set(value.ToString()); }
        public string ConferenceServerPassword { get => Get(); set => Set(value); }
        public Conflicts Conflicts { get; set; }
        public string ConversationID { get => Get(); set => Set(value); }
        public string ConversationIndex { get => Get(); set => Set(value); }
        public string ConversationTopic { get => Get(); set => Set(value); }
        public OlDownloadState DownloadState { get => (OlDownloadState)GetInt(); set => Set(((int)value).ToString()); }
        /// <summary>
        /// Duration is stored apart from the start and end here; in Outlook, setting Duration moves
        /// the end time.
        /// </summary>
        public int Duration { get => (int)GetInt(); set => Set(value.ToString()); }
        public DateTime EndInEndTimeZone { get => GetDate(); set => SetDate(value); }
        public TimeZone EndTimeZone { get; set; }
        /// <summary>
        /// EndUTC, StartUTC and the time-zone values are stored apart from each other and from the
        /// start and end, whereas Outlook derives each from the others.
        /// </summary>
        public DateTime EndUTC { get => GetDate(); set => SetDate(value); }
        public bool ForceUpdateToAllAttendees { get => Get() == "True"; set => Set(value.ToString()); }
        public FormDescription FormDescription { get; set; }
        public Inspector GetInspector { get; set; }
        public OlImportance Importance { get => (OlImportance)GetInt(); set => Set(((int)value).ToString()); }
        public int InternetCodepage { get => (int)GetInt(); set => Set(value.ToString()); }
        public bool IsConflict { get => Get() == "True"; set => Set(value.ToString()); }
        public bool IsOnlineMeeting { get => Get() == "True"; set => Set(value.ToString()); }
        /// <summary>
        /// IsRecurring is only the stored flag: GetRecurrencePattern gives null here, whereas
        /// Outlook returns a pattern and so makes the item recurring.
        /// </summary>
        public bool IsRecurring { get => Get() == "True"; set => Set(value.ToString()); }
        public ItemProperties ItemProperties { get; set; }
        public Links Links { get; set; }
        public object MAPIOBJECT { get; set; }
        public OlRemoteStatus MarkForDownload { get => (OlRemoteStatus)GetInt(); set => Set(((int)value).ToString()); }
        public OlMeetingStatus MeetingStatus { get => (OlMeetingStatus)GetInt(); set => Set(((int)value).ToString()); }
        public string MeetingWorkspaceURL { get => Get(); set => Set(value); }
        public string Mileage { get => Get(); set => Set(value); }
        public bool NetMeetingAutoStart { get => Get() == "True"; set => Set(value.ToString()); }
        public string NetMeetingDocPathName { get => Get(); set => Set(value); }
        public string NetMeetingOrganizerAlias { get => Get(); set => Set(value); }
        public string NetMeetingServer { get => Get(); set => Set(value); }
        public OlNetMeetingType NetMeetingType { get => (OlNetMeetingType)GetInt(); set => Set(((int)value).ToString()); }
        public string NetShowURL { get => Get(); set => Set(value); }
        public bool NoAging { get => Get() == "True"; set => Set(value.ToString()); }
        public string OptionalAttendees { get => Get(); set => Set(value); }
        public string Organizer { get => Get(); set => Set(value); }
        public int OutlookInternalVersion { get => (int)GetInt(); set => Set(value.ToString()); }
        public PropertyAccessor PropertyAccessor { get; set; }
        public Recipients Recipients { get; set; }
        public OlRecurrenceState RecurrenceState { get => (OlRecurrenceState)GetInt(); set => Set(((int)value).ToString()); }
        public int ReminderMinutesBeforeStart { get => (int)GetInt(); set => Set(value.ToString()); }
        public bool ReminderOverrideDefault { get => Get() == "True"; set => Set(value.ToString()); }
        public bool ReminderPlaySound { get => Get() == "True"; set => Set(value.ToString()); }
        public bool ReminderSet { get => Get() == "True"; set => Set(value.ToString()); }
        public string ReminderSoundFile { get => Get(); set => Set(value); }
        public DateTime ReplyTime { get => GetDate(); set => SetDate(value); }
        public string RequiredAttendees { get => Get(); set => Set(value); }
        public string Resources { get => Get(); set => Set(value); }
        public bool ResponseRequested { get => Get() == "True"; set => Set(value.ToString()); }
        public OlResponseStatus ResponseStatus { get => (OlResponseStatus)GetInt(); set => Set(((int)value).ToString()); }
        public object RTFBody { get; set; }
        public bool Saved { get => Get() == "True"; set => Set(value.ToString()); }
        public Account SendUsingAccount { get; set; }
        public OlSensitivity Sensitivity { get => (OlSensitivity)GetInt(); set => Set(((int)value).ToString()); }
        public NameSpace Session { get; set; }
        public DateTime StartInStartTimeZone { get => GetDate(); set => SetDate(value); }
        public TimeZone StartTimeZone { get; set; }
        public DateTime StartUTC { get => GetDate(); set => SetDate(value); }
        public bool UnRead { get => Get() == "True"; set => Set(value.ToString()); }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void ClearRecurrencePattern() { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public AppointmentItem CopyTo(MAPIFolder DestinationFolder, OlAppointmentCopyOptions CopyOptions) => null;
        /// <summary>User interface or server action: does nothing here.</summary>
        public void Display(object Modal = null) { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public MailItem ForwardAsVcal() => null;
        /// <summary>User interface or server action: does nothing here.</summary>
        public Conversation GetConversation() => null;
        /// <summary>User interface or server action: does nothing here.</summary>
        public AddressEntry GetOrganizer() => null;
        /// <summary>User interface or server action: does nothing here.</summary>
        public RecurrencePattern GetRecurrencePattern() => null;
        /// <summary>User interface or server action: does nothing here.</summary>
        public void PrintOut() { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public MeetingItem Respond(OlMeetingResponse Response, object fNoUI = null, object fAdditionalTextDialog = null) => null;
        /// <summary>User interface or server action: does nothing here.</summary>
        public void ShowCategoriesDialog() { }
    }

    public partial class ContactItem
    {
        public string OutlookVersion { get => Get(); set => Set(value); }
        public int Size { get => (int)GetInt(); set => Set(value.ToString()); }
        public DateTime CreationTime { get => GetDate(); set => SetDate(value); }
        public DateTime LastModificationTime { get => GetDate(); set => SetDate(value); }
        public Application Application { get; set; }
        public string Account { get => Get(); set => Set(value); }
        public Actions Actions { get; set; }
        public DateTime Anniversary { get => GetDate(); set => SetDate(value); }
        public string AssistantTelephoneNumber { get => Get(); set => Set(value); }
        public bool AutoResolvedWinner { get => Get() == "True"; set => Set(value.ToString()); }
        public string BusinessAddress { get => Get(); set => Set(value); }
        public string BusinessAddressCountry { get => Get(); set => Set(value); }
        public string BusinessCardLayoutXml { get => Get(); set => Set(value); }
        public OlBusinessCardType BusinessCardType { get => (OlBusinessCardType)GetInt(); set => Set(((int)value).ToString()); }
        public string BusinessHomePage { get => Get(); set => Set(value); }
        public string CallbackTelephoneNumber { get => Get(); set => Set(value); }
        public string CarTelephoneNumber { get => Get(); set => Set(value); }
        public OlObjectClass Class { get => (OlObjectClass)GetInt(); set => Set(((int)value).ToString()); }
        public string Companies { get => Get(); set => Set(value); }
        /// <summary>
        /// CompanyAndFullName and the other combined name forms are stored on their own here.
        /// Outlook builds them from the name and company fields and makes them read-only.
        /// </summary>
        public string CompanyAndFullName { get => Get(); set => Set(value); }
        public string CompanyLastFirstNoSpace { get => Get(); set => Set(value); }
        public string CompanyLastFirstSpaceOnly { get => Get(); set => Set(value); }
        public string CompanyMainTelephoneNumber { get => Get(); set => Set(value); }
        public string ComputerNetworkName { get => Get(); set => Set(value); }
        public Conflicts Conflicts { get; set; }
        public string ConversationID { get => Get(); set => Set(value); }
        public string ConversationIndex { get => Get(); set => Set(value); }
        public string ConversationTopic { get => Get(); set => Set(value); }
        public OlDownloadState DownloadState { get => (OlDownloadState)GetInt(); set => Set(((int)value).ToString()); }
        public string Email1AddressType { get => Get(); set => Set(value); }
        public string Email1DisplayName { get => Get(); set => Set(value); }
        public string Email1EntryID { get => Get(); set => Set(value); }
        public string Email2AddressType { get => Get(); set => Set(value); }
        public string Email2DisplayName { get => Get(); set => Set(value); }
        public string Email2EntryID { get => Get(); set => Set(value); }
        public string Email3Address { get => Get(); set => Set(value); }
        public string Email3AddressType { get => Get(); set => Set(value); }
        public string Email3DisplayName { get => Get(); set => Set(value); }
        public string Email3EntryID { get => Get(); set => Set(value); }
        public string FileAs { get => Get(); set => Set(value); }
        public FormDescription FormDescription { get; set; }
        public string FTPSite { get => Get(); set => Set(value); }
        public string FullNameAndCompany { get => Get(); set => Set(value); }
        public OlGender Gender { get => (OlGender)GetInt(); set => Set(((int)value).ToString()); }
        public Inspector GetInspector { get; set; }
        public string GovernmentIDNumber { get => Get(); set => Set(value); }
        /// <summary>
        /// HasPicture is only the stored flag, since AddPicture and RemovePicture do nothing here;
        /// in Outlook it is read-only and follows the attached picture.
        /// </summary>
        public bool HasPicture { get => Get() == "True"; set => Set(value.ToString()); }
        public string Hobby { get => Get(); set => Set(value); }
        public string Home2TelephoneNumber { get => Get(); set => Set(value); }
        public string HomeAddress { get => Get(); set => Set(value); }
        public string HomeAddressCity { get => Get(); set => Set(value); }
        public string HomeAddressCountry { get => Get(); set => Set(value); }
        public string HomeAddressPostalCode { get => Get(); set => Set(value); }
        public string HomeAddressPostOfficeBox { get => Get(); set => Set(value); }
        public string IMAddress { get => Get(); set => Set(value); }
        public OlImportance Importance { get => (OlImportance)GetInt(); set => Set(((int)value).ToString()); }
        public string Initials { get => Get(); set => Set(value); }
        public string InternetFreeBusyAddress { get => Get(); set => Set(value); }
        public bool IsConflict { get => Get() == "True"; set => Set(value.ToString()); }
        public string ISDNNumber { get => Get(); set => Set(value); }
        public bool IsMarkedAsTask { get => Get() == "True"; set => Set(value.ToString()); }
        public ItemProperties ItemProperties { get; set; }
        public string JobTitle { get => Get(); set => Set(value); }
        public bool Journal { get => Get() == "True"; set => Set(value.ToString()); }
        public string Language { get => Get(); set => Set(value); }
        public string LastFirstAndSuffix { get => Get(); set => Set(value); }
        public string LastFirstNoSpace { get => Get(); set => Set(value); }
        public string LastFirstNoSpaceAndSuffix { get => Get(); set => Set(value); }
        public string LastFirstNoSpaceCompany { get => Get(); set => Set(value); }
        public string LastFirstSpaceOnly { get => Get(); set => Set(value); }
        public string LastFirstSpaceOnlyCompany { get => Get(); set => Set(value); }
        public string LastNameAndFirstName { get => Get(); set => Set(value); }
        public Links Links { get; set; }
        public string MailingAddress { get => Get(); set => Set(value); }
        public string MailingAddressCity { get => Get(); set => Set(value); }
        public string MailingAddressCountry { get => Get(); set => Set(value); }
        public string MailingAddressPostalCode { get => Get(); set => Set(value); }
        public string MailingAddressPostOfficeBox { get => Get(); set => Set(value); }
        public string MailingAddressState { get => Get(); set => Set(value); }
        public string MailingAddressStreet { get => Get(); set => Set(value); }
        public string ManagerName { get => Get(); set => Set(value); }
        public object MAPIOBJECT { get; set; }
        public OlRemoteStatus MarkForDownload { get => (OlRemoteStatus)GetInt(); set => Set(((int)value).ToString()); }
        public string MiddleName { get => Get(); set => Set(value); }
        public string Mileage { get => Get(); set => Set(value); }
        public string NetMeetingAlias { get => Get(); set => Set(value); }
        public string NetMeetingServer { get => Get(); set => Set(value); }
        public string NickName { get => Get(); set => Set(value); }
        public bool NoAging { get => Get() == "True"; set => Set(value.ToString()); }
        public string OfficeLocation { get => Get(); set => Set(value); }
        public string OtherAddress { get => Get(); set => Set(value); }
        public string OtherAddressCity { get => Get(); set => Set(value); }
        public string OtherAddressCountry { get => Get(); set => Set(value); }
        public string OtherAddressPostalCode { get => Get(); set => Set(value); }
        public string OtherAddressPostOfficeBox { get => Get(); set => Set(value); }
        public string OtherAddressState { get => Get(); set => Set(value); }
        public string OtherAddressStreet { get => Get(); set => Set(value); }
        public string OtherFaxNumber { get => Get(); set => Set(value); }
        public string OtherTelephoneNumber { get => Get(); set => Set(value); }
        public int OutlookInternalVersion { get => (int)GetInt(); set => Set(value.ToString()); }
        public string PersonalHomePage { get => Get(); set => Set(value); }
        public string PrimaryTelephoneNumber { get => Get(); set => Set(value); }
        public string Profession { get => Get(); set => Set(value); }
        public PropertyAccessor PropertyAccessor { get; set; }
        public string ReferredBy { get => Get(); set => Set(value); }
        public bool ReminderOverrideDefault { get => Get() == "True"; set => Set(value.ToString()); }
        public bool ReminderPlaySound { get => Get() == "True"; set => Set(value.ToString()); }
        public bool ReminderSet { get => Get() == "True"; set => Set(value.ToString()); }
        public string ReminderSoundFile { get => Get(); set => Set(value); }
        public DateTime ReminderTime { get => GetDate(); set => SetDate(value); }
        public object RTFBody { get; set; }
        public bool Saved { get => Get() == "True"; set => Set(value.ToString()); }
        public OlMailingAddress SelectedMailingAddress { get => (OlMailingAddress)GetInt(); set => Set(((int)value).ToString()); }
        public OlSensitivity Sensitivity { get => (OlSensitivity)GetInt(); set => Set(((int)value).ToString()); }
        public NameSpace Session { get; set; }
        public string Spouse { get => Get(); set => Set(value); }
        public string Suffix { get => Get(); set => Set(value); }
        public DateTime TaskCompletedDate { get => GetDate(); set => SetDate(value); }
        public DateTime TaskDueDate { get => GetDate(); set => SetDate(value); }
        public DateTime TaskStartDate { get => GetDate(); set => SetDate(value); }
        public string TaskSubject { get => Get(); set => Set(value); }
        public string TelexNumber { get => Get(); set => Set(value); }
        public DateTime ToDoTaskOrdinal { get => GetDate(); set => SetDate(value); }
        public string TTYTDDTelephoneNumber { get => Get(); set => Set(value); }
        public bool UnRead { get => Get() == "True"; set => Set(value.ToString()); }
        public string UserCertificate { get => Get(); set => Set(value); }
        public string YomiCompanyName { get => Get(); set => Set(value); }
        public string YomiFirstName { get => Get(); set => Set(value); }
        public string YomiLastName { get => Get(); set => Set(value); }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void AddBusinessCardLogoPicture(string Path) { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void AddPicture(string Path) { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void ClearTaskFlag() { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void Display(object Modal = null) { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public MailItem ForwardAsBusinessCard() => null;
        /// <summary>User interface or server action: does nothing here.</summary>
        public MailItem ForwardAsVcard() => null;
        /// <summary>User interface or server action: does nothing here.</summary>
        public Conversation GetConversation() => null;
        /// <summary>User interface or server action: does nothing here.</summary>
        public void MarkAsTask(OlMarkInterval MarkInterval) { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void PrintOut() { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void RemovePicture() { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void ResetBusinessCard() { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void SaveBusinessCardImage(string Path) { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void ShowBusinessCardEditor() { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void ShowCategoriesDialog() { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void ShowCheckPhoneDialog(OlContactPhoneNumber PhoneNumber) { }
    }

    public partial class TaskItem : OutlookItem, _TaskItem
    {
        public TaskItem() { MessageClass = "IPM.Task"; }
        internal override OlItemType ItemType => OlItemType.olTaskItem;
        public string OutlookVersion { get => Get(); set => Set(value); }
        public int Size { get => (int)GetInt(); set => Set(value.ToString()); }
        public DateTime CreationTime { get => GetDate(); set => SetDate(value); }
        public DateTime LastModificationTime { get => GetDate(); set => SetDate(value); }
        public Application Application { get; set; }
        public Actions Actions { get; set; }
        public bool AutoResolvedWinner { get => Get() == "True"; set => Set(value.ToString()); }
        public string BillingInformation { get => Get(); set => Set(value); }
        public OlObjectClass Class { get => (OlObjectClass)GetInt(); set => Set(((int)value).ToString()); }
        public string Companies { get => Get(); set => Set(value); }
        public Conflicts Conflicts { get; set; }
        public string ConversationID { get => Get(); set => Set(value); }
        public string ConversationIndex { get => Get(); set => Set(value); }
        public string ConversationTopic { get => Get(); set => Set(value); }
        public OlDownloadState DownloadState { get => (OlDownloadState)GetInt(); set => Set(((int)value).ToString()); }
        public FormDescription FormDescription { get; set; }
        public Inspector GetInspector { get; set; }
        public OlImportance Importance { get => (OlImportance)GetInt(); set => Set(((int)value).ToString()); }
        public int InternetCodepage { get => (int)GetInt(); set => Set(value.ToString()); }
        public bool IsConflict { get => Get() == "True"; set => Set(value.ToString()); }
        public ItemProperties ItemProperties { get; set; }
        public Links Links { get; set; }
        public object MAPIOBJECT { get; set; }
        public OlRemoteStatus MarkForDownload { get => (OlRemoteStatus)GetInt(); set => Set(((int)value).ToString()); }
        public string Mileage { get => Get(); set => Set(value); }
        public bool NoAging { get => Get() == "True"; set => Set(value.ToString()); }
        public int OutlookInternalVersion { get => (int)GetInt(); set => Set(value.ToString()); }
        public PropertyAccessor PropertyAccessor { get; set; }
        public Recipients Recipients { get; set; }
        public bool ReminderOverrideDefault { get => Get() == "True"; set => Set(value.ToString()); }
        public bool ReminderPlaySound { get => Get() == "True"; set => Set(value.ToString()); }
        public bool ReminderSet { get => Get() == "True"; set => Set(value.ToString()); }
        public string ReminderSoundFile { get => Get(); set => Set(value); }
        public DateTime ReminderTime { get => GetDate(); set => SetDate(value); }
        public object RTFBody { get; set; }
        public bool Saved { get => Get() == "True"; set => Set(value.ToString()); }
        public Account SendUsingAccount { get; set; }
        public OlSensitivity Sensitivity { get => (OlSensitivity)GetInt(); set => Set(((int)value).ToString()); }
        public NameSpace Session { get; set; }
        public DateTime ToDoTaskOrdinal { get => GetDate(); set => SetDate(value); }
        public bool UnRead { get => Get() == "True"; set => Set(value.ToString()); }
        public int ActualWork { get => (int)GetInt(); set => Set(value.ToString()); }
        public string CardData { get => Get(); set => Set(value); }
        /// <summary>
        /// Complete, PercentComplete, Status and DateCompleted are stored apart, and MarkComplete
        /// does nothing here. In Outlook, marking a task complete sets all of them together.
        /// </summary>
        public bool Complete { get => Get() == "True"; set => Set(value.ToString()); }
        public string ContactNames { get => Get(); set => Set(value); }
        public string Contacts { get => Get(); set => Set(value); }
        public DateTime DateCompleted { get => GetDate(); set => SetDate(value); }
        public OlTaskDelegationState DelegationState { get => (OlTaskDelegationState)GetInt(); set => Set(((int)value).ToString()); }
        public string Delegator { get => Get(); set => Set(value); }
        public DateTime DueDate { get => GetDate(); set => SetDate(value); }
        /// <summary>
        /// As on AppointmentItem, this is only the stored flag, and GetRecurrencePattern gives
        /// null.
        /// </summary>
        public bool IsRecurring { get => Get() == "True"; set => Set(value.ToString()); }
        public string Owner { get => Get(); set => Set(value); }
        public OlTaskOwnership Ownership { get => (OlTaskOwnership)GetInt(); set => Set(((int)value).ToString()); }
        public int PercentComplete { get => (int)GetInt(); set => Set(value.ToString()); }
        public OlTaskResponse ResponseState { get => (OlTaskResponse)GetInt(); set => Set(((int)value).ToString()); }
        public string Role { get => Get(); set => Set(value); }
        public string SchedulePlusPriority { get => Get(); set => Set(value); }
        public DateTime StartDate { get => GetDate(); set => SetDate(value); }
        public OlTaskStatus Status { get => (OlTaskStatus)GetInt(); set => Set(((int)value).ToString()); }
        public string StatusOnCompletionRecipients { get => Get(); set => Set(value); }
        public string StatusUpdateRecipients { get => Get(); set => Set(value); }
        public bool TeamTask { get => Get() == "True"; set => Set(value.ToString()); }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void Display(object Modal = null) { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public Conversation GetConversation() => null;
        /// <summary>User interface or server action: does nothing here.</summary>
        public void PrintOut() { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void ShowCategoriesDialog() { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public TaskItem Assign() => null;
        /// <summary>User interface or server action: does nothing here.</summary>
        public void CancelResponseState() { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void ClearRecurrencePattern() { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public RecurrencePattern GetRecurrencePattern() => null;
        /// <summary>User interface or server action: does nothing here.</summary>
        public void MarkComplete() { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public TaskItem Respond(OlTaskResponse Response, object fNoUI, object fAdditionalTextDialog) => null;
        /// <summary>User interface or server action: does nothing here.</summary>
        public bool SkipRecurrence() => false;
        /// <summary>User interface or server action: does nothing here.</summary>
        public object StatusReport() => null;
    }

    public partial class PostItem : OutlookItem
    {
        public PostItem() { MessageClass = "IPM.Post"; }
        internal override OlItemType ItemType => OlItemType.olPostItem;
        public string OutlookVersion { get => Get(); set => Set(value); }
        public int Size { get => (int)GetInt(); set => Set(value.ToString()); }
        public DateTime CreationTime { get => GetDate(); set => SetDate(value); }
        public DateTime LastModificationTime { get => GetDate(); set => SetDate(value); }
        public Application Application { get; set; }
        public Actions Actions { get; set; }
        public bool AutoResolvedWinner { get => Get() == "True"; set => Set(value.ToString()); }
        public string BillingInformation { get => Get(); set => Set(value); }
        public OlBodyFormat BodyFormat { get => (OlBodyFormat)GetInt(); set => Set(((int)value).ToString()); }
        public OlObjectClass Class { get => (OlObjectClass)GetInt(); set => Set(((int)value).ToString()); }
        public string Companies { get => Get(); set => Set(value); }
        public Conflicts Conflicts { get; set; }
        public string ConversationID { get => Get(); set => Set(value); }
        public string ConversationIndex { get => Get(); set => Set(value); }
        public string ConversationTopic { get => Get(); set => Set(value); }
        public OlDownloadState DownloadState { get => (OlDownloadState)GetInt(); set => Set(((int)value).ToString()); }
        public DateTime ExpiryTime { get => GetDate(); set => SetDate(value); }
        public FormDescription FormDescription { get; set; }
        public Inspector GetInspector { get; set; }
        /// <summary>
        /// As on MailItem, HTMLBody is stored apart from Body and BodyFormat.
        /// </summary>
        public string HTMLBody { get => Get(); set => Set(value); }
        public OlImportance Importance { get => (OlImportance)GetInt(); set => Set(((int)value).ToString()); }
        public int InternetCodepage { get => (int)GetInt(); set => Set(value.ToString()); }
        public bool IsConflict { get => Get() == "True"; set => Set(value.ToString()); }
        public bool IsMarkedAsTask { get => Get() == "True"; set => Set(value.ToString()); }
        public ItemProperties ItemProperties { get; set; }
        public Links Links { get; set; }
        public object MAPIOBJECT { get; set; }
        public OlRemoteStatus MarkForDownload { get => (OlRemoteStatus)GetInt(); set => Set(((int)value).ToString()); }
        public string Mileage { get => Get(); set => Set(value); }
        public bool NoAging { get => Get() == "True"; set => Set(value.ToString()); }
        public int OutlookInternalVersion { get => (int)GetInt(); set => Set(value.ToString()); }
        public PropertyAccessor PropertyAccessor { get; set; }
        /// <summary>
        /// ReceivedTime and SentOn can be set here, though Outlook keeps both read-only and fills
        /// them itself.
        /// </summary>
        public DateTime ReceivedTime { get => GetDate(); set => SetDate(value); }
        public bool ReminderOverrideDefault { get => Get() == "True"; set => Set(value.ToString()); }
        public bool ReminderPlaySound { get => Get() == "True"; set => Set(value.ToString()); }
        public bool ReminderSet { get => Get() == "True"; set => Set(value.ToString()); }
        public string ReminderSoundFile { get => Get(); set => Set(value); }
        public DateTime ReminderTime { get => GetDate(); set => SetDate(value); }
        public object RTFBody { get; set; }
        public bool Saved { get => Get() == "True"; set => Set(value.ToString()); }
        public string SenderEmailAddress { get => Get(); set => Set(value); }
        public string SenderEmailType { get => Get(); set => Set(value); }
        public string SenderName { get => Get(); set => Set(value); }
        public OlSensitivity Sensitivity { get => (OlSensitivity)GetInt(); set => Set(((int)value).ToString()); }
        public DateTime SentOn { get => GetDate(); set => SetDate(value); }
        public NameSpace Session { get; set; }
        public DateTime TaskCompletedDate { get => GetDate(); set => SetDate(value); }
        public DateTime TaskDueDate { get => GetDate(); set => SetDate(value); }
        public DateTime TaskStartDate { get => GetDate(); set => SetDate(value); }
        public string TaskSubject { get => Get(); set => Set(value); }
        public DateTime ToDoTaskOrdinal { get => GetDate(); set => SetDate(value); }
        public bool UnRead { get => Get() == "True"; set => Set(value.ToString()); }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void ClearConversationIndex() { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void ClearTaskFlag() { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void Display(object Modal = null) { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public Conversation GetConversation() => null;
        /// <summary>User interface or server action: does nothing here.</summary>
        public void MarkAsTask(OlMarkInterval MarkInterval) { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void PrintOut() { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public bool SetACLs() => false;
        /// <summary>User interface or server action: does nothing here.</summary>
        public void ShowCategoriesDialog() { }
    }

    public partial class DocumentItem : OutlookItem
    {
        public DocumentItem() { MessageClass = "IPM.Document"; }
        internal override OlItemType ItemType => OlItemType.olMailItem;
        public string OutlookVersion { get => Get(); set => Set(value); }
        public int Size { get => (int)GetInt(); set => Set(value.ToString()); }
        public DateTime CreationTime { get => GetDate(); set => SetDate(value); }
        public DateTime LastModificationTime { get => GetDate(); set => SetDate(value); }
        public Application Application { get; set; }
        public Actions Actions { get; set; }
        public bool AutoResolvedWinner { get => Get() == "True"; set => Set(value.ToString()); }
        public string BillingInformation { get => Get(); set => Set(value); }
        public OlObjectClass Class { get => (OlObjectClass)GetInt(); set => Set(((int)value).ToString()); }
        public string Companies { get => Get(); set => Set(value); }
        public Conflicts Conflicts { get; set; }
        public string ConversationIndex { get => Get(); set => Set(value); }
        public string ConversationTopic { get => Get(); set => Set(value); }
        public OlDownloadState DownloadState { get => (OlDownloadState)GetInt(); set => Set(((int)value).ToString()); }
        public FormDescription FormDescription { get; set; }
        public Inspector GetInspector { get; set; }
        public OlImportance Importance { get => (OlImportance)GetInt(); set => Set(((int)value).ToString()); }
        public bool IsConflict { get => Get() == "True"; set => Set(value.ToString()); }
        public ItemProperties ItemProperties { get; set; }
        public Links Links { get; set; }
        public object MAPIOBJECT { get; set; }
        public OlRemoteStatus MarkForDownload { get => (OlRemoteStatus)GetInt(); set => Set(((int)value).ToString()); }
        public string Mileage { get => Get(); set => Set(value); }
        public bool NoAging { get => Get() == "True"; set => Set(value.ToString()); }
        public int OutlookInternalVersion { get => (int)GetInt(); set => Set(value.ToString()); }
        public PropertyAccessor PropertyAccessor { get; set; }
        public bool Saved { get => Get() == "True"; set => Set(value.ToString()); }
        public OlSensitivity Sensitivity { get => (OlSensitivity)GetInt(); set => Set(((int)value).ToString()); }
        public NameSpace Session { get; set; }
        public bool UnRead { get => Get() == "True"; set => Set(value.ToString()); }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void Display(object Modal = null) { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void PrintOut() { }
        /// <summary>User interface or server action: does nothing here.</summary>
        public void ShowCategoriesDialog() { }
    }
}
