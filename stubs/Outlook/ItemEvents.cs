// Stand-in for Outlook (Microsoft.Office.Interop.Outlook): not Outlook. The item events (ItemEvents_10_Event, as a
// program attaches to them) and the item actions that raise them: property changes, Save, Delete, Send, Reply,
// Reply All, Forward and Close. Events of the user interface (Open, Read, attachment previews...) are never raised here.
using System;

namespace Microsoft.Office.Interop.Outlook
{
    public enum OlInspectorClose { olSave = 0, olDiscard = 1, olPromptForSave = 2 }

    public delegate void ItemEvents_10_AfterWriteEventHandler();
    public delegate void ItemEvents_10_AttachmentAddEventHandler(Attachment Attachment);
    public delegate void ItemEvents_10_AttachmentReadEventHandler(Attachment Attachment);
    public delegate void ItemEvents_10_AttachmentRemoveEventHandler(Attachment Attachment);
    public delegate void ItemEvents_10_BeforeAttachmentAddEventHandler(Attachment Attachment, ref bool Cancel);
    public delegate void ItemEvents_10_BeforeAttachmentPreviewEventHandler(Attachment Attachment, ref bool Cancel);
    public delegate void ItemEvents_10_BeforeAttachmentReadEventHandler(Attachment Attachment, ref bool Cancel);
    public delegate void ItemEvents_10_BeforeAttachmentSaveEventHandler(Attachment Attachment, ref bool Cancel);
    public delegate void ItemEvents_10_BeforeAttachmentWriteToTempFileEventHandler(Attachment Attachment, ref bool Cancel);
    public delegate void ItemEvents_10_BeforeAutoSaveEventHandler(ref bool Cancel);
    public delegate void ItemEvents_10_BeforeCheckNamesEventHandler(ref bool Cancel);
    public delegate void ItemEvents_10_BeforeDeleteEventHandler(object Item, ref bool Cancel);
    public delegate void ItemEvents_10_BeforeReadEventHandler();
    public delegate void ItemEvents_10_CloseEventHandler(ref bool Cancel);
    public delegate void ItemEvents_10_CustomActionEventHandler(object Action, object Response, ref bool Cancel);
    public delegate void ItemEvents_10_CustomPropertyChangeEventHandler(string Name);
    public delegate void ItemEvents_10_ForwardEventHandler(object Forward, ref bool Cancel);
    public delegate void ItemEvents_10_OpenEventHandler(ref bool Cancel);
    public delegate void ItemEvents_10_PropertyChangeEventHandler(string Name);
    public delegate void ItemEvents_10_ReadEventHandler();
    public delegate void ItemEvents_10_ReplyAllEventHandler(object Response, ref bool Cancel);
    public delegate void ItemEvents_10_ReplyEventHandler(object Response, ref bool Cancel);
    public delegate void ItemEvents_10_SendEventHandler(ref bool Cancel);
    public delegate void ItemEvents_10_UnloadEventHandler();
    public delegate void ItemEvents_10_WriteEventHandler(ref bool Cancel);

    /// <summary>The methods whose names the item's events share.</summary>
    public interface _AppointmentItem
    {
        void Display(object Modal = null);
        MeetingItem Respond(OlMeetingResponse Response, object fNoUI = null, object fAdditionalTextDialog = null);
        void SaveAs(string Path, object Type = null);
        void Send();
    }

    public interface _TaskItem
    {
        void Display(object Modal = null);
        void SaveAs(string Path, object Type = null);
        void Send();
    }

