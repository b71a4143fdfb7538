/// <summary>
/// Writes a tagged value: a null value goes out under tag 160 with no bytes, and a shared one under
/// 160 with its encoding. Otherwise, bit 32 of the encoding's first byte plus 128 forms the tag,
/// followed by the remaining bytes.
/// </summary>
internal class TaggedEncoder : ResourceKey
{
    internal override void WriteTo(TlvWriter writer)
    {
        if (this.IsNull())
        {
            writer.WriteTaggedBytes(160, this.Kind, new byte[0]);
            return;
        }

        byte[] encoded = this.Source.TryGetEncoded();
        if (this.Shared)
        {
            writer.WriteTaggedBytes(160, this.Kind, encoded);
        }
        else
        {
            int tag = (int) encoded[0] & 32 | 128;
            writer.WriteTag(tag, this.Kind);
            writer.Output.Write(encoded, 1, encoded.Length - 1);
        }
    }
}
