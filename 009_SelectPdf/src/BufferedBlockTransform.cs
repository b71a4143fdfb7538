/*
 * Adapts a fixed-block IStreamCodec to arbitrary-length input by collecting bytes in a one-block
 * buffer and passing each full block to the codec. The output size helpers round to whole blocks.
 * Several methods hand out adts instead of a new array when nothing is produced. Final calls
 * (GetBuffer, EncodeAt) process whatever partial block remains and then reset both the buffer and
 * the inner codec. SetFlag must be called before encoding so that the inner codec is initialized.
 */
using System;

internal class BufferedBlockTransform : BufferWriter2
{
    /// <summary>
    /// Sized to the codec's block length in the constructor. Holds the bytes of the current, not
    /// yet processed block.
    /// </summary>
    internal byte[] buffer;

    internal int bufferCount;

    internal bool isFinalBlock;

    internal IStreamCodec inner;

    internal BufferedBlockTransform(IStreamCodec blockCipher)
    {
        if (blockCipher == null)
        {
            throw new ArgumentNullException("blockCipher");
        }
        inner = blockCipher;
        buffer = new byte[blockCipher.GetLength()];
        bufferCount = 0;
    }

    public override string ReadToken()
    {
        return inner.__n18e562efd433bfdec2317009();
    }

    public override void SetFlag(bool forEncryption, ByteSource2 parameters)
    {
        // Stores the forEncryption flag, clears any pending bytes, and only then initializes the
        // inner codec.
        isFinalBlock = forEncryption;
        Reset();
        inner.__n18e562efd433bfdec2317009(forEncryption, parameters);
    }

    public override int __nf6d2e743fc917c105eeedfee()
    {
        return inner.GetLength();
    }

    public override int __nf6d2e743fc917c105eeedfee(int length)
    {
        // Output size rounded down to whole blocks. Example: block 16, 5 bytes pending, 30 new
        // bytes gives 35 % 16 = 3, so 32.
        int remainder = (bufferCount + length) % buffer.Length;
        return bufferCount + length - remainder;
    }

    /// <summary>
    /// Upper bound for a final call: every pending byte plus the new ones may come out.
    /// </summary>
    public override int Encode(int length)
    {
        return length + bufferCount;
    }

    public override int EncodeInto(byte input, byte[] output, int outputOffset)
    {
        byte[] target = buffer;
        int index = bufferCount;
        int next = index + 1;
        target[index] = input;
        bufferCount = next;
        // A block is emitted only when the buffer becomes exactly full. The output room check runs
        // after the byte is stored, so a failed check leaves the buffer full.
        if (bufferCount == buffer.Length)
        {
            if (outputOffset + buffer.Length <= output.Length)
            {
                bufferCount = 0;
                return inner.__n18e562efd433bfdec2317009(buffer, 0, output, outputOffset);
            }
            throw new Exception("Output buffer too short");
        }
        return 0;
    }

    public override byte[] EncodeByte(byte input)
    {
        int outputSize = __nf6d2e743fc917c105eeedfee(1);
        // When less than a whole block is ready, no array is allocated and null is returned.
        byte[] output = outputSize > 0 ? new byte[outputSize] : null;
        int written = EncodeInto(input, output, 0);
        if (outputSize > 0)
        {
            if (written < outputSize)
            {
                byte[] trimmed = new byte[written];
                Array.Copy(output, 0, trimmed, 0, written);
                output = trimmed;
            }
        }
        return output;
    }

    public override byte[] EncodeRange(byte[] input, int inputOffset, int length)
    {
        if (input == null)
        {
            throw new ArgumentNullException("input");
        }
        // Empty or negative lengths return null before any state changes.
        if (length < 1)
        {
            return null;
        }
        int outputSize = __nf6d2e743fc917c105eeedfee(length);
        byte[] output = outputSize > 0 ? new byte[outputSize] : null;
        int written = EncodeIntoBufferRange(input, inputOffset, length, output, 0);
        if (outputSize > 0)
        {
            if (written < outputSize)
            {
                byte[] trimmed = new byte[written];
                Array.Copy(output, 0, trimmed, 0, written);
                output = trimmed;
            }
        }
        return output;
    }

