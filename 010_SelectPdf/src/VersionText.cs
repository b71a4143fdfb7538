/// <summary>
/// Builds a three-part version string from three counters read off the wrapped source, treating any
/// missing counter as zero; ToString joins the first value, a separator and the other two values,
/// both formatted with one shared format string.
/// </summary>
internal sealed class VersionText
{
    private readonly bge source;

    public VersionText(bge source)
    {
        this.source = source;
    }

    public int FirstValue()
    {
        int value = ReadCounter(source.qjb());
        return value;
    }

    public int SecondValue()
    {
        int value = ReadCounter(source.qjc());
        return value;
    }

    public int ThirdValue()
    {
        int value = ReadCounter(source.qjd());
        return value;
    }

    private int ReadCounter(Counter counter)
    {
        // A null counter yields 0 instead of throwing, so a partly filled source still prints.
        if (counter == null)
        {
            return 0;
        }
        int value = counter.gvv();
        return value;
    }

    public override string ToString()
    {
        string first = FirstValue().ToString();
        string separator = StringTable.qdu(-1703252805);
        int second = SecondValue();
        string secondText = second.ToString(StringTable.qdu(-1703403059));
        int third = ThirdValue();
        string text = first + separator + secondText + third.ToString(StringTable.qdu(-1703403059));
        return text;
    }
}
