/// <summary>
/// Wraps key bytes into an envelope. State comes from LoadPackage or LoadSource, and raw data from
/// LoadData or the byte-array constructor. BuildEnvelope gets the algorithm identifier and runs the
/// key bytes through a cipher chosen by that identifier, initialised with the stored core and the
/// random source. It then packages the output with the checker's identifiers, the stored
/// identifier or the raw data.
/// </summary>
internal class SignatureEngine : IBuilderFactory
{
    private ElementChecker checker;
    private AlgorithmCore core;
    
    private static readonly KeyFormatter formatter = KeyFormatter.ngm;
    
    internal void LoadPackage(ChainElement element)
    {
        // Sets checker, core and algorithm together. After only LoadSource the checker stays null,
        // and BuildEnvelope then builds its holder from the stored identifier, else from the data.
        checker = ArchiveFormat.abuz(element);core = element.ydz();algorithm = checker.zpk();
    }
    
    internal void LoadSource(AlgorithmCore source)
    {
        core = source;
        // An IOException while deriving the algorithm becomes an ArgumentException; other
        // exceptions pass through unchanged.
        try
        {
            algorithm = er.fkz(core);
        }
        catch (System.IO.IOException ) { throw new System.ArgumentException(StringTable.qdu(-1703185411)); }
    }
    
    private ByteSupplier data;
    
    internal void LoadData(ByteSupplier value)
    {
        data = value;
    }
    
    protected SignatureEngine(AlgorithmId id)
    {
        algorithmId = id;
    }
    
    protected SignatureEngine(byte[] bytes)
    {
        data = new ByteArrayWrapper(bytes);
    }
    
    public CryptoStream BuildEnvelope(KeyParameter key, RandomSource2 randomSource)
    {
        // The random source must be stored before SignData runs, because the cipher initialisation
        // reads it. The holder comes from the checker's identifiers when LoadPackage has run, and
        // otherwise from the stored identifier when one was given, else from the data.
        AlgorithmIdentifier2 signingAlgorithm = GetSigningKey();random = randomSource;byte[] signature = SignData(key);axc holder;if (checker != null) { holder = new axc(new AlgorithmId(checker.zpg(), checker.zpe().gvt()));}
        else if (algorithmId != null) { holder = new axc(algorithmId); }
        else { holder = new axc(data); }return new CryptoStream(new chs(holder, signingAlgorithm, new ByteArrayWrapper(signature)));
    }
    
    private AlgorithmId algorithmId;
    
    private Operand algorithm;
    
    private RandomSource2 random;
    
    protected virtual AlgorithmIdentifier2 GetSigningKey()
    {
        return algorithm.hac();
    }
    protected virtual byte[] SignData(KeyParameter key)
    {
        // Core is cast to CipherParameter and algorithm is read here, so one of the Load methods
        // must have run first. The formatter used is a shared static instance.
        byte[] keyBytes = key.hhh();AlgorithmIdentifier2 algorithmIdentifier = algorithm.hac();IByteStream cipher = formatter.ngr(algorithmIdentifier.xkg().sgc());cipher.evw(true, new KeyHolder((CipherParameter)core, random));return cipher.evw(keyBytes, 0, keyBytes.Length);
    }
}
