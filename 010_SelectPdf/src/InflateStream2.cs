/// <summary>
/// Read-only stream that inflates compressed bytes pulled on demand from a wrapped stream. It
/// refills a fixed input buffer only when the inflater has used up all its input, and it disposes
/// the wrapped stream along with itself.
/// </summary>
internal sealed class InflateStream2 : System.IO.Stream {
    [System.Diagnostics.DebuggerBrowsable( System.Diagnostics.DebuggerBrowsableState.Never )]
    protected System.IO.Stream InnerStream = null;

    [System.Diagnostics.DebuggerBrowsable( System.Diagnostics.DebuggerBrowsableState.Never )]
    protected int FlushMode = 0;

    [System.Diagnostics.DebuggerBrowsable( System.Diagnostics.DebuggerBrowsableState.Never )]
    protected DeflateStream Inflater = new DeflateStream();

    /// <summary>
    /// Holds compressed input; its length must match the 4192 bytes requested when it is refilled
    /// in Read.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable( System.Diagnostics.DebuggerBrowsableState.Never )]
    protected byte[] ReadBuffer = new byte[4192];

    /// <summary>
    /// Set once the wrapped stream returns no more bytes, so Read stops refilling and treats a call
    /// that produces no output as end of data.
    /// </summary>
    [System.Diagnostics.DebuggerBrowsable( System.Diagnostics.DebuggerBrowsableState.Never )]
    private bool inputExhausted = false;

    [System.Diagnostics.DebuggerBrowsable( System.Diagnostics.DebuggerBrowsableState.Never )]
    private byte[] singleByte = new byte[1];

    public InflateStream2( System.IO.Stream stream, bool noWrap )
    {
        InnerStream = stream;
        Inflater.InitInflateNoWrap( noWrap );
        Inflater.InputBuffer = ReadBuffer;
        Inflater.InputOffset = 0;
        // The input starts empty, so the first Read fills the buffer before inflating.
        Inflater.AvailableInput = 0;
    }

    public override bool CanRead
    {
        get
        {
            return true;
        }
    }

    public override bool CanSeek
    {
        get
        {
            return false;
        }
    }

    public override bool CanWrite
    {
        get
        {
            return false;
        }
    }

    public override long Length
    {
        get
        {
            return 0L;
        }
    }

    public override long Position
    {
        get
        {
            return 0L;
        }
        set
        {
        }
    }

    public override void Write( byte[] buffer, int offset, int count )
    {
    }

    public override long Seek( long offset, System.IO.SeekOrigin origin )
    {
        return 0L;
    }

    public override void SetLength( long value )
    {
    }

    /// <summary>
    /// Keeps inflating into the caller's buffer until at least one byte is produced. Status 0 means
    /// continue, status 1 is treated as the end of the data, and any other status raises
    /// IOException with the inflater's message. For example, if count is 100 and one pass leaves
    /// AvailableOutput at 40, the loop stops and Read returns 60.
    /// </summary>
    public override int Read( byte[] buffer, int offset, int count )
    {
        if( count == 0 )
        {
            return 0;
        }
        Inflater.OutputBuffer = buffer;
        Inflater.OutputOffset = offset;
        Inflater.AvailableOutput = count;
        int status;
        do
        {
            // Input is reloaded only when the inflater has used all of it, so bytes still waiting
            // in the buffer are never overwritten.
            if( Inflater.AvailableInput == 0 && !inputExhausted )
            {
                Inflater.InputOffset = 0;
                Inflater.AvailableInput = InnerStream.Read( ReadBuffer, 0, 4192 );
                // A result of 0 or a negative number from the wrapped stream is recorded as
                // exhausted input instead of being stored as an input count.
                if( Inflater.AvailableInput <= 0 )
                {
                    Inflater.AvailableInput = 0;
                    inputExhausted = true;
                }
            }
            status = Inflater.Inflate( FlushMode );
            if( status != 0 && status != 1 )
            {
                throw new System.IO.IOException( StringTable.qdu( -1703357736 ) + Inflater.Message );
            }
            // Read returns 0, the end-of-stream value, only when no output was written and either
            // there is no more input or the inflater reported status 1.
            if( inputExhausted || status == 1 )
            {
                if( Inflater.AvailableOutput == count )
                {
                    return 0;
                }
            }
        } while( Inflater.AvailableOutput == count && status == 0 );
        return count - Inflater.AvailableOutput;
    }

    public override void Flush()
    {
        InnerStream.Flush();
    }

    public override void WriteByte( byte value )
    {
    }

    /// <summary>
    /// Closing this stream also disposes the stream it wraps.
    /// </summary>
    protected override void Dispose( bool disposing )
    {
        if( disposing )
        {
            InnerStream.Dispose();
        }
        base.Dispose( disposing );
    }

    /// <summary>
    /// Uses the one-byte array so that no new buffer is made for each call; it gives -1 at the end
    /// of the data, otherwise 0 to 255.
    /// </summary>
    public override int ReadByte()
    {
        if( Read( singleByte, 0, 1 ) <= 0 )
        {
            return -1;
        }
        return singleByte[0] & 255;
    }
}