    public interface ItemEvents_10_Event
    {
        event ItemEvents_10_AfterWriteEventHandler AfterWrite;
        event ItemEvents_10_AttachmentAddEventHandler AttachmentAdd;
        event ItemEvents_10_AttachmentReadEventHandler AttachmentRead;
        event ItemEvents_10_AttachmentRemoveEventHandler AttachmentRemove;
        event ItemEvents_10_BeforeAttachmentAddEventHandler BeforeAttachmentAdd;
        event ItemEvents_10_BeforeAttachmentPreviewEventHandler BeforeAttachmentPreview;
        event ItemEvents_10_BeforeAttachmentReadEventHandler BeforeAttachmentRead;
        event ItemEvents_10_BeforeAttachmentSaveEventHandler BeforeAttachmentSave;
        event ItemEvents_10_BeforeAttachmentWriteToTempFileEventHandler BeforeAttachmentWriteToTempFile;
        event ItemEvents_10_BeforeAutoSaveEventHandler BeforeAutoSave;
        event ItemEvents_10_BeforeCheckNamesEventHandler BeforeCheckNames;
        event ItemEvents_10_BeforeDeleteEventHandler BeforeDelete;
        event ItemEvents_10_BeforeReadEventHandler BeforeRead;
        event ItemEvents_10_CloseEventHandler Close;
        event ItemEvents_10_CustomActionEventHandler CustomAction;
        event ItemEvents_10_CustomPropertyChangeEventHandler CustomPropertyChange;
        event ItemEvents_10_ForwardEventHandler Forward;
        event ItemEvents_10_OpenEventHandler Open;
        event ItemEvents_10_PropertyChangeEventHandler PropertyChange;
        event ItemEvents_10_ReadEventHandler Read;
        event ItemEvents_10_ReplyAllEventHandler ReplyAll;
        event ItemEvents_10_ReplyEventHandler Reply;
        event ItemEvents_10_SendEventHandler Send;
        event ItemEvents_10_UnloadEventHandler Unload;
        event ItemEvents_10_WriteEventHandler Write;
    }

    public abstract partial class OutlookItem : ItemEvents_10_Event
    {
        internal ItemEvents_10_AfterWriteEventHandler afterWrite;
        internal ItemEvents_10_BeforeDeleteEventHandler beforeDelete;
        internal ItemEvents_10_CloseEventHandler close;
        internal ItemEvents_10_ForwardEventHandler forward;
        internal ItemEvents_10_PropertyChangeEventHandler propertyChange;
        internal ItemEvents_10_ReplyAllEventHandler replyAll;
        internal ItemEvents_10_ReplyEventHandler reply;
        internal ItemEvents_10_SendEventHandler send;
        internal ItemEvents_10_WriteEventHandler write;

        event ItemEvents_10_AfterWriteEventHandler ItemEvents_10_Event.AfterWrite { add => afterWrite += value; remove => afterWrite -= value; }
        event ItemEvents_10_BeforeDeleteEventHandler ItemEvents_10_Event.BeforeDelete { add => beforeDelete += value; remove => beforeDelete -= value; }
        event ItemEvents_10_CloseEventHandler ItemEvents_10_Event.Close { add => close += value; remove => close -= value; }
        event ItemEvents_10_ForwardEventHandler ItemEvents_10_Event.Forward { add => forward += value; remove => forward -= value; }
        event ItemEvents_10_PropertyChangeEventHandler ItemEvents_10_Event.PropertyChange { add => propertyChange += value; remove => propertyChange -= value; }
        event ItemEvents_10_ReplyAllEventHandler ItemEvents_10_Event.ReplyAll { add => replyAll += value; remove => replyAll -= value; }
        event ItemEvents_10_ReplyEventHandler ItemEvents_10_Event.Reply { add => reply += value; remove => reply -= value; }
        event ItemEvents_10_SendEventHandler ItemEvents_10_Event.Send { add => send += value; remove => send -= value; }
        event ItemEvents_10_WriteEventHandler ItemEvents_10_Event.Write { add => write += value; remove => write -= value; }
        /// <summary>
        /// Handlers given to these events are dropped, so none is ever called. This includes events
        /// such as BeforeAutoSave or CustomPropertyChange, which Outlook raises without any user
        /// interface.
        /// </summary>
        event ItemEvents_10_AttachmentAddEventHandler ItemEvents_10_Event.AttachmentAdd { add { } remove { } }
        event ItemEvents_10_AttachmentReadEventHandler ItemEvents_10_Event.AttachmentRead { add { } remove { } }
        event ItemEvents_10_AttachmentRemoveEventHandler ItemEvents_10_Event.AttachmentRemove { add { } remove { } }
        event ItemEvents_10_BeforeAttachmentAddEventHandler ItemEvents_10_Event.BeforeAttachmentAdd { add { } remove { } }
        event ItemEvents_10_BeforeAttachmentPreviewEventHandler ItemEvents_10_Event.BeforeAttachmentPreview { add { } remove { } }
        event ItemEvents_10_BeforeAttachmentReadEventHandler ItemEvents_10_Event.BeforeAttachmentRead { add { } remove { } }
        event ItemEvents_10_BeforeAttachmentSaveEventHandler ItemEvents_10_Event.BeforeAttachmentSave { add { } remove { } }
        event ItemEvents_10_BeforeAttachmentWriteToTempFileEventHandler ItemEvents_10_Event.BeforeAttachmentWriteToTempFile { add { } remove { } }
        event ItemEvents_10_BeforeAutoSaveEventHandler ItemEvents_10_Event.BeforeAutoSave { add { } remove { } }
        event ItemEvents_10_BeforeCheckNamesEventHandler ItemEvents_10_Event.BeforeCheckNames { add { } remove { } }
        event ItemEvents_10_BeforeReadEventHandler ItemEvents_10_Event.BeforeRead { add { } remove { } }
        event ItemEvents_10_CustomActionEventHandler ItemEvents_10_Event.CustomAction { add { } remove { } }
        event ItemEvents_10_CustomPropertyChangeEventHandler ItemEvents_10_Event.CustomPropertyChange { add { } remove { } }
        event ItemEvents_10_OpenEventHandler ItemEvents_10_Event.Open { add { } remove { } }
        event ItemEvents_10_ReadEventHandler ItemEvents_10_Event.Read { add { } remove { } }
        event ItemEvents_10_UnloadEventHandler ItemEvents_10_Event.Unload { add { } remove { } }

