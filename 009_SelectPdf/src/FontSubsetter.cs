/*
 * For every qualifying embedded font, rebuilds a bit set of the glyphs the font uses and stores it
 * as a new stream in the font's descriptor. It walks the resource dictionaries of each item in the
 * document's context, following nested resources reached through child streams. A font qualifies
 * only when a chain of name checks passes on the font, its single descendant and its descriptor.
 * The used set merges glyphs that have non-empty data in the embedded font file with indices
 * listed in an array of the descendant. One shared identity set makes each dictionary be processed
 * once, and failures are swallowed so that one bad item doesn't stop the run.
 */
using System;
using System.Collections.Generic;

#nullable disable
internal static class FontSubsetter
{
    internal static void ScanFontResources(PdfDocument2 document)
    {
      // The comparer uses reference identity, so a dictionary reached by two paths counts as the
      // same object whatever equality PropertyBag3 defines.
      Dictionary<PropertyBag3, bool> visited = new Dictionary<PropertyBag3, bool>((IEqualityComparer<PropertyBag3>) new FontSubsetter.IdentityComparer<PropertyBag3>());
      for (int index = 0; index < document.GetPdfaContext().apqk(); ++index)
      {
        try
        {
          // The nested try blocks mean an error while resolving or scanning one item only skips
          // that item.
          PropertyBag3 resources = (object) FontSubsetter.Resolve(document.GetPdfaContext()[index].hyn().GetValue(StringResolver.Decode(-75517609))) as PropertyBag3;
          try
          {
            FontSubsetter.ScanResources(resources, visited, 0);
          }
          catch
          {
          }
        }
        catch
        {
        }
      }
    }

    private static void ScanResources(PropertyBag3? resources, Dictionary<PropertyBag3, bool> visited, int depth)
    {
      // The depth limit of 32 and the visited check end the walk on cycles or very deep nesting
      // among resources.
      if (resources == null || depth > 32 /*0x20*/ || visited.ContainsKey(resources))
        return;
      visited[resources] = true;
      PropertyBag3? fonts = (object) FontSubsetter.Resolve(resources.GetValue(StringResolver.Decode(-75596960))) as PropertyBag3;
      PropertyBag3? fontTable = fonts;
      if (fontTable != null)
      {
        // The loop runs over a snapshot of the values, so the entries it enumerates can't change
        // while the loop runs.
        foreach (PdfObject2 entry in new List<PdfObject2>(fontTable.GetEntries().Values))
        {
          PropertyBag3 font = (object) FontSubsetter.Resolve(entry) as PropertyBag3;
          // Fonts share the visited set with resource dictionaries, so a font used by several
          // resources is updated only once.
          if (font != null && !visited.ContainsKey(font))
          {
            visited[font] = true;
            try
            {
              FontSubsetter.UpdateGlyphSet(font);
            }
            catch
            {
            }
          }
        }
      }
      PropertyBag3? children = (object) FontSubsetter.Resolve(resources.GetValue(StringResolver.Decode(-75517593))) as PropertyBag3;
      if (children == null)
        return;
      foreach (PdfObject2 entry in new List<PdfObject2>(children.GetEntries().Values))
      {
        PdfStream2 stream = (object) FontSubsetter.Resolve(entry) as PdfStream2;
        // The negated inequality means equality: only child streams whose name under this key
        // matches are scanned, through their own resources, one level deeper.
        if (stream != null && !(FontSubsetter.GetNameValue(stream.GetValue(StringResolver.Decode(-75527467))) != StringResolver.Decode(-75759573)))
          FontSubsetter.ScanResources((object) FontSubsetter.Resolve(stream.GetValue(StringResolver.Decode(-75517609))) as PropertyBag3, visited, depth + 1);
      }
    }

