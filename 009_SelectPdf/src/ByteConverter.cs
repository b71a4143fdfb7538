/*
 * Converts between integers and short byte sequences. The readers copy up to four bytes from a
 * buffer, and ToInt32 combines them with the most significant byte first, while WriteInt32 writes
 * the low byte first. ToInt32 and the guarded readers return -1 for input they reject.
 */
using System.Collections.Generic;

internal static class ByteConverter
{
    public static char ToChar(int value)
    {
        // Keeps only the low 16 bits, so 65601 becomes 'A'.
        return (char)(ushort)value;
    }

    /// <summary>
    /// Throws if position plus length runs past the end of bytes; more than four bytes makes
    /// ToInt32 return -1.
    /// </summary>
    public static int ReadInt32At(byte[] bytes, int position, int length)
    {
        byte[] array = new byte[length];
        for (int i = 0; i < length; i++)
        {
            array[i] = bytes[position + i];
        }
        return ToInt32(array);
    }

    /// <summary>
    /// {0x01,0x02,0x03} is padded to {0,1,2,3}, and the result grows to 1, 258 and then 66051 as
    /// each byte is shifted in. Null input or more than four bytes gives -1, and an empty array
    /// gives 0.
    /// </summary>
    public static int ToInt32(byte[] bytes)
    {
        bytes = PadToEvenLength(bytes);
        if (bytes == null)
        {
            return -1;
        }
        int result = 0;
        int num = bytes.Length;
        for (int i = 0; i < num; i++)
        {
            result |= ((num <= i) ? 0 : (bytes[i] & 0xFF));
            if (i < num - 1)
            {
                // Skipped after the last byte, so that byte stays in the lowest eight bits.
                result <<= 8;
            }
        }
        return result;
    }

    private static byte[] PadToEvenLength(byte[] paramArrayOfByte)
    {
        if (paramArrayOfByte == null || paramArrayOfByte.Length > 4)
        {
            return null;
        }
        if (paramArrayOfByte.Length == 0)
        {
            return paramArrayOfByte;
        }
        int num = paramArrayOfByte.Length;
        int num2 = (num / 2 + num % 2) * 2;
        byte[] array = new byte[num2];

        // Odd lengths 1 and 3 get a leading zero to reach 2 or 4 bytes, which leaves the
        // big-endian value unchanged.
        if (num == 1)
        {
            array[0] = 0;
            array[1] = paramArrayOfByte[0];
        }
        else if (num2 == 2)
        {
            array[0] = paramArrayOfByte[0];
            array[1] = paramArrayOfByte[1];
        }
        else if (num == 3)
        {
            array[0] = 0;
            array[1] = paramArrayOfByte[0];
            array[2] = paramArrayOfByte[1];
            array[3] = paramArrayOfByte[2];
        }
        else
        {
            array[0] = paramArrayOfByte[0];
            array[1] = paramArrayOfByte[1];
            array[2] = paramArrayOfByte[2];
            array[3] = paramArrayOfByte[3];
        }
        return array;
    }

    /// <summary>
    /// Bytes past the end are prepended as zeros, so reading two bytes at the last position,
    /// holding 0xAB, gives {0, 0xAB}, which is 171.
    /// </summary>
    public static int ReadInt32Padded(byte[] bytes, int position, int length)
    {
        if (bytes.Length <= position)
        {
            return -1;
        }
        List<byte> list = new List<byte>();
        for (int i = 0; i < length; i++)
        {
            if (position + i < bytes.Length)
            {
                list.Add(bytes[position + i]);
            }
            else
            {
                list.Insert(0, 0);
            }
        }
        return ToInt32(list.ToArray());
    }

    public static int ReadInt32Bounded(byte[] bytes, int position, int length)
    {
        // Rejects any position with fewer than four bytes left, so a 10-byte buffer accepts
        // positions 0 to 6.
        if (bytes.Length - 3 <= position)
        {
            return -1;
        }
        List<byte> list = new List<byte>();
        for (int i = 0; i < length; i++)
        {
            if (position + i < bytes.Length)
            {
                list.Add(bytes[position + i]);
            }
            else
            {
                list.Insert(0, 0);
            }
        }
        return ToInt32(list.ToArray());
    }

    /// <summary>
    /// Compacts the caller's array in place, with num as the write index. For bytes 0, 9, 10, 12,
    /// 13 and 32, num is decremented and then re-incremented, so it stays put. {0x20,'A',0x0A,'B'}
    /// ends with num at 2.
    /// </summary>
    public static byte[] TrimWhitespace(byte[] paramArrayOfByte)
    {
        int length = paramArrayOfByte.Length;
        int num = 0;
        for (int i = 0; i < length; i++)
        {
            byte b = paramArrayOfByte[i];
            switch (b)
            {
                case 0:
                case 9:
                case 10:
                case 12:
                case 13:
                case 32:
                    num--;
                    break;
                default:
                    if (i != num)
                    {
                        paramArrayOfByte[num] = paramArrayOfByte[i];
                    }
                    break;
            }
            num++;
        }
        // A new array is returned only when something was removed; otherwise the caller gets back
        // the same array.
        if (num < length)
        {
            byte[] array = paramArrayOfByte;
            paramArrayOfByte = new byte[num];
            for (int j = 0; j < num; j++)
            {
                paramArrayOfByte[j] = array[j];
            }
        }
        return paramArrayOfByte;
    }

    /// <summary>
    /// Writes exactly buffer.Length bytes, so 0x01020304 becomes 04 03 02 01. A shorter buffer gets
    /// only the low bytes, and one longer than four throws.
    /// </summary>
    public static void WriteInt32(int value, byte[] buffer)
    {
        byte[] array = new byte[4]
        {
            (byte)value,
            (byte)(value >> 8),
            (byte)(value >> 16),
            (byte)(value >> 24)
        };
        for (int i = 0; i < buffer.Length; i++)
        {
            buffer[i] = array[i];
        }
    }
}
