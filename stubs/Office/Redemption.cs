// Stand-in for Redemption's RDO objects (ProgId "Redemption.RDOSession"): the messages of the
// same mail store as the Outlook stand-in, and .msg/.eml files anywhere, read and written through
// MsgReader, MimeKit and MsgKit.
using System.IO;
using System.Runtime.InteropServices;
using OfficeStandIn;

namespace Redemption
{
    [ProgId("Redemption.RDOSession")]
    public class RDOSession
    {
        /// <summary>Outlook's session may be handed in; the store is the same folder tree either way.</summary>
        public object MAPIOBJECT { get; set; }
        /// <summary>The store needs no logon.</summary>
        public void Logon(object ProfileName = null, object Password = null, object ShowDialog = null, object NewSession = null,
            object ParentWindowHandle = null, object NoMailbox = null) { }

        public void Logoff() { }

        public RDOMail GetMessageFromMsgFile(string FileName, bool CreateNew = false) =>
            CreateNew && !File.Exists(FileName) ? CreateMessageFromMsgFile(FileName) : new RDOMail(FileName);

        /// <summary>Creates the file at once, as an empty mail of the user.</summary>
        public RDOMail CreateMessageFromMsgFile(string FileName, object MessageClass = null, object MsgFormat = null)
        {
            var mail = new RDOMail { FilePath = FileName };
            mail.Save();
            return mail;
        }

        public RDOMail GetMessageFromID(string EntryIDMessage, object EntryIDStore = null, object Flags = null)
        {
            string path = MailStore.FromID(EntryIDMessage);
            if (!File.Exists(path)) throw new COMException("The message could not be found.");
            return new RDOMail(path);
        }
    }

    public class RDOMail : MessageItem
    {
        internal RDOMail() { }
        internal RDOMail(string path) : base(path) { }

        internal override string NewItemFolder => Settings.Outbox;
        internal override bool HtmlSavesPictures => false;

        /// <summary>Takes the content of a .eml (1024) or .msg (3) file; the mail keeps its own file.</summary>
        public void Import(string Path, int Type)
        {
            string own = FilePath;
            Load(Path);
            FilePath = own;
        }

        /// <summary>An encrypted message needs a key that the store does not hold; a signed or plain
        /// one is readable as it is.</summary>
        public RDOMail GetDecryptedMessage() => Message.Body is MimeKit.Cryptography.ApplicationPkcs7Mime ? null : this;
    }
}
