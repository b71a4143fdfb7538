// Stand-in for Outlook automation (ProgId "Outlook.Application", namespace
// Microsoft.Office.Interop.Outlook). The mailbox is a folder tree of .eml/.msg files on disk
// (OfficeStandIn.Settings.MailStore): folders are its folders, items its files, and the
// explorer's selection is what the host driver selects (AddToSelection). A new mail is written to
// the Outbox folder beside the store when it is sent, saved or displayed.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using MimeKit;
using OfficeStandIn;

// The host that plays Outlook for the add-in (stubs/AddinExpress/OutlookHost) delivers mails into
// the store's folders.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("OutlookHost")]

namespace Microsoft.Office.Interop.Outlook
{
    public enum OlItemType { olMailItem = 0, olAppointmentItem = 1, olTaskItem = 3, olPostItem = 6 }
    public enum OlSaveAsType { olTXT = 0, olRTF = 1, olMSG = 3, olHTML = 5, olMSGUnicode = 9, olMHTML = 10 }
    public enum OlBodyFormat { olFormatPlain = 1, olFormatHTML = 2, olFormatRichText = 3 }
    public enum OlFlagStatus { olNoFlag = 0, olFlagComplete = 1, olFlagMarked = 2 }
    public enum OlMailRecipientType { olTo = 1, olCC = 2, olBCC = 3 }
    public enum OlAttachmentType { olByValue = 1 }
    public enum OlDefaultFolders { olFolderDeletedItems = 3, olFolderOutbox = 4, olFolderSentMail = 5, olFolderInbox = 6, olFolderDrafts = 16 }

    public delegate void ItemsEvents_ItemAddEventHandler(object Item);

    public class _Application
    {
        private readonly NameSpace session = new NameSpace();
        private readonly Explorer explorer = new Explorer();
        internal static Inspector LastInspector;
        /// <summary>The window the user works in: the explorer or an opened item's window.</summary>
        internal static object Active;

        public string Version => "16.0";
        public NameSpace Session => session;
        public _Explorers Explorers => new _Explorers(explorer);

        public NameSpace GetNamespace(string Type) => session;
        public Explorer ActiveExplorer() => explorer;
        public Inspector ActiveInspector() => LastInspector;
        public object ActiveWindow() => Active ?? explorer;

        /// <summary>Only mail items are made.</summary>
        public object CreateItem(OlItemType ItemType)
        {
            if (ItemType != OlItemType.olMailItem) throw new COMException("Only mail items can be created.");
            return new MailItem();
        }

        public void Quit() { }
    }

    [ProgId("Outlook.Application")]
    public class Application : _Application { }

    public class NameSpace
    {
        public Folders Folders => new Folders(null);
        /// <summary>The MAPI session that Redemption is logged on to; the store is the same.</summary>
        public object MAPIOBJECT => this;

        public MAPIFolder GetDefaultFolder(OlDefaultFolders FolderType)
        {
            switch (FolderType)
            {
                case OlDefaultFolders.olFolderOutbox: return new Folder(Settings.Outbox);
                case OlDefaultFolders.olFolderSentMail: return new Folder(Path.Combine(MailStore.Root, "Sent Items"));
                case OlDefaultFolders.olFolderDrafts: return new Folder(Path.Combine(MailStore.Root, "Drafts"));
                case OlDefaultFolders.olFolderDeletedItems: return new Folder(Path.Combine(MailStore.Root, "Deleted Items"));
                default: return new Folder(Path.Combine(MailStore.Root, "Inbox"));
            }
        }

        public object GetItemFromID(string EntryIDItem, object EntryIDStore = null)
        {
            string path = MailStore.FromID(EntryIDItem);
            if (!File.Exists(path)) throw new COMException("The item could not be found.");
            return new MailItem(path);
        }

        public MAPIFolder GetFolderFromID(string EntryIDFolder, object EntryIDStore = null)
        {
            string path = MailStore.FromID(EntryIDFolder);
            if (!Directory.Exists(path)) throw new COMException("The folder could not be found.");
            return new Folder(path);
        }

