/*
 * Keeps tagged structure elements of a PDF document and writes them out. Each node holds a
 * property dictionary, a writer that resolves indirect values, an optional owner page, a parent
 * element and a list of change callbacks. Lookups check the node's own dictionary and can follow
 * parent-reference entries upward. WriteTo3 numbers child nodes depth-first and writes a compact
 * object per node that lists its children's numbers. WriteTree emits the whole property graph
 * through a BufferedWriter2, giving every reference a fresh object number and draining a pending
 * map until nothing is left. A generic helper caches one empty array per element type.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Threading;

public abstract partial class SerializableNode : ContentElement
{
    // Fields
    private TextChangedHandler textChanged;
    /// <summary>
    /// Object number assigned by WriteTo3. A parent leaves out any child whose value is still 0
    /// when it lists its children.
    /// </summary>
    public int SerialIndex;
    /// <summary>
    /// Writer used to resolve indirect values and reach the document. The constructor and
    /// SetResolver both reject null.
    /// </summary>
    private DocumentWriter2 resolver;
    /// <summary>
    /// Set to true by SetName when the name actually changes; read through IsDirty2.
    /// </summary>
    private bool dirty;
    /// <summary>
    /// Position in the kids array that FindParentScope picks its scope from.
    /// </summary>
    private int kidIndex;
    private string title;
    /// <summary>
    /// Page that owns this node. WriteProperties and DetachChild need it, so a reference value can
    /// only be written once it is set.
    /// </summary>
    private PageElement owner;
    /// <summary>
    /// This node's object number as text. WriteTree records it, and WriteProperties reuses it so
    /// the parent-reference entry points back at this node's own object.
    /// </summary>
    private string serialId;
    /// <summary>
    /// Current parent. SetParentNode is the only code shown that changes it.
    /// </summary>
    private ContentElement parentNode;

    // Methods
    internal SerializableNode(PropertyBag3 properties, DocumentWriter2 writer)
    {
        // Both arguments are checked before anything is stored, so a failed construction leaves no
        // half-initialised state behind.
        if (properties == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75577886));
        }
        if (writer == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75577863));
        }
        // Must come before the GetProperties calls below, which read the dictionary stored here.
        this.SetProperties(properties);
        this.resolver = writer;
        PdfName structureType = null;
        // The type entry is read only if present. If the stored value is not a PdfName, for
        // example an indirect reference, the cast yields null and no handler is registered.
        if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75527467)))
        {
            structureType = this.GetProperties().GetEntries()[new PdfName(StringResolver.Decode(-75527467))] as PdfName;
        }
        if (structureType != (PdfName)null)
        {
            // Only these twelve type names subscribe HandleStructureChanging to the catalog and
            // mark the catalog dirty. Every other type adds no catalog handler.
            if (structureType.GetName() == StringResolver.Decode(-75575328) || structureType.GetName() == StringResolver.Decode(-75575337) || structureType.GetName() == StringResolver.Decode(-75575299) || structureType.GetName() == StringResolver.Decode(-75575416) || structureType.GetName() == StringResolver.Decode(-75575398) || structureType.GetName() == StringResolver.Decode(-75575408) || structureType.GetName() == StringResolver.Decode(-75575389) || structureType.GetName() == StringResolver.Decode(-75575373) || structureType.GetName() == StringResolver.Decode(-75575485) || structureType.GetName() == StringResolver.Decode(-75574956) || structureType.GetName() == StringResolver.Decode(-75623356) || structureType.GetName() == StringResolver.Decode(-75575469))
            {
                this.GetResolver().GetDocument().GetCatalog().AddChangingHandler(new FrameHandler(HandleStructureChanging));
                this.GetResolver().GetDocument().GetCatalog().MarkDirty();
            }
        }
    }

    /// <summary>
    /// Adds a handler without locking. It takes a snapshot, combines the handler into it, and
    /// CompareExchange installs the result only if the field still holds that snapshot. If another
    /// thread changed the field in between, the returned value differs and the loop retries from
    /// the new value.
    /// </summary>
    internal void AddChangeHandler(TextChangedHandler handler)
    {
        TextChangedHandler right;
        TextChangedHandler left = this.textChanged;
        do
        {
            right = left;
            TextChangedHandler value = (TextChangedHandler)Delegate.Combine(right, handler);
            left = Interlocked.CompareExchange<TextChangedHandler>(ref this.textChanged, value, right);
        }
        while (left != right);
    }

    /// <summary>
    /// Same retry loop as AddChangeHandler. Removing a handler that is not in the list leaves the
    /// delegate unchanged, so one pass ends the loop.
    /// </summary>
    internal void RemoveChangeHandler(TextChangedHandler handler)
    {
        TextChangedHandler right;
        TextChangedHandler left = this.textChanged;
        do
        {
            right = left;
            TextChangedHandler value = (TextChangedHandler)Delegate.Remove(right, handler);
            left = Interlocked.CompareExchange<TextChangedHandler>(ref this.textChanged, value, right);
        }
        while (left != right);
    }

    internal bool IsDirty2()
    {
        return this.dirty;
    }

    internal void SetDirty(bool value)
    {
        this.dirty = value;
    }

    internal DocumentWriter2 GetResolver() => this.resolver;

    /// <summary>
    /// Null is rejected. Assigning the same instance again is skipped.
    /// </summary>
    internal void SetResolver(DocumentWriter2 writer)
    {
        if (writer == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75577868));
        }
        if (this.resolver != writer)
        {
            this.resolver = writer;
        }
    }

    internal virtual ContentElement GetParentNode() => this.parentNode;

    /// <summary>
    /// Links the new parent only when its dictionary passes IsNodeActive with checkOwn: the
    /// parent's type is the single active name and this node's own type is not one of three
    /// excluded names. An inactive non-null parent is ignored and the old link stays.
    /// </summary>
    internal virtual void SetParentNode(ContentElement parent)
    {
        if (parent != null && this.IsNodeActive(parent.GetProperties(), true))
        {
            // && binds tighter than ||, so this reads as (owner set and parent is
            // SelectionOverlay) or parent is StyledParagraph. A StyledParagraph parent therefore
            // takes this branch even when no owner is set.
            if (this.GetOwner() != null && parent is SelectionOverlay || parent is StyledParagraph)
            {
                // Before relinking, the old parent is detached through the owner page.
                if (this.parentNode != null)
                {
                    this.DetachChild((DocumentCanvas)this.GetOwner(), this.parentNode);
                }
                this.parentNode = parent;
                // The link is two-way: the parent gets an entry referring to this node, and this
                // node gets an entry referring back to the parent, both wrapped in ValueReference.
                this.parentNode.GetProperties().SetEntry(StringResolver.Decode(-75609455), new ValueReference((ISource)this));
                this.GetProperties().SetEntry(StringResolver.Decode(-75575358), new ValueReference((ISource)this.parentNode));
                return;
            }
            // Any other active parent is stored without writing property entries.
            this.parentNode = parent;
            return;
        }
        // Null clears the link only when a parent and an owner both exist. Otherwise null is
        // ignored.
        if (parent == null && this.parentNode != null && this.GetOwner() != null)
        {
            this.DetachChild((DocumentCanvas)this.GetOwner(), this.parentNode);
            this.parentNode = parent;
        }
    }

    public PageElement GetOwner() => this.owner;

    public void SetOwner(PageElement value)
    {
        this.owner = value;
    }

    /// <summary>
    /// Null throws ArgumentNullException and an empty string throws ArgumentException. Setting the
    /// current name again is a no-op and does not set the dirty flag.
    /// </summary>
    public void SetName(string name)
    {
        if (name == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75577979));
        }
        if (name == string.Empty)
        {
            throw new ArgumentException(StringResolver.Decode(-75577968));
        }
        if (this.Text() != name)
        {
            new TextValue(name);
            this.GetProperties().SetText(StringResolver.Decode(-75685771), name);
            this.SetDirty(true);
        }
    }

    /// <summary>
    /// Returns the value stored under a key as strings. For an array, each text, number or name
    /// element becomes one item, and other element kinds are skipped: [(A) 2 /B] gives "A", "2",
    /// "B". A single text or name gives one item. A missing key or any other value type throws
    /// FontException with the key name in front of the message.
    /// </summary>
    public List<string> CollectValues(string name)
    {
        List<string> list = new List<string>();
        PdfName key = new PdfName(name);
        if (this.GetProperties().ContainsKey3(key))
        {
            // All three casts run on the same entry and at most one succeeds. The array check is
            // tested first.
            ObjectArray2 array = this.GetProperties()[key] as ObjectArray2;
            TextValue text = this.GetProperties()[key] as TextValue;
            PdfName pdfName = this.GetProperties()[key] as PdfName;
            if (array != null)
            {
                for (int i = 0; i < array.GetCount(); i++)
                {
                    if (array[i] is TextValue)
                    {
                        TextValue item = array[i] as TextValue;
                        list.Add(item.GetText());
                    }
                    else if (array[i] is NumericValue)
                    {
                        NumericValue number = array[i] as NumericValue;
                        // The number goes through float.ToString(), which formats using the
                        // current culture.
                        list.Add(number.FloatValue().ToString());
                    }
                    else if (array[i] is PdfName)
                    {
                        PdfName itemName = array[i] as PdfName;
                        list.Add(itemName.GetName());
                    }
                }
            }
            else if (text != null)
            {
                list.Add(text.GetText());
            }
            else if (pdfName != (PdfName)null)
            {
                list.Add(pdfName.GetName());
            }
            else
            {
                throw new FontException(string.Concat(name, StringResolver.Decode(-75577934)));
            }
            return list;
        }
        throw new FontException(string.Concat(name, StringResolver.Decode(-75577934)));
    }

    /// <summary>
    /// Does nothing if the key or value is null or empty, so this cannot clear an entry. Otherwise
    /// it stores the value as text and replaces any earlier entry.
    /// </summary>
    public void SetAttribute(string key, string value)
    {
        if (string.IsNullOrEmpty(key))
        {
            return;
        }
        if (string.IsNullOrEmpty(value))
        {
            return;
        }
        this.GetProperties().SetEntry(key, new TextValue(value));
    }

    /// <summary>
    /// Walks up the parent chain. If the current dictionary has the key, the resolved value is
    /// returned. Otherwise the parent-reference entry is followed to the next dictionary. The walk
    /// stops with null when neither entry exists or the parent does not resolve to a PropertyBag3.
    /// Example: a key set only on the grandparent is found after two hops.
    /// </summary>
    internal static PdfObject2 FindValue(PropertyBag3 properties, DocumentWriter2 writer, string key)
    {
        PdfObject2 value = null;
        PropertyBag3 current = properties;
        while (value == null && current != null)
        {
            if (current.ContainsKey2(key))
            {
                value = writer.WriteObject(current.GetValue(key));
                break;
            }
            else if (current.ContainsKey2(StringResolver.Decode(-75609455)))
            {
                current = writer.WriteObject(current.GetValue(StringResolver.Decode(-75609455))) as PropertyBag3;
            }
            else
            {
                current = null;
            }
        }
        return value;
    }

    /// <summary>
    /// Checks the dictionary's own entry first. With inherit false, a missing key returns null.
    /// With inherit true, FindValue starts again from this same dictionary and then climbs.
    /// </summary>
    internal static PdfObject2 ResolveValue(PropertyBag3 properties, DocumentWriter2 writer, string key, bool inherit)
    {
        PdfObject2 value = null;
        if (properties.ContainsKey2(key))
        {
            value = writer.WriteObject(properties.GetValue(key));
        }
        else if (inherit)
        {
            value = SerializableNode.FindValue(properties, writer, key);
        }
        return value;
    }

    /// <summary>
    /// If a kids array exists, the element at kidIndex is resolved through the writer and becomes
    /// the scope when it is a dictionary. If the given dictionary's own type matches one particular
    /// name, that dictionary overrides it. Null is returned when neither case applies.
    /// </summary>
    internal PropertyBag3 FindParentScope(PropertyBag3 properties, DocumentWriter2 writer)
    {
        PropertyBag3 scope = null;
        if (properties.ContainsKey2(StringResolver.Decode(-75619268)))
        {
            ObjectArray2 kids = writer.WriteObject(properties.GetValue(StringResolver.Decode(-75619268))) as ObjectArray2;
            IKey key = writer.GetReference(kids[this.kidIndex]);
            scope = writer.WriteObject((PdfObject2)key) as PropertyBag3;
        }
        if (properties.ContainsKey2(StringResolver.Decode(-75527467)) && (this.GetResolver().WriteObject(properties.GetValue(StringResolver.Decode(-75527467))) as PdfName).GetName() == StringResolver.Decode(-75578022))
        {
            scope = properties;
        }
        return scope;
    }

    /// <summary>
    /// Forwards to SetName, so the null and empty checks and the dirty flag apply here too.
    /// </summary>
    internal override void ApplyName(string name)
    {
        this.SetName(name);
    }

    /// <summary>
    /// Empty by default; subclasses can override it.
    /// </summary>
    internal virtual void OnBeforeWrite()
    {
    }

    /// <summary>
    /// Writes nothing when this node has no child nodes and its inherited text is empty. A kid
    /// counts as a child node only if it is a SerializableNode instance; references and other
    /// values are ignored.
    /// </summary>
    internal void WriteTo3(Stream stream, ref int objectNumber)
    {
        ObjectArray2 kids = null;
        bool hasChildNodes = false;
        if (this.GetProperties().ContainsKey2(StringResolver.Decode(-75619268)))
        {
            kids = this.GetResolver().WriteObject(this.GetProperties().GetValue(StringResolver.Decode(-75619268))) as ObjectArray2;
            if (kids != null)
            {
                for (int i = 0; i < kids.GetCount(); i++)
                {
                    hasChildNodes = hasChildNodes || kids[i] is SerializableNode;
                }
            }
        }
        // Looks the text up with inheritance, so text set on an ancestor makes a childless node
        // write itself.
        TextValue altText = SerializableNode.ResolveValue(this.GetProperties(), this.GetResolver(), StringResolver.Decode(-75671123), true) as TextValue;
        string text = string.Empty;
        if (altText != null)
        {
            text = altText.GetText();
        }
        if (!SerializableNode.IsBlank(text) || hasChildNodes)
        {
            // Numbers in post-order: children are written first so their SerialIndex is set before
            // the parent lists them, and the parent takes the next number after all its
            // descendants. Example: starting at 5 with two leaf kids that have text, the kids get
            // 5 and 6, the parent gets 7, and the counter ends at 8.
            if (hasChildNodes)
            {
                for (int i = 0; i < kids.GetCount(); i++)
                {
                    SerializableNode child = kids[i] as SerializableNode;
                    if (child != null)
                    {
                        child.WriteTo3(stream, ref objectNumber);
                    }
                }
                this.SerialIndex = objectNumber;
                objectNumber++;
                StringBuilder builder = new StringBuilder();
                TextValue textValue = new TextValue(text);
                textValue.SetEncoding(TextEncoding.ASCII);
                // The text is turned into bytes with a fixed code page and passed through
                // TextValue.EncodeBytes before it is formatted into the object.
                byte[] textBytes = Encoding.GetEncoding(StringResolver.Decode(-75627760)).GetBytes(textValue.GetText());
                builder.AppendFormat(StringResolver.Decode(-75578025), this.SerialIndex, TextValue.EncodeBytes(textBytes));
                for (int j = 0; j < kids.GetCount(); j++)
                {
                    SerializableNode child = kids[j] as SerializableNode;
                    // Skips children whose SerialIndex is 0. A child that wrote nothing keeps its
                    // earlier value, which is 0 on a fresh node.
                    if (child != null && child.SerialIndex != 0)
                    {
                        builder.AppendFormat(StringResolver.Decode(-75577995), child.SerialIndex);
                    }
                }
                builder.Append(StringResolver.Decode(-75578108));
                TextValue output = new TextValue(builder.ToString());
                output.SetEncoding(TextEncoding.ASCII);
                byte[] outputBytes = Encoding.GetEncoding(StringResolver.Decode(-75627760)).GetBytes(output.GetText());
                stream.Write(outputBytes, 0, outputBytes.Length);
                return;
            }
            // Leaf node with text: it takes the current number and advances the counter before
            // writing.
            this.SerialIndex = objectNumber;
            objectNumber++;
            // Compares exact runtime types, so subclasses of ListBinding or ChoiceField take the
            // else branch. These two get a prefix added to the raw text instead of the encoded
            // form.
            if (this.GetType() == typeof(ListBinding) || this.GetType() == typeof(ChoiceField))
            {
                text = StringResolver.Decode(-75671065) + text;
            }
            else
            {
                // Every other type encodes its text and wraps it between two delimiters.
                TextValue content = new TextValue(text);
                content.SetEncoding(TextEncoding.ASCII);
                byte[] contentBytes = Encoding.GetEncoding(StringResolver.Decode(-75627760)).GetBytes(content.GetText());
                text = StringResolver.Decode(-75684075) + TextValue.EncodeBytes(contentBytes) + StringResolver.Decode(-75684059);
            }
            StringBuilder objectBuilder = new StringBuilder();
            // The node's own name from Text() is encoded the same way and written into the object
            // next to the text.
            TextValue name = new TextValue(this.Text());
            name.SetEncoding(TextEncoding.ASCII);
            byte[] nameBytes = Encoding.GetEncoding(StringResolver.Decode(-75627760)).GetBytes(name.GetText());
            objectBuilder.AppendFormat(StringResolver.Decode(-75578091), this.SerialIndex, TextValue.EncodeBytes(nameBytes), text);
            TextValue objectText = new TextValue(objectBuilder.ToString());
            objectText.SetEncoding(TextEncoding.ASCII);
            byte[] objectBytes = Encoding.GetEncoding(StringResolver.Decode(-75627760)).GetBytes(objectText.GetText());
            stream.Write(objectBytes, 0, objectBytes.Length);
        }
    }

    /// <summary>
    /// Only null or zero length counts as blank; whitespace does not.
    /// </summary>
    internal static bool IsBlank(string value) => (value == null) || (value.Length == 0);

    /// <summary>
    /// Writes this node as object objectNumber, then every object reachable through references.
    /// WriteProperties gives each reference the next number and queues its target in pending. The
    /// loop below writes queued objects, which may queue more, until none remain. It returns ids
    /// with this node's number added, plus the numbers of pending dictionaries that carry one
    /// particular type.
    /// </summary>
    internal List<string> WriteTree(ref BufferedWriter2 writer, ref int objectNumber, List<string> ids, int parentNumber, bool tagged)
    {
        string open = StringResolver.Decode(-75578661);
        string close = StringResolver.Decode(-75578646);
        PropertyBag3 properties = this.GetProperties();
        // Recorded before the properties are written so the parent-reference entry can point back
        // to this number.
        this.serialId = objectNumber.ToString();
        writer.SetLabel(objectNumber.ToString() + open + StringResolver.Decode(-75578629));
        Dictionary<int, PdfObject2> pending = new Dictionary<int, PdfObject2>();
        List<int> streamNumbers = new List<int>();
        ids.Add(this.serialId);
        // A parent-number entry is added for this write only and removed right after, so the
        // stored dictionary is left as it was.
        properties.GetEntries().Add(new PdfName(StringResolver.Decode(-75619295)), new NumericValue(parentNumber));
        this.WriteProperties(ref pending, ref streamNumbers, ref objectNumber, properties, writer, tagged);
        properties.Remove(StringResolver.Decode(-75619295));
        writer.SetLabel(StringResolver.Decode(-75578640) + close);
        while (pending.Count > 0)
        {
            // Iterates over a copy of the keys because WriteProperties adds to pending during the
            // pass. New entries are written in the next round of the while loop. Example: node 10
            // refers to 11 and 12; the first pass writes 11, which queues 13, and then 12; the
            // second pass writes 13.
            foreach (int number in new List<int>(pending.Keys))
            {
                if (pending[number] is PropertyBag3)
                {
                    properties = pending[number] as PropertyBag3;
                    if (properties != null)
                    {
                        // Only dictionaries whose type entry has this one name are added to ids
                        // and get the temporary parent-number entry.
                        if (properties.ContainsKey2(StringResolver.Decode(-75527449)))
                        {
                            PdfName type = properties.GetValue(StringResolver.Decode(-75527449)) as PdfName;
                            if (type != (PdfName)null && type.GetName() == StringResolver.Decode(-75573006))
                            {
                                ids.Add(number.ToString());
                                properties.GetEntries().Add(new PdfName(StringResolver.Decode(-75619295)), new NumericValue(parentNumber));
                            }
                        }
                        writer.SetLabel(number.ToString() + open + StringResolver.Decode(-75578629));
                        this.WriteProperties(ref pending, ref streamNumbers, ref objectNumber, properties, writer, tagged);
                        if (properties.ContainsKey2(StringResolver.Decode(-75619295)))
                        {
                            properties.Remove(StringResolver.Decode(-75619295));
                        }
                        writer.SetLabel(StringResolver.Decode(-75578640));
                        // For numbers flagged as streams, the raw bytes are written after the
                        // dictionary and before the closing label.
                        if (streamNumbers.Contains(number))
                        {
                            this.WriteStreamData(pending[number] as PdfStream2, writer);
                        }
                        writer.SetLabel(close);
                    }
                }
                else if (pending[number] is PdfName)
                {
                    PdfName pdfName = pending[number] as PdfName;
                    if (pdfName != (PdfName)null)
                    {
                        writer.SetLabel(number.ToString() + open + pdfName.ToString() + close);
                    }
                }
                else if (pending[number] is ObjectArray2)
                {
                    ObjectArray2 array = pending[number] as ObjectArray2;
                    if (array != null)
                    {
                        writer.SetLabel(number.ToString() + open);
                        this.WriteArray(array, writer, ref objectNumber, tagged, ref pending, ref streamNumbers);
                        writer.SetLabel(close);
                    }
                }
                else if (pending[number] is AnnotationItem)
                {
                    AnnotationItem item = pending[number] as AnnotationItem;
                    if (item != null)
                    {
                        writer.SetLabel(number.ToString() + open + (item.IsHidden() ? StringResolver.Decode(-75673253) : StringResolver.Decode(-75673265)) + close);
                    }
                }
                else if (pending[number] is TextValue)
                {
                    TextValue textValue = pending[number] as TextValue;
                    if (textValue != null)
                    {
                        writer.SetLabel(number.ToString() + open + StringResolver.Decode(-75670664) + this.EscapeText(textValue.GetText()) + StringResolver.Decode(-75670783) + close);
                    }
                }
                // Removing each key after it is written ensures every object is emitted only once.
                pending.Remove(number);
            }
        }
        // Moves the counter past the last number used. Example: starting at 10 with references
        // numbered 11 to 13, it returns with 14. With no references it returns 11.
        objectNumber++;
        return ids;
    }

    /// <summary>
    /// Writes each key and its value, choosing the output by the value's type. One key is dropped
    /// entirely when not tagged. isStream is true for two key names, or for every key when tagged.
    /// It is passed into arrays so references found there are flagged as streams, and it is reset
    /// after each key.
    /// </summary>
    private void WriteProperties(ref Dictionary<int, PdfObject2> pending, ref List<int> streamNumbers, ref int objectNumber, PropertyBag3 properties, BufferedWriter2 writer, bool tagged)
    {
        bool isStream = false;
        foreach (PdfName key in properties.GetKeys())
        {
            if (!tagged && key.GetName() == StringResolver.Decode(-75574937))
            {
                continue;
            }
            // For one key name the label is not written. If that key's value is a reference,
            // nothing at all is written for it.
            if (key.GetName() != StringResolver.Decode(-75685735))
            {
                writer.SetLabel(key.ToString());
            }
            if (key.GetName() == StringResolver.Decode(-75576315) || key.GetName() == StringResolver.Decode(-75684969) || tagged)
            {
                isStream = true;
            }
            PdfObject2 value = properties[key];
            if (value is TextValue)
            {
                writer.SetLabel(string.Concat(StringResolver.Decode(-75670664), this.EscapeText((value as TextValue).GetText()), StringResolver.Decode(-75670783)));
            }
            else if (value is PdfName)
            {
                writer.SetLabel((value as PdfName).ToString());
            }
            else if (value is ObjectArray2)
            {
                this.WriteArray(value as ObjectArray2, writer, ref objectNumber, isStream, ref pending, ref streamNumbers);
            }
            else if (value is NumericValue)
            {
                // Numbers are written as floats after a separator label.
                float number = (value as NumericValue).FloatValue();
                writer.SetLabel(string.Concat(StringResolver.Decode(-75665965), number.ToString(System.Globalization.CultureInfo.InvariantCulture)));
            }
            else if (value is AnnotationItem)
            {
                writer.SetLabel(string.Concat(StringResolver.Decode(-75665965), (value as AnnotationItem).IsHidden() ? StringResolver.Decode(-75673253) : StringResolver.Decode(-75673265)));
            }
            else if (value is PropertyBag3)
            {
                // Nested dictionaries are written inline between delimiters, recursing with the
                // same tagged flag.
                writer.SetLabel(StringResolver.Decode(-75578629));
                this.WriteProperties(ref pending, ref streamNumbers, ref objectNumber, value as PropertyBag3, writer, tagged);
                writer.SetLabel(StringResolver.Decode(-75578640));
            }
            else if (value is ValueReference)
            {
                // Needs the owner set and its host to be a PdfDocument3. IndexOf gives -1 when the
                // page is not in the list.
                int pageIndex = (this.GetOwner().GetHost() as PdfDocument3).GetPages().IndexOf((DocumentCanvas)this.GetOwner());
                // The parent-reference key does not take a new number. It refers to this node's
                // serialId and is followed by the owner's page index.
                if (key.GetName() == StringResolver.Decode(-75609455))
                {
                    writer.SetLabel(string.Concat(StringResolver.Decode(-75665965), this.serialId, StringResolver.Decode(-75578743)));
                    writer.SetLabel(string.Concat(StringResolver.Decode(-75578748), pageIndex.ToString()));
                }
                else if (key.GetName() == StringResolver.Decode(-75578735))
                {
                    ValueReference reference = value as ValueReference;
                    if (reference != (ValueReference)null)
                    {
                        PropertyBag3 target = reference.GetValue() as PropertyBag3;
                        if (target != null && target.ContainsKey2(StringResolver.Decode(-75578705)))
                        {
                            TextValue text = target.GetValue(StringResolver.Decode(-75578705)) as TextValue;
                            if (text != null)
                            {
                                writer.SetLabel(string.Concat(StringResolver.Decode(-75670664), this.EscapeText(text.GetText()), StringResolver.Decode(-75670783)));
                            }
                        }
                    }
                }
                else if (key.GetName() != StringResolver.Decode(-75685735))
                {
                    ValueReference reference = value as ValueReference;
                    if (reference != (ValueReference)null)
                    {
                        objectNumber++;
                        writer.SetLabel(string.Concat(StringResolver.Decode(-75665965), objectNumber.ToString(), StringResolver.Decode(-75578743)));
                        if (isStream)
                        {
                            streamNumbers.Add(objectNumber);
                        }
                        pending.Add(objectNumber, reference.GetValue());
                    }
                }
            }
            isStream = false;
        }
    }

    /// <summary>
    /// Writes nothing for a null stream or null or empty bytes. A pending dictionary that is not a
    /// PdfStream2 casts to null and is skipped the same way.
    /// </summary>
    private void WriteStreamData(PdfStream2 stream, BufferedWriter2 writer)
    {
        if ((stream != null) && (stream.GetBytes() != null) && (stream.GetBytes().Length != 0))
        {
            writer.SetLabel(StringResolver.Decode(-75578716));
            writer.SetBytes(stream.GetBytes());
            writer.SetLabel(StringResolver.Decode(-75572175));
        }
    }

    /// <summary>
    /// Writes one array element. It works like WriteProperties except that numbers go through
    /// SetScale, references get no leading separator because WriteArray adds it, and every
    /// reference takes a new number with no special keys. Nested dictionaries receive isStream as
    /// their tagged flag.
    /// </summary>
    private void WriteItem(PdfObject2 value, BufferedWriter2 writer, ref int objectNumber, bool isStream, ref Dictionary<int, PdfObject2> pending, ref List<int> streamNumbers)
    {
        if (value is NumericValue)
        {
            writer.SetScale((value as NumericValue).FloatValue());
        }
        else if (value is PdfName)
        {
            writer.SetLabel((value as PdfName).ToString());
        }
        else if (value is TextValue)
        {
            writer.SetLabel(string.Concat(StringResolver.Decode(-75670664), this.EscapeText((value as TextValue).GetText()), StringResolver.Decode(-75670783)));
        }
        else if (value is AnnotationItem)
        {
            writer.SetLabel((value as AnnotationItem).IsHidden() ? StringResolver.Decode(-75673253) : StringResolver.Decode(-75673265));
        }
        else if (value is ValueReference)
        {
            ValueReference reference = value as ValueReference;
            objectNumber++;
            writer.SetLabel(string.Concat(objectNumber.ToString(), StringResolver.Decode(-75578743)));
            if (isStream)
            {
                streamNumbers.Add(objectNumber);
            }
            pending.Add(objectNumber, reference.GetValue());
        }
        else if (value is ObjectArray2)
        {
            this.WriteArray(value as ObjectArray2, writer, ref objectNumber, isStream, ref pending, ref streamNumbers);
        }
        else if (value is PropertyBag3)
        {
            writer.SetLabel(StringResolver.Decode(-75578629));
            this.WriteProperties(ref pending, ref streamNumbers, ref objectNumber, value as PropertyBag3, writer, isStream);
            writer.SetLabel(StringResolver.Decode(-75578640));
        }
    }

    /// <summary>
    /// A null or empty array writes only the opening and closing labels. A separator goes before
    /// numbers, references and annotation items, but never before the first element. Example: [1 2
    /// /N] puts one separator before 2 only.
    /// </summary>
    private void WriteArray(ObjectArray2 array, BufferedWriter2 writer, ref int objectNumber, bool isStream, ref Dictionary<int, PdfObject2> pending, ref List<int> streamNumbers)
    {
        writer.SetLabel(StringResolver.Decode(-75684667));
        if ((array != null) && (array.GetChildren().Count > 0))
        {
            int count = array.GetChildren().Count;
            for (int i = 0; i < count; i++)
            {
                PdfObject2 item = array.GetChildren()[i];
                if ((i != 0) && ((item is NumericValue) || (item is ValueReference) || (item is AnnotationItem)))
                {
                    writer.SetLabel(StringResolver.Decode(-75665965));
                }
                this.WriteItem(item, writer, ref objectNumber, isStream, ref pending, ref streamNumbers);
            }
        }
        writer.SetLabel(StringResolver.Decode(-75684651));
    }

    /// <summary>
    /// Puts a prefix before every '(' (40) and ')' (41) and copies all other characters unchanged.
    /// Example: "a(b)" becomes a, prefix, (, b, prefix, ).
    /// </summary>
    private string EscapeText(string value)
    {
        string result = string.Empty;
        string text = value;
        for (int i = 0; i < text.Length; i++)
        {
            int ch = text[i];
            if ((ch == 40) || (ch == 41))
            {
                result = result + StringResolver.Decode(-75673235);
            }
            result = result + ((char)ch).ToString();
        }
        return result;
    }

    /// <summary>
    /// Checks the node's own dictionary without the extra test on its own type.
    /// </summary>
    internal bool IsEnabled()
    {
        return this.IsNodeActive(this.GetProperties(), false);
    }

    /// <summary>
    /// Returns true only when the dictionary's type entry, unwrapped if indirect, equals the single
    /// active name. A null dictionary, a missing type or a type that is not a name gives false.
    /// With checkOwn, it also gives false when this node's own type is one of three names.
    /// </summary>
    internal bool IsNodeActive(PropertyBag3 properties, bool checkOwn)
    {
        if ((properties != null) && properties.ContainsKey2(StringResolver.Decode(-75527467)))
        {
            PdfName type = DocumentWriter2.UnwrapIndirect(properties.GetValue(StringResolver.Decode(-75527467))) as PdfName;
            if (type == (PdfName)null)
            {
                return false;
            }
            bool active = type.GetName() == StringResolver.Decode(-75575358);
            if (active && checkOwn)
            {
                if ((this.GetProperties() != null) && this.GetProperties().ContainsKey2(StringResolver.Decode(-75527467)))
                {
                    type = DocumentWriter2.UnwrapIndirect(this.GetProperties().GetValue(StringResolver.Decode(-75527467))) as PdfName;
                    if (type != (PdfName)null)
                    {
                        if ((type.GetName() == StringResolver.Decode(-75575408)) || (type.GetName() == StringResolver.Decode(-75576315)) || (type.GetName() == StringResolver.Decode(-75576303)))
                        {
                            return false;
                        }
                    }
                }
            }
            return active;
        }
        return false;
    }

    // Nested Types
    internal delegate void TextChangedHandler(string p0);
}

/// <summary>
/// Creates the zero-length array on first call and returns that same instance afterward, one per
/// T0. The check and the assignment are not synchronized, so concurrent first calls may each create
/// their own array; every one of them is empty.
/// </summary>
internal sealed class EmptySequence<T0>
{
    private static T0[] instance;

    public static IEnumerable<T0> Empty()
    {
        if (EmptySequence<T0>.instance == null)
        {
            EmptySequence<T0>.instance = new T0[0];
        }
        return EmptySequence<T0>.instance;
    }
}
