/// <summary>
/// Finishes the inherited hash built on 64-bit words and writes only the first six of its eight
/// state words, big-endian, starting at outputOffset, so output needs 48 bytes from there; 48 is
/// also the reported length. Flush clears the base state and then loads eight fixed starting
/// constants, so the object is ready for a new hash after each WriteFrom.
/// </summary>
internal sealed class HashDigest48 : Sha512Digest
{
    public override string ReadString()
    {
        return StringResolver.Decode(-75934084);
    }

    public override int ReadInt32()
    {
        return 48;
    }

    public override int WriteFrom(byte[] output, int outputOffset)
    {
        FinishHash();
        ByteUtilities.WriteUInt64BigEndian(GetStateA(), output, outputOffset);
        ByteUtilities.WriteUInt64BigEndian(GetStateB(), output, outputOffset + 8);
        ByteUtilities.WriteUInt64BigEndian(GetStateC(), output, outputOffset + 16);
        ByteUtilities.WriteUInt64BigEndian(GetStateD(), output, outputOffset + 24);
        ByteUtilities.WriteUInt64BigEndian(GetStateE(), output, outputOffset + 32);
        ByteUtilities.WriteUInt64BigEndian(GetStateF(), output, outputOffset + 40);
        Flush();
        return 48;
    }

    public override void Flush()
    {
        base.Flush();
        SetStateA(14680500436340154072uL);
        SetStateB(7105036623409894663uL);
        SetStateC(10473403895298186519uL);
        SetStateD(1526699215303891257uL);
        SetStateE(7436329637833083697uL);
        SetStateF(10282925794625328401uL);
        SetStateG(15784041429090275239uL);
        SetStateH(5167115440072839076uL);
    }
}