    private static void UpdateGlyphSet(PropertyBag3 font)
    {
      if (FontSubsetter.GetNameValue(font.GetValue(StringResolver.Decode(-75527467))) != StringResolver.Decode(-75528626))
        return;
      ObjectArray2 descendants = (object) FontSubsetter.Resolve(font.GetValue(StringResolver.Decode(-75518283))) as ObjectArray2;
      // Exactly one descendant is required; an empty array or several descendants leave the font
      // unchanged.
      if (descendants == null || descendants.GetCount() != 1)
        return;
      PropertyBag3 descendant = (object) FontSubsetter.Resolve(descendants[0]) as PropertyBag3;
      if (descendant == null || FontSubsetter.GetNameValue(descendant.GetValue(StringResolver.Decode(-75527467))) != StringResolver.Decode(-75518352))
        return;
      // This key may be absent; when present, its name must match or the font is skipped.
      if (descendant.ContainsKey2(StringResolver.Decode(-75518821)) && FontSubsetter.GetNameValue(descendant.GetValue(StringResolver.Decode(-75518821))) != StringResolver.Decode(-75517994))
        return;
      PropertyBag3 descriptor = (object) FontSubsetter.Resolve(descendant.GetValue(StringResolver.Decode(-75518369))) as PropertyBag3;
      // The descriptor must already have the entry that gets replaced, so fonts without it are
      // never given one.
      if (descriptor == null || !descriptor.ContainsKey2(StringResolver.Decode(-75601329)))
        return;
      PdfStream2 fontFile = (object) FontSubsetter.Resolve(descriptor.GetValue(StringResolver.Decode(-75518368))) as PdfStream2;
      if (fontFile == null)
        return;
      bool[] used = FontSubsetter.ReadGlyphUsage(fontFile.GetDecodedBytes());
      if (used == null)
        return;
      // last tracks the highest used glyph index and stays at -1 while no glyph is used.
      int last = -1;
      for (int index = 0; index < used.Length; ++index)
      {
        if (used[index])
          last = index;
      }
      // Indices outside the font's glyph count are ignored rather than growing the set.
      foreach (int glyph in FontSubsetter.ReadIndices((object) FontSubsetter.Resolve(descendant.GetValue(StringResolver.Decode(-75685414))) as ObjectArray2))
      {
        if (glyph >= 0 && glyph < used.Length)
        {
          used[glyph] = true;
          if (glyph > last)
            last = glyph;
        }
      }
      // When no glyph is used the descriptor keeps its existing entry.
      if (last < 0)
        return;
      // Bits are packed high bit first: glyph i sets mask 0x80 >> (i % 8) in byte i / 8. For
      // glyphs 0, 3 and 9, last is 9, so 2 bytes are made: 0x90 and 0x40.
      byte[] bits = new byte[last / 8 + 1];
      for (int index = 0; index <= last; ++index)
      {
        if (used[index])
          bits[index / 8] |= (byte) (128 /*0x80*/ >> index % 8);
      }
      PdfStream2 glyphSet = new PdfStream2();
      glyphSet.AppendBytes(bits);
      // Overwrites the existing entry with a reference to the new stream holding the bit set.
      descriptor[StringResolver.Decode(-75601329)] = (PdfObject2) new ValueReference((PdfObject2) glyphSet);
    }

    /// <summary>
    /// Reads groups of entries: a start number followed by an array yields one index per array
    /// element, and start, end and a third entry yield the inclusive range start..end. For example
    /// 5 [a b c] gives 5, 6, 7, and 10 12 w gives 10, 11, 12.
    /// </summary>
    private static System.Collections.Generic.List<int> ReadIndices(ObjectArray2? array)
    {
      System.Collections.Generic.List<int> indices = new System.Collections.Generic.List<int>();
      if (array == null)
        return indices;
      for (int index = 0; index < array.GetCount();)
      {
        NumericValue first = (object) FontSubsetter.Resolve(array[index]) as NumericValue;
        // Parsing stops at the first entry that isn't a number, keeping the indices read so far.
        if (first == null)
          break;
        int start = first.IntValue();
        ObjectArray2 items = index + 1 < array.GetCount() ? (object) FontSubsetter.Resolve(array[index + 1]) as ObjectArray2 : (ObjectArray2) null;
        if (items != null)
        {
          // The cap of 65536 indices bounds memory when a group claims a huge count or range.
          for (int offset = 0; offset < items.GetCount() && indices.Count < 65536 /*0x010000*/; ++offset)
            indices.Add(start + offset);
          index += 2;
        }
        else
        {
          NumericValue end = index + 1 < array.GetCount() ? (object) FontSubsetter.Resolve(array[index + 1]) as NumericValue : (NumericValue) null;
          // The range form needs a third entry after the end value; if there is none, parsing
          // stops.
          if (end != null && index + 2 < array.GetCount())
          {
            for (int value = first.IntValue(); value <= end.IntValue() && indices.Count < 65536 /*0x010000*/; ++value)
              indices.Add(value);
            index += 3;
          }
          else
            break;
        }
      }
      return indices;
    }

