/// <summary>
/// Implements ICipherTransform as a pass-through: Encrypt logs one fixed message and returns its
/// input array, ignoring the key, doc and keyValue arguments.
/// </summary>
internal sealed class LoggingFilter : ICipherTransform
{
    private static readonly ILogWriter log = LogFactory.pee(typeof(LoggingFilter));

    public byte[] Encrypt(byte[] enc_hashedString, AttributeKey key, Value doc, AttributeSet keyValue)
    {
        log.hgj(StringTable.qdu(-1702931015));
        return enc_hashedString;
    }
}
