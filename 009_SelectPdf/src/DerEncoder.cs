/*
 * Builds tag-length-value byte encodings of signature structures in a MemoryStream, turning nested
 * sequences, sets and tagged items into standard ASN.1 bytes by recursing with a fresh encoder for
 * each nested container. GeneralizedTime keeps a timestamp as ASCII text and parses it to a
 * DateTime, rewriting any numeric offset into a 'GMT' form that DateTime.ParseExact can read.
 * SequenceDecoder reads a count followed by count+1 offsets, and WrapperHolder chooses between an
 * octet string and a name by tag. TextFlowLayout lays text across successive pages while raising
 * selection and change events, and PowerCurveFunction maps each input through start + x^exponent ×
 * (end − start) per output component.
 */
using System.Collections.Generic;
using System.IO;

/// <summary>
/// Each instance owns one MemoryStream that both encoding methods close before returning, so an
/// encoder serves a single call; nested containers therefore always get a new DerEncoder.
/// </summary>
internal sealed class DerEncoder : TlvWriter
{
    private MemoryStream stream;

    internal DerEncoder()
    {
        stream = new MemoryStream();
    }

    /// <summary>
    /// Emits an indefinite-length SEQUENCE: tag 0x30 with length byte 0x80, an optional object
    /// identifier taken from element 0, then an optional context-specific constructed wrapper, also
    /// of indefinite length, around element 1's source key. The value must be an EncodableSequence
    /// with at least two elements, or the casts and indexers fail.
    /// </summary>
    internal byte[] EncodeValue(EncodedValue value)
    {
        var innerEncoder = new DerEncoder();
        stream.WriteByte((byte)(32 | 0x10));
        stream.WriteByte((byte)0x80);
        if (((EncodableSequence)value)[0] is ObjectIdentifierValue)
        {
            byte[] bytes = ((ObjectIdentifierValue)((EncodableSequence)value)[0]).GetEncodedBytes();
            stream.Write(bytes, 0, bytes.Length);
        }
        if (((EncodableSequence)value)[1] is ResourceKey)
        {
            var tagged = (ResourceKey)((EncodableSequence)value)[1];
            stream.WriteByte((byte)(0xa0 | tagged.GetKind()));
            stream.WriteByte((byte)0x80);
            // Wrapping the source key in a one-element list makes the inner encoder emit that key
            // with its own tag and length, since EncodeSequence writes only the encodings of the
            // list's elements.
            EncodableSequence content = EncodableSequence.ParseObject(new List<EncodedValue> { tagged.GetSourceKey() });
            byte[] bytes = innerEncoder.EncodeSequence(content);
            stream.Write(bytes, 0, bytes.Length);
        }
        // End-of-contents markers (0x00 0x00 each) close the tagged wrapper, when one was opened,
        // and the outer sequence, matching the 0x80 lengths written above.
        if (((EncodableSequence)value)[1] is ResourceKey)
        {
            stream.WriteByte(0x00);
            stream.WriteByte(0x00);
        }
        stream.WriteByte(0x00);
        stream.WriteByte(0x00);
        // ToArray still returns the written bytes on a closed MemoryStream, but the stream cannot
        // be written to again.
        stream.Close();
        return stream.ToArray();
    }

