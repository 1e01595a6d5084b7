/*
 * Prepares an Outlook e-mail with files attached. Attachments are sorted by their ErstelltAm date
 * and copied into a fresh temp folder, with names checked against those already copied, and the
 * copies are attached to a new Outlook message that is shown to the user. The public SendEMail
 * does the copying and passes the copied paths to the private overload, which talks to Outlook.
 */
using Microsoft.Office.Interop.Outlook;
using Dokumentenmanagement.Interfaces;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Dokumentenmanagement.Utils
{
    internal class SendMail
    {
        public class MailAttachment
        {
            public string SourceFilePath { get; set; }
            public string FileName { get; set; }
            public DateTime? ErstelltAm { get; set; }
        }

        public static void SendEMail(List<MailAttachment> attachments)
        {
            // The time part uses dots because colons are not allowed in Windows paths; the
            // milliseconds give each call its own folder.
            string tempFolder = CodexSSt.TempVerzeichnis + "\\MailAttachments\\" + DateTime.Now.ToString("yyyy-MM-dd HH.mm.ss fff");
            Directory.CreateDirectory(tempFolder);

            // Attachments without a date sort first, since null orders below any DateTime value.
            List<MailAttachment> attachments2 = attachments.OrderBy(c => c.ErstelltAm).ToList();
            List<string> filePaths = new List<string>();
            foreach (MailAttachment mailAtt in attachments2)
            {
                // The names already copied into the folder are handed to CreateUniqueFileName
                // together with the wanted name.
                List<string> existingFileNames = filePaths.Select(c => Path.GetFileName(c)).ToList();
                string uniqueFileName = FileHelper.CreateUniqueFileName(mailAtt.FileName, existingFileNames);
                string newFilePath = tempFolder + "\\" + uniqueFileName;
                // File.Copy runs without overwrite; a failure here is not caught and reaches the
                // caller before Outlook is opened.
                File.Copy(mailAtt.SourceFilePath, newFilePath);
                filePaths.Add(newFilePath);
            }
            SendEMail(filePaths);
        }

        private static void SendEMail(List<string> filePaths)
        { 
            try
            {
                Microsoft.Office.Interop.Outlook.Application oApp = new Microsoft.Office.Interop.Outlook.Application();
                MailItem oMsg = (MailItem)oApp.CreateItem(OlItemType.olMailItem);
                foreach (string filePath in filePaths)
                {
                    //Add an attachment.     
                    if (string.IsNullOrEmpty(filePath) == false)
                        oMsg.Attachments.Add(filePath, Type.Missing, Type.Missing, Type.Missing);
                }

                // Display(true) opens the message modally, so this call blocks until the user
                // closes the mail window.
                oMsg.Importance = Microsoft.Office.Interop.Outlook.OlImportance.olImportanceNormal;

                //Display the message.
                oMsg.Display(true);
            }
            catch (System.Exception ex)
            {
                // Failures from Outlook are shown to the user and not rethrown.
                Message.Instance.ShowErr(ex, "Beim Öffnen der Mail trat ein Fehler auf. Bitte versuchen Sie es erneut und melden Sie sich bei der Systemadministration wenn der Fehler weiter besteht.", MsgButton.OK);
            }
        }
    }
}