    /// <summary>
    /// Parses a table directory: a 12-byte header holding a version and a table count at offset 4,
    /// then 16-byte records with a 4-char tag, an offset at +8 and a length at +12, all big-endian.
    /// It returns a flag per glyph, or null when the data doesn't fit the expected layout.
    /// </summary>
    private static bool[]? ReadGlyphUsage(byte[]? data)
    {
      if (data == null || data.Length < 12)
        return (bool[]) null;
      uint version = FontSubsetter.ReadUInt32(data, 0);
      // Only these two version values are accepted; any other font data yields null.
      if ((int) version != 65536 /*0x010000*/ && (int) version != 1953658213)
        return (bool[]) null;
      int tableCount = FontSubsetter.ReadUInt16(data, 4);
      int firstTable = -1;
      int secondTable = -1;
      int offsetTable = -1;
      int offsetTableLength = 0;
      for (int table = 0; table < tableCount; ++table)
      {
        int entry = 12 + table * 16 /*0x10*/;
        // A table count that points past the data means a truncated directory, which rejects the
        // whole font.
        if (entry + 16 /*0x10*/ > data.Length)
          return (bool[]) null;
        string tag = new string(new char[4]
        {
          (char) data[entry],
          (char) data[entry + 1],
          (char) data[entry + 2],
          (char) data[entry + 3]
        });
        int offset = (int) FontSubsetter.ReadUInt32(data, entry + 8);
        int length = (int) FontSubsetter.ReadUInt32(data, entry + 12);
        // Offsets of 2^31 or more become negative through the int cast and are rejected here along
        // with tables running past the data.
        if (offset >= 0 && length >= 0 && offset + length <= data.Length)
        {
          if (tag == StringResolver.Decode(-75516987))
            firstTable = offset;
          else if (tag == StringResolver.Decode(-75516978))
            secondTable = offset;
          else if (tag == StringResolver.Decode(-75516945))
          {
            offsetTable = offset;
            offsetTableLength = length;
          }
        }
      }
      // All three tables are required, and the two small ones must be long enough for the fields
      // read below, at +50 and at +4.
      if (firstTable < 0 || secondTable < 0 || offsetTable < 0 || firstTable + 54 > data.Length || secondTable + 6 > data.Length)
        return (bool[]) null;
      int glyphCount = FontSubsetter.ReadUInt16(data, secondTable + 4);
      // A nonzero flag selects 4-byte offset entries; otherwise entries are 2 bytes, storing half
      // the offset, which is why they are doubled.
      bool longOffsets = FontSubsetter.ReadUInt16(data, firstTable + 50) != 0;
      int entrySize = longOffsets ? 4 : 2;
      // The offset table needs glyphCount + 1 entries: 3 glyphs with 2-byte entries need 8 bytes.
      if (glyphCount <= 0 || (glyphCount + 1) * entrySize > offsetTableLength)
        return (bool[]) null;
      bool[] used = new bool[glyphCount];
      for (int glyph = 0; glyph < glyphCount; ++glyph)
      {
        uint start = (uint) (longOffsets ? (int) FontSubsetter.ReadUInt32(data, offsetTable + glyph * 4) : FontSubsetter.ReadUInt16(data, offsetTable + glyph * 2) * 2);
        uint end = (uint) (longOffsets ? (int) FontSubsetter.ReadUInt32(data, offsetTable + (glyph + 1) * 4) : FontSubsetter.ReadUInt16(data, offsetTable + (glyph + 1) * 2) * 2);
        // A glyph counts as used when its data is non-empty. With 2-byte entries 0, 0, 10, 10,
        // only glyph 1 is used, spanning offsets 0 to 20.
        used[glyph] = (long) end > (long) start;
      }
      return used;
    }

    private static int ReadUInt16(byte[] data, int offset)
    {
      // Big-endian 16-bit read: bytes 0x01 0x02 give 258.
      return ((int) data[offset] << 8 | (int) data[offset + 1]) & (int) ushort.MaxValue;
    }

    private static uint ReadUInt32(byte[] data, int offset)
    {
      // Big-endian 32-bit read: bytes 00 01 00 00 give 65536.
      return (uint) ((int) data[offset] << 24 | (int) data[offset + 1] << 16 /*0x10*/ | (int) data[offset + 2] << 8) | (uint) data[offset + 3];
    }

    private static string? GetNameValue(PdfObject2 value)
    {
      PdfName name = (object) FontSubsetter.Resolve(value) as PdfName;
      // Yields null when the resolved value isn't a name, so comparisons against expected names
      // fail.
      return name != null ? name.GetName() : (string) null;
    }

    private static PdfObject2? Resolve(PdfObject2 value)
    {
      // Null passes through as null, and any other value is resolved through
      // DocumentWriter2.UnwrapIndirect before callers cast it.
      return value != null ? DocumentWriter2.UnwrapIndirect(value) : (PdfObject2) null;
    }

    private sealed class IdentityComparer<T0> : System.Collections.Generic.IEqualityComparer<T0> where T0 : class
    {
      /// <summary>
      /// Reference equality together with RuntimeHelpers.GetHashCode ignores any Equals or
      /// GetHashCode overrides on T0.
      /// </summary>
      public bool Equals(T0 first, T0 second) => (object) first == (object) second;

      public int GetHashCode(T0 item) => System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode((object) item);
    }
}
