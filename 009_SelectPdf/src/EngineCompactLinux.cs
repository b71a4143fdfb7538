/*
 * Loads a zipped package in a fixed order: first the root relationships part, then each referenced
 * document list, then every page part it names. Entries whose names carry .sdw are pieces that get
 * joined into one XML text before deserialization. Fonts come back with their XOR mask removed.
 * Separately, form node trees are built from XML nodes, with parents and children sharing name
 * lists, and are then written back out as XML, skipping elements that have no match in a reference
 * XmlDocument. The remaining types emit a PDF link annotation, walk an IList, append timestamped
 * log entries, keep a multi-level tag tree of decoded values, and take four path-operator operands
 * off a stack.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.Serialization;

/// <summary>
/// A tree node whose children sit in an ItemCollection8 keyed by unique name. BuildNodes fills the
/// tree from XML and WriteNodes turns it back into XML elements.
/// </summary>
internal sealed class TreeNodeWriter : ItemNode2
{
    public ItemCollection8 GetDocument()
    {
        return Values;
    }

    internal void SetDocument(ItemCollection8 items)
    {
        Values = items;
    }

    /// <summary>
    /// Walks the node's children in collection order and picks a writer by runtime type. A
    /// ReportItem or nested TreeNodeWriter first takes owner.Scope, so the whole subtree writes
    /// under the top-level owner's scope. When document is null every nested node gets its element.
    /// Otherwise an element is written only if the XPath built from the child's FullName selects
    /// something in document.
    /// </summary>
    internal void WriteNodes(TreeNodeWriter node, XmlWriter writer, XmlDocument document, ReportItem owner)
    {
        foreach (KeyValuePair<string, TextElement3> entry in node.GetDocument().GetItems())
        {
            // This test stands alone rather than heading the else-if chain below, so a ReportItem
            // is handled here and then still checked against the later types.
            if (entry.Value is ReportItem)
            {
                ReportItem item = entry.Value as ReportItem;
                item.Scope = owner.Scope;
                item.WriteChildren(item, writer);
            }

            if (entry.Value is TreeNodeWriter)
            {
                TreeNodeWriter child = entry.Value as TreeNodeWriter;
                child.Scope = owner.Scope;
                bool writeElement = true;
                // Builds an XPath from FullName. Text before each '[' is kept as it is. For a
                // bracketed piece holding =", only what starts two characters past its ']' is
                // kept, joined with " and. For example, FullName a[@n="x"]/b splits into a and
                // @n="x"]/b; ']' sits at 6, so b is taken, giving a" and b and finally //a" and b.
                if (document != null)
                {
                    string path = string.Empty;
                    string[] parts = child.FullName.Split(new char[] { '[' });
                    for (int index = 0; index < parts.Length; index++)
                    {
                        string part = parts[index];
                        if (part.Contains("=\""))
                        {
                            // The +2 skips the ']' and the single character after it.
                            int start = part.IndexOf(']') + 2;
                            if (part.Length > start)
                            {
                                path = path + "\" and " + part.Substring(start);
                            }
                        }
                        else
                        {
                            path += part;
                        }
                    }

                    // Each pass drops the character just before a "//" plus everything from there
                    // up to the first " and in the rest. If the rest has no " and, the whole
                    // remainder is dropped. The loop ends once no "//" is left.
                    while (path.Contains("//"))
                    {
                        int position = path.IndexOf("//");
                        if (position != -1)
                        {
                            string head = path.Substring(0, position - 1);
                            string tail = path.Substring(position);
                            int andIndex = tail.IndexOf("\" and ");
                            string rest = string.Empty;
                            if (andIndex != -1)
                            {
                                rest = tail.Substring(andIndex);
                            }
                            path = head + rest;
                            path = path.TrimEnd('/');
                        }
                    }

                    path = "//" + path;
                    // No matching node in the reference document means the start and end tags are
                    // both suppressed.
                    if (document.SelectSingleNode(path) == null)
                    {
                        writeElement = false;
                    }
                }

                // The non-short-circuit & still evaluates writeElement on its own. Names that are
                // null or contain "comment" never become elements, but their children are still
                // visited below.
                if ((child.GetText() != null && !child.GetText().Contains("comment")) & writeElement)
                {
                    writer.WriteStartElement(child.GetText());
                }
                // The recursion runs whether or not an element was opened, so the children of a
                // suppressed node are written at the current level instead of being dropped.
                WriteNodes(child, writer, document, owner);
                // This repeats the exact test used for the start tag, so start and end elements
                // stay paired.
                if ((child.GetText() != null && !child.GetText().Contains("comment")) & writeElement)
                {
                    writer.WriteEndElement();
                }
            }
            else if (entry.Value is TextField2)
            {
                TextField2 textField = entry.Value as TextField2;
                if (textField != null)
                {
                    textField.WriteXml(writer, owner);
                }
            }
            else if (entry.Value is ReportValueCell)
            {
                ReportValueCell valueCell = entry.Value as ReportValueCell;
                if (valueCell != null)
                {
                    valueCell.WriteXml(writer, owner);
                }
            }
            else if (entry.Value is XmlDateField)
            {
                XmlDateField dateField = entry.Value as XmlDateField;
                if (dateField != null)
                {
                    dateField.WriteXml(writer, owner);
                }
            }
            else if (entry.Value is ButtonItem)
            {
                ButtonItem button = entry.Value as ButtonItem;
                if (button != null)
                {
                    button.WriteXml(writer, owner);
                }
            }
            else if (entry.Value is LayoutGroup)
            {
                LayoutGroup group = entry.Value as LayoutGroup;
                if (group != null)
                {
                    group.SaveToXml(writer, owner);
                }
            }
            else if (entry.Value is ChoiceField2)
            {
                ChoiceField2 choice = entry.Value as ChoiceField2;
                if (choice != null)
                {
                    choice.WriteXml(writer, owner);
                }
            }
            else if (entry.Value is ChoiceField3)
            {
                ChoiceField3 options = entry.Value as ChoiceField3;
                if (options != null)
                {
                    options.WriteXml(writer, owner);
                }
            }
        }
    }

    /// <summary>
    /// Turns each XML child of source into a tree entry below parent. Only Path, a, Canvas and
    /// Border are handled; any other node name is skipped. groupNames and itemNames collect the
    /// names of groups and items across the whole recursion.
    /// </summary>
    internal void BuildNodes(XmlNode source, TreeNodeWriter parent, ReportItem owner, List<string> groupNames, List<string> itemNames, XmlDocument document)
    {
        foreach (XmlNode node in source)
        {
            switch (node.Name)
            {
                case "Path":
                {
                    // Path nodes become ReportItems. Each is named against parent.Tags, and its
                    // unique name is recorded in Tags, ChildNames and itemNames.
                    ReportItem item = new ReportItem();
                    item.Parent = parent;
                    item.ReadNode(node, item, owner);
                    item.Node = node;
                    AssignName(item, parent.Tags, false);
                    if (!parent.Tags.Contains(item.UniqueName))
                    {
                        parent.Tags.Add(item.UniqueName);
                    }
                    // An implicit item borrows the parent's name lists while its own children are
                    // parsed. The lists are handed back afterwards, so names chosen inside it
                    // still count as taken for the siblings that follow.
                    if (item.IsImplicit)
                    {
                        item.UsedNames = parent.UsedNames;
                        item.Tags = parent.Tags;
                    }
                    item.ParseChildren(node, item, groupNames, itemNames);
                    parent.GetDocument().AddWithKey(item, item.UniqueName);
                    parent.ChildNames.Add(item.UniqueName);
                    itemNames.Add(item.UniqueName);
                    if (item.IsImplicit)
                    {
                        parent.UsedNames = item.UsedNames;
                        parent.Tags = item.Tags;
                    }
                    break;
                }
                case "a":
                    AddChildItem(node, parent, groupNames, itemNames, document);
                    break;
                // Canvas nodes become LayoutGroups. MakeUniqueName takes the group's text and
                // checks it against parent.UsedNames, so two canvases with the same text still get
                // different keys.
                case "Canvas":
                {
                    LayoutGroup group = new LayoutGroup();
                    group.Parent = parent;
                    group.LoadFromXml(node, document);
                    string name = MakeUniqueName(parent.UsedNames, group.GetText());
                    parent.GetDocument().AddWithKey(group, name);
                    // FullName is the parent's path plus "/" plus the unique name. Paths like this
                    // are what WriteNodes later turns into an XPath.
                    group.FullName = parent.FullName + "/" + name;
                    parent.anzo.Add(name);
                    groupNames.Add(name);
                    if (!parent.UsedNames.Contains(name))
                    {
                        parent.UsedNames.Add(name);
                    }
                    break;
                }
                // Border nodes become nested TreeNodeWriters, and their XML children are built
                // recursively.
                case "Border":
                {
                    TreeNodeWriter child = new TreeNodeWriter();
                    child.Parent = parent;
                    child.Node = node;

                    AssignName(child, parent.Tags, true);

                    if (!parent.Tags.Contains(child.UniqueName))
                    {
                        parent.Tags.Add(child.UniqueName);
                    }

                    // The child works on the parent's UsedNames and Tags, and the lists are copied
                    // back after the recursion. Names taken anywhere in the nested subtree
                    // therefore stay reserved for later siblings.
                    child.UsedNames = parent.UsedNames;
                    child.Tags = parent.Tags;
                    BuildNodes(node, child, owner, groupNames, itemNames, document);
                    parent.UsedNames = child.UsedNames;
                    parent.Tags = child.Tags;
                    parent.GetDocument().AddWithKey(child, child.UniqueName);
                    parent.Keys.Add(child.UniqueName);
                    parent.Tags.Add(child.UniqueName);
                    break;
                }
            }
        }
    }
}

/// <summary>
/// A link annotation on a PDF page whose action entry points at a ContentEntry target.
/// </summary>
internal sealed class LinkShape : OwnerBoundControl, IHasKind
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private NamedObjectTable actionTable;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private ContentEntry target;

    internal LinkShape(RectangleF bounds, PdfPage2 page, ContentEntry target) : base(page, bounds)
    {
        this.target = target;
    }

    public override AnnotationType Style()
    {
        return AnnotationType.Link;
    }

    /// <summary>
    /// Rejects a null writer before doing anything else. The action table has to exist before the
    /// base class serializes the annotation.
    /// </summary>
    public override void WriteTo(CompressingWriter writer)
    {
        if (writer == null)
        {
            throw new Exception("Entity must not be null.");
        }
        EnsureAction();
        base.WriteTo(writer);
    }

    /// <summary>
    /// Creates the action table on the first call only, registering it through aigs and adding a
    /// Color entry. Every call then replaces the named entry with a fresh wrapper around target, so
    /// repeated writes overwrite that entry rather than adding to it.
    /// </summary>
    private void EnsureAction()
    {
        WrappedSource source;
        if (actionTable == null)
        {
            actionTable = new NamedObjectTable();
            aigs("Mailto", actionTable);
            ObjectUri color = new ObjectUri("rgb (0.75,0.75,0.75)");
            actionTable.AddNamedItem("Color", color);
        }

        source = new WrappedSource(target);
        actionTable.SetNamed("0 0 0 RG", source);
    }
}

/// <summary>
/// Reads a zip package. The constructors only open the archive; nothing is parsed until Load is
/// called. Dispose releases the archive and clears the loaded lists, but leaves the font cache in
/// place.
/// </summary>
internal sealed class PackageReader : IDisposable
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private ZipArchive archive;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private Tx69_ root;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private List<Tx68_> documents;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private List<ItemContainer> pages;

    /// <summary>
    /// Created empty on first request by GetResourceCache and never filled in this class.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private Dictionary<string, PdfFont2> resourceCache;

    /// <summary>
    /// Set once a later .sdw entry is seen, and never reset. From then on, every document list this
    /// reader deserializes gets its page sources prefixed.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private bool hasSplitParts;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private Regex relationshipsPattern = new Regex("^/_rels/\\.rels$");

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private int currentIndex = -1;

    internal PackageReader(string fileName)
    {
        if (!File.Exists(fileName))
        {
            throw new FileNotFoundException("The zip file does not exist.");
        }
        archive = new ZipArchive();
        archive.LoadFromFile(fileName);
    }

    /// <summary>
    /// Throws only when the stream is neither readable nor seekable. A stream that is seekable but
    /// not readable is accepted.
    /// </summary>
    internal PackageReader(Stream stream)
    {
        if (!stream.CanRead)
        {
            if (!stream.CanSeek)
            {
                throw new ArgumentException("Stream must be readable or seekable.");
            }
        }
        archive = new ZipArchive();
        archive.LoadFromStream(stream, true);
    }

    internal Tx69_ GetRootDocument()
    {
        return root;
    }

    /// <summary>
    /// Throws until Load has run, because the list only exists after LoadDocuments.
    /// </summary>
    internal Tx68_[] GetDocuments()
    {
        if (documents == null)
        {
            throw new ArgumentOutOfRangeException("DocControlElements");
        }
        return documents.ToArray();
    }

    internal ItemContainer[] GetPageParts()
    {
        if (pages == null)
        {
            throw new ArgumentOutOfRangeException("FixedDocuments");
        }
        return pages.ToArray();
    }

    internal Dictionary<string, PdfFont2> GetResourceCache()
    {
        if (resourceCache == null)
        {
            resourceCache = new Dictionary<string, PdfFont2>();
        }
        return resourceCache;
    }

    /// <summary>
    /// Parsing runs as a chain: LoadRoot, then LoadDocuments, then LoadPages. Each step reads the
    /// result of the one before it.
    /// </summary>
    internal void Load()
    {
        LoadRoot();
    }

    private void LoadRoot()
    {
        root = (Tx69_)DeserializePart(relationshipsPattern, typeof(Tx69_));
        LoadDocuments();
    }

    /// <summary>
    /// Every document reference in the root becomes one deserialized Tx68_, and the list keeps the
    /// same order as the references.
    /// </summary>
    private void LoadDocuments()
    {
        documents = new List<Tx68_>();
        foreach (Tx62_ reference in root.DocumentReference)
        {
            documents.Add((Tx68_)DeserializeEntry(NormalizePath(reference.Source), typeof(Tx68_)));
        }
        LoadPages();
    }

    internal Stream OpenStream(string path)
    {
        return GetEntryStream(path);
    }

    /// <summary>
    /// Pages are appended document by document in PageContent order, giving one flat list for the
    /// whole package.
    /// </summary>
    private void LoadPages()
    {
        pages = new List<ItemContainer>();
        foreach (Tx68_ document in documents)
        {
            Tx90_[] contents = document.PageContent;
            for (int index = 0; index < contents.Length; index++)
            {
                Tx90_ content = contents[index];
                pages.Add((ItemContainer)DeserializeEntry(NormalizePath(content.Source), typeof(ItemContainer)));
            }
        }
    }

    /// <summary>
    /// Finds the entry for a regex pattern and deserializes it as type. For the relationships
    /// pattern an exact entry named type.Name + ".rels" is tried first, and the regex search is
    /// used only if that lookup fails.
    /// </summary>
    private object DeserializePart(Regex pattern, Type type)
    {
        int index = 0;
        if (pattern.ToString() == "^/_rels/\\.rels$")
        {
            index = archive.IndexOfEntry(type.Name + ".rels");
        }
        if (index == -1)
        {
            index = archive.FindIndexMatching(pattern);
        }
        object result = null;
        if (index == -1)
        {
            throw new ArgumentException("Resource not found for pattern " + pattern.ToString());
        }
        using (ArchiveEntry entry = archive.ToEntryArray()[index])
        {
            // An .sdw entry is one piece of a split part. The pattern is extended, every matching
            // entry with content is read in archive order, and the texts are joined into one XML
            // string.
            if (Path.GetExtension(entry.hfi()) == ".sdw")
            {
                pattern = new Regex(pattern.ToString() + "\" and ");
                index = archive.FindIndexMatching(pattern);
                if (index == -1)
                {
                    throw new ArgumentException("Resource not found for pattern " + pattern.ToString());
                }
                string content = string.Empty;
                for (; index != -1; index = FindMatchFrom(pattern, index + 1))
                {
                    using (ArchiveEntry part = archive.ToEntryArray()[index])
                    {
                        part.GetStream().Position = 0;
                        StreamReader reader = new StreamReader(part.GetStream());
                        string text = reader.ReadToEnd();
                        content += !string.IsNullOrEmpty(text) ? text : string.Empty;
                        reader.Dispose();
                        // After each append, anything after the last '>' is cut off, so trailing
                        // bytes in a piece never reach the serializer.
                        int end = content.LastIndexOf('>') + 1;
                        if (end < content.Length)
                        {
                            content = content.Substring(0, end);
                        }
                    }
                }
                // The joined text is encoded with UTF-8 here, as in DeserializeEntry.
                MemoryStream buffer = new MemoryStream(Encoding.UTF8.GetBytes(content));
                XmlSerializer serializer = new XmlSerializer(type);
                result = serializer.Deserialize(buffer);
                return result;
            }

            entry.GetStream().Position = 0;
            using (TextReader reader = new StreamReader(entry.GetStream()))
            {
                XmlSerializer serializer = new XmlSerializer(type);
                result = serializer.Deserialize(reader);
            }
        }
        return result;
    }

    /// <summary>
    /// Deserializes the entry found for path. Split .sdw parts are joined piece by piece, as in
    /// DeserializePart, and page sources of split document lists are rewritten.
    /// </summary>
    private object DeserializeEntry(string path, Type type)
    {
        string content;
        int index = FindEntry(path);
        object result;
        // Any entry containing .sdw after the first match sets hasSplitParts.
        if (path.Contains(".sdw"))
        {
            for (int next = FindEntry(path) + 1; next < archive.ToEntryArray().Length; next++)
            {
                if (archive.ToEntryArray()[next].hfi() != null && archive.ToEntryArray()[next].hfi().Contains(".sdw"))
                {
                    hasSplitParts = true;
                    break;
                }
            }
        }

        result = null;

        if (index == -1)
        {
            throw new ArgumentException("Resource not found for pattern " + path);
        }

        ArchiveEntry entry = archive.ToEntryArray()[index];
        if (Path.GetExtension(entry.hfi()) == ".sdw")
        {
            content = string.Empty;
            while (index != -1)
            {
                using (ArchiveEntry part = archive[index])
                {
                    part.GetStream().Position = 0;
                    StreamReader reader = new StreamReader(part.GetStream());
                    content += reader.ReadToEnd();
                    reader.Dispose();

                    int end = content.LastIndexOf('>') + 1;
                    if (end < content.Length)
                    {
                        content = content.Substring(0, end);
                    }

                    // Each next piece is the next entry at or after index + 1 that FindEntryFrom
                    // matches for path. The loop ends when the search returns -1.
                    index = FindEntryFrom(path, index + 1);
                }
            }

            MemoryStream buffer = new MemoryStream(Encoding.UTF8.GetBytes(content));
            result = new XmlSerializer(type).Deserialize(buffer);
            return result;
        }

        entry.GetStream().Position = 0;
        TextReader textReader = new StreamReader(entry.GetStream());
        result = new XmlSerializer(type).Deserialize(textReader);
        // With split parts, every page source is prefixed with path minus ".sdw". For example,
        // path x.sdw/d.fdoc and source p1 becomes x/d.fdocp1.
        if (result is Tx68_ && hasSplitParts)
        {
            Tx68_ document = result as Tx68_;
            for (int page = 0; page < document.PageContent.Length; page++)
            {
                document.PageContent[page].Source = path.Replace(".sdw", string.Empty) + document.PageContent[page].Source;
            }
        }

        return result;
    }

    private Stream GetEntryStream(string path)
    {
        int index = FindEntry(path);

        if (index == -1)
        {
            throw new ArgumentException("Resource not found for pattern " + path);
        }
        return archive.ToEntryArray()[index].GetStream();
    }

    /// <summary>
    /// Removes any leading '/' and '.' characters, so ../Documents/1 becomes Documents/1.
    /// </summary>
    private string NormalizePath(string path)
    {
        return path.TrimStart('/', '.');
    }

    internal int FindEntry(string path)
    {
        return FindEntryFrom(path, 0);
    }

    /// <summary>
    /// An exact name lookup comes first and counts only at or after start. Only if it fails is the normalized
    /// path searched for as a case-insensitive substring, from start onward, skipping entries whose
    /// uncompressed size is 0. Null or empty paths return -1.
    /// </summary>
    internal int FindEntryFrom(string path, int start)
    {
        if (string.IsNullOrEmpty(path))
        {
            return -1;
        }
        int index = archive.IndexOfEntry(path);
        if (index < start)
        {
            index = -1;
            path = NormalizePath(path);

            for (int i = start; i < archive.ToEntryArray().Length; i++)
            {
                if (archive.ToEntryArray()[i].hfi() != null && archive.ToEntryArray()[i].hfi().IndexOf(path, StringComparison.OrdinalIgnoreCase) >= 0 && archive.ToEntryArray()[i].UncompressedSize() > 0)
                {
                    index = i;
                    break;
                }
            }
        }
        return index;
    }

    /// <summary>
    /// Returns the first entry at or after start whose name matches the pattern and whose
    /// uncompressed size is above 0, or -1 if there is none.
    /// </summary>
    internal int FindMatchFrom(Regex pattern, int start)
    {
        if (pattern == null)
        {
            return -1;
        }

        for (int index = start; index < archive.ToEntryArray().Length; index++)
        {
            if (pattern.IsMatch(archive.ToEntryArray()[index].hfi()) && archive.ToEntryArray()[index].UncompressedSize() > 0)
            {
                return index;
            }
        }

        return -1;
    }

    /// <summary>
    /// Returns the entry's bytes. Names ending in .odttf are unmasked with a key built from the
    /// file name; every other entry is copied whole into a new MemoryStream.
    /// </summary>
    internal Stream ReadEntryBytes(string path)
    {
        MemoryStream output = new MemoryStream();
        int index = FindEntry(path);
        if (index == -1)
        {
            throw new ArgumentException("Resource not found for pattern " + path);
        }
        string[] parts = path.Split('.');
        if (parts[parts.Length - 1].ToLower() == "odttf")
        {
            // The key is the file name between the last '/' and the last '.'. It is parsed as a
            // Guid and reformatted as 32 hex digits with no hyphens, so a name that isn't a Guid
            // throws here.
            int start = path.LastIndexOf('/') + 1;
            int length = path.LastIndexOf('.') - start;
            string key = path.Substring(start, length);
            key = new Guid(key).ToString("N");

            Stream source = archive.ToEntryArray()[index].GetStream();
            source.Position = 0;
            DeobfuscateFont(source, output, key);
            return output;
        }

        Stream stream = archive.ToEntryArray()[index].GetStream();
        stream.Position = 0;
        int size = (int)stream.Length;
        byte[] data = new byte[size];
        stream.Read(data, 0, size);
        return new MemoryStream(data);
    }

    /// <summary>
    /// Unmasks the font the same way ReadEntryBytes does and reads its style. Each test takes a
    /// fresh state from GetRenderState. Both flags give Bold|Italic, the primary flag alone gives
    /// Bold, the secondary flag alone gives Italic, and neither gives Regular.
    /// </summary>
    internal FontStyle ReadFontStyle(string path)
    {
        FontStyle style = FontStyle.Regular;
        MemoryStream output = new MemoryStream();
        int index = FindEntry(path);
        if (index == -1)
        {
            throw new ArgumentException("Resource not found for pattern " + path);
        }
        int start = path.LastIndexOf('/') + 1;
        int length = path.LastIndexOf('.') - start;
        string key = path.Substring(start, length);
        key = new Guid(key).ToString("N");
        Stream source = archive.ToEntryArray()[index].GetStream();
        source.Position = 0;
        DeobfuscateFont(source, output, key);
        using (BinaryReader reader = new BinaryReader(output))
        {
            FontSubsetter2 subsetter = new FontSubsetter2(reader);
            LayoutState state = subsetter.GetRenderState();
            if (state.HasPrimaryFlag())
            {
                state = subsetter.GetRenderState();
                if (state.HasSecondaryFlag())
                {
                    return FontStyle.Bold | FontStyle.Italic;
                }
            }

            state = subsetter.GetRenderState();
            if (state.HasPrimaryFlag())
            {
                return FontStyle.Bold;
            }

            state = subsetter.GetRenderState();
            if (state.HasSecondaryFlag())
            {
                style = FontStyle.Italic;
            }
        }

        return style;
    }

    /// <summary>
    /// Only the first 32 bytes are XORed; the rest is copied unchanged in 4096-byte blocks. The key
    /// is applied in reverse byte order, twice over: position 0 uses keyBytes[15], position 15 uses
    /// keyBytes[0], and position 17 uses keyBytes[14].
    /// </summary>
    private void DeobfuscateFont(Stream source, Stream destination, string key)
    {
        byte[] keyBytes = new byte[16];
        for (int index = 0; index < keyBytes.Length; index++)
        {
            // Each key byte comes from two hex digits of the 32-digit key.
            keyBytes[index] = Convert.ToByte(key.Substring(index * 2, 2), 16);
        }
        byte[] buffer = new byte[32];
        source.Read(buffer, 0, 32);
        for (int position = 0; position < 32; position++)
        {
            int keyIndex = keyBytes.Length - position % keyBytes.Length - 1;
            buffer[position] = (byte)(buffer[position] ^ keyBytes[keyIndex]);
        }

        destination.Write(buffer, 0, 32);
        buffer = new byte[4096];
        int read;
        while ((read = source.Read(buffer, 0, 4096)) > 0)
        {
            destination.Write(buffer, 0, read);
        }
    }

    /// <summary>
    /// Extends the entry's stream until its last bytes hold "&lt;/head&gt;". While the 9-byte tail
    /// lacks the marker, the next entry matching path is appended whole to the end of the first
    /// stream. The result is rewound to position 0.
    /// </summary>
    internal Stream ReadUntilMarker(string path)
    {
        Stream stream;
        byte[] buffer;
        int index = FindEntry(path);
        if (index == -1)
        {
            throw new Exception("Polyfill not found.");
        }
        stream = archive.ToEntryArray()[index].GetStream();
        string marker = "</head>";

        while (true)
        {
            buffer = new byte[marker.Length + 2];
            // Only the final marker.Length + 2 bytes are checked, so the marker must end near the
            // very end of the stream.
            stream.Position = stream.Length - buffer.Length;
            stream.Read(buffer, 0, buffer.Length);
            if (Encoding.Default.GetString(buffer).Contains(marker))
            {
                break;
            }

            index = FindEntryFrom(path, index + 1);
            if (index == -1)
            {
                break;
            }
            Stream next = archive.ToEntryArray()[index].GetStream();
            buffer = new byte[next.Length];
            next.Read(buffer, 0, (int)next.Length);
            stream.Position = stream.Length;
            stream.Write(buffer, 0, buffer.Length);
        }

        stream.Position = 0;
        return stream;
    }

    public void Dispose()
    {
        archive.Dispose();
        root = null;
        if (documents != null)
        {
            documents.Clear();
        }

        if (pages != null)
        {
            pages.Clear();
        }
    }
}

/// <summary>
/// A forward-only enumerator over an IList that caches the element at the current index.
/// </summary>
internal sealed class ListEnumerator : IEnumerator
{
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private IList items;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private object current;

    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private int index;

    public ListEnumerator(IList items)
    {
        if (items == null)
        {
            throw new Exception("Collection must not be null.");
        }
        this.items = items;
        Reset();
    }

    protected IList GetItems()
    {
        return items;
    }

    protected int GetIndex()
    {
        return index;
    }

    protected void SetIndex(int value)
    {
        if (index != value)
        {
            index = value;
        }
    }

    /// <summary>
    /// Throws whenever the cached element is null. That covers before the first MoveNext, after the
    /// end, and list slots that hold null.
    /// </summary>
    public object Current
    {
        get
        {
            if (current == null)
            {
                throw new Exception("Collection must not be null.");
            }
            return current;
        }
    }

    /// <summary>
    /// Advances only while index + 1 is below Count. At the end the index stays on the last element
    /// and false is returned.
    /// </summary>
    public bool MoveNext()
    {
        bool hasNext = index + 1 < GetItems().Count;
        if (hasNext)
        {
            index = index + 1;
            UpdateCurrent();
        }
        return hasNext;
    }

    public void Reset()
    {
        index = -1;
        UpdateCurrent();
    }

    private void UpdateCurrent()
    {
        current = index < 0 || index >= GetItems().Count ? null : GetItems()[index];
    }
}

/// <summary>
/// An opt-in file log. Nothing is written while LogPath is null.
/// </summary>
internal sealed class DiagnosticLog
{
    public static string LogPath;

    public static void Write(string message)
    {
        if (LogPath == null)
        {
            return;
        }
        // Each call opens the file, appends a blank line, the current time and the message, then
        // closes it. Any failure is swallowed, so logging never throws to the caller.
        try
        {
            StreamWriter writer = File.AppendText(LogPath);
            writer.WriteLine("\r\n{0}\r\n{1}", DateTime.Now, message);
            writer.Flush();
            writer.Close();
        }
        catch
        {
        }
    }
}

/// <summary>
/// A tag tree. Level 0 holds one cell per leaf. Each level above halves width and height, rounding
/// up, until a single root remains. costs holds the decoded value, with int.MaxValue meaning not
/// yet known, and visited holds the lower bound reached so far.
/// </summary>
internal sealed class DistanceMap
{
    internal int Height;
    internal int Width;
    internal int levelCount;
    internal int[][] costs;
    internal int[][] visited;

    public DistanceMap(int width, int height)
    {
        if (height < 0 || width < 0)
        {
            throw new ArgumentException();
        }

        Height = height;
        Width = width;
        // A zero width or height gives no levels at all. Otherwise levels are counted down to 1x1.
        // For width 5 and height 3 the sizes go 5x3, 3x2, 2x1, 1x1, so levelCount is 4 and the
        // arrays hold 15, 6, 2 and 1 cells.
        if (height == 0 || width == 0)
        {
            levelCount = 0;
        }
        else
        {
            levelCount = 1;
            while (width != 1 || height != 1)
            {
                height = height + 1 >> 1;
                width = width + 1 >> 1;
                levelCount++;
            }
        }

        costs = new int[levelCount][];
        visited = new int[levelCount][];
        height = Height;
        width = Width;
        for (int level = 0; level < levelCount; level++)
        {
            costs[level] = new int[width * height];
            ArrayFiller.FillInts(costs[level], int.MaxValue);
            visited[level] = new int[width * height];
            height = height + 1 >> 1;
            width = width + 1 >> 1;
        }
    }

    public int GetHeight()
    {
        return Height;
    }

    public int GetWidth()
    {
        return Width;
    }

    /// <summary>
    /// Decodes from the root down to leaf (x, y) until each node's bound reaches threshold, reading
    /// one bit per step. Bit 0 raises the bound. Bit 1 fixes the value at the current bound. A
    /// known value below the bound stops the reads. The leaf value is returned, and it stays
    /// int.MaxValue if it is still not below threshold.
    /// </summary>
    public int UpdateCost(int x, int y, int threshold, BitReader5 reader)
    {
        if (x >= Width || y >= Height || threshold < 0)
        {
            throw new ArgumentException();
        }
        int level = levelCount - 1;
        int low, value, position;
        int minimum = visited[level][0];

        // Cells are stored column by column. The row count at this level is Height rounded up
        // after shifting by level, so the index is (x>>level) times that count plus (y>>level).
        position = (x >> level) * (Height + (1 << level) - 1 >> level) + (y >> level);
        while (true)
        {
            low = visited[level][position];
            value = costs[level][position];
            // A node's bound can never start below what its parent has already reached.
            if (low < minimum)
            {
                low = minimum;
            }

            while (threshold > low)
            {
                if (value >= low)
                {
                    if (reader.ReadBit() == 0)
                    {
                        low++;
                    }
                    else
                    {
                        value = low++;
                    }
                }
                else
                {
                    low = threshold;
                    break;
                }
            }

            visited[level][position] = low;
            costs[level][position] = value;
            if (level <= 0)
            {
                break;
            }

            // The smaller of this node's bound and value is the starting floor for its child one
            // level down.
            minimum = low < value ? low : value;
            level--;
            position = (x >> level) * (Height + (1 << level) - 1 >> level) + (y >> level);
        }

        return value;
    }

    public int GetCost(int x, int y)
    {
        if (x >= Width || y >= Height)
        {
            throw new ArgumentException();
        }
        // Reads the leaf value straight from level 0 using the same column layout, without
        // decoding further.
        return costs[0][x * Height + y];
    }
}

/// <summary>
/// Handles one path drawing operator by reading its operands off the parser's stack.
/// </summary>
internal sealed class RecordDecoder : PathBuilder3
{
    public override void __n29915722d79cfd2b3bbad4a5(ContentParser2 parser)
    {
        // Four values are taken in turn: the first is discarded, then come the pending count, y
        // and x. The current point is then set to (x, y).
        parser.GetOperandStack().arrz();
        int count = parser.GetOperandStack().arrz();
        int y = parser.GetOperandStack().arrz();
        int x = parser.GetOperandStack().arrz();
        parser.GetOperandStack().arrx();
        parser.SetPendingCount(new int?(count));
        parser.SetCurrentPoint(new PointD(x, y));
    }
}
