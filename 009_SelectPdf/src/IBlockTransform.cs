/// <summary>
/// Block transform: name, flag-and-source initialization, sizes, range processing.
/// </summary>
internal interface IBlockTransform
{
    string GetName();

    void Initialize(bool flag, ByteSource2 source);

    int Length();

    int GetBlockSize();

    byte[] Process(byte[] input, int offset, int count);
}
