/// <summary>
/// Holds numeric image and lookup-table settings in public fields and renders them, along with the
/// inherited width, height and stride, as one line of text.
/// </summary>
internal sealed class TableInfo : ImageBuffer
{
    public int minimum;
    public int maximum;
    public int step;
    public int offset;
    public int size;
    public bool isAscending;
    public int width;
    public int limit;
    public int height;
    public int[] entries;

    public override string ToString()
    {
        string str = "ImageInfo[Width = " + this.Width.ToString() + StringResolver.Decode(-75670775) + this.Height.ToString() + StringResolver.Decode(-75640941) + this.Stride.ToString() + StringResolver.Decode(-75527142) + this.size.ToString() + StringResolver.Decode(-75527121) + this.height.ToString() + StringResolver.Decode(-75527106) + this.width.ToString() + StringResolver.Decode(-75526715) + this.isAscending.ToString() + StringResolver.Decode(-75526687) + this.minimum.ToString() + StringResolver.Decode(-75500140) + this.maximum.ToString() + StringResolver.Decode(-75526670) + this.step.ToString() + StringResolver.Decode(-75500209) + this.offset.ToString() + StringResolver.Decode(-75526775) + this.limit.ToString();
        // The list is written only when entries is set, each value with a leading comma: entries
        // {0, 1} gives ", DecodeArray = ,0,1]".
        if (this.entries != null)
        {
            str += ", DecodeArray = ";
            for (int index = 0; index < this.entries.Length; ++index)
                str = str + "," + this.entries[index].ToString();
            str += "]";
        }
        return str;
    }
}
