/*
 * Checks a document signature by reading the signed stream to its end and comparing bytes held
 * back at its tail against a value derived through the stream reader. TailBufferedStream keeps the
 * last 22 bytes it has read out of reach of callers, so earlier data can be consumed while the
 * tail stays available through igq. The constructor sets only source, so tailReader and
 * bufferedStream must be assigned before VerifySignature runs.
 */
using System;
using System.Diagnostics;
using System.IO;

internal abstract partial class SignedStreamReader
{
    public virtual System.IO.Stream GetStream()
    {
        return this.source.adfq();
    }

    public bool IsSigned()
    {
        return this.source is cej;
    }

    public bool VerifySignature()
    {
        if (!this.IsSigned())
        {
            throw new PipelineException(StringTable.qdu(-1703238515));
        }
        // bufferedStream must be a dcq or the cast throws InvalidCastException; it is read to its
        // end before the tail is taken and ztc is called.
        var profObject = (dcq)this.bufferedStream;
        while (this.bufferedStream.ReadByte() >= 0)
        {
            /* skip to end of stream */
        }

        var bytes = this.tailReader.igq();
        var hexSign = profObject.ztc();
        // The first two tail bytes go into hexSign, and the result of qdj is compared with the
        // tail bytes that follow, so a 20-byte result is checked against tail bytes 2 through 21.
        hexSign.ewf(bytes, 0, 2);
        var signBytes = HashUtilities.qdj(hexSign);

        var encoded = new byte[signBytes.Length];
        Array.Copy(bytes, 2, encoded, 0, encoded.Length);

        return ArrayUtil.ump(signBytes, encoded);
    }

    internal HeaderBase source;
    internal SignedStreamReader.TailBufferedStream tailReader;
    internal System.IO.Stream bufferedStream;

    internal SignedStreamReader(HeaderBase pdfSigField)
    {
        this.source = pdfSigField;
    }

    internal sealed partial class TailBufferedStream: ads
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private readonly System.IO.Stream inner;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int position;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int limit;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private readonly byte[] buffer = new byte[512];

        /// <summary>
        /// If the first read returns fewer than 22 bytes, EndOfStreamException is thrown. With 100
        /// bytes read, limit is 78, so bytes 0 to 77 are readable and 22 stay back.
        /// </summary>
        internal TailBufferedStream(System.IO.Stream doc)
        {
            var num = StreamReader.fnj(doc, this.buffer, 0, this.buffer.Length);
            if (num < 22)
            {
                throw new EndOfStreamException();
            }
            this.inner = doc;
            this.position = 0;
            this.limit = num - 22;
        }

        public override int ReadByte()
        {
            if (this.position < this.limit)
            {
                return this.buffer[this.position++];
            }
            // At the limit, igp is asked for more, and a result below 1 means end of stream.
            if (this.igp() < 1)
            {
                return -1;
            }
            return this.buffer[this.position++];
        }

        public override int Read(byte[] buffer, int offset, int count)
        {
            var num = this.limit - this.position;
            var num2 = offset;
            // Copies what is available, refills through igp and repeats; on a failed refill it
            // returns the count copied so far.
            while (count > num)
            {
                Array.Copy(this.buffer, this.position, buffer, num2, num);
                this.position += num;
                num2 += num;
                count -= num;
                if ((num = this.igp()) < 1)
                {
                    return num2 - offset;
                }
            }
            Array.Copy(this.buffer, this.position, buffer, num2, count);
            this.position += count;
            return num2 + count - offset;
        }
    }
}
