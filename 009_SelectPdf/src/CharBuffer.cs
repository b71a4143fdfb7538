/// <summary>
/// Fixed-length, mutable char array built from a string or a length (filled with '\0'), read and
/// written by index, and turned back into a string or into bytes keeping only each character's low
/// 8 bits.
/// </summary>
internal sealed class CharBuffer {
    private readonly char[] _chars;

    public CharBuffer(string text) {
        _chars = text.ToCharArray();
    }

    public CharBuffer(int length) {
        _chars = new char[length];
    }

    public string AsText() {
        return new string(_chars);
    }

    public int Length() {
        return _chars.Length;
    }

    public char this[int index] {
        get {
            return _chars[index];
        }
        set {
            _chars[index] = value;
        }
    }

    public byte[] ToBytes() {
        byte[] bytes = new byte[_chars.Length];
        for (int i = 0; i < _chars.Length; i++) {
            bytes[i] = (byte)_chars[i];
        }
        return bytes;
    }

    public override string ToString() {
        return new string(_chars);
    }
}
