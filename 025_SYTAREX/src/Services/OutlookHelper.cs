/*
 * Opens a new, unsent mail in the local Outlook application through COM interop and shows it to
 * the user, who finishes and sends it. Each method starts Outlook, creates one mail item, adds the
 * recipient when one is given, and sets the subject and body. The attachment variants also add one
 * file under a fixed display name. The HTML variants switch the item to HTML format. Any failure,
 * from starting Outlook to displaying the item, is caught and shown in an error dialog titled
 * "Outlook". Nothing is rethrown or returned, so callers cannot tell whether the mail window
 * appeared.
 */
using Microsoft.Office.Interop.Outlook;
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace SYTAREX.Services
{
    // Accessing Microsoft Outlook

    public static class OutlookHelper
    {
        public static void NewEMail(string To, string Subject, string Body)
        {
            Microsoft.Office.Interop.Outlook.Application objOutlook;

            try
            {
                objOutlook = new Microsoft.Office.Interop.Outlook.Application();

                // CreateItem returns an untyped COM object. The cast to MailItem is what exposes
                // Recipients, Subject, Body and Display.
                var NewMailBody = (MailItem)objOutlook.CreateItem(OlItemType.olMailItem);
                // An empty To leaves the recipient line blank for the user to fill in. A null To
                // throws here and ends up in the error dialog.
                if (To.Length > 0)
                    NewMailBody.Recipients.Add(To);
                // Text für Betreff
                NewMailBody.Subject = Subject;
                // Text für E-Mail
                NewMailBody.Body = Body;
                // E-Mail anzeigen
                NewMailBody.Display(false);

                // Clearing the references releases nothing by itself. The COM objects are freed
                // only when the runtime collects their wrappers.
                NewMailBody = null;

                objOutlook = null;
            }
            catch (System.Exception _Exception)
            {
                // Any exception stops the remaining steps, so a mail may appear half filled or not
                // at all.
                MessageBox.Show(_Exception.Message, "Outlook", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

        }
        public static void NewEMailWithAttachment(string To, string Cc, string Subject, string Body, string AttachmentFileName)
        {
            Microsoft.Office.Interop.Outlook.Application objOutlook;

            try
            {
                objOutlook = new Microsoft.Office.Interop.Outlook.Application();

                var NewMailBody = (MailItem)objOutlook.CreateItem(OlItemType.olMailItem);
                if (To.Length > 0)
                    NewMailBody.Recipients.Add(To);
                // The Cc address is added to the same Recipients collection and then retyped as a
                // CC recipient. Without the Type assignment it would count as a second To.
                if (Cc.Length > 0)
                    NewMailBody.Recipients.Add(Cc).Type = (int)OlMailRecipientType.olCC;
                // Text für Betreff
                NewMailBody.Subject = Subject;
                // Anhang
                string source = AttachmentFileName;
                // Every attachment gets this same fixed display name, whatever the file is called.
                string displayName = "Attachment";
                int position = 1;
                // The position passed to Attachments.Add comes from the length of the current
                // plain body. A 10-character body gives position 11; an empty body gives 1.
                if (NewMailBody.Body != null)
                {
                    position = NewMailBody.Body.Length + 1;
                }
                // olByValue makes Outlook copy the file into the mail, so the file must exist and
                // be readable at this point.
                int attachType = (int)OlAttachmentType.olByValue;
                // A missing or unreadable AttachmentFileName throws here, and the mail is never
                // displayed.
                NewMailBody.Attachments.Add(source, attachType, position, displayName);
                // E-Mail anzeigen
                NewMailBody.Display(false);
                // Text für E-Mail
                NewMailBody.HTMLBody = Body + NewMailBody.HTMLBody;

                NewMailBody = null;

                objOutlook = null;
            }
            catch (System.Exception _Exception)
            {
                MessageBox.Show(_Exception.Message, "Outlook", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

        }
        public static void NewHTMLEMail(string To, string Subject, string HTMLBody)
        {
            Microsoft.Office.Interop.Outlook.Application objOutlook;

            try
            {
                objOutlook = new Microsoft.Office.Interop.Outlook.Application();

                var NewMailBody = (MailItem)objOutlook.CreateItem(OlItemType.olMailItem);
                if (To.Length > 0)
                    NewMailBody.Recipients.Add(To);

                NewMailBody.Subject = Subject;
                // The format is switched to HTML before HTMLBody is assigned.
                NewMailBody.BodyFormat = OlBodyFormat.olFormatHTML;
                NewMailBody.HTMLBody = HTMLBody;

                NewMailBody.Display(false);

                NewMailBody = null;

                objOutlook = null;
            }
            catch (System.Exception _Exception)
            {
                MessageBox.Show(_Exception.Message, "Outlook", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

        }
        public static void NewHTMLEMailWithAttachment(string To, string Subject, string HTMLBody, string AttachmentFileName)
        {
            Microsoft.Office.Interop.Outlook.Application objOutlook;

            try
            {
                objOutlook = new Microsoft.Office.Interop.Outlook.Application();

                var NewMailBody = (MailItem)objOutlook.CreateItem(OlItemType.olMailItem);
                if (To.Length > 0)
                    NewMailBody.Recipients.Add(To);
                // Text für Betreff
                NewMailBody.Subject = Subject;
                // Here HTMLBody is set before BodyFormat, the reverse of NewHTMLEMail. The
                // attachment position below is then taken from the plain-text Body that Outlook
                // derives from this HTML.
                NewMailBody.HTMLBody = HTMLBody;
                NewMailBody.BodyFormat = OlBodyFormat.olFormatHTML;
                // Anhang
                string source = AttachmentFileName;
                string displayName = "Attachment";
                int position = 1;
                if (NewMailBody.Body != null)
                {
                    position = NewMailBody.Body.Length + 1;
                }
                int attachType = (int)OlAttachmentType.olByValue;
                NewMailBody.Attachments.Add(source, attachType, position, displayName);
                // E-Mail anzeigen
                NewMailBody.Display(false);
                NewMailBody = null;
                objOutlook = null;
            }
            catch (System.Exception _Exception)
            {
                MessageBox.Show(_Exception.Message, "Outlook", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

        }
    }
}
