using System.Collections.Generic;
using System;

/// <summary>
/// Table that maps glyph names to one-based indices.
/// </summary>
internal sealed class NameTable : SourceReader
{
    /// <summary>
    /// Number of entries.
    /// </summary>
    private readonly int count;

    /// <summary>
    /// Index of each name.
    /// </summary>
    private Dictionary<string, ushort> indices;

    /// <summary>
    /// Names in order.
    /// </summary>
    private string[] names;

    /// <summary>
    /// Creates a table that is read later.
    /// </summary>
    public NameTable(FontFile2 font, long offset, int count) : base(font, offset)
    {
        this.count = count;
    }

    /// <summary>
    /// Creates a table from the given glyph ids.
    /// </summary>
    public NameTable(FontFile2 font, ushort[] glyphs) : base(font, -1)
    {
        SetNames(glyphs);
    }

    /// <summary>
    /// Gets the one-based index of a name, or 0 when the name is unknown.
    /// </summary>
    public ushort this[string name]
    {
        get
        {
            if (indices.TryGetValue(name, out var index))
            {
                return index;
            }

            return 0;
        }
    }

    /// <summary>
    /// Gets the name at the given position.
    /// </summary>
    public string GetName(ushort index)
    {
        return names[index];
    }

    /// <summary>
    /// Reads format 0.
    /// </summary>
    /// <param name="reader">Reader to read from.</param>
    private List<ushort> ReadFormat0(BinaryDataReader2 reader)
    {
        int c = Math.Max(count - 1, 0);
        var glyphs = new List<ushort>(c);
        for (int e = 0; e < c; e++)
        {
            glyphs.Add(reader.ReadUInt16Value());
        }

        return glyphs;
    }

    /// <summary>
    /// Reads format 1.
    /// </summary>
    /// <param name="reader">Reader to read from.</param>
    private List<ushort> ReadFormat1(BinaryDataReader2 reader)
    {
        int c = Math.Max(count - 1, 0);
        List<ushort> e = new List<ushort>(c);
        while (e.Count < c)
        {
            ushort i = reader.ReadUInt16Value();
            byte p = reader.ReadByte2();
            e.Add(i);
            for (int s = 0; s < p && e.Count < c; s++)
            {
                e.Add((ushort)(i + s + 1));
            }
        }

        return e;
    }

    /// <summary>
    /// Reads format 2.
    /// </summary>
    /// <param name="reader">Reader to read from.</param>
    private List<ushort> ReadFormat2(BinaryDataReader2 reader)
    {
        int c = Math.Max(count - 1, 0);
        List<ushort> e = new List<ushort>(c);
        while (e.Count < c)
        {
            ushort i = reader.ReadUInt16Value();
            ushort p = reader.ReadUInt16();
            e.Add(i);
            for (int s = 0; s < p && e.Count < c; s++)
            {
                e.Add((ushort)(i + s + 1));
            }
        }

        return e;
    }

    /// <summary>
    /// Builds the name lookup from glyph ids.
    /// </summary>
    /// <param name="glyphs">Glyph ids.</param>
    private void SetNames(ushort[] glyphs)
    {
        indices = new Dictionary<string, ushort>(glyphs.Length);
        names = new string[glyphs.Length];
        for (ushort c = 0; c < glyphs.Length; c++)
        {
            string e = GetReader().GetName(glyphs[c]);
            indices[e] = (ushort)(c + 1);
            names[c] = e;
        }
    }

    /// <summary>
    /// Reads the table.
    /// </summary>
    /// <param name="reader">Reader to read from.</param>
    public override void Apply(BinaryDataReader2 reader)
    {
        List<ushort> c;
        switch (reader.ReadByte2())
        {
            case 0:
                c = ReadFormat0(reader);
                break;
            case 1:
                c = ReadFormat1(reader);
                break;
            case 2:
                c = ReadFormat2(reader);
                break;
            default:
                throw new NotSupportedException(StringResolver.Decode(-75588115));
        }

        SetNames(c.ToArray());
    }
}
