/// <summary>
/// Writes the aejf entry according to the shape of the afhr entry. SetEnabled needs afhr to pass
/// adqs() and stores one BooleanValue. SetFlags needs afhr to pass adqt() with wlb() equal to the
/// array length, so a three-item list takes exactly three booleans. Both throw CryptoException4
/// otherwise and return this. CanMerge is false.
/// </summary>
public sealed class ConfigBuilder : NodeBase3<AttributeSet>
{
    /** 
    * Stores a single boolean value.
    * 
    * @return Self reference.
    */
    public ConfigBuilder SetEnabled(bool enabled)
    {
        if (lqq().tja(AttributeKey.afhr).adqs())
        {
            lqq().aagt(AttributeKey.aejf, BooleanValue.pku(enabled));
        }
        else
            throw new CryptoException4(StringTable.qdu(-1702931814));

        return this;
    }

    public ConfigBuilder SetFlags(bool[] flags)
    {
        Value value = lqq().tja(AttributeKey.afhr);
        if (value.adqt())
        {
            if (((NodeList)value).wlb() != flags.Length)
                throw new CryptoException4(StringTable.qdu(-1702931884));

            lqq().aagt(AttributeKey.aejf, new NodeList(flags));
        }
        else
            throw new CryptoException4(StringTable.qdu(-1702931908));

        return this;
    }

    protected internal override bool CanMerge()
    {
        return false;
    }
}