    public override int EncodeIntoBufferRange(byte[] input, int inputOffset, int length, byte[] output, int outputOffset)
    {
        if (length < 1)
        {
            return 0;
        }
        int blockSize = __nf6d2e743fc917c105eeedfee();
        int outputSize = __nf6d2e743fc917c105eeedfee(length);
        if (outputSize > 0 && (output == null || outputOffset + outputSize > output.Length))
        {
            throw new Exception("Output buffer too short");
        }
        int written = 0;
        // Example with block 16, 5 pending and 30 input bytes: the gap of 11 fills the buffer,
        // which is emitted; 19 bytes remain, so one block goes straight from input to output; the
        // last 3 bytes are buffered. That is 32 bytes written if each codec call returns 16.
        int gap = buffer.Length - bufferCount;
        if (length > gap)
        {
            Array.Copy(input, inputOffset, buffer, bufferCount, gap);
            written += inner.__n18e562efd433bfdec2317009(buffer, 0, output, outputOffset);
            bufferCount = 0;
            length -= gap;
            inputOffset += gap;
            while (length > buffer.Length)
            {
                written += inner.__n18e562efd433bfdec2317009(input, inputOffset, output, (outputOffset + written));
                length -= blockSize;
                inputOffset += blockSize;
            }
        }
        // Any remainder shorter than a full block waits in the buffer for later input or a final
        // call.
        Array.Copy(input, inputOffset, buffer, bufferCount, length);
        bufferCount += length;
        if (bufferCount == buffer.Length)
        {
            written += inner.__n18e562efd433bfdec2317009(buffer, 0, output, (outputOffset + written));
            bufferCount = 0;
        }
        return written;
    }

    public override byte[] GetBuffer()
    {
        // Returned as is when no bytes are pending. In that case the state is still reset.
        byte[] result = adts;
        int outputSize = Encode(0);
        if (outputSize > 0)
        {
            result = new byte[outputSize];
            int written = EncodeAt(result, 0);
            if (written < result.Length)
            {
                byte[] trimmed = new byte[written];
                Array.Copy(result, 0, trimmed, 0, written);
                result = trimmed;
            }
        }
        else
        {
            Reset();
        }
        return result;
    }

    public override byte[] __nf6d2e743fc917c105eeedfee(byte[] input, int inputOffset, int length)
    {
        if (input == null)
        {
            throw new ArgumentNullException("input");
        }
        // Room for all input plus pending bytes. The input is encoded first, then EncodeAt
        // processes the partial tail and resets.
        int outputSize = Encode(length);
        byte[] output = adts;
        if (outputSize > 0)
        {
            output = new byte[outputSize];
            int written = length > 0 ? EncodeIntoBufferRange(input, inputOffset, length, output, 0) : 0;
            written += EncodeAt(output, written);
            if (written < output.Length)
            {
                byte[] trimmed = new byte[written];
                Array.Copy(output, 0, trimmed, 0, written);
                output = trimmed;
            }
        }
        else
        {
            Reset();
        }
        return output;
    }

    public override int EncodeAt(byte[] output, int outputOffset)
    {
        try
        {
            // The partial block is processed in place across the full buffer, then only
            // bufferCount bytes are copied out. With nothing pending, zero is returned.
            if (bufferCount != 0)
            {
                inner.__n18e562efd433bfdec2317009(buffer, 0, buffer, 0);
                Array.Copy(buffer, 0, output, outputOffset, bufferCount);
            }
            return bufferCount;
        }
        finally
        {
            // Runs even if the codec throws, so a failed final call never leaves stale bytes or
            // codec state.
            Reset();
        }
    }

    public override void Reset()
    {
        // Zeroes the buffer so earlier data does not linger, and resets the inner codec to match.
        Array.Clear(buffer, 0, buffer.Length);
        bufferCount = 0;
        inner.Reset();
    }
}
