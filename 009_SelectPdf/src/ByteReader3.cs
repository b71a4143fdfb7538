/*
 * Reads values from a byte array at a cursor that every read advances, placing the most
 * significant byte first. The 16- and 32-bit readers reuse _shortBuffer and _intBuffer and fill
 * them back to front, so that BitConverter on a little-endian machine yields the big-endian value.
 * ReadFixed and ReadF2Dot14 build fixed-point numbers on top of ReadInt16 and ReadUInt16.
 */
using System;
using System.Text;

#region sealed class ByteReader3
/// <summary>
/// This class reads big-endian values from a byte buffer.
/// </summary>
internal sealed class ByteReader3
{
    #region Member variable declaration
    private byte[] _buffer;
    private int _position;
    private byte[] _shortBuffer = new byte[2];
    private byte[] _intBuffer = new byte[4];
    #endregion

    #region Constructors and Destructors
    public ByteReader3(byte[] buffer, int position)
    {
        _buffer = buffer;
        _position = position;
    }

    /// <summary>
    /// Leaves the cursor at 0, the default for _position.
    /// </summary>
    public ByteReader3(byte[] buffer)
    {
        _buffer = buffer;
    }
    #endregion

    #region Public methods
    public int GetPosition()
    {
        return _position;
    }

    public void SetPosition(int position)
    {
        _position = position;
    }

    public byte[] GetBuffer()
    {
        return _buffer;
    }

    public void SetBuffer(byte[] buffer)
    {
        _buffer = buffer;
    }

    /// <summary>
    /// Has no bounds check, so reading past the end throws IndexOutOfRangeException.
    /// </summary>
    public byte ReadByte()
    {
        byte value = GetBuffer()[GetPosition()];
        SetPosition(GetPosition() + 1);
        return value;
    }

    /// <summary>
    /// Bytes past the end count as 0, but the cursor still moves four places. Example: 01 02 03 04
    /// gives 0x01020304, which is 16909060.
    /// </summary>
    public int ReadInt32BigEndian()
    {
        int result = 0;
        int value = 0;
        for (int i = 0; i < 4; i++)
        {
            if (GetPosition() < GetBuffer().Length)
            {
                value = GetBuffer()[GetPosition()] & 255;
            }
            else
            {
                value = 0;
            }
            result += value << 8 * (3 - i);
            SetPosition(GetPosition() + 1);
        }
        return result;
    }

    public long ReadInt64BigEndian()
    {
        long result = 0;
        int value = 0;
        for (int i = 0; i < 8; i++)
        {
            value = GetBuffer()[GetPosition()];
            if (value < 0)
            {
                value = 256 + value;
            }
            result += (long)value << 8 * (7 - i);
            SetPosition(GetPosition() + 1);
        }
        return result;
    }

    /// <summary>
    /// Maps each of four bytes to the char with the same code, so the tag is always four characters
    /// long.
    /// </summary>
    public string ReadTag()
    {
        StringBuilder tag = new StringBuilder();
        for (int i = 0; i < 4; i++)
        {
            tag.Append((char)GetBuffer()[GetPosition()]);
            SetPosition(GetPosition() + 1);
        }
        return tag.ToString();
    }

    /// <summary>
    /// Example: bytes 12 34 give 0x1234, which is 4660.
    /// </summary>
    public int ReadInt16BigEndian()
    {
        int result = 0;
        for (int i = 0; i < 2; i++)
        {
            if (GetBuffer().Length != 0)
            {
                int value = GetBuffer()[GetPosition()] & 255;
                result += value << 8 * (1 - i);
            }
            SetPosition(GetPosition() + 1);
        }
        return result;
    }

    public ushort ReadUInt16()
    {
        _shortBuffer[0] = 0;
        _shortBuffer[1] = 0;
        // Fills index 1 first, so the first byte read becomes the high byte. Past the end the
        // cursor stops and unfilled slots stay 0, so a single remaining byte AB gives 0xAB00.
        for (int i = 1; i >= 0; i--)
        {
            if (GetBuffer().Length != 0 && GetPosition() < GetBuffer().Length)
            {
                _shortBuffer[i] = GetBuffer()[GetPosition()];
                SetPosition(GetPosition() + 1);
            }
        }
        return BitConverter.ToUInt16(_shortBuffer, 0);
    }

    public ulong ReadUInt32AsULong()
    {
        _intBuffer[0] = 0;
        _intBuffer[1] = 0;
        _intBuffer[2] = 0;
        _intBuffer[3] = 0;
        for (int i = 3; i >= 0; i--)
        {
            if (GetBuffer().Length != 0 && GetPosition() < GetBuffer().Length)
            {
                _intBuffer[i] = GetBuffer()[GetPosition()];
                SetPosition(GetPosition() + 1);
            }
        }
        return BitConverter.ToUInt32(_intBuffer, 0);
    }

    public sbyte ReadSByte()
    {
        return ReadSignedByte();
    }

    /// <summary>
    /// Uses the same back-to-front fill over eight bytes, with a fresh array on every call.
    /// </summary>
    public long ReadInt64()
    {
        byte[] bytes = new byte[8];
        for (int i = 7; i >= 0; i--)
        {
            if (GetBuffer().Length != 0 && GetPosition() < GetBuffer().Length)
            {
                bytes[i] = GetBuffer()[GetPosition()];
                SetPosition(GetPosition() + 1);
            }
        }
        return BitConverter.ToInt64(bytes, 0);
    }

    /// <summary>
    /// Reads signed 16.16 fixed point: bytes 00 01 80 00 give 1 + 32768/65536, which is 1.5.
    /// </summary>
    public float ReadFixed()
    {
        float integer = ReadInt16();
        return integer + ReadUInt16() / 65536f;
    }

    public sbyte ReadSignedByte()
    {
        sbyte value = (sbyte)GetBuffer()[GetPosition()];
        SetPosition(GetPosition() + 1);
        return value;
    }

    public uint ReadUInt32()
    {
        _intBuffer[0] = 0;
        _intBuffer[1] = 0;
        _intBuffer[2] = 0;
        _intBuffer[3] = 0;
        for (int i = 3; i >= 0; i--)
        {
            if (GetBuffer().Length != 0 && GetPosition() < GetBuffer().Length)
            {
                _intBuffer[i] = GetBuffer()[GetPosition()];
                SetPosition(GetPosition() + 1);
            }
        }
        return BitConverter.ToUInt32(_intBuffer, 0);
    }

    public short ReadInt16()
    {
        _shortBuffer[0] = 0;
        _shortBuffer[1] = 0;
        for (int i = 1; i >= 0; i--)
        {
            if (GetBuffer().Length != 0 && GetPosition() < GetBuffer().Length)
            {
                _shortBuffer[i] = GetBuffer()[GetPosition()];
                SetPosition(GetPosition() + 1);
            }
        }
        return BitConverter.ToInt16(_shortBuffer, 0);
    }

    /// <summary>
    /// Reads signed 2.14 fixed point: 0x4000 gives 1.0, and 0xC000, which is -16384 as a short,
    /// gives -1.0.
    /// </summary>
    public float ReadF2Dot14()
    {
        return ReadInt16() / 16384f;
    }
    #endregion
}
#endregion