        /// <summary>A folder dialog opened on the mail store; a folder outside it is no choice.</summary>
        public MAPIFolder PickFolder()
        {
            using (var dialog = new FolderBrowserDialog { SelectedPath = MailStore.Root, ShowNewFolderButton = false })
            {
                if (dialog.ShowDialog() != DialogResult.OK) return null;
                string chosen = Path.GetFullPath(dialog.SelectedPath);
                return chosen.StartsWith(MailStore.Root) || chosen == Path.GetFullPath(Settings.Outbox) ? new Folder(chosen) : null;
            }
        }
    }

    public class MAPIFolder
    {
        internal readonly string Directory;

        internal MAPIFolder(string directory) { Directory = System.IO.Directory.CreateDirectory(directory).FullName.TrimEnd('/'); }

        private bool IsRoot => Directory == MailStore.Root.TrimEnd('/');

        public string Name => IsRoot ? MailStore.StoreName : Path.GetFileName(Directory);
        public string FolderPath => MailStore.FolderPath(Directory);
        public string EntryID => MailStore.ToID(Directory);
        public string StoreID => MailStore.StoreID;
        public Store Store => new Store();
        public OlItemType DefaultItemType => OlItemType.olMailItem;
        public object Parent => IsRoot ? (object)new NameSpace() : new Folder(Path.GetDirectoryName(Directory) == Path.GetDirectoryName(MailStore.Root.TrimEnd('/')) ? MailStore.Root : Path.GetDirectoryName(Directory));
        public Items Items => new Items(Directory);
        public Folders Folders => new Folders(this);
    }

    public class Folder : MAPIFolder
    {
        internal Folder(string directory) : base(directory) { }
    }

    /// <summary>The store's root folder at the top; below a folder, its subfolders (the root also
    /// shows the outbox beside the store).</summary>
    public class Folders : IEnumerable
    {
        private readonly MAPIFolder parent;
        internal Folders(MAPIFolder parent) { this.parent = parent; }

        private List<MAPIFolder> List()
        {
            if (parent == null) return new List<MAPIFolder> { new Folder(MailStore.Root) };
            var list = System.IO.Directory.GetDirectories(parent.Directory).OrderBy(name => name, StringComparer.Ordinal).Select(path => (MAPIFolder)new Folder(path)).ToList();
            if (parent.Directory == MailStore.Root.TrimEnd('/')) list.Add(new Folder(Settings.Outbox));
            return list;
        }

        public int Count => List().Count;

        /// <summary>By number from 1, or by name.</summary>
        public MAPIFolder this[object Index] =>
            Index is string name ? List().FirstOrDefault(folder => string.Equals(folder.Name, name, StringComparison.OrdinalIgnoreCase)) ?? throw new COMException("The folder " + name + " could not be found.")
                                 : List()[System.Convert.ToInt32(Index) - 1];

        public IEnumerator GetEnumerator() => List().GetEnumerator();
    }

    /// <summary>The mails of a folder as they lie on disk; ItemAdd reports each new file.</summary>
    public class Items : IEnumerable
    {
        private readonly string directory;
        private readonly List<string> files;
        private FileSystemWatcher watcher;
        private ItemsEvents_ItemAddEventHandler itemAdd;

        internal Items(string directory)
        {
            this.directory = directory;
            files = MailStore.MailFiles(directory).ToList();
        }

        public int Count => files.Count;
        public object this[object Index] => new MailItem(files[System.Convert.ToInt32(Index) - 1]);
        public IEnumerator GetEnumerator() => files.Select(file => (object)new MailItem(file)).ToList().GetEnumerator();

        public event ItemsEvents_ItemAddEventHandler ItemAdd
        {
            add
            {
                itemAdd += value;
                if (watcher != null) return;
                watcher = new FileSystemWatcher(directory) { IncludeSubdirectories = false };
                watcher.Created += (sender, e) => Added(e.FullPath);
                watcher.Renamed += (sender, e) => Added(e.FullPath);
                watcher.EnableRaisingEvents = true;
            }
            remove { itemAdd -= value; }
        }

        private void Added(string path)
        {
            if (!MailStore.IsMailFile(path)) return;
            // The file may still be being written: it is read once it is whole.
            for (int attempt = 0; attempt < 50; attempt++)
            {
                try
                {
                    var item = new MailItem(path);
                    itemAdd?.Invoke(item);
                    return;
                }
                catch (Exception e) when (e is IOException || e is FormatException || e is ParseException)
                {
                    System.Threading.Thread.Sleep(100);
                }
            }
        }
    }

