/*
 * Turns a raw Outlook item object into the matching wrapper subclass. It tests MailItem,
 * AppointmentItem, TaskItem, PostItem, ContactItem and DocumentItem in that order and wraps the
 * object as the first type it supports.
 */
using Outlook = Microsoft.Office.Interop.Outlook;

namespace OutlookMessageWrapper
{
    public class OutlookMessageItemFactory
    {
        /// <summary>
        /// Any other object, including null, yields null, so callers such as Reply must check the
        /// result. Each call builds a fresh wrapper, even when given the same item.
        /// </summary>
        public static OutlookMessageItemWrapper GetMessageItem(object message)
        {
            OutlookMessageItemWrapper omi = null;

            if (message is Outlook.MailItem)
            {
                omi = new OutlookMailItem((message as Outlook.MailItem));
            }
            else if (message is Outlook.AppointmentItem)
            {
                omi = new OutlookAppointmentItem((message as Outlook.AppointmentItem));
            }
            else if (message is Outlook.TaskItem)
            {
                omi = new OutlookTaskItem((message as Outlook.TaskItem));
            }
            else if (message is Outlook.PostItem)
            {
                omi = new OutlookPostItem((message as Outlook.PostItem));
            }
            else if (message is Outlook.ContactItem)
            {
                omi = new OutlookContactItem((message as Outlook.ContactItem));
            }
            else if (message is Outlook.DocumentItem)
            {
                omi = new OutlookDocumentItem((message as Outlook.DocumentItem));
            }

            return omi;
        }
    }
}
