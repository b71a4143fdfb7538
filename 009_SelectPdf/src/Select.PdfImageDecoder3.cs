/*
 * Converts pixel sample buffers between integer and float form around a wrapped transform, gives
 * each of a page's resources a unique name, and builds two-level Huffman tables for deflate
 * decoding. ImageDecoder3 asks its inner transform for data in the kind that transform last
 * returned, then converts the answer into the kind the caller wanted, scaling by a power of two
 * when a shift is set. ImageResourceCache maps each provided object to a name through a map
 * refilled from one sub-dictionary on every access, and files newly named objects into
 * sub-dictionaries chosen by the source's type. HuffmanTable2 builds its fixed tables once and
 * decodes one symbol per DecodeSymbol call.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Text;

/// <summary>
/// Wraps an ITransform so callers always get samples in their own kind, integer (kind 3) or float
/// (kind 4), with fixed-point integers carrying shift fractional bits.
/// </summary>
internal sealed class ImageDecoder3 : PlaneSourceBase, ITransform, IBounds
{
    /// <summary>
    /// Every state request is forwarded to this transform.
    /// </summary>
    private ITransform inner;
    /// <summary>
    /// Fractional bits of fixed-point integer samples. The constructor sets it, and every
    /// int-to-float conversion replaces it with inner.Rotate(state). Later float-to-int conversions
    /// and Rotate then use that new value.
    /// </summary>
    private int shift = 0;
    /// <summary>
    /// Format the inner transform returned last. Its kind decides which kind the next request is
    /// made in. It starts as an IntMatrix.
    /// </summary>
    private PixelFormat2 lastFormat = new IntMatrix();

    internal ImageDecoder3(ITransform source, int shiftBits) : base(source)
    {
        inner = source;
        shift = shiftBits;
    }

    internal ImageDecoder3(ITransform source) : base(source)
    {
        inner = source;
        shift = 0;
    }

    /// <summary>
    /// Ignores state and reports the current shift, so code above this wrapper sees the scale the
    /// wrapper itself applies.
    /// </summary>
    public int Rotate(int state)
    {
        return this.shift;
    }

    /// <summary>
    /// Same conversion as CombineState; only the inner call differs.
    /// </summary>
    public PixelFormat2 MergeState(PixelFormat2 format, int state)
    {
        return ConvertState(format, state, false);
    }

    public PixelFormat2 CombineState(PixelFormat2 format, int state)
    {
        return ConvertState(format, state, true);
    }

    /// <summary>
    /// Asks the inner transform for the caller's region and converts its answer into the caller's
    /// kind. When the kinds already match, the caller's format is passed through. Otherwise
    /// lastFormat itself is reused as the request after taking arfx, arfy, stride and arga from the
    /// caller, so the inner transform is asked in its own kind.
    /// </summary>
    private PixelFormat2 ConvertState(PixelFormat2 format, int state, bool combine)
    {
        int sourceIndex = 0;
        int rowEnd = 0;
        int targetIndex = 0;
        int height = 0;
        int width = 0;
        int row = 0;
        int[] intData = null;
        float[] floatData = null;
        PixelFormat2 request = format;
        int kind = format.GetKind();
        if (kind == lastFormat.GetKind())
        {
            request = format;
        }
        else
        {
            request = lastFormat;
            request.arfx = format.arfx;
            request.arfy = format.arfy;
            request.stride = format.stride;
            request.arga = format.arga;
        }
        if (combine)
            lastFormat = inner.CombineState(request, state);
        else
            lastFormat = inner.MergeState(request, state);
        // The inner transform already answered in the caller's kind, so its result is returned as
        // is and nothing is copied.
        if (lastFormat.GetKind() == kind)
            return lastFormat;
        // stride and arga of the returned format serve as the width and height of the region to
        // copy.
        width = lastFormat.stride;
        height = lastFormat.arga;
        // Caller wants integers, so the inner result holds floats.
        if (kind == 3)
        {
            intData = (int[])format.GetValue();
            // The caller's buffer is reused only if it holds at least width*height samples;
            // otherwise a new one is attached to the caller's format.
            if (intData == null || intData.Length < width * height)
            {
                intData = new int[width * height];
                format.SetValue(intData);
            }
            // The output is packed: its row pitch equals the width and it starts at offset 0. The
            // source keeps its own pitch (bytesPerPixel) and start offset (argb).
            format.bytesPerPixel = lastFormat.stride;
            format.argb = 0;
            format.argd = lastFormat.argd;
            float[] sourceData = (float[])lastFormat.GetValue();
            if (shift != 0)
            {
                // With shift 8 the scale is 256. So 1.5 becomes (int)(384 + 0.5) = 384, and -0.3
                // becomes (int)(-76.8 - 0.5) = -77.
                float scale = 1 << shift;
                // Both indices start at the last sample of the last row and walk backwards. The
                // source start is argb + (height-1)*bytesPerPixel + width-1, so argb 0, pitch 6,
                // width 4 and height 2 give 9.
                row = height - 1;
                targetIndex = width * height - 1;
                sourceIndex = lastFormat.argb + (height - 1) * lastFormat.bytesPerPixel + width - 1;
                for (; row >= 0; row--)
                {
                    // rowEnd is the target index just before this row's first sample, so the inner
                    // loop copies exactly width samples.
                    rowEnd = targetIndex - width;
                    while (targetIndex > rowEnd)
                    {
                        // The cast truncates toward zero, so adding or subtracting 0.5 by sign
                        // rounds to nearest with halves away from zero. A zero sample takes the
                        // second branch and stays 0.
                        if (sourceData[sourceIndex] > 0f)
                            intData[targetIndex] = (int)(sourceData[sourceIndex] * scale + 0.5f);
                        else
                            intData[targetIndex] = (int)(sourceData[sourceIndex] * scale - 0.5f);
                        targetIndex--;
                        sourceIndex--;
                    }
                    // The inner loop moved the source back by width. Stepping back bytesPerPixel -
                    // width more lands on the last sample of the previous row, e.g. 2 more with
                    // pitch 6 and width 4.
                    sourceIndex -= lastFormat.bytesPerPixel - width;
                }
            }
            else
            {
                // Same backward traversal and rounding with a scale of 1.
                row = height - 1;
                targetIndex = width * height - 1;
                sourceIndex = lastFormat.argb + (height - 1) * lastFormat.bytesPerPixel + width - 1;
                for (; row >= 0; row--)
                {
                    rowEnd = targetIndex - width;
                    while (targetIndex > rowEnd)
                    {
                        if (sourceData[sourceIndex] > 0f)
                            intData[targetIndex] = (int)(sourceData[sourceIndex] + 0.5f);
                        else
                            intData[targetIndex] = (int)(sourceData[sourceIndex] - 0.5f);
                        targetIndex--;
                        sourceIndex--;
                    }
                    sourceIndex -= lastFormat.bytesPerPixel - width;
                }
            }
        }
        else if (kind == 4)
        {
            floatData = (float[])format.GetValue();
            if (floatData == null || floatData.Length < width * height)
            {
                floatData = new float[width * height];
                format.SetValue(floatData);
            }
            format.bytesPerPixel = lastFormat.stride;
            format.argb = 0;
            format.argd = lastFormat.argd;
            int[] sourceData = (int[])lastFormat.GetValue();
            // The inner transform reports the fractional bits for this state. Keeping the value in
            // shift also changes later float-to-int conversions and Rotate.
            shift = inner.Rotate(state);
            if (shift != 0)
            {
                // Dividing by 2^shift undoes the fixed point, e.g. shift 4 turns 40 into 2.5.
                float scale = 1f / (1 << shift);
                row = height - 1;
                targetIndex = width * height - 1;
                sourceIndex = lastFormat.argb + (height - 1) * lastFormat.bytesPerPixel + width - 1;
                for (; row >= 0; row--)
                {
                    rowEnd = targetIndex - width;
                    while (targetIndex > rowEnd)
                    {
                        floatData[targetIndex] = sourceData[sourceIndex] * scale;
                        targetIndex--;
                        sourceIndex--;
                    }
                    sourceIndex -= lastFormat.bytesPerPixel - width;
                }
            }
            else
            {
                row = height - 1;
                targetIndex = width * height - 1;
                sourceIndex = lastFormat.argb + (height - 1) * lastFormat.bytesPerPixel + width - 1;
                for (; row >= 0; row--)
                {
                    rowEnd = targetIndex - width;
                    while (targetIndex > rowEnd)
                    {
                        // With no shift, integers are widened to float unchanged.
                        floatData[targetIndex] = sourceData[sourceIndex];
                        targetIndex--;
                        sourceIndex--;
                    }
                    sourceIndex -= lastFormat.bytesPerPixel - width;
                }
            }
        }
        else
            throw new ArgumentException(StringResolver.Decode(-75572762));
        // The caller's own format object is returned, now holding the converted samples.
        return format;
    }
}

/// <summary>
/// Metadata node with no content: both names are empty and ReadFrom consumes nothing from the
/// reader.
/// </summary>
internal sealed class NullMetadata : StructureNode
{
    public override string GetDisplayName()
    {
        return string.Empty;
    }

    internal override string GetDisplayNameFor(ushort first, ushort second)
    {
        return string.Empty;
    }

    public override void ReadFrom(BinaryPacketReader reader)
    {
    }
}

/// <summary>
/// Each method builds a new one-byte array on every call, so a caller may change it freely.
/// BlankBytes and EmptyByteArray both return a single zero byte, not an empty array.
/// </summary>
internal struct ConstantBytes
{
    internal byte[] BlankBytes() { return new byte[1]; }
    internal byte[] SingleOneBytes() { return new byte[1] { 1 }; }
    internal byte[] SingleTwoBytes() { return new byte[1] { 2 }; }
    internal byte[] SingleThreeBytes() { return new byte[1] { 3 }; }
    internal byte[] SingleFourBytes() { return new byte[1] { 4 }; }
    internal byte[] SingleFiveBytes() { return new byte[1] { 5 }; }
    internal byte[] SingleSixBytes() { return new byte[1] { 6 }; }
    internal byte[] SingleSevenBytes() { return new byte[1] { 7 }; }
    internal byte[] SingleEightBytes() { return new byte[1] { 8 }; }
    internal byte[] SingleOneAltBytes() { return new byte[1] { 1 }; }
    internal byte[] EmptyByteArray() { return new byte[1]; }
}

/// <summary>
/// Names each object a source provides. When PdfDocument2.legacyMode is set, names come from a
/// per-type prefix and counter; otherwise they come from a GUID with its digits turned into
/// letters. New entries are stored as indirect references in a sub-dictionary chosen by the
/// source's type.
/// </summary>
internal sealed class ImageResourceCache : PropertyBag3
{
    /// <summary>
    /// Object-to-name map, created lazily and topped up from one sub-dictionary each time it is
    /// fetched. It is the lookup that makes one object keep one name.
    /// </summary>
    private Dictionary<PdfObject2, PdfName> resourceMap;
    /// <summary>
    /// Name wanted for the next resource. It is cleared only when an existing map entry already
    /// carries that name.
    /// </summary>
    private string pendingName;
    private PdfDocument2 colorSpace;
    /// <summary>
    /// Each counter is the next number to try for its prefix. NextFreeName moves it past names
    /// already in the matching sub-dictionary.
    /// </summary>
    private int imageCounter = 0;
    private int contentCounter = 0;
    private int sessionCounter = 0;
    private int nodeCounter = 0;
    private int pageCounter = 0;
    private int textFieldCounter = 0;
    private int bagCounter = 0;
    /// <summary>
    /// Filled by SetEntry and stored again under its fixed key on every call.
    /// </summary>
    private PropertyBag3 entries = new PropertyBag3();
    private string imagePrefix = StringResolver.Decode(-75579491);
    private string contentPrefix = StringResolver.Decode(-75684969);
    private string sessionPrefix = StringResolver.Decode(-75579478);
    private string nodePrefix = StringResolver.Decode(-75579485);
    private string pagePrefix = StringResolver.Decode(-75579464);
    private string textFieldPrefix = StringResolver.Decode(-75525738);
    private string bagPrefix = StringResolver.Decode(-75579471);

    internal ImageResourceCache() { }

    internal ImageResourceCache(PropertyBag3 source) : base(source) { }

    /// <summary>
    /// Reloads on every call, so entries added to the sub-dictionary since the last lookup are
    /// seen. GetOrCreateResource calls this several times per request.
    /// </summary>
    private Dictionary<PdfObject2, PdfName> GetResourceMap()
    {
        return LoadResourceMap();
    }

    internal string GetPendingName()
    {
        return pendingName;
    }

    internal void SetPendingName(string name)
    {
        pendingName = name;
    }

    internal PdfDocument2 GetColorSpace()
    {
        return colorSpace;
    }

    internal void SetColorSpace(PdfDocument2 value)
    {
        colorSpace = value;
    }

    /// <summary>
    /// Returns the name for the object the source provides. When none exists, it creates a new
    /// name, records it and stores the object. A null source raises ArgumentNullException.
    /// </summary>
    internal PdfName GetOrCreateResource(ISource source)
    {
        PdfPage3 page = source as PdfPage3;
        if (null == source)
            throw new ArgumentNullException(StringResolver.Decode(-75579570));
        // The provided object is the map key, so two sources providing the same object share a
        // name.
        PdfObject2 key = source.Provide();
        PdfName name = null;
        // Bitmap-backed images with a color space set take a separate path. An existing name is
        // returned; otherwise a new one is generated but neither added to the map nor stored in a
        // sub-dictionary.
        if (source is ImageSource2 && null != GetColorSpace() && ((source as ImageSource2).GetNativeImage()) is Bitmap)
        {
            if (GetResourceMap().ContainsKey(key))
            {
                name = GetResourceMap()[key];
            }
            else
            {
                string text = string.Empty;
                if (PdfDocument2.legacyMode == true)
                {
                    text = CreateSequentialName(source);
                }
                else
                {
                    text = CreateRandomName();
                }
                name = new PdfName(text);
            }
            return name;
        }
        if (GetResourceMap().ContainsKey(key))
            name = GetResourceMap()[key];
        // A pending name replaces the name found by key when some map entry already carries it. In
        // that case the pending name is consumed.
        if (null != pendingName)
        {
            PdfName pending = new PdfName(pendingName);
            foreach (KeyValuePair<PdfObject2, PdfName> pair in GetResourceMap())
            {
                if (pair.Value == pending)
                {
                    name = pair.Value;
                    pendingName = null;
                    break;
                }
            }
            // No map entry carries the pending name, so a generated name is recorded and stored
            // instead, and pendingName stays set.
            if (name == null)
            {
                string text = string.Empty;
                if (PdfDocument2.legacyMode == true)
                {
                    text = CreateSequentialName(source);
                }
                else
                {
                    text = CreateRandomName();
                }
                name = new PdfName(text);
                GetResourceMap()[key] = name;
                StoreResource(source, name);
            }
        }
        else if (null == name)
        {
            string text = string.Empty;
            if (PdfDocument2.legacyMode == true)
            {
                text = CreateSequentialName(source);
            }
            else
            {
                if (page != null)
                {
                    if (page.GetTitle() != null)
                    {
                        text = page.GetTitle();
                    }
                    else
                    {
                        text = CreateRandomName();
                    }
                }
                else
                {
                    text = CreateRandomName();
                }
            }
            name = new PdfName(text);
            // Recording in the map and storing in the sub-dictionary together let later calls, and
            // LoadResourceMap, find this name again.
            GetResourceMap()[key] = name;
            StoreResource(source, name);
        }
        return name;
    }

    /// <summary>
    /// Builds the map once, then merges in every entry of the sub-dictionary under one fixed key,
    /// following an indirect reference to reach it. Each entry's unwrapped value is mapped to its
    /// key unless that name is already a value in the map. Entries are only added here, never
    /// removed.
    /// </summary>
    internal Dictionary<PdfObject2, PdfName> LoadResourceMap()
    {
        if (null == resourceMap)
            resourceMap = new Dictionary<PdfObject2, PdfName>();
        PdfObject2 value = GetValue(StringResolver.Decode(-75596960));
        if (value != null)
        {
            ValueReference reference = value as ValueReference;
            PropertyBag3 dictionary = value as PropertyBag3;
            if (reference != null)
                dictionary = DocumentWriter2.UnwrapIndirect(value) as PropertyBag3;
            if (dictionary != null)
            {
                foreach (var entry in dictionary.GetEntries())
                {
                    var target = DocumentWriter2.UnwrapIndirect(entry.Value);
                    if (!resourceMap.ContainsValue(entry.Key))
                    {
                        var entryName = entry.Key;
                        resourceMap[target] = entryName;
                    }
                }
            }
        }
        return resourceMap;
    }

    /// <summary>
    /// Adds the name to the array under a fixed key, creating the array on first use. A name the
    /// array already contains is not added again.
    /// </summary>
    internal void RegisterResourceName(string name)
    {
        if (name == null)
            throw new ArgumentNullException(StringResolver.Decode(-75579579));
        ObjectArray2 array = this.GetValue(StringResolver.Decode(-75579662)) as ObjectArray2;
        if (array == null)
        {
            array = new ObjectArray2();
            this[StringResolver.Decode(-75579662)] = array;
        }
        PdfName item = new PdfName(name);
        if (!array.Contains(item))
            array.Add(item);
    }

    /// <summary>
    /// Formats a new GUID and maps each digit to a letter (103 + digit), so '0' becomes 'g' and '9'
    /// becomes 'p' while hex letters stay. For example "3f0a" becomes "jfga"; the result never
    /// contains a digit.
    /// </summary>
    private string CreateRandomName()
    {
        var guid = System.Guid.NewGuid().ToString(StringResolver.Decode(-75685673));
        var builder = new StringBuilder();
        for (var index = 0; index < guid.Length; index++)
        {
            var character = guid[index];
            if (character >= '0' && character <= '9')
            {
                character = (char)(103 + character - 48);
            }
            builder.Append(character);
        }
        return builder.ToString();
    }

    /// <summary>
    /// Picks prefix, counter and sub-dictionary by the source's type, testing in a fixed order so
    /// the first matching type wins. Pages and images share one sub-dictionary, as do sessions and
    /// bags, but each type keeps its own counter. A source of none of these types gets a plain GUID
    /// string.
    /// </summary>
    private string CreateSequentialName(ISource source)
    {
        if (source is MeasuredText)
        {
            PropertyBag3 dictionary = GetDictionary(StringResolver.Decode(-75596960));
            int start = contentCounter;
            // The counter goes in by value and comes back through out, so the next call starts
            // after the name just given.
            return NextFreeName(contentPrefix, dictionary, start, out contentCounter);
        }
        else if (source is PdfPage3)
        {
            PropertyBag3 dictionary = GetDictionary(StringResolver.Decode(-75517593));
            int start = pageCounter;
            return NextFreeName(pagePrefix, dictionary, start, out pageCounter);
        }
        else if (source is ImageSource2)
        {
            PropertyBag3 dictionary = GetDictionary(StringResolver.Decode(-75517593));
            int start = imageCounter;
            return NextFreeName(imagePrefix, dictionary, start, out imageCounter);
        }
        else if (source is CloneableNode)
        {
            PropertyBag3 dictionary = GetDictionary(StringResolver.Decode(-75622437));
            int start = nodeCounter;
            return NextFreeName(nodePrefix, dictionary, start, out nodeCounter);
        }
        else if (source is TextFieldSettings)
        {
            PropertyBag3 dictionary = GetDictionary(StringResolver.Decode(-75622588));
            int start = textFieldCounter;
            return NextFreeName(textFieldPrefix, dictionary, start, out textFieldCounter);
        }
        else if (source is DevToolsSessionBase)
        {
            PropertyBag3 dictionary = GetDictionary(StringResolver.Decode(-75522340));
            int start = sessionCounter;
            return NextFreeName(sessionPrefix, dictionary, start, out sessionCounter);
        }
        else if (source is PropertyBag3)
        {
            PropertyBag3 dictionary = GetDictionary(StringResolver.Decode(-75522340));
            int start = bagCounter;
            return NextFreeName(bagPrefix, dictionary, start, out bagCounter);
        }
        return System.Guid.NewGuid().ToString();
    }

    /// <summary>
    /// Tries prefix + start and counts up while the dictionary already holds that name, then leaves
    /// next one past the chosen number. With start 2 and names 2 and 3 taken, it returns prefix +
    /// "4" and next becomes 5. A null dictionary accepts prefix + start at once.
    /// </summary>
    private string NextFreeName(string prefix, PropertyBag3 dictionary, int start, out int next)
    {
        var name = string.Empty;
        next = start;
        name = prefix + next.ToString();
        if (dictionary != null)
            while (dictionary.ContainsKey2(name))
            {
                next += 1;
                name = prefix + next.ToString();
            }
        next += 1;
        return name;
    }

    /// <summary>
    /// The value under key may be a dictionary itself or a ValueReference to one; anything else
    /// yields null.
    /// </summary>
    private PropertyBag3 GetDictionary(string key)
    {
        return this.GetValue(key) is ValueReference ? (this.GetValue(key) as ValueReference).GetValue() as PropertyBag3 : this.GetValue(key) as PropertyBag3;
    }

    /// <summary>
    /// Dispatches in the same type order as CreateSequentialName, so a resource lands in the
    /// sub-dictionary whose names were checked when it was named.
    /// </summary>
    private void StoreResource(ISource source, PdfName name)
    {
        var text = source as MeasuredText;
        if (text != null)
        {
            StoreContentResource(text, name);
            return;
        }
        var page = source as PdfPage3;
        if (page != null)
        {
            StorePageResource(page, name);
            return;
        }
        var image = source as ImageSource2;
        if (image != null)
        {
            StoreImageResource(image, name);
            return;
        }
        var node = source as CloneableNode;
        if (node != null)
        {
            StoreNodeResource(node, name);
            return;
        }
        var settings = source as TextFieldSettings;
        if (settings != null)
        {
            StoreTextFieldResource(settings, name);
            return;
        }
        var session = source as DevToolsSessionBase;
        if (session != null)
        {
            StoreEjvResource(session, name);
            return;
        }
        if (source is PropertyBag3)
            StoreFilResource(source as PropertyBag3, name);
    }

    /// <summary>
    /// Adds an indirect reference to the provided object under name. The sub-dictionary is reached
    /// directly or through a reference, and created when the key has no value.
    /// </summary>
    internal void StoreContentResource(MeasuredText text, PdfName name)
    {
        PropertyBag3 dictionary = null;
        var value = this.GetValue(StringResolver.Decode(-75596960));
        if (value != null)
        {
            ValueReference reference = value as ValueReference;
            var bag = value as PropertyBag3;
            if (reference != null)
                bag = DocumentWriter2.UnwrapIndirect(value) as PropertyBag3;
            dictionary = bag;
        }
        else
        {
            dictionary = new PropertyBag3();
            this.SetValue(StringResolver.Decode(-75596960), dictionary);
        }
        dictionary[name] = new ValueReference(((ISource)text).Provide());
    }

    /// <summary>
    /// The whole entries bag is stored again under its fixed key after every change.
    /// </summary>
    internal void SetEntry(string key, ValueReference value)
    {
        entries[key] = value;
        this[StringResolver.Decode(-75593715)] = entries;
    }

    /// <summary>
    /// Reads the sub-dictionary directly or through a reference, and creates a direct one when
    /// neither gives a dictionary.
    /// </summary>
    private void StorePageResource(PdfPage3 page, PdfName name)
    {
        PropertyBag3 dictionary = null;
        if (this.GetValue(StringResolver.Decode(-75517593)) is ValueReference)
            dictionary = (this.GetValue(StringResolver.Decode(-75517593)) as ValueReference).GetValue() as PropertyBag3;
        else
            dictionary = this.GetValue(StringResolver.Decode(-75517593)) as PropertyBag3;
        if (dictionary == null)
        {
            dictionary = new PropertyBag3();
            this.SetValue(StringResolver.Decode(-75517593), dictionary);
        }
        dictionary[name] = new ValueReference(((ISource)page).Provide());
    }

    /// <summary>
    /// When the sub-dictionary is reachable only through a reference, a new direct dictionary takes
    /// its place. The old entries are copied into it, each cast to ValueReference, before the new
    /// image is added.
    /// </summary>
    private void StoreImageResource(ImageSource2 image, PdfName name)
    {
        PropertyBag3 dictionary = this.GetValue(StringResolver.Decode(-75517593)) as PropertyBag3;
        var reference = this.GetValue(StringResolver.Decode(-75517593)) as ValueReference;
        var previous = new PropertyBag3();
        if (dictionary == null)
        {
            if (reference != null)
                previous = reference.GetValue() as PropertyBag3;
        }
        if (dictionary == null)
        {
            dictionary = new PropertyBag3();
            this.SetValue(StringResolver.Decode(-75517593), dictionary);
            foreach (KeyValuePair<PdfName, PdfObject2> entry in previous.GetEntries())
            {
                dictionary[entry.Key] = entry.Value as ValueReference;
            }
        }
        dictionary[name] = new ValueReference(((ISource)image).Provide());
    }

    /// <summary>
    /// Nothing is stored when the node provides null. Only a direct dictionary under the key is
    /// reused; any other value there is replaced by a new one.
    /// </summary>
    private void StoreNodeResource(CloneableNode node, PdfName name)
    {
        var source = node as ISource;
        var value = source.Provide();
        if (value != null)
        {
            var dictionary = this.GetValue(StringResolver.Decode(-75622437)) as PropertyBag3;
            if (dictionary == null)
            {
                dictionary = new PropertyBag3();
                this.SetValue(StringResolver.Decode(-75622437), dictionary);
            }
            dictionary[name] = new ValueReference(value);
        }
    }

    /// <summary>
    /// Nothing is stored when the settings provide null. The sub-dictionary may be direct or behind
    /// a reference, and is created when it is neither.
    /// </summary>
    private void StoreTextFieldResource(TextFieldSettings settings, PdfName name)
    {
        ISource source = settings;
        var value = source.Provide();
        if (value != null)
        {
            PropertyBag3 dictionary = null;
            if (this.GetValue(StringResolver.Decode(-75622588)) is PropertyBag3)
            {
                dictionary = this.GetValue(StringResolver.Decode(-75622588)) as PropertyBag3;
            }
            else if (this.GetValue(StringResolver.Decode(-75622588)) is ValueReference)
            {
                dictionary = (this.GetValue(StringResolver.Decode(-75622588)) as ValueReference).GetValue() as PropertyBag3;
            }
            if (dictionary == null)
            {
                dictionary = new PropertyBag3();
                this.SetValue(StringResolver.Decode(-75622588), dictionary);
            }
            dictionary[name] = new ValueReference(value);
        }
    }

    /// <summary>
    /// Sessions are stored under the same key as bags, matching the shared sub-dictionary
    /// CreateSequentialName checks for both.
    /// </summary>
    internal void StoreEjvResource(DevToolsSessionBase session, PdfName name)
    {
        PropertyBag3 dictionary = null;
        var value = this.GetValue(StringResolver.Decode(-75522340));
        if (value != null)
        {
            ValueReference reference = value as ValueReference;
            var bag = value as PropertyBag3;
            if (reference != null)
                bag = DocumentWriter2.UnwrapIndirect(value) as PropertyBag3;
            dictionary = bag;
        }
        else
        {
            dictionary = new PropertyBag3();
            this.SetValue(StringResolver.Decode(-75522340), dictionary);
        }
        dictionary[name] = new ValueReference(((ISource)session).Provide());
    }

    /// <summary>
    /// Same storage as StoreEjvResource, for a bag that is itself a source.
    /// </summary>
    internal void StoreFilResource(PropertyBag3 bag, PdfName name)
    {
        PropertyBag3 dictionary = null;
        var value = this.GetValue(StringResolver.Decode(-75522340));
        if (value != null)
        {
            ValueReference reference = value as ValueReference;
            var existing = value as PropertyBag3;
            if (reference != null)
                existing = DocumentWriter2.UnwrapIndirect(value) as PropertyBag3;
            dictionary = existing;
        }
        else
        {
            dictionary = new PropertyBag3();
            this.SetValue(StringResolver.Decode(-75522340), dictionary);
        }
        dictionary[name] = new ValueReference((bag as ISource).Provide());
    }

    /// <summary>
    /// Removes the first map entry carrying this name. Only the in-memory map changes, so a name
    /// still in the sub-dictionary that LoadResourceMap reads is added back on the next fetch.
    /// </summary>
    internal void RemoveResource(string name)
    {
        PdfObject2 key = null;
        foreach (KeyValuePair<PdfObject2, PdfName> pair in resourceMap)
        {
            if (pair.Value == new PdfName(name))
            {
                key = pair.Key;
                break;
            }
        }
        if (key != null)
            resourceMap.Remove(key);
    }
}

/// <summary>
/// Exposes a DefiniteLengthStream as an upstream and metadata provider. The metadata wraps the
/// stream's hsy() result in an EmptySequence2.
/// </summary>
internal sealed class ViewAdapter : IUpstreamProvider, IMetadataProvider
{
    private DefiniteLengthStream stream;

    internal ViewAdapter(DefiniteLengthStream source)
    {
        stream = source;
    }

    public IMetadataProvider GetUpstream()
    {
        return stream.__nbf5078f9f2b72904db5a5ea1();
    }

    public EncodedValue GetMetadata()
    {
        return new EmptySequence2(stream.hsy());
    }
}

internal class ObjectList : ObjectCollection2
{
    [IndexerName("Element")]
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    public ColorStyleElement this[int index]
    {
        get
        {
            // Indices outside 0..count-1 raise IndexOutOfRangeException. An item in range that is
            // not a ColorStyleElement comes back as null.
            if (index < 0)
                throw new IndexOutOfRangeException(StringResolver.Decode(-75564224));
            if (index >= this.GetCount())
                throw new IndexOutOfRangeException(StringResolver.Decode(-75564224));
            return this.GetItems()[index] as ColorStyleElement;
        }
    }

    internal int IndexOfItem(ColorStyleElement item)
    {
        var items = this.GetItems();
        return items.IndexOf(item);
    }

    internal void AddItem(ColorStyleElement item)
    {
        // Null items are rejected, so nothing added here puts a null into the collection.
        if (item == null)
            throw new NullReferenceException(StringResolver.Decode(-75567751));
        var items = this.GetItems();
        items.Add(item);
    }

    /// <summary>
    /// Deep-copies only LocaleSelection and SettingsSnapshot items through their Clone methods.
    /// Other items are skipped, so the copy can be shorter than the original.
    /// </summary>
    internal ObjectList CloneList()
    {
        ObjectList copy = new ObjectList();
        for (int index = 0; index < this.GetItems().Count; index++)
        {
            if (this.GetItems()[index] is LocaleSelection)
            {
                copy.AddItem((this.GetItems()[index] as LocaleSelection).Clone());
            }
            else if (this.GetItems()[index] is SettingsSnapshot)
            {
                copy.AddItem((this.GetItems()[index] as SettingsSnapshot).Clone());
            }
        }
        return copy;
    }
}

/// <summary>
/// Supplies no expression table; its raw data is the provider's encoded bytes.
/// </summary>
internal sealed class RawDataSource : BindingProvider
{
    private SingleSourceProvider source;

    public RawDataSource(SingleSourceProvider provider)
    {
        source = provider;
    }

    protected override ExpressionTable GetSource()
    {
        return null;
    }

    public byte[] GetBytes()
    {
        return this.source.GetEncoded();
    }
}

/// <summary>
/// Two-level table for a canonical Huffman code. The first 512 entries are indexed by the next 9
/// input bits, and codes longer than 9 bits continue into sub-tables placed after them. A
/// non-negative entry packs symbol &lt;&lt; 4 | code length. A negative entry packs -(sub-table
/// start) &lt;&lt; 4 | longest code length under that 9-bit prefix.
/// </summary>
internal sealed class HuffmanTable2
{
    private static int MaxBits = 15;
    private short[] table;
    private static HuffmanTable2 fixedLiteralTable;
    private static HuffmanTable2 fixedDistanceTable;

    public HuffmanTable2(byte[] codeLengths)
    {
        Build(codeLengths);
    }

    private int CountCodes(int[] lengthCounts, int[] nextCodes, byte[] codeLengths, out int tableSize)
    {
        int code = 0;
        // Starts with the 512 first-level entries; room for sub-tables is added below.
        tableSize = 512;
        for (int index = 0; index < codeLengths.Length; index++)
        {
            int length = codeLengths[index];
            if (length > 0)
                ++lengthCounts[length];
        }
        for (int bits = 1; bits <= MaxBits; bits++)
        {
            nextCodes[bits] = code;
            // Codes are kept left-aligned in 16 bits, so each length adds count << (16 - bits). A
            // complete code ends at 0x10000; for example, two 1-bit codes give 2 << 15.
            code += lengthCounts[bits] << 16 - bits;
            if (bits >= 10)
            {
                // The mask keeps the top 9 code bits plus the carry bit 16, i.e. the first-level
                // prefix. Each prefix spanned by codes of this length needs 2^(bits-9)
                // sub-entries, which (end - start) >> (16 - bits) counts: one prefix of 10-bit
                // codes adds 128 >> 6 = 2.
                int start = nextCodes[bits] & 0x1ff80;
                int end = code & 0x1ff80;
                tableSize += (end - start) >> 16 - bits;
            }
        }
        return code;
    }

    private short[] BuildTable(int[] lengthCounts, int[] nextCodes, byte[] codeLengths, int code, int tableSize)
    {
        int bits = 0;
        int reversed = 0;
        int length = 0;
        int symbol = 0;
        short[] result = new short[tableSize];
        int entry = 0;
        // Sub-tables start right after the first level.
        int subTablePointer = 512;
        // One step of the 9-bit prefix in the left-aligned 16-bit code space.
        int increment = 1 << 7;
        // Longest lengths come first, and each range stops before the prefix where the next longer
        // codes begin, so a shared prefix gets the sub-table of its longest code. Allocating
        // largest sub-tables first keeps every start a multiple of its own size, so | can join
        // start and index below.
        for (length = MaxBits; length >= 10; length--)
        {
            int end = code & 0x1ff80;
            // Subtracting this length's codes gives its first code, so start..end covers the
            // prefixes it occupies.
            code -= lengthCounts[length] << 16 - length;
            int start = code & 0x1ff80;
            while (start < end)
            {
                // Start 512 and length 10 give (short)(-512 << 4 | 10) = -8182. From that, entry
                // >> 4 recovers -512 and entry & 15 recovers 10.
                result[NibblePacker.PackNibbles(start)] = (short)(-subTablePointer << 4 | length);
                subTablePointer += 1 << length - 9;
                start += increment;
            }
        }
        for (symbol = 0; symbol < codeLengths.Length; symbol++)
        {
            bits = codeLengths[symbol];
            if (bits != 0)
            {
                code = nextCodes[bits];
                reversed = NibblePacker.PackNibbles(code);
                // A short code fills every first-level index that matches its packed form in the
                // low bits bits. A 7-bit code, for example, fills 4 of the 512 entries, 128 apart.
                if (bits <= 9)
                {
                    do
                    {
                        result[reversed] = (short)(symbol << 4 | bits);
                        reversed += 1 << bits;
                    } while (reversed < 512);
                }
                else
                {
                    // Long codes look up the sub-table their prefix was given. The bits above the
                    // low 9 pick the slot, and the fill steps by 2^bits up to the sub-table size,
                    // so a code shorter than its prefix's longest fills several slots.
                    entry = result[reversed & 0x1ff];
                    int limit = 1 << (entry & 0xf);
                    entry = -(entry >> 4);
                    do
                    {
                        result[entry | reversed >> 9] = (short)(symbol << 4 | bits);
                        reversed += 1 << bits;
                    } while (reversed < limit);
                }
                // The next canonical code of this length is one step further in the left-aligned
                // space.
                nextCodes[bits] = code + (1 << 16 - bits);
            }
        }
        return result;
    }

    private void Build(byte[] codeLengths)
    {
        int[] lengthCounts = new int[MaxBits + 1];
        int[] nextCodes = new int[MaxBits + 1];
        int tableSize;
        int code = CountCodes(lengthCounts, nextCodes, codeLengths, out tableSize);
        table = BuildTable(lengthCounts, nextCodes, codeLengths, code, tableSize);
    }

    /// <summary>
    /// Returns the next symbol and consumes its bits, or -1 when the remaining bits are too few to
    /// finish a code. A negative peek is treated as fewer bits available than asked for.
    /// </summary>
    public int DecodeSymbol(DeflateDecoder decoder)
    {
        int entry;
        int bits = decoder.PeekBits(9);
        if (bits >= 0)
        {
            entry = table[bits];
            // Direct hit in the first level: skip the code length and return the symbol.
            if (entry >= 0)
            {
                decoder.SkipBits(entry & 15);
                return entry >> 4;
            }
            // Sub-table entry: peek as many bits as the longest code under this prefix, then index
            // the sub-table with the bits above the first 9.
            int subTable = -(entry >> 4);
            int length = entry & 15;
            if ((bits = decoder.PeekBits(length)) >= 0)
            {
                entry = table[subTable | bits >> 9];
                decoder.SkipBits(entry & 15);
                return entry >> 4;
            }
            else
            {
                // Near the end of input, decode with whatever bits remain and accept the symbol
                // only if its code fits in them.
                int available = decoder.GetBitCount();
                bits = decoder.PeekBits(available);
                entry = table[subTable | bits >> 9];
                if ((entry & 15) <= available)
                {
                    decoder.SkipBits(entry & 15);
                    return entry >> 4;
                }
                else
                {
                    return -1;
                }
            }
        }
        else
        {
            // Fewer than 9 bits remain. They still index the first level, because short codes fill
            // every higher-bit combination. A sub-table pointer, or a code longer than the bits
            // left, gives -1.
            int available = decoder.GetBitCount();
            bits = decoder.PeekBits(available);
            entry = table[bits];
            if (entry >= 0 && (entry & 15) <= available)
            {
                decoder.SkipBits(entry & 15);
                return entry >> 4;
            }
            else
            {
                return -1;
            }
        }
    }

    /// <summary>
    /// Returns the shared fixed literal/length table built once by the static constructor.
    /// </summary>
    public static HuffmanTable2 GetFixedLiteralTable()
    {
        return fixedLiteralTable;
    }

    public static HuffmanTable2 GetFixedDistanceTable()
    {
        return fixedDistanceTable;
    }

    /// <summary>
    /// Builds deflate's fixed tables once. Literal/length symbols 0-143 and 280-287 get 8 bits,
    /// 144-255 get 9 and 256-279 get 7, and all 32 distance symbols get 5. Any failure is rethrown
    /// wrapped, with the original as inner exception.
    /// </summary>
    static HuffmanTable2()
    {
        byte[] codeLengths;
        int index;
        MaxBits = 15;
        try
        {
            codeLengths = new byte[288];
            for (index = 0; index < 144; codeLengths[index++] = 8) ;
            while (index < 256)
            {
                codeLengths[index++] = 9;
            }
            while (index < 280)
            {
                codeLengths[index++] = 7;
            }
            while (index < 288)
            {
                codeLengths[index++] = 8;
            }
            fixedLiteralTable = new HuffmanTable2(codeLengths);
            codeLengths = new byte[32];
            index = 0;
            while (index < 32)
            {
                codeLengths[index++] = 5;
            }
            fixedDistanceTable = new HuffmanTable2(codeLengths);
        }
        catch (Exception e)
        {
            throw new Exception(StringResolver.Decode(-75757141), e);
        }
    }
}