    /// <summary>
    /// Returns the concatenated encodings of the elements only, without a header for the container
    /// itself; callers that need one add it, as the ElementSet and EncodableSequence branches below
    /// do with 0x31 or 0x30 plus WriteLength. The value must be an EncodableSequence or an
    /// ElementSet, otherwise sequence stays null and the foreach throws.
    /// </summary>
    internal byte[] EncodeSequence(EncodedValue value)
    {
        EncodedValue item = null;
        byte[] encoded = null;
        EncodableSequence sequence = null;
        if (value is EncodableSequence)
        {
            sequence = value as EncodableSequence;
        }
        else
        {
            if (value is ElementSet)
                sequence = EncodableSequence.ParseObject(value);
        }
        foreach (EncodedValue element in sequence)
        {
            item = element;
            encoded = null;
            // Each element must match one of these types; for any other, encoded stays null and
            // the Write at the end of the loop throws.
            if (item is IntegerValue)
            {
                encoded = ((IntegerValue)item).Encode();
            }
            else if (item is BooleanValue)
            {
                encoded = ((BooleanValue)item).Serialize();
            }
            else if (item is BinaryPayload)
            {
                encoded = ((BinaryPayload)item).GetBytes();
            }
            else if (item is ObjectIdentifierValue)
            {
                encoded = ((ObjectIdentifierValue)item).GetEncodedBytes();
            }
            else if (item is ResourceKey)
            {
                // The tagged item's content is encoded first, complete with its own tag, so the
                // tagging step below can either wrap it or rewrite its first byte.
                if (((ResourceKey)item).GetSourceKey() is EncodableSequence)
                {
                    EncodableSequence wrapped = EncodableSequence.ParseObject(new List<EncodedValue> { ((ResourceKey)item).GetSourceKey() });
                    var nestedEncoder = new DerEncoder();
                    encoded = nestedEncoder.EncodeSequence(wrapped);
                }
                else if (((ResourceKey)item).GetSourceKey() is ResourceKey)
                {
                    var nestedEncoder = new DerEncoder();
                    encoded = nestedEncoder.EncodeSequence(EncodableSequence.ParseObject(new List<EncodedValue> { ((ResourceKey)item).GetSourceKey() }));
                }
                else if (((ResourceKey)item).GetSourceKey() is OctetStringValue)
                {
                    encoded = ((OctetStringValue)((ResourceKey)item).GetSourceKey()).GetOctetsCopy();
                }
                else if (((ResourceKey)item).GetSourceKey() is IntegerValue)
                {
                    encoded = ((IntegerValue)((ResourceKey)item).GetSourceKey()).Encode();
                }
                // Explicit tagging: a constructed context-specific header 0xA0|kind and the
                // content length go before the untouched content bytes.
                if (((ResourceKey)item).GetShared())
                {
                    stream.WriteByte((byte)(0xa0 | ((ResourceKey)item).GetKind()));
                    WriteLength(encoded);
                }
                else
                {
                    // Implicit tagging replaces the content's own tag byte: only its constructed
                    // bit 0x20 survives, then the context-specific class 0x80 and the kind are
                    // set. For example an octet string tag 0x04 with kind 0 becomes 0x80, and a
                    // sequence tag 0x30 with kind 1 becomes 0xA1.
                    encoded[0] &= 0x20;
                    encoded[0] |= (byte)(0x80 | ((ResourceKey)item).GetKind());
                }
            }
            else if (item is ElementSet)
            {
                // Sets and sequences are encoded by a fresh encoder and then given a SET (0x31) or
                // SEQUENCE (0x30) header with a computed length.
                var setEncoder = new DerEncoder();
                encoded = setEncoder.EncodeSequence(item);
                stream.WriteByte((byte)(32 | 0x11));
                WriteLength(encoded);
            }
            else if (item is EncodableSequence)
            {
                var sequenceEncoder = new DerEncoder();
                sequenceEncoder.EncodeSequence(item);
                // Reading the nested encoder's stream gives the same bytes that its EncodeSequence
                // call returns.
                encoded = sequenceEncoder.stream.ToArray();
                stream.WriteByte((byte)(32 | 0x10));
                WriteLength(encoded);
            }
            else if (item is OctetStringValue)
            {
                encoded = ((OctetStringValue)item).GetOctetsCopy();
            }
            else if (item is PdfDate)
            {
                encoded = ((PdfDate)item).GetEncoded2();
            }
            else if (item is AsciiText)
            {
                encoded = ((AsciiText)item).GetEncodedBytes();
            }
            else if (item is AsciiName)
            {
                encoded = ((AsciiName)item).GetEncodedBytes();
            }
            stream.Write(encoded, 0, encoded.Length);
        }
        stream.Close();
        return stream.ToArray();
    }

