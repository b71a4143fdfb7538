/// <summary>
/// Sound source backed by a file on disk, whose settings are mirrored into a PDF stream.
/// Construction stores the full path and the sample rate as stream entries and hooks the stream's
/// changing event, so the file's bytes are read into the stream content each time that event fires.
/// Each setter writes its entry only when the value changes, and Provide returns that same stream
/// instance.
/// </summary>
internal sealed class WaveSource : ISource
{
    private AudioEncoding codec;
    /// <summary>
    /// Of these defaults, only the sample rate is written by the constructors. Bit depth, codec and
    /// channel entries appear only after a setter changes the value, so SetBitDepth(8) on a new
    /// source writes nothing.
    /// </summary>
    private int sampleRate = 22050;
    private ChannelLayout channelMode = ChannelLayout.Mono;
    private int bitDepth = 8;
    private string filePath = string.Empty;
    private PdfStream2 stream = new PdfStream2();

    public WaveSource( string path )
    {
        if ( path == null )
        {
            throw new System.ArgumentNullException( StringResolver.Decode( -75564899 ) );
        }
        FileReader.CheckAccess( path );
        SetFilePath( path );
        stream.SetText( StringResolver.Decode( -75685771 ), path );
        stream.SetEntry( StringResolver.Decode( -75685821 ), ( PdfObject2 )new NumericValue( sampleRate ) );
        stream.AddChangingHandler( new FrameHandler( OnStreamChanging ) );
    }

    /// <summary>
    /// Same as the public constructor, but without the FileReader.CheckAccess call.
    /// </summary>
    internal WaveSource( string path, bool skipCheck )
    {
        if ( path == null )
        {
            throw new System.ArgumentNullException( StringResolver.Decode( -75564888 ) );
        }
        SetFilePath( path );
        stream.SetText( StringResolver.Decode( -75685771 ), path );
        stream.SetEntry( StringResolver.Decode( -75685821 ), ( PdfObject2 )new NumericValue( sampleRate ) );
        stream.AddChangingHandler( new FrameHandler( OnStreamChanging ) );
    }

    /// <summary>
    /// Leaves the path empty and writes no path entry. Load needs SetFilePath first, because
    /// opening an empty path makes FileStream throw.
    /// </summary>
    internal WaveSource()
    {
        stream.SetEntry( StringResolver.Decode( -75685821 ), ( PdfObject2 )new NumericValue( sampleRate ) );
        stream.AddChangingHandler( new FrameHandler( OnStreamChanging ) );
    }

    public int SampleRate()
    {
        return sampleRate;
    }

    public void SetSampleRate( int value )
    {
        if ( sampleRate != value )
        {
            sampleRate = value;
            stream.SetInt( StringResolver.Decode( -75685821 ), sampleRate );
        }
    }

    public int BitDepth()
    {
        return bitDepth;
    }

    public void SetBitDepth( int value )
    {
        if ( bitDepth != value )
        {
            bitDepth = value;
            stream.SetInt( StringResolver.Decode( -75685317 ), bitDepth );
        }
    }

    public AudioEncoding GetCodec()
    {
        return codec;
    }

    public void SetCodec( AudioEncoding value )
    {
        if ( codec != value )
        {
            codec = value;
            // The codec entry holds the enum member's name, whereas SetChannelMode stores the
            // enum's integer value.
            stream.SetKeyText( StringResolver.Decode( -75684984 ), codec.ToString() );
        }
    }

    public ChannelLayout ChannelMode()
    {
        return channelMode;
    }

    public void SetChannelMode( ChannelLayout value )
    {
        if ( channelMode != value )
        {
            channelMode = value;
            stream.SetInt( StringResolver.Decode( -75684922 ), ( int )channelMode );
        }
    }

    public string FilePath()
    {
        return filePath;
    }

    public void SetFilePath( string path )
    {
        if ( path == null )
        {
            throw new System.ArgumentNullException( StringResolver.Decode( -75573786 ) );
        }
        if ( path.Length == 0 )
        {
            throw new System.ArgumentException( StringResolver.Decode( -75573947 ) );
        }
        // A relative path is resolved against the current directory at the time of this call, so
        // later directory changes do not alter what Load opens.
        filePath = System.IO.Path.GetFullPath( path );
    }

    private void OnStreamChanging( object sender, ContextEventArgs2 args )
    {
        Load();
    }

    protected void Load()
    {
        System.IO.FileStream file = new System.IO.FileStream( FilePath(), System.IO.FileMode.Open, System.IO.FileAccess.Read );
        try
        {
            byte[] data = PdfStream2.ReadUnicodeBytes( ( System.IO.Stream )file );
            // The content is cleared first so that each reload replaces the previous bytes instead
            // of appending to them.
            stream.ClearContent();
            stream.GetStream().Write( data, 0, data.Length );
        }
        finally
        {
            ((System.IDisposable)file).Dispose();
        }
    }

    PdfObject2 ISource.Provide()
    {
        return stream;
    }
}
