/// <summary>
/// Reads and writes an audio description kept in a property dictionary. One entry must be an
/// indirect reference to a nested stream dictionary, from which a name, bit depth, sample rate,
/// channel layout and codec are read into a WaveSource; a second entry holds a device role. The
/// constructor checks that reference and seeds the cached format. The getters re-read the
/// dictionary on every call, and the setters replace entries. Two channel selections are built
/// lazily and cached.
/// </summary>
internal sealed class AudioSourceStream : Annotation3
{
    private DocumentWriter2 writer;

    private WaveSource audioFormat;

    private PropertyBag3 dictionary;

    private AudioDeviceRole deviceType;

    private ShapeFormat shapeFormat;

    internal AudioSourceStream(PropertyBag3 dictionary, DocumentWriter2 writer, System.Drawing.RectangleF bounds)
        : base(dictionary, writer)
    {
        // The nested dictionary is found by unwrapping the indirect entry, and its name value is
        // then unwrapped too; a value that is not a TextValue gives null and sends construction
        // down the second path below.
        TextValue fileName = DocumentWriter2.UnwrapIndirect((DocumentWriter2.UnwrapIndirect(dictionary.GetValue(StringResolver.Decode(-75576315))) as PropertyBag3).GetValue(StringResolver.Decode(-75685771))) as TextValue;
        if (fileName != null)
        {
            string path = fileName.acky();
            // The entry must be held as a ValueReference rather than inline; a direct value makes
            // either path throw ArgumentNullException, even after a name was found.
            ValueReference reference = dictionary.GetValue(StringResolver.Decode(-75576315)) as ValueReference;
            if (reference == null)
            {
                throw new System.ArgumentNullException();
            }

            (reference.GetValue() as PdfStream2).GetBytes();
            this.dictionary = dictionary;
            this.writer = writer;
            // The cached field is seeded from the stored name, but GetAudioFormat rebuilds the
            // format from the dictionary and does not read this field.
            audioFormat = new WaveSource(path, true);
            return;
        }

        if (dictionary.GetValue(StringResolver.Decode(-75576315)) as ValueReference == null)
        {
            throw new System.ArgumentNullException();
        }

        this.dictionary = dictionary;
        this.writer = writer;
        audioFormat = new WaveSource();
    }

    /// <summary>
    /// Built once from the owner and properties and cached in a base-class field; the true flag is
    /// the only difference from GetPlaybackChannel.
    /// </summary>
    public SelectionSet GetCaptureChannel()
    {
        if (alnf == null)
        {
            alnf = new SelectionSet(GetOwner(), GetProperties(), true);
        }

        return alnf;
    }

    public SelectionSet GetPlaybackChannel()
    {
        if (alng == null)
        {
            alng = new SelectionSet(GetOwner(), GetProperties(), false);
        }

        return alng;
    }

    public WaveSource GetAudioFormat()
    {
        return LoadAudioFormat();
    }

    public void SetAudioFormat(WaveSource value)
    {
        audioFormat = value;
        // The old entry is removed before a new ValueReference wrapping the format is stored under
        // the same key, and MarkDirty records the change.
        GetProperties().Remove(StringResolver.Decode(-75576315));
        ValueReference reference = new ValueReference((ISource)audioFormat);
        GetProperties().SetEntry(StringResolver.Decode(-75576315), reference);
        GetProperties().MarkDirty();
    }

    public string GetDeviceName()
    {
        return ReadFileName();
    }

    public AudioDeviceRole GetDeviceType()
    {
        return ReadDeviceType();
    }

    public void SetDeviceType(AudioDeviceRole value)
    {
        deviceType = value;
        // Stores the enum member's name as text; ReadDeviceType later compares the stored name
        // against two fixed strings.
        GetProperties().SetKeyText(StringResolver.Decode(-75528125), deviceType.ToString());
    }

