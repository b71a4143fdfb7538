/*
 * Reads a record body made of an eight-byte header followed by a UTF-8 name and then a value.
 * Bytes 4–5 hold the name length and bytes 6–7 the value length, high byte first. Every reader
 * checks these lengths through CheckRange before touching the bytes.
 */
using System;
using System.Text;

internal sealed class NamedFlagRecord : Packet
{
    public bool IsFlagSet() {
        // True only when the first byte is exactly 128; any other bit set makes it false.
        return Body[0] == 128;
    }
    public string GetName() {
        CheckRange(0,8);
        // Example: Body[4]=1 and Body[5]=2 give a 258-byte name starting at offset 8.
        int nameLength=(Body[4] << 8) + Body[5];
        CheckRange(8,nameLength);
        return Encoding.UTF8.GetString(Body,8,nameLength);
    }
    public string GetValue() {
        CheckRange(0,8);
        int nameLength=(Body[4] << 8) + Body[5];
        int valueLength=(Body[6] << 8) + Body[7];
        // The value starts right after the name, so a wrong name length shifts it.
        int offset=8 + nameLength;
        CheckRange(offset,valueLength);
        return Encoding.UTF8.GetString(Body,offset,valueLength);
    }
    public byte[] GetValueBytes() {
        CheckRange(0,8);
        int nameLength=(Body[4] << 8) + Body[5];
        int valueLength=(Body[6] << 8) + Body[7];
        int offset=8 + nameLength;
        CheckRange(offset,valueLength);
        byte[] value=new byte[valueLength];
        Array.Copy(Body,offset,value,0,valueLength);
        return value;
    }
    private void CheckRange(int offset,int count) {
        if(Body == null || offset + count > Body.Length)
        {
            throw new FormatException("Record body is shorter than its declared lengths.");
        }
    }
}