    /// <summary>A folder tree on disk keeps no conversation index.</summary>
    public class Store
    {
        public string DisplayName => MailStore.StoreName;
        public string StoreID => MailStore.StoreID;
        public string FilePath => MailStore.Root;
        public bool IsConversationEnabled => false;
    }

    public interface Conversation
    {
        Table GetTable();
        SimpleItems GetRootItems();
        SimpleItems GetChildren(object Item);
    }

    public interface Table
    {
        bool EndOfTable { get; }
        int GetRowCount();
        Row GetNextRow();
    }

    public interface Row
    {
        object this[object Index] { get; }
    }

    public interface SimpleItems : IEnumerable
    {
        int Count { get; }
    }

    /// <summary>The main window: it shows CurrentFolder (the Inbox at start) and holds the items
    /// the host selects.</summary>
    public class _Explorer
    {
        private readonly List<object> selected = new List<object>();
        private MAPIFolder current;

        public MAPIFolder CurrentFolder
        {
            get => current ?? (current = new NameSpace().GetDefaultFolder(OlDefaultFolders.olFolderInbox));
            set
            {
                current = value;
                selected.Clear();
            }
        }

        public Selection Selection => new Selection(selected.ToList());
        public void Activate() => _Application.Active = this;
        public void AddToSelection(object Item) => selected.Add(Item);
        public void ClearSelection() => selected.Clear();
    }

    public class Explorer : _Explorer { }

    public class _Explorers : IEnumerable
    {
        private readonly Explorer explorer;
        internal _Explorers(Explorer explorer) { this.explorer = explorer; }

        public int Count => 1;
        public Explorer this[object Index] => explorer;
        public IEnumerator GetEnumerator() { yield return explorer; }
    }

    public class Selection : IEnumerable
    {
        private readonly List<object> items;
        internal Selection(List<object> items) { this.items = items; }

        public int Count => items.Count;
        public object this[object Index] => items[System.Convert.ToInt32(Index) - 1];
        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    /// <summary>The window of an item that was displayed.</summary>
    public class _Inspector
    {
        internal _Inspector(object item) { CurrentItem = item; }
        public object CurrentItem { get; }
        public void Activate() => _Application.Active = this;

        /// <summary>Closes the window; the explorer becomes the active window again.</summary>
        public void Close(object SaveMode = null)
        {
            if (_Application.Active == this) _Application.Active = null;
            if (_Application.LastInspector == this) _Application.LastInspector = null;
        }
    }

    public class Inspector : _Inspector
    {
        internal Inspector(object item) : base(item) { }
    }

    public class _MailItem : MessageItem
    {
        internal _MailItem() { }
        internal _MailItem(string path) : base(path) { }

        internal override string NewItemFolder => Settings.Outbox;
        internal override bool HtmlSavesPictures => true;

        public object Parent => FilePath == null ? null : new Folder(Path.GetDirectoryName(Path.GetFullPath(FilePath)));
        public Conversation GetConversation() => null;

        /// <summary>Opens the item; a new mail is written to the outbox.</summary>
        public void Display(object Modal = null)
        {
            if (FilePath == null || FilePath.StartsWith(Settings.Outbox))
            {
                Displayed = true;
                Save();
            }
            _Application.LastInspector = new Inspector(this);
            _Application.Active = _Application.LastInspector;
        }

        public void Send() => Save();

    }

    public class MailItem : _MailItem
    {
        internal MailItem() { }
        internal MailItem(string path) : base(path) { }
    }

    // Item kinds that the store of mail files does not hold; they stand for type tests.
    public class _AppointmentItem { private _AppointmentItem() { } }
    public class _TaskItem { private _TaskItem() { } }
    public class StorageItem { private StorageItem() { } }

    public class Attachments : IEnumerable
    {
        private readonly MessageItem item;
        internal Attachments(MessageItem item) { this.item = item; }

        public int Count => item.Parts.Count;
        public Attachment this[object Index] => new Attachment(item, item.Parts[System.Convert.ToInt32(Index) - 1]);
        public IEnumerator GetEnumerator() => item.Parts.Select(part => new Attachment(item, part)).ToList().GetEnumerator();