    /// <summary>
    /// Writes a length in DER form: below 128 as a single byte, otherwise 0x80 plus the byte count,
    /// followed by the big-endian length bytes. For 300 bytes the loop counts 2 (300&gt;&gt;8 is 1,
    /// then 0), so it writes 0x82, 0x01, 0x2C; 127 is written as 0x7F alone.
    /// </summary>
    private void WriteLength(byte[] content)
    {
        if (content.Length > 127)
        {
            int count = 1;
            uint remaining = (uint)content.Length;
            while ((remaining >>= 8) != 0)
                count++;
            stream.WriteByte((byte)(count | 0x80));
            for (int shift = (count - 1) * 8; shift >= 0; shift -= 8)
                stream.WriteByte((byte)(content.Length >> shift));
        }
        else
            stream.WriteByte((byte)content.Length);
    }
}
/// <summary>
/// Stores the timestamp exactly as the ASCII characters given, without validation; parsing happens
/// only when ToDateTime or NormalizeOffset is called.
/// </summary>
internal sealed class GeneralizedTime : EncodedValue
{
    private readonly string time;

    internal GeneralizedTime(byte[] bytes)
    {
        time = System.Text.Encoding.ASCII.GetString(bytes, 0, bytes.Length);
    }

    internal string GetValue()
    {
        return time;
    }

    /// <summary>
    /// Rewrites the zone part into the form 'GMT+hh:mm' that the 'GMT'zzz pattern in ToDateTime
    /// parses. A trailing Z becomes GMT+00:00, a suffix like +0130 becomes GMT+01:30, a suffix like
    /// -05 becomes GMT-05:00, and a value with no zone gets the current machine zone's offset for
    /// that moment appended.
    /// </summary>
    internal string NormalizeOffset()
    {
        if (time[time.Length - 1] == 'Z')
        {
            return time.Substring(0, time.Length - 1) + "GMT+00:00";
        }
        else
        {
            // Position length-5 holds the sign of a four-digit hhmm offset; Substring(index, 3)
            // takes the sign and hours, and the rest is the minutes.
            int index = time.Length - 5;
            char sign = time[index];
            if (sign == '-' || sign == '+')
            {
                return time.Substring(0, index) + "GMT" + time.Substring(index, 3) + ":" + time.Substring(index + 3);
            }
            // Position length-3 holds the sign of an hours-only offset, so the minutes are filled
            // in as :00.
            index = time.Length - 3;
            sign = time[index];
            if (sign == '-' || sign == '+')
            {
                return time.Substring(0, index) + "GMT" + time.Substring(index) + ":00";
            }
            char offsetSign = '+';
            System.DateTime localTime = ToDateTime();
            // GetUtcOffset receives the parsed moment, so daylight saving in effect at that time
            // is reflected; a negative offset is made positive with Duration and its sign kept
            // apart, so the hours and minutes pad correctly.
            System.TimeSpan offset = System.TimeZone.CurrentTimeZone.GetUtcOffset(localTime);
            if (offset.CompareTo(System.TimeSpan.Zero) < 0)
            {
                offsetSign = '-';
                offset = offset.Duration();
            }
            int hours = offset.Hours;
            int minutes = offset.Minutes;
            return time + "GMT" + offsetSign.ToString() + ((hours < 10) ? "0" + hours.ToString() : hours.ToString()) + ":" + ((minutes < 10) ? "0" + minutes.ToString() : minutes.ToString());
        }
    }

