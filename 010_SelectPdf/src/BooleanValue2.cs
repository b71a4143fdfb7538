/// <summary>
/// Packet that exposes only the first byte of Body as a boolean, ignoring every later byte.
/// </summary>
internal sealed class BooleanValue2 : Packet
{
    /// <summary>
    /// Returns a boolean: false if the stored byte equals 0,
    /// true otherwise.
    /// </summary>
    /// <returns>boolean indicating the stored value</returns>
    public bool GetBoolValue()
    {
        return this.Body[0] != 0;
    }
}
