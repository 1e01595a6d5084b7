/*
 * Connects the wrapper to an Outlook post item: RegisterEvents attaches 22 handlers to Item's
 * events and UnRegisterEvents detaches the same 22, casting Item to ItemEvents_10_Event each time,
 * which throws InvalidCastException if Item lacks it. Forward and Reply are not subscribed, while
 * ReplyAll and Send are.
 */
using Outlook = Microsoft.Office.Interop.Outlook;

namespace OutlookMessageWrapper
{
    /// <summary>
    /// The event half of the wrapper: attaches the Item_* relay handlers to the item's events and detaches them again.
    /// </summary>
    partial class OutlookPostItem
    {
        private void RegisterEvents()
        {
            // Event names such as Close also exist as item methods, so the events are reached
            // through the event interface.
            var events = (Outlook.ItemEvents_10_Event)this.Item;
            events.AfterWrite += this.Item_AfterWrite;
            events.AttachmentAdd += this.Item_AttachmentAdd;
            events.AttachmentRead += this.Item_AttachmentRead;
            events.AttachmentRemove += this.Item_AttachmentRemove;
            events.BeforeAttachmentAdd += this.Item_BeforeAttachmentAdd;
            events.BeforeAttachmentPreview += this.Item_BeforeAttachmentPreview;
            events.BeforeAttachmentRead += this.Item_BeforeAttachmentRead;
            events.BeforeAttachmentSave += this.Item_BeforeAttachmentSave;
            events.BeforeAttachmentWriteToTempFile += this.Item_BeforeAttachmentWriteToTempFile;
            events.BeforeAutoSave += this.Item_BeforeAutoSave;
            events.BeforeCheckNames += this.Item_BeforeCheckNames;
            events.BeforeDelete += this.Item_BeforeDelete;
            events.BeforeRead += this.Item_BeforeRead;
            // CustomAction hands over the action, the response item and a ref bool Cancel.
            events.CustomAction += this.Item_CustomAction;
            events.CustomPropertyChange += this.Item_CustomPropertyChange;
            events.Open += this.Item_Open;
            events.PropertyChange += this.Item_PropertyChange;
            events.Read += this.Item_Read;
            // ReplyAll and Send go to Item_ReplyAllItem and Item_SendItem rather than the Item_
            // plus event name pattern used elsewhere; the removals below must use these same
            // names.
            events.ReplyAll += this.Item_ReplyAllItem;
            // Send passes a ref bool Cancel with which a handler can stop the post from being
            // sent.
            events.Send += this.Item_SendItem;
            events.Unload += this.Item_Unload;
            events.Write += this.Item_Write;
        }

        /// <summary>
        /// Undoes RegisterEvents entry for entry; any handler missed here stays attached to Item
        /// and keeps running.
        /// </summary>
        private void UnRegisterEvents()
        {
            var events = (Outlook.ItemEvents_10_Event)this.Item;
            events.AfterWrite -= this.Item_AfterWrite;
            events.AttachmentAdd -= this.Item_AttachmentAdd;
            events.AttachmentRead -= this.Item_AttachmentRead;
            events.AttachmentRemove -= this.Item_AttachmentRemove;
            events.BeforeAttachmentAdd -= this.Item_BeforeAttachmentAdd;
            events.BeforeAttachmentPreview -= this.Item_BeforeAttachmentPreview;
            events.BeforeAttachmentRead -= this.Item_BeforeAttachmentRead;
            events.BeforeAttachmentSave -= this.Item_BeforeAttachmentSave;
            events.BeforeAttachmentWriteToTempFile -= this.Item_BeforeAttachmentWriteToTempFile;
            events.BeforeAutoSave -= this.Item_BeforeAutoSave;
            events.BeforeCheckNames -= this.Item_BeforeCheckNames;
            events.BeforeDelete -= this.Item_BeforeDelete;
            events.BeforeRead -= this.Item_BeforeRead;
            events.CustomAction -= this.Item_CustomAction;
            events.CustomPropertyChange -= this.Item_CustomPropertyChange;
            events.Open -= this.Item_Open;
            events.PropertyChange -= this.Item_PropertyChange;
            events.Read -= this.Item_Read;
            // Same handler names as in RegisterEvents, so these removals detach the delegates
            // added there.
            events.ReplyAll -= this.Item_ReplyAllItem;
            events.Send -= this.Item_SendItem;
            events.Unload -= this.Item_Unload;
            events.Write -= this.Item_Write;
        }
    }
}