    /// <summary>
    /// Picks a ParseExact pattern from the shape of the text: a '.' at index 14, right after the 14
    /// digits of yyyyMMddHHmmss, means fractional seconds, whose digit count sets the number of f
    /// characters. Values with a Z or with no zone come back as the clock time written; only values
    /// with a numeric offset are converted to UTC.
    /// </summary>
    internal System.DateTime ToDateTime()
    {
        string format;
        string text = this.time;
        bool converted = false;
        if (text.EndsWith("Z"))
        {
            if (this.time.IndexOf('.') == 14)
            {
                // Counts the digits between the '.' and the trailing Z: for a 19-character value
                // with the '.' at 14, 19-14-2 gives 3, so the pattern uses fff.
                int digits = text.Length - text.IndexOf('.') - 2;
                format = "yyyyMMddHHmmss." + this.FractionPattern(digits) + "Z";
            }
            else
            {
                format = "yyyyMMddHHmmss'Z'";
            }
        }
        else if (this.time.IndexOf('-') > 0 || this.time.IndexOf('+') > 0)
        {
            // A '-' or '+' after the first character marks an offset; the normalized text ends in
            // GMT+hh:mm, so the zzz specifier can read it.
            text = NormalizeOffset();
            converted = true;

            if (this.time.IndexOf('.') == 14)
            {
                // The fraction digits now end where 'GMT' starts in the normalized text, not at
                // the end of the string.
                int digits = text.IndexOf("GMT") - 1 - text.IndexOf('.');
                format = "yyyyMMddHHmmss." + this.FractionPattern(digits) + "'GMT'zzz";
            }
            else
            {
                format = "yyyyMMddHHmmss'GMT'zzz";
            }
        }
        else
        {
            if (this.time.IndexOf('.') == 14)
            {
                // With no zone suffix, every character after the '.' is a fraction digit.
                int digits = text.Length - 1 - text.IndexOf('.');

                format = "yyyyMMddHHmmss." + this.FractionPattern(digits);
            }
            else
            {
                format = "yyyyMMddHHmmss";
            }
        }

        // InvariantInfo keeps parsing independent of the machine culture; text that does not match
        // the chosen pattern makes ParseExact throw FormatException.
        System.DateTime result = System.DateTime.ParseExact(text, format, System.Globalization.DateTimeFormatInfo.InvariantInfo);
        if (converted)
        {
            // ParseExact with zzz yields local time for the given offset; ToUniversalTime turns it
            // back into the UTC instant.
            return result.ToUniversalTime();
        }
        else
        {
            return result;
        }
    }

    /// <summary>
    /// Builds one 'f' per fractional digit, so 3 gives fff.
    /// </summary>
    private string FractionPattern(int digits)
    {
        var builder = new System.Text.StringBuilder();
        for (int i = 0; i < digits; i++)
            builder.Append('f');
        return builder.ToString();
    }

    /// <summary>
    /// Writes the text under universal tag 24, the ASN.1 GeneralizedTime tag, as ASCII bytes.
    /// </summary>
    internal override void WriteTo(TlvWriter writer)
    {
        writer.WriteBytes(24, System.Text.Encoding.ASCII.GetBytes(time));
    }

    public override int ContentLength()
    {
        return time.GetHashCode();
    }

    /// <summary>
    /// Returns the value only when it is null or already a GeneralizedTime; any other object gives
    /// null rather than a conversion.
    /// </summary>
    internal static GeneralizedTime ParseFrom(object source)
    {
        if (source == null || source is GeneralizedTime)
        {
            return (GeneralizedTime)source;
        }
        return null;
    }

    /// <summary>
    /// With explicit tagging, or when the tagged content is already a GeneralizedTime, the inner
    /// value is reused; otherwise the content must be an OctetStringValue whose octets are read as
    /// the ASCII time text.
    /// </summary>
    internal static GeneralizedTime CreateFromTagged(ResourceKey key, bool explicitly)
    {
        EncodedValue inner = key.GetSourceKey();
        if (explicitly || inner is GeneralizedTime)
        {
            return ParseFrom(inner);
        }
        return new GeneralizedTime(((OctetStringValue)inner).GetOctets());
    }
}
/// <summary>
/// Reads a table made of a 16-bit count, a byte from ReadTagged that sets the width passed to
/// ReadByTag, and count+1 offsets of that width; consecutive offsets bound each item.
/// </summary>
internal class SequenceDecoder : SourceReader
{
    private ushort tagNumber;
    private uint[] values;
    private long limit;

    public ushort GetTagNumber()
    {
        return tagNumber;
    }

    private void SetTagNumber(ushort value)
    {
        tagNumber = value;
    }

    protected uint[] GetValues()
    {
        return values;
    }

    private void SetValues(uint[] value)
    {
        values = value;
    }

    protected long GetLimit()
    {
        return limit;
    }

