/// <summary>
/// Keeps four option bits on BitFlags: each Has method tests one bit, and each Set method writes
/// that bit and returns the same instance for chaining. The bits are 256 for the first option, 1024
/// for the second, 512 for the third and 4096 for the fourth.
/// </summary>
public sealed class EnumerationOptions : BitFlags
{
    public bool HasFirstOption() {
        return TestFlag(256);
    }
    public bool HasSecondOption() {
        return TestFlag(1024);
    }
    public bool HasThirdOption() {
        return TestFlag(512);
    }
    public bool HasFourthOption() {
        return TestFlag(4096);
    }
    public EnumerationOptions SetFirstOption(bool value) {
        SetFlag(256,value);
        return this;
    }
    public EnumerationOptions SetSecondOption(bool value) {
        SetFlag(1024,value);
        return this;
    }
    public EnumerationOptions SetThirdOption(bool value) {
        SetFlag(512,value);
        return this;
    }
    public EnumerationOptions SetFourthOption(bool value) {
        SetFlag(4096,value);
        return this;
    }
    /// <summary>
    /// Gives a label for each of the four option bits and null for any other value.
    /// </summary>
    protected internal override string GetFlagLabel(int flag) {
        switch(flag)
        {
        case 256:
        return StringTable.Get(-1702888124);
        case 512:
        return StringTable.Get(-1702888088);
        case 1024:
        return StringTable.Get(-1702888077);
        case 4096:
        return StringTable.Get(-1702888185);
        default:
        return null;
        }
    }
    protected internal override int GetValidMask() {
        // 5888 is 256 + 512 + 1024 + 4096, so exactly the four option bits are valid.
        return 5888;
    }
}