        protected long GetInt([System.Runtime.CompilerServices.CallerMemberName] string name = null) => long.TryParse(Get(name), out var v) ? v : 0;

        public void Close(OlInspectorClose SaveMode)
        {
            bool cancel = false;
            close?.Invoke(ref cancel);
            // olPromptForSave is treated like olDiscard here: no prompt is shown and nothing is
            // saved, whereas Outlook asks the user whether to save.
            if (!cancel && SaveMode == OlInspectorClose.olSave) Save();
        }

        /// <summary>Sending needs no mail server here: the item is stamped as sent and saved.</summary>
        public void Send()
        {
            bool cancel = false;
            send?.Invoke(ref cancel);
            if (cancel) return;
            SetDate(DateTime.Now, "SentOn");
            Save();
        }

        public void Post() => Save();

        /// <summary>
        /// Outlook addresses a reply to the original's ReplyRecipients when it has any; here a
        /// reply always goes to SenderEmailAddress.
        /// </summary>
        public MailItem Reply() => Respond("RE: ", Get("SenderEmailAddress"), reply == null ? null : new ItemEvents_10_ReplyEventHandler((object r, ref bool c) => reply(r, ref c)));
        /// <summary>
        /// Addressed to the sender and the original To line only. Outlook's Reply All also takes
        /// the Cc recipients and leaves out the current user's own address.
        /// </summary>
        public MailItem ReplyAll() => Respond("RE: ", string.Join("; ", new[] { Get("SenderEmailAddress"), Get("To") }), replyAll == null ? null : new ItemEvents_10_ReplyEventHandler((object r, ref bool c) => replyAll(r, ref c)));
        public MailItem Forward() => Respond("FW: ", null, forward == null ? null : new ItemEvents_10_ReplyEventHandler((object r, ref bool c) => forward(r, ref c)), Attachments);

        private MailItem Respond(string prefix, string to, ItemEvents_10_ReplyEventHandler handler, Attachments attachments = null)
        {
            // The new body is a line break followed by the original Body as plain text. Outlook
            // also puts a block with sender, date, recipients and subject above the quoted
            // message.
            var response = new MailItem { Subject = prefix + Get("Subject"), To = to, Body = Environment.NewLine + Get("Body") };
            if (attachments != null) response.Attachments = attachments;
            bool cancel = false;
            handler?.Invoke(response, ref cancel);
            return cancel ? null : response;
        }
    }
}