    private void SetLimit(long value)
    {
        limit = value;
    }

    /// <summary>
    /// The length of item index is the gap to the next offset: with offsets 1, 4, 9,
    /// ComputeDelta(0) is 3 and ComputeDelta(1) is 5; index must be below the count.
    /// </summary>
    protected int ComputeDelta(int index)
    {
        return (int)(GetValues()[index + 1] - GetValues()[index]);
    }

    public override void Apply(BinaryDataReader2 reader)
    {
        SetTagNumber(reader.ReadUInt16());
        // A zero count has no width byte and no offsets, so values stays null and the limit is the
        // position right after the count.
        if (GetTagNumber() == 0)
        {
            SetLimit(reader.GetPosition());
        }
        else
        {
            byte size = reader.ReadTagged();
            // One more offset than the count is read, so the last item also has an end offset.
            ushort total = (ushort)(GetTagNumber() + 1);
            SetValues(new uint[total]);
            for (int i = 0; i < total; ++i)
            {
                GetValues()[i] = reader.ReadByTag(size);
            }
            // The limit is one less than the reader position after the final offset.
            SetLimit(reader.GetPosition() - 1);
        }
    }
}
/// <summary>
/// Holds exactly one of an octet string or a distinguished name, rejected when null at
/// construction, and encodes it under a tag number that tells the two apart.
/// </summary>
internal sealed class WrapperHolder : DerEncodableBase
{
    private DerEncodableBase inner;

    public WrapperHolder(OctetStringValue value)
    {
        if (value == null)
        {
            throw new System.ArgumentNullException("group");
        }
        inner = value;
    }

    public WrapperHolder(DistinguishedName value)
    {
        if (value == null)
        {
            throw new System.ArgumentNullException("group");
        }
        inner = value;
    }

    /// <summary>
    /// Existing holders and null pass through unchanged; a ResourceKey of kind 1 is read as a
    /// distinguished name and any other kind as an octet string, both explicitly, and all other
    /// objects go to DistinguishedName.FromObject.
    /// </summary>
    internal WrapperHolder Wrap(object source)
    {
        if (source == null || source is WrapperHolder)
        {
            return (WrapperHolder)source;
        }
        else if (source is PayloadWriter)
        {
            return new WrapperHolder((OctetStringValue)((PayloadWriter)source));
        }
        else if (source is ResourceKey)
        {
            ResourceKey key = (ResourceKey)source;
            if (key.GetKind() == 1)
            {
                return new WrapperHolder(DistinguishedName.FromTypedName(key, true));
            }

            return new WrapperHolder(OctetStringValue.GetOctetStringOptional(key, true));
        }

        return new WrapperHolder(DistinguishedName.FromObject(source));
    }

    /// <summary>
    /// Tag number 2 marks an octet string and 1 a name, so a kind 1 value read back by Wrap takes
    /// the name branch again.
    /// </summary>
    public override EncodedValue GetMetadata()
    {
        if (inner is OctetStringValue)
        {
            return new TaggedEncoder(true, 2, inner);
        }

        return new TaggedEncoder(true, 1, inner);
    }
}
/// <summary>
/// Flows the section's text across pages: each pass lays out what is left on one page, and the
/// remainder moves to the next page until layout reports it is finished or an event handler takes
/// over.
/// </summary>
internal sealed class TextFlowLayout : ShapeMeasurerBase
{
    private Paragraph2 paragraph;

    public LabelElement Section()
    {
        return Source() as LabelElement;
    }

