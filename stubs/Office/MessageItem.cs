// Part of the Outlook and Redemption stand-in: one mail of the store (a .eml or .msg file) or a
// new one, read and written through MimeKit, MsgReader and MsgKit. Outlook's MailItem and
// Redemption's RDOMail are both made of it.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Office.Interop.Outlook;
using MimeKit;

namespace OfficeStandIn
{
    public abstract class MessageItem
    {
        internal MimeMessage Message;
        internal string FilePath;
        internal readonly List<MimeEntity> Parts = new List<MimeEntity>();
        internal readonly List<Recipient> RecipientList = new List<Recipient>();
        private string rtf;
        private string text;
        private string html;
        private DateTime? received;

        /// <summary>Set once a new mail is displayed: its open window shows each later change, so
        /// the outbox file is written again.</summary>
        internal bool Displayed;

        internal void Changed()
        {
            if (Displayed) Save();
        }

        /// <summary>A new mail from the user of this machine.</summary>
        internal MessageItem()
        {
            Message = new MimeMessage();
            Message.From.Add(new MailboxAddress(Environment.UserName, Environment.UserName + "@localhost"));
            BodyFormat = OlBodyFormat.olFormatHTML;
        }

        internal MessageItem(string path) { Load(path); }

        internal void Load(string path)
        {
            FilePath = path;
            Message = MailStore.Load(path, out rtf, out received);
            text = Message.TextBody;
            html = Message.HtmlBody;
            BodyFormat = html != null ? OlBodyFormat.olFormatHTML : rtf != null ? OlBodyFormat.olFormatRichText : OlBodyFormat.olFormatPlain;
            Parts.Clear();
            Parts.AddRange(Message.BodyParts.Where(part => part is MessagePart || part.IsAttachment ||
                (part is MimePart && !(part is TextPart textPart && (textPart.IsPlain || textPart.IsHtml || textPart.IsRichText)))));
            RecipientList.Clear();
            foreach (var (list, type) in new[] { (Message.To, 1), (Message.Cc, 2), (Message.Bcc, 3) })
                foreach (MailboxAddress address in list.Mailboxes) RecipientList.Add(new Recipient(this, address.Name, address.Address, type));
        }

        public string Subject
        {
            get => Message.Subject ?? "";
            set { Message.Subject = value; Changed(); }
        }

        public OlBodyFormat BodyFormat { get; set; }

        /// <summary>Setting the text leaves a plain-text mail.</summary>
        public string Body
        {
            get => text ?? (html == null ? "" : WebUtility.HtmlDecode(Regex.Replace(Regex.Replace(html, "(?is)<(script|style|head).*?</\\1>", ""), "<[^>]+>", "")).Trim());
            set
            {
                text = value;
                html = null;
                if (BodyFormat == OlBodyFormat.olFormatHTML) BodyFormat = OlBodyFormat.olFormatPlain;
                Changed();
            }
        }

        public string HTMLBody
        {
            get => html ?? "<html><body><pre>" + WebUtility.HtmlEncode(text ?? "") + "</pre></body></html>";
            set
            {
                html = value;
                text = null;
                BodyFormat = OlBodyFormat.olFormatHTML;
                Changed();
            }
        }

        public string To { get => Names(1); set => SetRecipients(1, value); }
        public string CC { get => Names(2); set => SetRecipients(2, value); }
        public string BCC { get => Names(3); set => SetRecipients(3, value); }

        public string SenderName => Message.From.Mailboxes.Select(sender => string.IsNullOrEmpty(sender.Name) ? sender.Address : sender.Name).FirstOrDefault() ?? "";
        public string SenderEmailAddress => Message.From.Mailboxes.Select(sender => sender.Address).FirstOrDefault() ?? "";
        public DateTime SentOn => Message.Date.LocalDateTime;
        public DateTime ReceivedTime => received ?? Message.Date.LocalDateTime;
        public DateTime CreationTime => FilePath != null && File.Exists(FilePath) ? File.GetCreationTime(FilePath) : DateTime.Now;

        /// <summary>The hex of the file's path; a new mail has none until it is written.</summary>
        public string EntryID => FilePath == null ? "" : MailStore.ToID(FilePath);

        public string MessageClass =>
            Message.Body is MimeKit.Cryptography.MultipartSigned ? "IPM.Note.SMIME.MultipartSigned" :
            Message.Body is MimeKit.Cryptography.ApplicationPkcs7Mime ? "IPM.Note.SMIME" : "IPM.Note";

        public int Size => FilePath != null && File.Exists(FilePath) ? (int)new FileInfo(FilePath).Length : 0;

