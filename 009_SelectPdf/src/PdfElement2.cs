/*
 * Keeps one element's name, index, bounds, eleven integer settings and three optional linked
 * objects in private fields, each read and changed through its own getter and setter. None of this
 * reaches the inherited named-object table until WriteTo runs. WriteTo calls WriteAttributes,
 * which stores each value under its own name through SetNamed, or AddNamedItem for the line count,
 * and then passes the filled table to the base writer. Setter changes made after a write therefore
 * reach the table only on the next WriteTo call.
 */
using System;
using System.Drawing;

sealed class PdfElement2 : NamedObjectTable
{
    int width;
    int height;
    int x;
    int rotation;
    int order;
    int spacing;
    int y;
    int depth;
    int offset;
    int stride;
    int lines;
    int index;
    /// <summary>
    /// Both payloads may stay null, and a null payload produces no entry when the element is
    /// written.
    /// </summary>
    BufferedPayload primaryReference;
    BufferedPayload secondaryReference;
    NamedAction resource;
    string name;
    Rectangle bounds;
    string tag;

    /// <summary>
    /// Only the name is checked: null and the empty string each throw. Every number is stored
    /// exactly as given.
    /// </summary>
    public PdfElement2(string name, int index, Rectangle bounds, int depth, int order, int rotation, int x, int y, int spacing, int stride, int offset, int width, int height, int lines)
    {
        if (name == null)
        {
            throw new Exception(StringResolver.Decode(-75891412));
        }

        if (name == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75892024));
        }

        this.name = name;
        this.index = index;
        this.bounds = bounds;
        this.depth = depth;
        this.order = order;
        this.rotation = rotation;
        this.x = x;
        this.y = y;
        this.spacing = spacing;
        this.stride = stride;
        this.offset = offset;
        this.width = width;
        this.height = height;
        this.lines = lines;
    }

    /// <summary>
    /// Reads the settings by position: values[0] depth, [1] order, [2] rotation, [3] x, [4] y, [5]
    /// spacing, [6] stride, [7] offset, [8] width, [9] height, [10] lines. The name checks run
    /// before the length check, and an array of 12 or more entries is accepted with the extras
    /// ignored.
    /// </summary>
    internal PdfElement2(string name, int index, Rectangle bounds, int[] values)
    {
        if (name == null)
        {
            throw new Exception(StringResolver.Decode(-75891412));
        }

        if (name == string.Empty)
        {
            throw new Exception(StringResolver.Decode(-75892024));
        }

        if (values.Length < 11)
        {
            throw new Exception(StringResolver.Decode(-75896147));
        }

        this.name = name;
        this.index = index;
        this.bounds = bounds;
        depth = values[0];
        order = values[1];
        rotation = values[2];
        x = values[3];
        y = values[4];
        spacing = values[5];
        stride = values[6];
        offset = values[7];
        width = values[8];
        height = values[9];
        lines = values[10];
    }

    /// <summary>
    /// Copies the base table and, when other is a PdfElement2, its name, index, bounds and eleven
    /// numbers. Tag, resource and both payloads are not copied, so they start null. For any other
    /// table type every field keeps its default: null name, zeros and an empty rectangle.
    /// </summary>
    public PdfElement2(NamedObjectTable other)
        : base(other)
    {
        PdfElement2 source = other as PdfElement2;
        if (source != null)
        {
            name = source.name;
            index = source.index;
            bounds = source.bounds;
            depth = source.depth;
            order = source.order;
            rotation = source.rotation;
            x = source.x;
            y = source.y;
            spacing = source.spacing;
            stride = source.stride;
            offset = source.offset;
            width = source.width;
            height = source.height;
            lines = source.lines;
        }
    }

    public NamedAction Resource()
    {
        return resource;
    }

    /// <summary>
    /// The cast to object makes this a reference comparison, so the field changes only when a
    /// different instance is passed.
    /// </summary>
    public void SetResource(NamedAction value)
    {
        if ((object)resource != (object)value)
        {
            resource = value;
        }
    }

    public string Name()
    {
        return name;
    }

    public void SetName(string value)
    {
        if (name != value)
        {
            name = value;
        }
    }

    public int Width()
    {
        return width;
    }

    public void SetWidth(int value)
    {
        if (width != value)
        {
            width = value;
        }
    }

    public int Height()
    {
        return height;
    }

    public void SetHeight(int value)
    {
        if (height != value)
        {
            height = value;
        }
    }

    public int X()
    {
        return x;
    }

    public void SetX(int value)
    {
        if (x != value)
        {
            x = value;
        }
    }

    public int Rotation()
    {
        return rotation;
    }

    public void SetRotation(int value)
    {
        if (rotation != value)
        {
            rotation = value;
        }
    }

    public int Order()
    {
        return order;
    }

    public void SetOrder(int value)
    {
        if (order != value)
        {
            order = value;
        }
    }

    public int Spacing()
    {
        return spacing;
    }

    /// <summary>
    /// A negative value throws before the field is touched, so the old spacing stays. Zero is
    /// allowed.
    /// </summary>
    public void SetSpacing(int value)
    {
        if (value < 0)
        {
            throw new Exception(StringResolver.Decode(-75896244));
        }

        if (spacing != value)
        {
            spacing = value;
        }
    }

    public int Y()
    {
        return y;
    }

    /// <summary>
    /// As in SetSpacing, a value below zero throws and leaves y unchanged, while 0 is accepted.
    /// </summary>
    public void SetY(int value)
    {
        if (value < 0)
        {
            throw new Exception(StringResolver.Decode(-75896214));
        }

        if (y != value)
        {
            y = value;
        }
    }

    public int Depth()
    {
        return depth;
    }

    public void SetDepth(int value)
    {
        if (depth != value)
        {
            depth = value;
        }
    }

    public int Offset()
    {
        return offset;
    }

    public void SetOffset(int value)
    {
        if (offset != value)
        {
            offset = value;
        }
    }

    public int Stride()
    {
        return stride;
    }

    public void SetStride(int value)
    {
        if (stride != value)
        {
            stride = value;
        }
    }

    public int Lines()
    {
        return lines;
    }

    public void SetLines(int value)
    {
        if (lines != value)
        {
            lines = value;
        }
    }

    public string Tag()
    {
        return tag;
    }

    public void SetTag(string value)
    {
        if (tag != value)
        {
            tag = value;
        }
    }

    public int Index()
    {
        return index;
    }

    public void SetIndex(int value)
    {
        if (index != value)
        {
            index = value;
        }
    }

    protected internal Rectangle Bounds()
    {
        return bounds;
    }

    protected internal void SetBounds(Rectangle value)
    {
        if (bounds != value)
        {
            bounds = value;
        }
    }

    protected internal BufferedPayload PrimaryReference()
    {
        return primaryReference;
    }

    protected internal void SetPrimaryReference(BufferedPayload value)
    {
        if ((object)primaryReference != (object)value)
        {
            primaryReference = value;
        }
    }

    protected internal BufferedPayload SecondaryReference()
    {
        return secondaryReference;
    }

    protected internal void SetSecondaryReference(BufferedPayload value)
    {
        if ((object)secondaryReference != (object)value)
        {
            secondaryReference = value;
        }
    }

    /// <summary>
    /// The null check runs before WriteAttributes, so a missing writer throws without adding any
    /// entries. The attributes are stored before base.WriteTo so that the base writer sees them.
    /// </summary>
    public override void WriteTo(CompressingWriter writer)
    {
        if (writer == null)
        {
            throw new Exception(StringResolver.Decode(-75901133));
        }

        WriteAttributes();
        base.WriteTo(writer);
    }

    /// <summary>
    /// Fixes the order in which entries are added, and each integer is widened to long for
    /// FixedValue. The secondary payload is written only when Owner() returns
    /// PdfConformance2.Pdf_A_1b.
    /// </summary>
    protected void WriteAttributes()
    {
        WriteKind();
        WriteName();
        WriteIndex();
        WriteBounds();
        WriteLines();
        WriteStride();
        WriteOffset();
        WriteDepth();
        WriteY();
        WriteSpacing();
        WriteOrder();
        WriteRotation();
        WriteX();
        WriteHeight();
        WriteWidth();
        WriteResource();
        WritePrimaryReference();
        if (Owner() == PdfConformance2.Pdf_A_1b)
        {
            WriteSecondaryReference();
        }
    }

    /// <summary>
    /// Stores a constant value under a constant name, and neither depends on the element's fields.
    /// </summary>
    protected void WriteKind()
    {
        ObjectUri value = new ObjectUri(StringResolver.Decode(-75518369));
        SetNamed(StringResolver.Decode(-75527449), value);
    }

    protected void WriteName()
    {
        // Uses the current name, which SetName may have changed after construction.
        ObjectUri value = new ObjectUri(Name());
        SetNamed(StringResolver.Decode(-75597650), value);
    }

    protected void WriteIndex()
    {
        FixedValue value = new FixedValue((long)Index());
        SetNamed(StringResolver.Decode(-75605507), value);
    }

    /// <summary>
    /// Converts the integer rectangle to RectangleF before wrapping it, so Rectangle(10, 20, 100,
    /// 50) becomes (10f, 20f, 100f, 50f).
    /// </summary>
    protected void WriteBounds()
    {
        ShapeBounds value = new ShapeBounds((RectangleF)Bounds());
        SetNamed(StringResolver.Decode(-75597708), value);
    }

    /// <summary>
    /// Unlike the other writers, this one adds its entry only when the name is missing. If an entry
    /// with that name already exists, from an earlier WriteTo or from other code, it is kept and
    /// the current Lines() value is not written.
    /// </summary>
    protected void WriteLines()
    {
        if (!ContainsName(StringResolver.Decode(-75597745)))
        {
            FixedValue value = new FixedValue((long)Lines());
            AddNamedItem(StringResolver.Decode(-75597745), value);
        }
    }

    protected void WriteStride()
    {
        FixedValue value = new FixedValue((long)Stride());
        SetNamed(StringResolver.Decode(-75597624), value);
    }

    protected void WriteOffset()
    {
        FixedValue value = new FixedValue((long)Offset());
        SetNamed(StringResolver.Decode(-75597628), value);
    }

    protected void WriteDepth()
    {
        FixedValue value = new FixedValue((long)Depth());
        SetNamed(StringResolver.Decode(-75597639), value);
    }

    protected void WriteY()
    {
        FixedValue value = new FixedValue((long)Y());
        SetNamed(StringResolver.Decode(-75597582), value);
    }

    protected void WriteSpacing()
    {
        FixedValue value = new FixedValue((long)Spacing());
        SetNamed(StringResolver.Decode(-75597694), value);
    }

    protected void WriteOrder()
    {
        FixedValue value = new FixedValue((long)Order());
        SetNamed(StringResolver.Decode(-75597742), value);
    }

    protected void WriteRotation()
    {
        FixedValue value = new FixedValue((long)Rotation());
        SetNamed(StringResolver.Decode(-75597713), value);
    }

    protected void WriteX()
    {
        FixedValue value = new FixedValue((long)X());
        SetNamed(StringResolver.Decode(-75597668), value);
    }

    protected void WriteHeight()
    {
        FixedValue value = new FixedValue((long)Height());
        SetNamed(StringResolver.Decode(-75597597), value);
    }

    protected void WriteWidth()
    {
        FixedValue value = new FixedValue((long)Width());
        SetNamed(StringResolver.Decode(-75597616), value);
    }

    /// <summary>
    /// A null resource is skipped. Otherwise the NamedAction is passed to SetNamed directly,
    /// without the WrappedSource used for the payloads.
    /// </summary>
    protected void WriteResource()
    {
        if (Resource() != null)
        {
            SetNamed(StringResolver.Decode(-75896309), Resource());
        }
    }

    /// <summary>
    /// A new WrappedSource is built around the payload on every write, so each WriteTo call wraps
    /// the same payload again.
    /// </summary>
    protected void WritePrimaryReference()
    {
        if (PrimaryReference() != null)
        {
            WrappedSource value = new WrappedSource(PrimaryReference());
            SetNamed(StringResolver.Decode(-75518368), value);
        }
    }

    /// <summary>
    /// Runs only under Pdf_A_1b, and a null payload is skipped as in WritePrimaryReference.
    /// </summary>
    protected void WriteSecondaryReference()
    {
        if (SecondaryReference() != null)
        {
            WrappedSource value = new WrappedSource(SecondaryReference());
            SetNamed(StringResolver.Decode(-75601329), value);
        }
    }
}