    /// <summary>
    /// Selected handlers may adjust the bounds or claim the page before layout; Changed handlers
    /// see the placed region afterwards and may mark it handled or name the next page. The region
    /// built from the last state is returned.
    /// </summary>
    protected override PlacedItem MeasureCore(ElementLayout options)
    {
        if (options == null)
        {
            throw new System.ArgumentNullException("options");
        }

        // The paragraph layout is cloned so that spacing changes made by ApplyLineSpacing between
        // pages do not alter the section's own layout object.
        paragraph = Section().Layout() != null ? (Paragraph2)Section().Layout().Clone() : null;

        AhlProvider provider;
        PdfPage4 page = options.GetPaint();
        System.Drawing.RectangleF bounds = options.GetBounds();
        string text = Section().EncodedText();
        TextRegion result = null;
        LayoutState state = new LayoutState
        {
            element = page,
            text = text
        };

        bool done = false;
        while (!done)
        {
            // When a Selected handler claims the page, no layout runs and the loop ends with the
            // state of the previous pass, or with the initial state on the first page.
            bool handled = RaiseSelected(page, ref bounds);
            provider = null;
            if (!handled)
            {
                state = LayoutOnPage(text, page, bounds, options);
                provider = RaiseChanged(state);
                handled = provider != null && provider.IsHandled();
            }

            if (state.isDone || handled)
            {
                done = true;
            }
            else if (Section().allh)
            {
                // When allh is set, continuation stops after this page and the region covers only
                // what has been placed so far.
                result = CreateRegion(state);
                return result;
            }
            else
            {
                // Later pages start from the bounds that GetBounds gives for the options and carry
                // the leftover text; a page supplied through the Changed provider's state takes
                // precedence over the next sibling.
                bounds = GetBounds(options);
                text = state.text;
                page = provider == null || provider.GetState() == null ? NextSibling(page) : provider.GetState();
            }
        }
        result = CreateRegion(state);
        return result;
    }

    private TextRegion CreateRegion(LayoutState state)
    {
        return
            new TextRegion
            (
                state.element,
                state.bounds,
                state.text,
                state.clip
            );
    }

    /// <summary>
    /// Lays out the text on one page, draws it unless the fit rules forbid it, and records where it
    /// landed and what text remains.
    /// </summary>
    private LayoutState LayoutOnPage(string text, PdfPage4 page, System.Drawing.RectangleF bounds, ElementLayout options)
    {
        LayoutState state;

        if (text == null)
        {
            throw new System.ArgumentNullException("text");
        }
        if (page == null)
        {
            throw new System.ArgumentNullException("page");
        }
        if (options == null)
        {
            throw new System.ArgumentNullException("options");
        }

        state = new LayoutState
        {
            text = text,
            element = page
        };

        // A non-positive height means down to the bottom of the page; if the start point already
        // lies below the clip area, the height comes out negative and layout moves to the next
        // page with Y reset to 0.
        bounds = FitToPage(page, bounds);
        if (bounds.Height < 0f)
        {
            page = NextSibling(page);
            page.GetDocument().alpn().rvk();

            state.element = page;
            bounds = new System.Drawing.RectangleF(bounds.X, 0, bounds.Width, bounds.Height);
        }

        ParagraphLayout layout = new ParagraphLayout();
        TextLayout3 laidOut = layout.LayoutText(text, Section().Encoding(), paragraph, bounds, page.GetDisplaySize().Height);

        // laidOut.GetText holds the leftover text, so empty means everything fitted on this page.
        bool empty = laidOut.GetText() == null || laidOut.GetText().Length == 0;
        // With FitMode.FitElement the text is not drawn on the starting page unless all of it fits
        // there; an empty layout is never drawn.
        bool draw = !(options.GetTransform().aivz() == FitMode.FitElement &&
                      page == options.GetPaint() && !empty) && !laidOut.IsEmpty();
        if (draw)
        {
            PageCanvas canvas = page.GetCurrentRecord();
            if (Section().GetStyle() != null)
            {
                canvas.SetCurrentElement(Section().GetStyle());
            }
            canvas.DrawLayout(laidOut, Section().Encoding(), Section().Fill(), Section().EffectiveFormat(), bounds, paragraph);
            // The last laid-out line gives both the clip rectangle and the spacing rule for the
            // next page.
            ElementDescriptor last = laidOut.GetItems()[laidOut.GetItemCount() - 1];
            state.clip = canvas.ComputeLineBounds(laidOut.GetItemCount() - 1, laidOut, Section().Encoding(), bounds, paragraph);
            state.bounds = ComputeBounds(page, bounds, laidOut);
            state.text = laidOut.GetText();
            ApplyLineSpacing(last);
            // Clearing the current element stops the style from applying to later drawing on the
            // canvas.
            canvas.SetCurrentElement(null);
        }
        else
        {
            state.bounds = ComputeBounds(page, bounds, laidOut);
        }
        // Since && binds tighter than ||, the lines form separate alternatives; among them, layout
        // ends when no text remains, when FitElement has moved past the starting page, or when the
        // page mode is OnePage.
        state.isDone = empty ||
                       laidOut.IsEmpty() &&
                       options.GetTransform().aivz() != FitMode.FitElement &&
                       options.GetTransform().aivy() != PageMode.MultiplePages &&
                       draw ||
                       options.GetTransform().aivz() == FitMode.FitElement && page != options.GetPaint() ||
                       options.GetTransform().aivy() == PageMode.OnePage;
        return state;
    }

