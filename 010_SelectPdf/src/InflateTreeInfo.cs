/// <summary>
/// Holds a marker byte, six byte buffers, three flags, four indices and a version; the indices and
/// the version start at -1, and the getters return the stored fields and array references directly.
/// </summary>
internal sealed class InflateTreeInfo {
    internal byte marker;
    internal byte[] keyBuffer;
    internal byte[] ivBuffer;
    internal byte[] saltBuffer;
    internal byte[] macBuffer;
    internal byte[] tagBuffer;
    internal byte[] nonceBuffer;
    internal bool isFinal;
    internal bool isEncrypted;
    internal bool isAuthenticated;
    internal int startIndex = -1;
    internal int endIndex = -1;
    internal int currentIndex = -1;
    internal int lastIndex = -1;
    internal short version = -1;

    /// <summary>
    /// Passes the key buffer and zero to ArrayUtil.umo, then drops the reference; with a null
    /// buffer nothing happens, so a second call does nothing. Arrays obtained earlier from
    /// GetKeyBuffer still refer to the same array.
    /// </summary>
    internal void ClearKeyBuffer() {
        if (keyBuffer != null) {
            ArrayUtil.umo(keyBuffer, (byte)0);
            keyBuffer = null;
        }
    }

    public int GetStartIndex() {
        return startIndex;
    }

    public int GetEndIndex() {
        return endIndex;
    }

    public byte GetMarker() {
        return marker;
    }

    public int GetCurrentIndex() {
        return currentIndex;
    }

    public int GetLastIndex() {
        return lastIndex;
    }

    public byte[] GetKeyBuffer() {
        return keyBuffer;
    }

    public byte[] GetIvBuffer() {
        return ivBuffer;
    }

    public byte[] GetSaltBuffer() {
        return saltBuffer;
    }

    public byte[] GetMacBuffer() {
        return macBuffer;
    }

    public byte[] GetTagBuffer() {
        return tagBuffer;
    }

    public byte[] GetNonceBuffer() {
        return nonceBuffer;
    }

    public bool IsAuthenticated() {
        return isAuthenticated;
    }
}
