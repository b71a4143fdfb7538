/// <summary>
/// Reads a TrueType font record from a BinaryPacketReader during construction, in a fixed order:
/// family name, a style word (bit 0 bold, bit 1 italic), a flags word, then PackedRecord,
/// TableDirectory, MetricsRecord, ChannelTable, ValueRuleSet and TableDirectory2. Each table is
/// created with this descriptor as owner and filled by ReadElements from the same source, so
/// reordering the reads would misalign every later table. The getters only return what LoadContents
/// stored, so all values are fixed after construction. GetStorageKind is always TrueType and
/// GetPlaceholder always null.
/// </summary>
internal sealed class ItemDescriptor : FontBase2
{
    private TableDirectory tableDirectory;
    private PackedRecord packedRecord;
    private MetricsRecord metricsRecord;
    private ChannelTable channelTable;
    private ValueRuleSet valueRuleSet;
    private TableDirectory2 tableDirectory2;
    private ushort flags;
    private string familyName;
    private bool isBold;
    private bool isItalic;
    public ItemDescriptor(BinaryPacketReader source) : base(source)
    {
        LoadContents();
    }

    internal override PathKind GetStorageKind()
    {
        return PathKind.TrueType;
    }

    internal override ItemProperty GetPlaceholder()
    {
        return null;
    }

    internal override TableDirectory GetDataBlock()
    {
        return tableDirectory;
    }

    internal override PackedRecord __nb278072b68defe6c595c267d()
    {
        return packedRecord;
    }

    internal override MetricsRecord GetHeaderBlock()
    {
        return metricsRecord;
    }

    internal override ChannelTable GetFooterBlock()
    {
        return channelTable;
    }

    internal override ValueRuleSet GetLinkBlock()
    {
        return valueRuleSet;
    }

    internal override TableDirectory2 __ndac1403f03c569936cb1f5cd()
    {
        return tableDirectory2;
    }

    internal override ushort GetFlags()
    {
        return flags;
    }

    public override string GetFamilyName()
    {
        return familyName;
    }

    public override bool IsBoldStyle()
    {
        return isBold;
    }

    public override bool IsItalicStyle()
    {
        return isItalic;
    }

    private void LoadContents()
    {
        familyName = GetSource().ReadString();
        ushort num = GetSource().ReadUInt16();
        isBold = BitUtility.TestBit((int)num, 0);
        isItalic = BitUtility.TestBit((int)num, 1);
        flags = GetSource().ReadUInt16();
        packedRecord = new PackedRecord(this);
        packedRecord.ReadElements(GetSource());
        tableDirectory = new TableDirectory(this);
        tableDirectory.ReadElements(GetSource());
        metricsRecord = new MetricsRecord(this);
        metricsRecord.ReadElements(GetSource());
        channelTable = new ChannelTable(this);
        channelTable.ReadElements(GetSource());
        valueRuleSet = new ValueRuleSet(this);
        valueRuleSet.ReadElements(GetSource());
        tableDirectory2 = new TableDirectory2(this);
        tableDirectory2.ReadElements(GetSource());
    }
}