    private System.Drawing.RectangleF FitToPage(PdfPage4 page, System.Drawing.RectangleF bounds)
    {
        if (page == null)
        {
            throw new System.ArgumentNullException("page");
        }
        System.Drawing.SizeF clipSize = page.GetCurrentRecord().GetClipSize();
        // Keeps a positive height; otherwise stretches the height from bounds.Y to the bottom of
        // the clip area, so Y 100 with a clip height of 800 gives a height of 700.
        return (bounds.Height > 0) ? bounds : new System.Drawing.RectangleF(bounds.Location, new System.Drawing.SizeF(bounds.Width, clipSize.Height - bounds.Y));
    }

    /// <summary>
    /// Builds the rectangle actually used: the width from the bounds when positive, else the
    /// laid-out width, and always the laid-out height. Missing position parts come from the canvas
    /// text bounds, and top is then shifted by the vertical offset the canvas computes from the
    /// paragraph.
    /// </summary>
    private System.Drawing.RectangleF ComputeBounds(PdfPage4 page, System.Drawing.RectangleF bounds, TextLayout3 laidOut)
    {
        if (page == null)
        {
            throw new System.ArgumentNullException("page");
        }

        if (laidOut == null)
        {
            throw new System.ArgumentNullException("tables");
        }

        System.Drawing.SizeF size = laidOut.GetSize();
        float left = bounds.X;
        float top = bounds.Y;
        float width = (bounds.Width > 0) ? bounds.Width : size.Width;
        float height = size.Height;

        PageCanvas canvas = page.GetCurrentRecord();
        System.Drawing.RectangleF textBounds = canvas.ComputeTextBounds(size, bounds.X, bounds.Y, paragraph);

        if (bounds.Width <= 0)
        {
            left = textBounds.X;
        }

        if (bounds.Height <= 0)
        {
            top = textBounds.Y;
        }

        float offset = page.GetCurrentRecord().ComputeVerticalOffset(size.Height, bounds.Height, paragraph);
        top += offset;

        return new System.Drawing.RectangleF(left, top, width, height);
    }

    /// <summary>
    /// A provider is created only when Changed handlers exist; a null result counts as not handled,
    /// and MeasureCore then moves to the next sibling page.
    /// </summary>
    private AhlProvider RaiseChanged(LayoutState state)
    {
        AhlProvider provider = null;
        if (Section().HasChangedHandlers())
        {
            provider = new AhlProvider(CreateRegion(state));
            Section().OnChanged(provider);
        }
        return provider;
    }

    /// <summary>
    /// Handlers get the current bounds and page and may replace the bounds through the ref
    /// parameter even when they do not mark the event handled.
    /// </summary>
    private bool RaiseSelected(PdfPage4 page, ref System.Drawing.RectangleF bounds)
    {
        bool handled = false;
        if (Section().HasSelectedHandlers())
        {
            var args = new BoundedElement2(bounds, page);
            Section().OnSelected(args);
            handled = args.IsHandled();
            bounds = args.GetBounds();
        }
        return handled;
    }

