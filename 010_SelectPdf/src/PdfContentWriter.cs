using System;

internal sealed class PdfContentWriter : ShapeBase<PdfContentWriter>
{
    protected internal ConfigurationBuilder configuration;

    public override T1 ResolveOperand<T1>(int key)
    {
        switch ( key)
        {
            case  42:
            return (T1) (Object) StringTable.qdu(-1703010356);
            case  83:
            return (T1) (Object) StrokeAlignment.DEFAULT;
        }

        if (key == 37)
        {
            return (T1) (Object) new ContentBase(StringTable.qdu(-1702894366));
        }
        else if (key == 41)
        {
            return (T1) (Object) String.Empty;
        }

        return base.ResolveOperand<T1>(key);
    }

    public PdfContentWriter AppendObject(ajq item)
    {
        this.lzf.Add(item);

        return this;
    }

    public PdfContentWriter AppendName(String name)
    {
        return this.AppendObject(new ajq(name));
    }

    public PdfContentWriter AppendInteger(int value)
    {
        this.ltc(36, value);

        return this;
    }

    public PdfContentWriter AppendString(String text)
    {
        return this.AppendLiteralString(new ContentBase(text));
    }

    public PdfContentWriter AppendLiteralString(ContentBase content)
    {
        this.ltc(37, content);

        return this;
    }

    public PdfContentWriter AppendArray(Marker2 marker)
    {
        this.ltc(37, marker);

        return this;
    }

    public PdfContentWriter AppendZapfDingbats(NumberingStyle style)
    {
        if (style == NumberingStyle.ZAPF_DINGBATS_1 || style == NumberingStyle.ZAPF_DINGBATS_2 ||
            style == NumberingStyle.ZAPF_DINGBATS_3 || style == NumberingStyle.ZAPF_DINGBATS_4)
        {
            this.SetStringValue(StringTable.qdu(-1703176974));
        }

        this.ltc(37, style);

        return this;
    }

    public PdfContentWriter AppendReference(TextAlignment alignment)
    {
        this.ltc(38, alignment);

        return this;
    }

    public Nullable<float> GetNumber()
    {
        return this.ltc<Nullable<float>>(39);
    }

    public PdfContentWriter AppendNumber(float value)
    {
        this.ltc(39, value);

        return this;
    }

    public String GetString()
    {
        return this.ltc<String>(42);
    }

    public void SetStringValue(String value)
    {
        this.ltc(42, value);
    }

    public String GetName()
    {
        return this.ltc<String>(41);
    }

    public void SetName(String name)
    {
        this.ltc(41, name);
    }

    public override FluentBuilderBase GetResource()
    {
        if (configuration == null)
        {
            configuration = new ConfigurationBuilder(StringTable.qdu(-1703240674));
        }

        return configuration;
    }

    protected internal override IIterator CreateWriter()
    {
        return new bcb(this);
    }
}
