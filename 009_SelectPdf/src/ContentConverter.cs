/// <summary>
/// A pass-through codec: Name returns an empty string and Open returns Alphabet.None. The
/// byte-array and stream overloads of Encode and Decode return their argument unchanged. Both
/// string overloads convert the text with TextValue.ToBytes, so decoding a string gives the same
/// bytes as encoding it. Every overload throws ArgumentNullException on null before doing anything
/// else.
/// </summary>
internal sealed class ContentConverter : IBlobStore {

    [System.Runtime.CompilerServices.SpecialName]
    public string Name() => string.Empty;

    [System.Runtime.CompilerServices.SpecialName]
    public Alphabet Open() => Alphabet.None;

    public byte[] Encode(byte[] a) {
        if (a == null) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75502046));
        }

        return a;
    }

    /// <summary>
    /// The same stream instance comes back, so its position and disposal stay with the caller.
    /// </summary>
    public System.IO.Stream Encode(System.IO.Stream a) {
        if (a == null) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75502023));
        }

        return a;
    }

    public byte[] Encode(string a) {
        if (a == null) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75502028));
        }

        return TextValue.ToBytes(a);
    }

    public byte[] Decode(string a) {
        if (a == null) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75501629));
        }

        return TextValue.ToBytes(a);
    }

    public byte[] Decode(byte[] a) {
        if (a == null) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75501602));
        }

        return a;
    }

    public System.IO.Stream Decode(System.IO.Stream a) {
        if (a == null) {
            throw new System.ArgumentNullException(StringResolver.Decode(-75501611));
        }

        return a;
    }
}