    /// <summary>
    /// When bit 1 of the last line's anchor is set, the section's spacing is kept on the cloned
    /// paragraph for the following layout; otherwise spacing is set to 0.
    /// </summary>
    private void ApplyLineSpacing(ElementDescriptor descriptor)
    {
        if (paragraph != null)
        {
            paragraph.SetSpacing(((int)descriptor.GetAnchor() & 1) > 0 ? Section().Layout().GetSpacing() : 0);
        }
    }


    /// <summary>
    /// A value type, so each assignment in MeasureCore copies the page, bounds, remaining text and
    /// clip of a pass.
    /// </summary>
    private struct LayoutState
    {
        public PdfPage4 element;
        public System.Drawing.RectangleF bounds;
        public bool isDone;
        public string text;
        public System.Drawing.RectangleF clip;
    }
}

/// <summary>
/// Computes one output per component as start + x^exponent × (end − start), taking the starts from
/// the mean array and the ends from the sigma array.
/// </summary>
internal sealed class PowerCurveFunction : RangeMapper
{
    private ObjectArray2 scales;
    private ObjectArray2 offsets;
    private NumericValue exponent;
    private PropertyBag3 source;

    /// <summary>
    /// Missing entries fall back to mean [0], sigma [1] and exponent 2, which gives x² for a single
    /// component.
    /// </summary>
    public PowerCurveFunction(PropertyBag3 properties) : base(properties)
    {
        source = properties;
        scales = source.GetEntries().ContainsKey(new PdfName("mean")) ? source.GetEntries()[new PdfName("mean")] as ObjectArray2 : new ObjectArray2(new double[] { 0 });
        offsets = source.GetEntries().ContainsKey(new PdfName("sigma")) ? source.GetEntries()[new PdfName("sigma")] as ObjectArray2 : new ObjectArray2(new double[] { 1 });
        exponent = source.GetEntries().ContainsKey(new PdfName("exponent")) ? source.GetEntries()[new PdfName("exponent")] as NumericValue : new NumericValue(2d);
    }

    internal PropertyBag3 GetSource()
    {
        return source;
    }

    internal void SetSource(PropertyBag3 value)
    {
        source = value;
    }

    internal ObjectArray2 GetScales()
    {
        return scales;
    }

    internal void SetScales(ObjectArray2 value)
    {
        scales = value;
    }

    internal ObjectArray2 GetOffsets()
    {
        return offsets;
    }

    internal void SetOffsets(ObjectArray2 value)
    {
        offsets = value;
    }

    internal NumericValue GetExponent()
    {
        return exponent;
    }

    internal void SetExponent(NumericValue value)
    {
        exponent = value;
    }

    /// <summary>
    /// The number of outputs per input is the length of the mean array; the sigma array is indexed
    /// at the same positions and must be at least as long.
    /// </summary>
    internal int GetDimension()
    {
        return GetScales().GetCount();
    }

    /// <summary>
    /// Flattens the results input by input: with dimension 3 and two inputs the result has 6
    /// entries, and the second input's components sit at 3 to 5.
    /// </summary>
    protected override double[] __n71df7a205fa84117b9dbac0e(double[] input)
    {
        double[] result = new double[input.Length * GetDimension()];
        for (int i = 0; i < input.Length; i++)
        {
            double[] components = EvaluateComponents(input[i]);
            for (int d = 0; d < components.Length; d++)
            {
                result[i * GetDimension() + d] = components[d];
            }
        }
        return result;
    }

    private double[] EvaluateComponents(double value)
    {
        double[] result = new double[GetDimension()];
        for (int i = 0; i != result.Length; i++)
        {
            double start = ((NumericValue)GetScales()[i]).FloatValue();
            double end = ((NumericValue)GetOffsets()[i]).FloatValue();
            result[i] = Interpolate(start, end, value);
        }
        return result;
    }

    /// <summary>
    /// With start 0, end 1 and exponent 2, position 0.5 gives 0 + 0.25 × 1 = 0.25; position 0
    /// returns start and position 1 returns end for any positive exponent.
    /// </summary>
    private double Interpolate(double start, double end, double position)
    {
        double origin = start;
        double input = position;
        double sum = origin + System.Math.Pow(input, GetExponent().FloatValue()) * (end - start);
        return sum;
    }
}
