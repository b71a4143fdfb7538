/*
 * Abstract byte-array transform; GetOutput always throws InvalidOperationException unless a
 * subclass overrides it.
 */
using System;

internal abstract class ByteTransform : DataSourceBase, IHashingFilter, IDataSource
{
    public abstract byte[] TransformBytes(byte[] input);

    public virtual ExtraData GetOutput()
    {
        throw new InvalidOperationException(StringTable.GetString(-1703180969));
    }
}