        public OlFlagStatus FlagStatus
        {
            get => (OlFlagStatus)int.Parse(Message.Headers["X-Outlook-FlagStatus"] ?? "0");
            set => Message.Headers["X-Outlook-FlagStatus"] = ((int)value).ToString();
        }

        public string BillingInformation
        {
            get => Message.Headers["X-Outlook-BillingInformation"] ?? "";
            set => Message.Headers["X-Outlook-BillingInformation"] = value;
        }

        public Attachments Attachments => new Attachments(this);
        public Recipients Recipients => new Recipients(this);

        /// <summary>Where a new mail goes when it is first written.</summary>
        internal abstract string NewItemFolder { get; }

        /// <summary>Whether an HTML save writes the inline pictures beside the page.</summary>
        internal abstract bool HtmlSavesPictures { get; }

        /// <summary>Writes the mail back to its file; a new mail gets a file in NewItemFolder.</summary>
        public void Save()
        {
            if (FilePath == null) FilePath = MailStore.NewFileName(NewItemFolder, Subject, ".eml");
            MailStore.Save(Build(), FilePath);
        }

        /// <summary>A mail of the store moves to Deleted Items; one there, or a file outside the
        /// store, is removed.</summary>
        public void Delete()
        {
            if (FilePath == null || !File.Exists(FilePath)) return;
            string full = Path.GetFullPath(FilePath.Replace('\\', '/'));
            string deleted = Path.Combine(MailStore.Root, "Deleted Items");
            if (!full.StartsWith(MailStore.Root) || Path.GetDirectoryName(full) == deleted) File.Delete(FilePath);
            else File.Move(FilePath, Path.Combine(Directory.CreateDirectory(deleted).FullName, Path.GetFileName(full)));
            FilePath = null;
        }

        /// <summary>
        /// Writes the mail as Outlook's OlSaveAsType asks (0 text, 1 RTF, 3 and 9 MSG, 5 HTML, 10 MHT)
        /// or in Redemption's further formats: 1024 RFC 822 (.eml), 1026 RTF without headers, 1028
        /// HTML without headers, 1032 HTML with headers, 1033 HTML with headers and names without
        /// e-mail addresses; in 1028-1033 the inline pictures are saved beside the page as well.
        /// </summary>
        public void SaveAs(string Path, object Type = null)
        {
            int format = Type == null ? 3 : System.Convert.ToInt32(Type);
            switch (format)
            {
                case 0: File.WriteAllText(Path, HeaderText(true) + Environment.NewLine + Body, Encoding.UTF8); break;
                case 1: File.WriteAllText(Path, Rtf(true), Encoding.ASCII); break;
                case 3: case 9: MailStore.Save(Build(), Path); break;
                case 5: File.WriteAllText(Path, Html(Path, true, true, HtmlSavesPictures), Encoding.UTF8); break;
                case 10: SaveWebArchive(Path); break;
                case 1024: using (var stream = File.Create(Path)) Build().WriteTo(stream); break;
                case 1026: File.WriteAllText(Path, Rtf(false), Encoding.ASCII); break;
                case 1028: File.WriteAllText(Path, Html(Path, false, true, true), Encoding.UTF8); break;
                case 1032: File.WriteAllText(Path, Html(Path, true, true, true), Encoding.UTF8); break;
                case 1033: File.WriteAllText(Path, Html(Path, true, false, true), Encoding.UTF8); break;
                default: throw new System.Runtime.InteropServices.COMException("Save format " + format + " is not available.");
            }
        }

        /// <summary>The message as it stands now, with its recipients, bodies and attachments.</summary>
        internal MimeMessage Build()
        {
            Message.To.Clear();
            Message.Cc.Clear();
            Message.Bcc.Clear();
            foreach (Recipient recipient in RecipientList)
                (recipient.Type == 2 ? Message.Cc : recipient.Type == 3 ? Message.Bcc : Message.To).Add(
                    new MailboxAddress(recipient.Name == recipient.Address ? "" : recipient.Name, recipient.Address));
            if (Message.Date == DateTimeOffset.MinValue) Message.Date = DateTimeOffset.Now;
            var body = new BodyBuilder { TextBody = Body };
            if (BodyFormat == OlBodyFormat.olFormatHTML) body.HtmlBody = HTMLBody;
            foreach (MimeEntity part in Parts)
                (IsInlinePicture(part) && body.HtmlBody != null ? body.LinkedResources : body.Attachments).Add(part);
            Message.Body = body.ToMessageBody();
            return Message;
        }

