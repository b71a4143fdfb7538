/*
 * Reads the bytes of a resource entry. The entry's content is parsed with ObjectParser, and the
 * inner object's content is taken as a ByteSupplier. The bytes are then read through a
 * ResourceStream, either all of them or a block of a given length. Any IOException is rethrown as
 * CertificateException.
 */
using System.IO;

internal sealed class ResourceReader
{
    public ResourceReader(ResourceEntry source)
    {
        Source = source;
    }
    public byte[] ReadDecryptedBytes()
    {
        byte[] result; IOException error;
        // The cast throws InvalidCastException if the parsed inner content is not a ByteSupplier.
        Stream input = new ResourceStream(((ByteSupplier)ObjectParser.Parse(
            Source.GetContent()).GetInner().
            GetContent()).OpenStream());
        try
        {
            byte[] bytes = ArchiveFormat.ReadAll(input);
            result = bytes;
        }
        catch (IOException ex)
        { error = ex; throw new CertificateException(StringTable.GetString(-1703192409),
            error); }
        finally { ListFactory.CloseQuietly(input); }
        return result;
    }
    public byte[] ReadDecryptedBlock(int length)
    {
        byte[] result; IOException error;
        // Unlike ReadDecryptedBytes, the supplier's bytes are fetched whole and wrapped in a
        // read-only MemoryStream.
        Stream input = new ResourceStream(
            new MemoryStream(
            ((ByteSupplier)ObjectParser.Parse(
            Source.GetContent()).GetInner().
            GetContent()).GetBytes(), false));
        try
        {
            byte[] bytes = ArchiveFormat.ReadBlock(input, length); result = bytes;
        }
        catch (IOException ex)
        { error = ex; throw new CertificateException(StringTable.GetString(-1703192409),
            error); }
        return result;
    }
    public ResourceEntry GetSource()
    {
        return Source;
    }
    public byte[] GetSourceBytes()
    {
        return Source.GetEncoded();
    }
    internal ResourceEntry Source;
}
