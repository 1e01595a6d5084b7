/*
 * Names item kinds with fixed integers; MailItem is 0 and thus the default, and 8 to 10 have no
 * member.
 */
namespace Calvario.OutlookConnector.Contract.Models
{
    public enum ItemType
    {
        MailItem = 0,
        AppointmentItem = 1,
        ContactItem = 2,
        TaskItem = 3,
        JournalItem = 4,
        NoteItem = 5,
        PostItem = 6,
        DistributionListItem = 7,
        MobileItemSMS = 11,
        MobileItemMMS = 12
    }
}