        internal bool IsInlinePicture(MimeEntity part) =>
            part is MimePart && !string.IsNullOrEmpty(part.ContentId) && (html ?? "").Contains("cid:" + part.ContentId);

        private string Names(int type) =>
            string.Join("; ", RecipientList.Where(recipient => recipient.Type == type).Select(recipient => recipient.Name));

        private void SetRecipients(int type, string value)
        {
            RecipientList.RemoveAll(recipient => recipient.Type == type);
            foreach (string entry in (value ?? "").Split(';').Select(entry => entry.Trim()).Where(entry => entry != ""))
                RecipientList.Add(Recipient.Parse(this, entry, type));
            Changed();
        }

        private IEnumerable<string[]> Headers(bool addresses)
        {
            string Show(InternetAddressList list) => string.Join("; ", list.Mailboxes.Select(box =>
                addresses && !string.IsNullOrEmpty(box.Name) ? box.Name + " <" + box.Address + ">" : string.IsNullOrEmpty(box.Name) ? box.Address : box.Name));
            Build();
            yield return new[] { "From", Show(Message.From) };
            yield return new[] { "Sent", SentOn.ToString("f") };
            yield return new[] { "To", Show(Message.To) };
            if (Message.Cc.Count > 0) yield return new[] { "Cc", Show(Message.Cc) };
            yield return new[] { "Subject", Subject };
        }

        private string HeaderText(bool addresses) =>
            string.Concat(Headers(addresses).Select(header => header[0] + ":\t" + header[1] + Environment.NewLine));

        /// <summary>The HTML body, with a header block if asked; with savePictures the inline
        /// pictures go to "name_files" beside path and the page points at them.</summary>
        private string Html(string path, bool headers, bool addresses, bool savePictures)
        {
            string page = HTMLBody;
            if (savePictures)
            {
                string folderName = System.IO.Path.GetFileNameWithoutExtension(path.Replace('\\', '/')) + "_files";
                string folder = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(path.Replace('\\', '/'))), folderName);
                foreach (MimePart picture in Parts.Where(IsInlinePicture).Cast<MimePart>())
                {
                    string name = picture.FileName ?? picture.ContentId.Trim('<', '>').Replace('@', '_');
                    Directory.CreateDirectory(folder);
                    using (var stream = File.Create(System.IO.Path.Combine(folder, name))) picture.Content.DecodeTo(stream);
                    page = page.Replace("cid:" + picture.ContentId, Uri.EscapeUriString(folderName + "/" + name));
                }
            }
            if (!headers) return page;
            string block = "<div>" + string.Concat(Headers(addresses).Select(header =>
                "<b>" + header[0] + ":</b> " + WebUtility.HtmlEncode(header[1]) + "<br>")) + "</div><hr>";
            Match bodyTag = Regex.Match(page, "<body[^>]*>", RegexOptions.IgnoreCase);
            return bodyTag.Success ? page.Insert(bodyTag.Index + bodyTag.Length, block) : block + page;
        }

        /// <summary>The RTF body of a .msg, or the text as RTF; headers go before its first paragraph.</summary>
        private string Rtf(bool headers)
        {
            string head = headers ? string.Concat(Headers(true).Select(header => "{\\b " + Escape(header[0]) + ":} " + Escape(header[1]) + "\\par ")) + "\\par " : "";
            if (rtf == null) return "{\\rtf1\\ansi\\deff0{\\fonttbl{\\f0 Arial;}}\\f0\\fs20 " + head + Escape(Body).Replace("\n", "\\par ") + "}";
            int start = rtf.IndexOf("\\pard", StringComparison.Ordinal);
            return start < 0 ? rtf.Insert(rtf.IndexOf(' ') + 1, head) : rtf.Insert(start, "\\pard " + head);
        }

        private static string Escape(string value) =>
            string.Concat((value ?? "").Replace("\r", "").Select(c => c == '\\' || c == '{' || c == '}' ? "\\" + c : c > 127 ? "\\u" + (short)c + "?" : c.ToString()));

        /// <summary>MHT: the page with headers and its inline pictures as one multipart/related message.</summary>
        private void SaveWebArchive(string path)
        {
            var related = new MultipartRelated();
            related.Add(new TextPart("html") { Text = Html(path, true, true, false) });
            foreach (MimeEntity picture in Parts.Where(IsInlinePicture)) related.Add(picture);
            var archive = new MimeMessage { Subject = Subject, Body = related };
            using (var stream = File.Create(path)) archive.WriteTo(stream);
        }
    }
}
