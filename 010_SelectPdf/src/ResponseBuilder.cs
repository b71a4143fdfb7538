/// <summary>
/// Builds handler objects for the result type that BinaryIO.ysu reads from resultIndex, passing the
/// stored key source and state shared from the base class into each ResponseProcessor. Only types
/// 13, 14, 15 and 24 are accepted, and any other value makes both factory methods throw
/// AlertException(80).
/// </summary>
internal sealed class ResponseBuilder : ConfigurableCodec
{
    protected IKeySource formatter;
    public ResponseBuilder(IRenderSource prg, IKeySource s)
        : base(prg)
    {
        this.formatter = s;
    }
    protected IDecoder FailUnsupported()
    {
        throw new AlertException(80);
    }
    protected DefaultContext DefaultSettings()
    {
        return ContextRegistry.slf;
    }
    public override IDataSource CreateEncoder()
    {
        // Types 13, 14 and 24 give no encoder (null). Type 15 goes through FailUnsupported, which
        // throws the same AlertException(80) as an unknown value.
        switch (BinaryIO.ysu(resultIndex))
        {
            case 13:
            case 14:
            case 24:
            {
                return null;
            }
            case 15:
            {
                return FailUnsupported();
            }
            default:
            {
                throw new AlertException(80);
            }
        }
    }
    public override IObjectSerializer CreateReader()
    {
        int handlerType = BinaryIO.ysu(resultIndex);
        switch (handlerType)
        {
            case 13:
            case 14:
            case 15:
            case 24:
            {
                return CreateHandler(handlerType);
            }
            default:
            {
                throw new AlertException(80);
            }
        }
    }
    protected IObjectSerializer CreateHandler(int certificateType)
    {
        return new ResponseProcessor(certificateType, entries, null, formatter, null, DefaultSettings(), fieldIds, auxCodes, defaultBytes);
    }
}