    private string ReadFileName()
    {
        string name = string.Empty;
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75576315)))
        {
            // The entry is resolved through writer.WriteObject and must yield a PropertyBag3; a
            // missing key or a non-text value leaves the result as an empty string.
            TextValue fileName = (writer.WriteObject(GetProperties().GetValue(StringResolver.Decode(-75576315))) as PropertyBag3).GetValue(StringResolver.Decode(-75685771)) as TextValue;
            if (fileName != null)
            {
                name = fileName.acky().ToString();
            }
        }

        return name;
    }

    private AudioDeviceRole ReadDeviceType()
    {
        // Speaker is the default when the key is absent; a present value that is not a PdfName
        // makes name null.
        AudioDeviceRole role = AudioDeviceRole.Speaker;
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75528125)))
        {
            PdfName name = GetProperties().GetValue(StringResolver.Decode(-75528125)) as PdfName;
            role = ParseDeviceType(name.GetName().ToString());
        }

        return role;
    }

    /// <summary>
    /// Only the first comparison changes the result; a match on the second string and any unknown
    /// string both give Speaker.
    /// </summary>
    private AudioDeviceRole ParseDeviceType(string value)
    {
        AudioDeviceRole role = AudioDeviceRole.Speaker;
        if (value == StringResolver.Decode(-75563952))
        {
            role = AudioDeviceRole.Mic;
        }
        else if (value == StringResolver.Decode(-75563922))
        {
            role = AudioDeviceRole.Speaker;
        }

        return role;
    }

    private WaveSource LoadAudioFormat()
    {
        // Starts from the stored name, which is empty when there is none; each optional key then
        // overrides one setting, and absent keys keep the WaveSource defaults.
        WaveSource format = new WaveSource(ReadFileName());
        if (GetProperties().ContainsKey2(StringResolver.Decode(-75576315)))
        {
            PropertyBag3 streamDictionary = writer.WriteObject(GetProperties().GetValue(StringResolver.Decode(-75576315))) as PropertyBag3;
            if (streamDictionary.ContainsKey2(StringResolver.Decode(-75685317)))
            {
                format.SetBitDepth((streamDictionary.GetValue(StringResolver.Decode(-75685317)) as NumericValue).IntValue());
            }

            if (streamDictionary.ContainsKey2(StringResolver.Decode(-75685821)))
            {
                format.SetSampleRate((streamDictionary.GetValue(StringResolver.Decode(-75685821)) as NumericValue).IntValue());
            }

            if (streamDictionary.ContainsKey2(StringResolver.Decode(-75684922)))
            {
                // A count of exactly 1 gives Mono; any other number, such as 2 or 0, gives Stereo.
                if ((streamDictionary.GetValue(StringResolver.Decode(-75684922)) as NumericValue).IntValue() == 1)
                {
                    format.SetChannelMode(ChannelLayout.Mono);
                }
                else
                {
                    format.SetChannelMode(ChannelLayout.Stereo);
                }
            }

            if (streamDictionary.ContainsKey2(StringResolver.Decode(-75684984)))
            {
                PdfName encoding = streamDictionary.GetValue(StringResolver.Decode(-75684984)) as PdfName;
                format.SetCodec(ParseEncoding(encoding.GetName().ToString()));
            }
        }

        return format;
    }

    private AudioEncoding ParseEncoding(string value)
    {
        // Raw is both the first match and the fallback, so an unrecognised encoding name also
        // yields Raw.
        AudioEncoding encoding = AudioEncoding.Raw;
        if (value == StringResolver.Decode(-75563912))
        {
            encoding = AudioEncoding.Raw;
        }
        else if (value == StringResolver.Decode(-75563914))
        {
            encoding = AudioEncoding.Signed;
        }
        else if (value == StringResolver.Decode(-75564029))
        {
            encoding = AudioEncoding.MuLaw;
        }
        else if (value == StringResolver.Decode(-75564001))
        {
            encoding = AudioEncoding.ALaw;
        }

        return encoding;
    }
}
