/*
 * Describes a sound action whose audio comes from a named file, along with its sampling rate, bit
 * depth, channel layout, encoding and pan. Setters keep these values, and the title setter creates
 * the loader that reads the file. When Open is called with a writer, PrepareEntries first stores
 * the action kind and pan as keyed entries. It then adds the stream settings to the loader and
 * stores the loader, wrapped, under its own key, all before the base class writes.
 */
using System;
using System.Diagnostics;

internal sealed class AudioStream : ActionBase, eqd, ActionReference
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int pan = 1;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int sampleRate = 22050;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int bitDepth = 8;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private ChannelLayout2 channelMode = ChannelLayout2.Mono;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private string title;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private SampleFormat codec;

    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private BigEndianTextLoader soundStream;

    /// <summary>
    /// A null file name throws, so every instance starts with a title. A non-empty title also
    /// creates a sound stream loader.
    /// </summary>
    public AudioStream(string fileName)
    {
        if (fileName == null)
        {
            throw new Exception(StringResolver.Decode(-75894641));
        }
        Title(fileName);
    }

    [System.Runtime.CompilerServices.SpecialName]
    public override ActionKind Kind()
    {
        return ActionKind.Sound;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public int SampleRate()
    {
        return sampleRate;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public void SampleRate(int value)
    {
        if (sampleRate != value)
        {
            sampleRate = value;
        }
    }

    [System.Runtime.CompilerServices.SpecialName]
    public int BitDepth()
    {
        return bitDepth;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public void BitDepth(int value)
    {
        if (bitDepth != value)
        {
            bitDepth = value;
        }
    }

    [System.Runtime.CompilerServices.SpecialName]
    public ChannelLayout2 ChannelMode()
    {
        return channelMode;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public void ChannelMode(ChannelLayout2 value)
    {
        if (channelMode != value)
        {
            channelMode = value;
        }
    }

    [System.Runtime.CompilerServices.SpecialName]
    public SampleFormat Codec()
    {
        return codec;
    }

    [System.Runtime.CompilerServices.SpecialName]
    public void Codec(SampleFormat value)
    {
        if (codec != value)
        {
            codec = value;
        }
    }

    [System.Runtime.CompilerServices.SpecialName]
    public string Title()
    {
        return title;
    }

    /// <summary>
    /// A new BigEndianTextLoader is built for each changed non-empty title. Setting an empty string
    /// keeps whatever loader already exists.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    public void Title(string value)
    {
        if (title != value)
        {
            title = value;
            if (title != string.Empty)
            {
                soundStream = new BigEndianTextLoader(title);
            }
        }
    }

    [System.Runtime.CompilerServices.SpecialName]
    public int Pan()
    {
        return pan;
    }

    /// <summary>
    /// Out-of-range values are clamped: Pan(5) stores 1 and Pan(-3) stores -1. Setting the current
    /// value skips the checks.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    public void Pan(int value)
    {
        if (pan != value)
        {
            pan = value;
            if (pan > 1)
            {
                pan = 1;
            }
            if (pan < -1)
            {
                pan = -1;
            }
        }
    }

    public override void Open(CompressingWriter writer)
    {
        if (writer == null)
        {
            throw new Exception(StringResolver.Decode(-75917539));
        }
        // The keyed entries are filled before base.Open runs, so they are already in place when
        // the base class uses the writer.
        PrepareEntries();
        base.Open(writer);
    }

    private void PrepareEntries()
    {
        WriteKind();
        WritePan();
        WriteStreamInfo();
    }

    private void WritePan()
    {
        ObjectUri key = ToKey(StringResolver.Decode(-75564878));
        FixedValue value = new FixedValue(pan);
        SetKeyed(key, value);
    }

    private void WriteStreamInfo()
    {
        FixedValue rate = new FixedValue(SampleRate());
        FixedValue bits = new FixedValue(BitDepth());
        // The channel layout is written as its underlying integer value, while the codec below is
        // written as a name through EnumToName.
        FixedValue channels = new FixedValue((int)ChannelMode());
        ObjectUri encoding = new ObjectUri(DrawingHelpers.EnumToName(Codec()));
        // The rate, channels, bits and encoding are added as named items on the loader itself, not
        // on this action, so they travel with the audio data.
        if (soundStream == null)
        {
            return;
        }
        soundStream.AddNamedItem(StringResolver.Decode(-75685821), rate);
        soundStream.AddNamedItem(StringResolver.Decode(-75684922), channels);
        soundStream.AddNamedItem(StringResolver.Decode(-75685317), bits);
        soundStream.AddNamedItem(StringResolver.Decode(-75684984), encoding);
        ObjectUri streamKey = ToKey(StringResolver.Decode(-75576315));
        // The loader, carrying those items, is wrapped and stored as a single keyed entry.
        WrappedSource source = new WrappedSource(soundStream);
        SetKeyed(streamKey, source);
    }

    private void WriteKind()
    {
        ObjectUri key = ToKey(StringResolver.Decode(-75685778));
        ObjectUri value = new ObjectUri(DrawingHelpers.EnumToName(Kind()));
        SetKeyed(key, value);
    }
}
