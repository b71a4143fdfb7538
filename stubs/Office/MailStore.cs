// Part of the Outlook and Redemption stand-in: the mailbox is a folder tree of .eml and .msg files
// (Settings.MailStore), new mails go to the Outbox folder beside it. An item's EntryID and a
// folder's or store's ID are the hex of their path, so any process finds them again.
using System;
using System.IO;
using System.Linq;
using System.Text;
using MimeKit;
using MimeKit.Utils;

namespace OfficeStandIn
{
    internal static class MailStore
    {
        public static string Root => Settings.MailStore;
        public static string StoreName => Path.GetFileName(Root.TrimEnd('/'));
        public static string StoreID => ToID(Root);

        public static bool IsMailFile(string path) =>
            path.EndsWith(".eml", StringComparison.OrdinalIgnoreCase) || path.EndsWith(".msg", StringComparison.OrdinalIgnoreCase);

        public static string[] MailFiles(string folder) =>
            Directory.GetFiles(folder).Where(IsMailFile).OrderBy(file => file, StringComparer.Ordinal).ToArray();

        public static string ToID(string path) =>
            string.Concat(Encoding.UTF8.GetBytes(Path.GetFullPath(path)).Select(b => b.ToString("X2")));

        public static string FromID(string id)
        {
            var bytes = new byte[id.Length / 2];
            for (int i = 0; i < bytes.Length; i++) bytes[i] = System.Convert.ToByte(id.Substring(i * 2, 2), 16);
            return Encoding.UTF8.GetString(bytes);
        }

        /// <summary>Outlook's folder path: "\\Store\Inbox\Sub"; the outbox shows as "\\Store\Outbox".</summary>
        public static string FolderPath(string folder)
        {
            string full = Path.GetFullPath(folder).TrimEnd('/');
            if (full == Path.GetFullPath(Settings.Outbox).TrimEnd('/')) return "\\\\" + StoreName + "\\Outbox";
            string relative = full.Length > Root.TrimEnd('/').Length ? full.Substring(Root.TrimEnd('/').Length + 1) : "";
            return "\\\\" + StoreName + (relative == "" ? "" : "\\" + relative.Replace('/', '\\'));
        }

        /// <summary>A free file name in folder for a new mail, from its subject.</summary>
        public static string NewFileName(string folder, string subject, string extension)
        {
            string name = new string((subject ?? "").Select(c => "\\/:*?\"<>|".Contains(c) || char.IsControl(c) ? '_' : c).ToArray()).Trim();
            name = DateTime.Now.ToString("yyyyMMdd-HHmmss") + " " + (name.Length > 60 ? name.Substring(0, 60) : name);
            string path = Path.Combine(folder, name.Trim() + extension);
            for (int i = 2; File.Exists(path); i++) path = Path.Combine(folder, name.Trim() + " (" + i + ")" + extension);
            return path;
        }

        /// <summary>Reads a .msg (MsgReader) or .eml (MimeKit) file as a MIME message.</summary>
        public static MimeMessage Load(string path, out string rtf, out DateTime? received)
        {
            rtf = null;
            received = null;
            if (path.EndsWith(".msg", StringComparison.OrdinalIgnoreCase))
            {
                using (var msg = new MsgReader.Outlook.Storage.Message(path))
                    return FromMsg(msg, out rtf, out received);
            }
            var message = MimeMessage.Load(path);
            Header first = message.Headers.FirstOrDefault(header => header.Id == HeaderId.Received);
            if (first != null && first.Value.Contains(";") && DateUtils.TryParse(first.Value.Substring(first.Value.LastIndexOf(';') + 1), out DateTimeOffset date))
                received = date.LocalDateTime;
            return message;
        }

        private static MimeMessage FromMsg(MsgReader.Outlook.Storage.Message msg, out string rtf, out DateTime? received)
        {
            var message = new MimeMessage();
            if (!string.IsNullOrEmpty(msg.TransportMessageHeaders))
                using (var stream = new MemoryStream(Encoding.UTF8.GetBytes(msg.TransportMessageHeaders)))
                    foreach (Header header in HeaderList.Load(stream).Where(header => header.Field.StartsWith("X-", StringComparison.OrdinalIgnoreCase)))
                        message.Headers.Add(header);
            if (msg.Sender != null) message.From.Add(new MailboxAddress(msg.Sender.DisplayName ?? "", msg.Sender.Email ?? ""));
            foreach (var recipient in msg.Recipients)
            {
                var address = new MailboxAddress(recipient.DisplayName ?? "", recipient.Email ?? "");
                if (recipient.Type == MsgReader.Outlook.RecipientType.Cc) message.Cc.Add(address);
                else if (recipient.Type == MsgReader.Outlook.RecipientType.Bcc) message.Bcc.Add(address);
                else message.To.Add(address);
            }
            message.Subject = msg.Subject ?? "";
            if (msg.SentOn.HasValue) message.Date = msg.SentOn.Value;
            received = msg.ReceivedOn?.LocalDateTime;
            rtf = msg.BodyRtf;
            var body = new BodyBuilder { TextBody = msg.BodyText, HtmlBody = msg.BodyHtml };
            foreach (object attachment in msg.Attachments)
            {
                if (attachment is MsgReader.Outlook.Storage.Message inner)
                {
                    body.Attachments.Add(new MessagePart { Message = FromMsg(inner, out _, out _), ContentDisposition = new ContentDisposition(ContentDisposition.Attachment) { FileName = inner.FileName } });
                }
                else if (attachment is MsgReader.Outlook.Storage.Attachment file)
                {
                    var part = new MimePart(file.MimeType ?? MimeTypes.GetMimeType(file.FileName ?? ""))
                    {
                        Content = new MimeContent(new MemoryStream(file.Data ?? new byte[0])),
                        ContentDisposition = new ContentDisposition(file.IsInline ? ContentDisposition.Inline : ContentDisposition.Attachment),
                        ContentTransferEncoding = ContentEncoding.Base64,
                        FileName = file.FileName,
                        ContentId = file.ContentId
                    };
                    (file.IsInline && file.ContentId != null ? body.LinkedResources : body.Attachments).Add(part);
                }
            }
            message.Body = body.ToMessageBody();
            return message;
        }

        /// <summary>Writes the message as .msg (MsgKit) or as .eml, by the file's extension.</summary>
        public static void Save(MimeMessage message, string path)
        {
            if (path.EndsWith(".msg", StringComparison.OrdinalIgnoreCase))
            {
                using (var eml = new MemoryStream())
                using (var msg = File.Create(path))
                {
                    message.WriteTo(eml);
                    eml.Position = 0;
                    MsgKit.Converter.ConvertEmlToMsg(eml, msg);
                }
            }
            else
            {
                using (var stream = File.Create(path)) message.WriteTo(stream);
            }
        }
    }
}
