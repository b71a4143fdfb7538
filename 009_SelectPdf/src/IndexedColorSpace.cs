/*
 * Resolves palette indices to colours. LoadFromArray reads the base colour space from element 1,
 * the highest index from element 2 and the palette bytes from element 3, which may be inline text
 * or a stream. GetColor clamps the index and asks the base space to parse the bytes at index times
 * the base component count. A stream whose filter matches one name is inflated with DeflateStream,
 * reading only as many bytes as the palette can use.
 */
using System;
using System.Drawing;
using System.IO;
using System.IO.Compression;

internal sealed class IndexedColorSpace:ColorParser
{
    private ColorParser baseColorSpace;
    private int maxIndex;
    private DataBuffer lookup;
    private string filter;
    [System.Runtime.CompilerServices.SpecialName]
    internal override int GetCount()
    {
        // One component: an index colour is described by a single number.
        return 1;
    }
    [System.Runtime.CompilerServices.SpecialName]
    internal override System.Drawing.Brush GetBrush()
    {
        System.Drawing.Brush brush = GetColorSpace().GetBrush();
        return brush;
    }
    internal ColorParser GetColorSpace()
    {
        return baseColorSpace;
    }
    internal void SetColorSpace(ColorParser colorSpace)
    {
        baseColorSpace = colorSpace;
    }
    internal int GetComponentIndex()
    {
        return maxIndex;
    }
    internal void SetComponentIndex(int index)
    {
        maxIndex = index;
    }
    internal DataBuffer GetStream()
    {
        return lookup;
    }
    internal void SetStream(DataBuffer buffer)
    {
        lookup = buffer;
    }
    /// <summary>
    /// A missing base space or palette gives Transparent. The index is clamped to 0..maxIndex. With
    /// 3 components and maxIndex 255, index 300 becomes 255 and the read offset is 765.
    /// </summary>
    private System.Drawing.Color GetColor(int index)
    {
        if(GetColorSpace() == null || GetStream() == null)
        {
            return System.Drawing.Color.Transparent;
        }
        if(index < 0)
        {
            index = 0;
        }
        if(index > GetComponentIndex())
        {
            index = GetComponentIndex();
        }
        ColorParser baseSpace = GetBaseColorSpace();
        // If the offset lands exactly at the end of the palette, index 0 is used instead. With 6
        // bytes, 3 components and maxIndex 2, index 2 gives offset 6 and falls back to the first
        // colour.
        if(index * baseSpace.GetCount() == GetStream().Data().Length)
        {
            index = 0;
        }
        return baseSpace.Parse(GetStream().Data(),index * baseSpace.GetCount());
    }
    /// <summary>
    /// Element 0 of the array is not read.
    /// </summary>
    internal void LoadFromArray(ObjectArray2 array)
    {
        baseColorSpace = CreateBaseColorSpace(array);
        maxIndex = (array[2]as NumericValue).IntValue();
        lookup = new DataBuffer(ReadLookup(array));
    }
    internal override System.Drawing.Color Parse(string[] components)
    {
        float value;
        // TryParse leaves 0 on failure, and the cast truncates. So "abc" maps to the first colour
        // and "2.9" maps to index 2.
        float.TryParse(components[0],System.Globalization.NumberStyles.Float,System.Globalization.CultureInfo.InvariantCulture,out value);
        System.Drawing.Color color = GetColor((int)value);
        return color;
    }
    internal override System.Drawing.Color Parse(byte[] data,int offset)
    {
        throw new System.NotSupportedException(StringResolver.Decode(-75566679));
    }
    internal override System.Drawing.Brush Parse(string[] components,PropertyBag properties)
    {
        using (System.Drawing.Pen pen = new System.Drawing.Pen(Parse(components)))
        {
            return pen.Brush;
        }
    }
    /// <summary>
    /// A plain name selects a space by name, and an array that starts with a name is bound to that
    /// array. Anything else falls back to one fixed name.
    /// </summary>
    private ColorParser CreateBaseColorSpace(ObjectArray2 array)
    {
        if(array[1]is PdfName)
        {
            return ColorParser.CreateByName((array[1]as PdfName).GetName());
        }
        if(array[1]is ObjectArray2)
        {
            ObjectArray2 baseArray = array[1]as ObjectArray2;
            if(baseArray[0]is PdfName)
            {
                return ColorParser.CreateBound((baseArray[0]as PdfName).GetName(),(PdfObject2)baseArray);
            }
        }
        return ColorParser.CreateByName(StringResolver.Decode(-75501072));
    }
    private byte[] ReadLookup(ObjectArray2 array)
    {
        array.GetCount();
        ValueReference reference = array[3]as ValueReference;
        if(reference == (ValueReference)null)
        {
            // A palette that is not referenced is read from the inline text's bytes.
            return(array.GetChildren()[3]as TextValue).GetBytes();
        }
        return ReadStreamBytes((PropertyBag3)(reference.GetValue()as PdfStream2));
    }
    private ColorParser GetBaseColorSpace()
    {
        ColorParser colorSpace = GetColorSpace();
        ColorReference reference = colorSpace as ColorReference;
        if(reference != null)
        {
            // A ColorReference is replaced by the colour space of its source, so counts and
            // parsing use the real space.
            colorSpace = reference.Source().ToColorSpace();
        }
        return colorSpace;
    }
    private byte[] ReadStreamBytes(PropertyBag3 stream)
    {
        string filterName = stream.GetEntries().ContainsKey(new PdfName(StringResolver.Decode(-75501114)))?(stream[new PdfName(StringResolver.Decode(-75501114))]as PdfName).GetName():string.Empty;
        // Stored in a field because DecodeStream reads it from there and not from a parameter.
        filter = filterName;
        byte[] data = DecodeStream(stream as PdfStream2);
        return data;
    }
    private byte[] DecodeStream(PdfStream2 stream)
    {
        if(filter == StringResolver.Decode(-75501101))
        {
            byte[] data = Inflate(stream.GetStream()).ToArray();
            return data;
        }
        return stream.GetBytes();
    }
    private MemoryStream Inflate(MemoryStream source)
    {
        // Skips the two-byte zlib header, since DeflateStream expects raw deflate data. The true
        // flag leaves the source stream open.
        source.Position = 0;
        source.ReadByte();
        source.ReadByte();
        DeflateStream inflater = new DeflateStream(source, CompressionMode.Decompress,true);
        byte[] buffer = new byte[4096];
        MemoryStream output = new MemoryStream();
        ColorParser baseSpace = GetBaseColorSpace();
        int components = baseSpace != null ? Math.Max(baseSpace.GetCount(),1) : 1;
        // Caps output at (maxIndex + 1) * components bytes. With maxIndex 255 and 3 components
        // that is 768, and reading also stops early when the data runs out.
        long limit = ((long)Math.Max(GetComponentIndex(),0) + 1) * components;
        while(output.Length < limit)
        {
            int read = inflater.Read(buffer,0,(int)Math.Min(4096L,limit - output.Length));
            if(read <= 0)
            {
                break;
            }
            output.Write(buffer,0,read);
        }
        return output;
    }
}