        /// <summary>Source is a file, copied now (by value), or an Outlook item, attached as a mail.</summary>
        public Attachment Add(object Source, object Type = null, object Position = null, object DisplayName = null)
        {
            MimeEntity part;
            if (Source is MessageItem mail)
            {
                part = new MessagePart { Message = mail.Build(), ContentDisposition = new ContentDisposition(ContentDisposition.Attachment) { FileName = mail.Subject + ".eml" } };
            }
            else
            {
                string file = (string)Source;
                part = new MimePart(MimeTypes.GetMimeType(file))
                {
                    Content = new MimeContent(new MemoryStream(File.ReadAllBytes(file))),
                    ContentDisposition = new ContentDisposition(ContentDisposition.Attachment),
                    ContentTransferEncoding = ContentEncoding.Base64,
                    FileName = Path.GetFileName(file.Replace('\\', '/'))
                };
            }
            if (DisplayName is string name && name != "") part.Headers["Content-Description"] = name;
            item.Parts.Add(part);
            item.Changed();
            return new Attachment(item, part);
        }
    }

    public class Attachment
    {
        private readonly MessageItem item;
        private readonly MimeEntity part;

        internal Attachment(MessageItem item, MimeEntity part)
        {
            this.item = item;
            this.part = part;
        }

        public string FileName =>
            part is MimePart file ? file.FileName ?? part.ContentId?.Trim('<', '>') ?? "attachment" :
            part.ContentDisposition?.FileName ?? ((MessagePart)part).Message.Subject + ".eml";

        public string DisplayName => part.Headers["Content-Description"] ?? FileName;

        public int Size
        {
            get
            {
                using (var stream = new MemoryStream()) { Write(stream); return (int)stream.Length; }
            }
        }

        /// <summary>Takes the attachment off its mail.</summary>
        public void Delete()
        {
            item.Parts.Remove(part);
            item.Changed();
        }

        public void SaveAsFile(string Path)
        {
            using (var stream = File.Create(Path)) Write(stream);
        }

        /// <summary>MAPI properties by tag: 0x3712 content id, 0x7FFE hidden (an inline picture of
        /// the page), 0x3707/0x3704 file name, 0x0E20 size. Others are empty.</summary>
        public object Fields(int PropTag)
        {
            switch (PropTag >> 16)
            {
                case 0x3712: return part.ContentId ?? "";
                case 0x7FFE: return item.IsInlinePicture(part);
                case 0x3707: case 0x3704: return FileName;
                case 0x0E20: return Size;
                default: return null;
            }
        }

        private void Write(Stream stream)
        {
            if (part is MimePart file) file.Content.DecodeTo(stream);
            else ((MessagePart)part).Message.WriteTo(stream);
        }
    }

    public class Recipients : IEnumerable
    {
        private readonly MessageItem item;
        internal Recipients(MessageItem item) { this.item = item; }

        public int Count => item.RecipientList.Count;
        public Recipient this[object Index] => item.RecipientList[System.Convert.ToInt32(Index) - 1];
        public IEnumerator GetEnumerator() => item.RecipientList.ToList().GetEnumerator();

        /// <summary>"Name &lt;address&gt;" or an address; the new recipient is a To.</summary>
        public Recipient Add(string Name)
        {
            Recipient recipient = Recipient.Parse(item, Name, 1);
            item.RecipientList.Add(recipient);
            item.Changed();
            return recipient;
        }
    }

    public class Recipient
    {
        private readonly MessageItem item;

        internal Recipient(MessageItem item, string name, string address, int type)
        {
            this.item = item;
            Name = string.IsNullOrEmpty(name) ? address : name;
            Address = address;
            this.type = type;
        }

        internal static Recipient Parse(MessageItem item, string entry, int type) =>
            MailboxAddress.TryParse(entry, out MailboxAddress address) ? new Recipient(item, address.Name, address.Address, type) : new Recipient(item, entry, entry, type);

        public string Name { get; }
        public string Address { get; }

        /// <summary>1 To, 2 CC, 3 BCC.</summary>
        public int Type
        {
            get => type;
            set { type = value; item.Changed(); }
        }

        private int type;
    }
}
